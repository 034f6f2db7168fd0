''' <summary>
''' This is a simple class that carries the members UserID, PageID and Notes
''' </summary>
Public Class NotesEventArgs

	''' <summary>
	''' This property is usually asigned by the control, but in the case of a saveOK event it is used to pass an
	''' OperationCode to the page, so that it can faciliate the process of Parameterizing the Database you will use
	''' to store and retrieve the notes from.
	''' </summary>
	Friend oper As VelrizaNote.OperationCode
	' This is an internal parameter of the control that helps us to evaluate if the value was accessed or not.
	Friend processed As Boolean = False

	' If the control signals that the notes must be displayed, you must fill this property in a handler
	' for the 'displayNotes' event.
	''' <summary>
	''' If the control signals that the notes must be displayed, you must fill this property in a handler
	''' for the 'displayNotes' event.
	''' </summary>
	Public UserID As String
	''' <summary>
	''' If the control signals that the notes must be displayed, you must fill this property in a handler
	''' for the 'displayNotes' event.
	''' </summary>
	Public PageID As String

	''' <summary>
	''' If the control signals that the notes must be displayed, you must fill this property in a handler
	''' for the 'displayNotes' event.
	''' </summary>
	Public Notes As String

	''' <summary>
	''' Starts as False and is left that way unless a handler sets it.
	''' </summary>
	Public Cancel As Boolean = False

	''' <summary>
	''' This property is usually asigned by the control, but in the case of a saveOK event it is used to pass an
	''' OperationCode to the page, so that it can faciliate the process of Parameterizing the Database you will use
	''' to store and retrieve the notes from.
	''' </summary>
	Public ReadOnly Property Operation() As VelrizaNote.OperationCode
		Get
			' Reading Operation has a side effect: it marks these arguments as processed, so
			' even a read only for logging or a watch counts as an access.
			processed = True
			Return oper
		End Get
	End Property

End Class
