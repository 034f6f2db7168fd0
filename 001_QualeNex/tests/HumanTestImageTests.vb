Imports System.Drawing.Imaging
Imports System.Reflection
Imports System.Web.Hosting
Imports System.Web.SessionState
Imports System.Web.UI
Imports QualeNex.VelrizaHumanTest

Public Class HumanTestImageTests

    ' A request to /demo.aspx that keeps its response body.
    Private Class CapturingRequest
        Inherits SimpleWorkerRequest
        Public ReadOnly Body As New MemoryStream()
        Public Sub New(query As String)
            MyBase.New("/", Path.GetTempPath(), "demo.aspx", query, TextWriter.Null)
        End Sub
        Public Overrides Sub SendResponseFromMemory(data As Byte(), length As Integer)
            Body.Write(data, 0, length)
        End Sub
    End Class

    ' Runs in an AppDomain of its own: once System.Web has started in a domain, appSettings there
    ' no longer come from this assembly's .config, which the licence tests read.
    Public Class Browser
        Inherits MarshalByRefObject

        Private Shared Function StartRequest(query As String, session As HttpSessionStateContainer) As CapturingRequest
            Dim request As New CapturingRequest(query)
            HttpContext.Current = New HttpContext(request)
            SessionStateUtility.AddHttpSessionStateToContext(HttpContext.Current, session)
            Return request
        End Function

        ' The page renders the control, whose PreRender builds the image URL; the browser then
        ' requests that URL, where a control of the same ID writes the image in EndInit.
        Public Function ChallengeImage(mimeType As ImageMimeTypeCode, sendBy As TransmitCodeBy) As Tuple(Of String, Byte())
            ' Both controls are created before any request is current: in a domain that no web host
            ' set up, reading appSettings (as the licence check does) fails while an HttpContext is current.
            Dim onPage As New VelrizaHumanTest With {.ID = "captcha", .ImageMimeType = mimeType, .SendTextIn = sendBy}
            Dim forImage As New VelrizaHumanTest With {.ID = "captcha", .ImageMimeType = mimeType, .SendTextIn = sendBy}
            Dim session As New HttpSessionStateContainer("s1", New SessionStateItemCollection(), New HttpStaticObjectsCollection(),
                                                         20, True, HttpCookieMode.UseCookies, SessionStateMode.InProc, False)
            StartRequest("", session)
            GetType(Control).GetMethod("OnPreRender", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(onPage, {EventArgs.Empty})
            Dim request = StartRequest(New Uri(onPage.ImageUrl).Query.TrimStart("?"c), session)
            forImage.EndInit()
            Return Tuple.Create(HttpContext.Current.Response.ContentType, request.Body.ToArray())
        End Function
    End Class

    Private Shared Function ChallengeImage(mimeType As ImageMimeTypeCode, sendBy As TransmitCodeBy) As Tuple(Of String, Byte())
        Dim site = AppDomain.CreateDomain("site", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            Dim b = CType(site.CreateInstanceAndUnwrap(GetType(Browser).Assembly.FullName, GetType(Browser).FullName), Browser)
            Return b.ChallengeImage(mimeType, sendBy)
        Finally
            AppDomain.Unload(site)
        End Try
    End Function

    Private Shared Function OpenedFormat(bytes As Byte()) As Guid
        Using img = Image.FromStream(New MemoryStream(bytes))
            Return img.RawFormat.Guid
        End Using
    End Function

    <Fact>
    Public Sub PngChallengeImageIsAPng()
        Dim response = ChallengeImage(ImageMimeTypeCode.Png, TransmitCodeBy.EncryptedUrlParameter)
        Assert.Equal("image/png", response.Item1)
        Assert.Equal(New Byte() {&H89, &H50, &H4E, &H47, &HD, &HA, &H1A, &HA}, response.Item2.Take(8))
        Assert.Equal(ImageFormat.Png.Guid, OpenedFormat(response.Item2))
    End Sub

    <Fact>
    Public Sub DefaultChallengeImageIsAJpeg()
        Dim response = ChallengeImage(ImageMimeTypeCode.Jpeg, TransmitCodeBy.SessionObjectItem)
        Assert.Equal("image/jpeg", response.Item1)
        Assert.Equal(ImageFormat.Jpeg.Guid, OpenedFormat(response.Item2))
    End Sub

End Class
