Imports System.Reflection
Imports System.Web.Hosting
Imports System.Web.SessionState
Imports System.Web.UI
Imports QualeNex.VelrizaHumanTest

' A request to /demo.aspx that keeps its response body.
Public Class CapturingRequest
    Inherits SimpleWorkerRequest
    Public ReadOnly Body As New MemoryStream()
    Public Sub New(query As String)
        MyBase.New("/", Path.GetTempPath(), "demo.aspx", query, TextWriter.Null)
    End Sub
    Public Overrides Sub SendResponseFromMemory(data As Byte(), length As Integer)
        Body.Write(data, 0, length)
    End Sub
End Class

' One visitor's requests to the controls, in an AppDomain of its own: once System.Web has started
' in a domain, appSettings there no longer come from this assembly's .config, which the licence
' tests read. A new domain is also a new application, as after a restart or on another server.
Public Class Browser
    Inherits MarshalByRefObject

    Private ReadOnly session As New HttpSessionStateContainer("s1", New SessionStateItemCollection(), New HttpStaticObjectsCollection(),
                                                              20, True, HttpCookieMode.UseCookies, SessionStateMode.InProc, False)

    Public Shared Function InSite(Of T)(use As Func(Of Browser, T)) As T
        Dim site = AppDomain.CreateDomain("site", Nothing, AppDomain.CurrentDomain.SetupInformation)
        ' The application's folder, where System.Web looks for its configuration (there is none).
        site.SetData(".appPath", Path.GetTempPath())
        site.SetData(".appVPath", "/")
        Try
            Return use(CType(site.CreateInstanceAndUnwrap(GetType(Browser).Assembly.FullName, GetType(Browser).FullName), Browser))
        Finally
            AppDomain.Unload(site)
        End Try
    End Function

    ' Controls are created before any request is current: in a domain that no web host set up,
    ' reading appSettings (as the licence check does) fails while an HttpContext is current.
    Private Function StartRequest(query As String) As CapturingRequest
        Dim request As New CapturingRequest(query)
        HttpContext.Current = New HttpContext(request)
        SessionStateUtility.AddHttpSessionStateToContext(HttpContext.Current, session)
        Return request
    End Function

    Private Shared Function Invoke(control As Control, method As String, ParamArray args As Object()) As Object
        Return GetType(Control).GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(control, args)
    End Function

    ' The page renders the control, whose PreRender builds the image URL and keeps the code.
    Private Function RenderedChallenge(mimeType As ImageMimeTypeCode, sendBy As TransmitCodeBy) As VelrizaHumanTest
        HttpContext.Current = Nothing
        Dim onPage As New VelrizaHumanTest With {.ID = "captcha", .ImageMimeType = mimeType, .SendTextIn = sendBy}
        StartRequest("")
        Invoke(onPage, "OnPreRender", EventArgs.Empty)
        Return onPage
    End Function

    Public Function ChallengeImageUrl(mimeType As ImageMimeTypeCode, sendBy As TransmitCodeBy) As String
        Return RenderedChallenge(mimeType, sendBy).ImageUrl
    End Function

    ' The browser requests the image URL, where a control of the same ID writes the image in EndInit.
    Public Function ChallengeImage(url As String, mimeType As ImageMimeTypeCode, sendBy As TransmitCodeBy) As Tuple(Of String, Byte())
        HttpContext.Current = Nothing
        Dim forImage As New VelrizaHumanTest With {.ID = "captcha", .ImageMimeType = mimeType, .SendTextIn = sendBy}
        Dim request = StartRequest(New Uri(url).Query.TrimStart("?"c))
        forImage.EndInit()
        Return Tuple.Create(HttpContext.Current.Response.ContentType, request.Body.ToArray())
    End Function

    ' The answer is checked twice against the same view state, as when an old page is posted again.
    Public Function AnswerCheckedTwice() As String()
        Dim onPage = RenderedChallenge(ImageMimeTypeCode.Jpeg, TransmitCodeBy.EncryptedUrlParameter)
        Return {onPage.GetTextLastDisplayed(), onPage.GetTextLastDisplayed()}
    End Function

    ' A grid that keeps its sort order in view state is sorted, then its view state is written
    ' as the page writes it.
    Public Function SortedGridViewState() As String
        Dim grid As New VelrizaGrid With {.ID = "grid", .StateInSession = False}
        StartRequest("")
        Invoke(grid, "TrackViewState")
        grid.SortByColumns("Orders.OrderID")
        Dim written As New StringWriter()
        Call New LosFormatter().Serialize(written, Invoke(grid, "SaveViewState"))
        Return written.ToString()
    End Function
End Class
