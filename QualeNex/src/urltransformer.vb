Imports System
Imports System.Web
Imports System.IO


' Transforms relative Web path to absolute Web path
Friend Class UrlTransformer
    Public Sub New()
        ' default constructor body -- does nothing here
    End Sub 'New

    ' Transforms regular virtual or content path into
    ' absolute url.
    ' https relative url becomes full absolute url
    ' http relative url becomes full absolute url
    ' full url stays unchanged
    Public Shared Function ToAbsoluteHttp(ByVal u As String) As String
        ' The prefix test ignores case. A string shorter than 8 characters counts as relative,
        ' and OrElse makes sure Substring(0, 8) runs only when the length is at least 8.
        If u.Length < 8 OrElse _
        Not u.Substring(0, 7).ToLower() = "http://" And _
        Not u.Substring(0, 8).ToLower() = "https://" Then
            Dim bu As String = HttpContext.Current.Request.Url.AbsoluteUri
            bu = bu.Substring(0, bu.Length - Path.GetFileName(bu).Length)
            Dim bUrl As System.Uri = New System.Uri(bu)
            Dim screenUri As System.Uri = New System.Uri(bUrl, u)
            Return screenUri.AbsoluteUri
        End If

        Return u
    End Function 'ToAbsoluteHttp
End Class 'UrlTransformer
