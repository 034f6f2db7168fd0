''' <summary>
''' This class is used to transfer the parameters you are going to use to store the user's notes
''' in the event "DatabaseParameterize"
''' </summary>
Public Class NoteDatabaseParameters

	''' <summary>
	''' Is set by the control to notify you of what Database Operation you must parameterize. For now only 'withID'
	''' is correctly implemented.
	''' </summary>
	Public Operation As VelrizaNote.OperationCode

	''' <summary>
	''' Starts as False. The column fields below have no initial value in this class, so the
	''' defaults named in their summaries are not filled in here.
	''' </summary>
	Public Cancel As Boolean = False

	''' <summary>
	''' ConnectionString (or Network Path) to your database where table holds your user's notes.
	''' </summary>
	Public ConnectionString As String

	''' <summary>
	''' TableName to place/retreive notes from. It might be hardcoded, a variable or taken from the QueryString.
	''' </summary>
	Public TableName As String

	''' <summary>
	''' UserIdColumn is the name of the column where in this table the notes are crosslinked with your Users,
	''' dafaults to "USERID".
	''' </summary>
	Public UserIdColumn As String

	''' <summary>
	''' PageIdColumn is the name of the column where in this table the notes are crosslinked with your Pages,
	''' it defaults to "PAGEID".
	''' </summary>
	Public PageIdColumn As String

	''' <summary>
	''' NotesColumn is the name of the column where the notes are stored in this table, and it defaults to
	''' "NOTES".
	''' </summary>
	Public NotesColumn As String

	''' <summary>
	''' UserID is the key you will ealuate to select the row in the table where notes are placed for the user.
	''' It is set by the control before the event is raised.
	''' </summary>
	Public UserID As String

	''' <summary>
	''' PageID is the key you will ealuate to select the row in the table where notes are placed for the specific page.
	''' It is set by the control before the event is raised.
	''' </summary>
	Public PageID As String

End Class
