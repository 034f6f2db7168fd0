''' <summary>
''' Handles the SaveOK, SaveOKWithId events
''' </summary>
Public Delegate Sub NotesEventHandler(ByVal sender As Object, ByVal e As NotesEventArgs)
