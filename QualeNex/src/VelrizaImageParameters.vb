Imports System

''' <summary>
''' Carries the information a VelrizaImage control pushes to the ImageManager.
''' </summary>
<SerializableAttribute()> _
Public NotInheritable Class VelrizaImageParameters
    ''' <summary>
    ''' The ID of the image that is requesting service.
    ''' </summary>
    Public ID As String
    ''' <summary>
    ''' The mime type of the file to be served.
    ''' </summary>
    Public MimeType As String
    ''' <summary>
    ''' The name of the file to be served.
    ''' </summary>
    Public FileName As String
    ''' <summary>
    ''' The values of the image's Parameters collection.
    ''' </summary>
    Public Parameters As Object()

    Public Sub New()
    End Sub
End Class
