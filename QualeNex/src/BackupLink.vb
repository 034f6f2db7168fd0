' Holds one URL in a serializable object whose default property is NavigateUrl, which a designer
' shows first.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.ComponentModel
Imports System.ComponentModel.Design

<Serializable()> _
<DefaultProperty("NavigateUrl")> _
Public Class BackupLink

    ''' <summary>
    ''' Backing field for NavigateUrl; it stays Nothing until a value is assigned.
    ''' </summary>
    Private navUrl As String

    ''' <summary>
    ''' The URL of this backup link.
    ''' </summary>
    ''' <example>http://www.site.example/rssnews.xml</example>
    Public Property NavigateUrl() As String
        Get
            Return navUrl
        End Get
        Set(ByVal value As String)
            navUrl = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub
End Class
