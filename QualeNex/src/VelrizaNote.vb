Option Strict On
Imports System.ComponentModel

''' <summary>
''' A HyperLink that opens a popup window for one user's note on the current page, and that answers
''' the popup's requests on that same page. OnPreRender packs the display settings into a query
''' value and adds an onclick that opens this page with it. EndInit then recognises the popup
''' request, unpacks the settings, loads the note and writes a bare HTML form. When that form is
''' posted, EndInit stores the text and returns a page that closes the window. Notes are kept in a
''' cookie, by a ProcessNotes handler, or in a database table.
''' </summary>
<LicenseProvider(GetType(VelrizaInternalLicenseProvider)), _
DefaultEvent("SetDatabaseParameters"), _
ToolboxData("<{0}:VelrizaNote runat=server></{0}:VelrizaNote>"), _
Designer("QualeNex.VelrizaNoteDesigner,QualeNex")> _
Public Class VelrizaNote
    Inherits System.Web.UI.WebControls.HyperLink
    Implements ISupportInitialize

    ''' <summary>
    ''' Passed to ProcessNotes and SetDatabaseParameters handlers to say whether the note is being
    ''' read for the popup form or written after that form is posted.
    ''' </summary>
    Public Enum OperationCode
        DisplayNotes
        SubmitNotes
    End Enum

    ''' <summary>
    ''' Chosen through NotAuthenticatedAction for a user who is not authenticated. AllowAccess
    ''' proceeds as normal. DoNotRender hides the link and drops popup requests. IgnoreRequest shows
    ''' the link without its onclick and drops popup requests. ThrowException keeps the onclick, and
    ''' the popup request then throws ApplicationException.
    ''' </summary>
    Public Enum NotAuthenticatedActionCode
        AllowAccess
        DoNotRender
        IgnoreRequest
        ThrowException
    End Enum

    ''' <summary>
    ''' The kind of the current request as found by rqstType: FormRequest is the popup opening,
    ''' FormSubmit is its form being posted, and None is any other request.
    ''' </summary>
    Private Enum RqstTypeCode
        None
        FormRequest
        FormSubmit
    End Enum

    Public Event ProcessNotes(ByVal sender As String, ByVal e As NotesEventArgs)
    Public Event SetDatabaseParameters(ByVal sender As String, ByVal e As NoteDatabaseParameters)

    ''' <summary>
    ''' Parameter names. frmRqst carries the packed settings in the popup URL, frmSubm is the hidden
    ''' form field that holds the control ID, and dgCookieKey names the single cookie that holds
    ''' every cookie-stored note.
    ''' </summary>
    Private Const frmRqst As String = "RD911A6CA29B74a348B8137F7056A3CBA"
    Private Const frmSubm As String = "S2ED01F00F1F94031B7E2E4B22D34CFCC"
    Private Const dgCookieKey As String = "C5283048E0BB644e3B8B3CF58924950DC"

    Friend Const LICENSED_TO_KEY As String = "VelrizaNote Licensed to"
    Friend Const LICENSED_KEY_KEY As String = "VelrizaNote License key"
    ''' <summary>
    ''' appSettings keys for the database store. They are read only when the SetDatabaseParameters
    ''' handler leaves ConnectionString empty, and all five then replace whatever the handler set.
    ''' </summary>
    Friend Const APP_CONN_STR As String = "VelrizaNote ConnectionString"
    Friend Const APP_TABLE_NAME As String = "VelrizaNote TableName"
    Friend Const APP_USERID_CLMN As String = "VelrizaNote UserIdColumn"
    Friend Const APP_PAGEID_CLMN As String = "VelrizaNote PageIdColumn"
    Friend Const APP_NOTES_CLMN As String = "VelrizaNote NotesColumn"
    ''' <summary>
    ''' When this appSetting is "true" in any letter case, OnPreRender and EndInit do nothing, and
    ''' Render hides the link only if NotAuthenticatedAction is DoNotRender.
    ''' </summary>
    Private Const APP_NOTES_DISABLE As String = "DgNotes Disable"

    ''' <summary>
    ''' Backing fields. The property getters refresh them from ViewState, while OnPreRender and the
    ''' popup HTML read the fields directly. In a popup request, GetPropertiesFromURL overwrites
    ''' them with the values from the URL.
    ''' </summary>
    Private frmTitle As String = "Notes"
    Private tbColumns As Integer = 25
    Private tbRows As Integer = 5
    Private pgWidth As Integer = 250
    Private pgHeight As Integer = 190
    Private btnSbmText As String = "Update"
    Private btnCncText As String = "Cancel"
    Private btnSbmUrl As String = String.Empty
    Private btnCncUrl As String = String.Empty
    Private pgHeader As String = String.Empty
    Private pgTarget As String = "_blank"
    Private stSheetUrl As String = String.Empty
    ''' <summary>
    ''' The control ID read back from the popup URL or from the posted form. It is compared with
    ''' Me.ID so that, when a page has several note controls, only the control that opened the
    ''' window answers.
    ''' </summary>
    Private meID As String
    ''' <summary>
    ''' Set from the last piece of the URL string, which OnPreRender fills with whether ID and
    ''' UniqueID differ. It is then echoed back in a hidden form field.
    ''' </summary>
    Private databound As Boolean = False
    Private stCookie As Boolean = False
    ''' <summary>
    ''' Zero means no maxlength attribute. This value is not part of the URL string, so the popup
    ''' uses this instance's own value, and only the single-line input receives it.
    ''' </summary>
    Private txtMaxLength As Integer = 0

    Private notAuthAct As NotAuthenticatedActionCode = NotAuthenticatedActionCode.AllowAccess

    Private Const NOT_AUTH_MSG As String = "Access to the VelrizaNote denied because Page.User.Identity.IsAuthenticated = False and VelrizaNote.NotAuthenticatedAction = ThrowException"

    ''' <summary>
    ''' LicenseManager.Validate throws LicenseException when the provider grants no license, so the
    ''' control cannot be built without one. The link starts as "#" so that clicking it does not
    ''' navigate; the onclick does the work.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        LicenseManager.Validate(Me.GetType)
        MyBase.NavigateUrl = "#"
    End Sub

    ''' <summary>
    ''' Request.Params covers both query string and form values, so frmRqst is found in the popup
    ''' URL and frmSubm in the posted form. frmRqst is checked first and wins if both are present.
    ''' In VB, Nothing compares equal to an empty string, so a missing key and an empty value both
    ''' fall through to None.
    ''' </summary>
    Private ReadOnly Property rqstType() As RqstTypeCode
        Get
            If System.Web.HttpContext.Current Is Nothing OrElse System.Web.HttpContext.Current.Request Is Nothing Then Return RqstTypeCode.None
            If System.Web.HttpContext.Current.Request.Params(frmRqst) <> String.Empty Then Return RqstTypeCode.FormRequest
            If System.Web.HttpContext.Current.Request.Params(frmSubm) <> String.Empty Then Return RqstTypeCode.FormSubmit
            Return RqstTypeCode.None
        End Get
    End Property

    ''' <summary>
    ''' A value of 1 or less gives a single-line input, which can carry maxlength; 2 or more give a
    ''' textarea.
    ''' </summary>
    Private ReadOnly Property tbMultiline() As Boolean
        Get
            Return (tbRows > 1)
        End Get
    End Property

    ''' <summary>
    ''' Like every property below, the getter reloads the backing field from ViewState whenever a
    ''' value is stored there, and the setter writes to both. The ViewState key here is
    ''' DenyNotAuthenticated, not the property name.
    ''' </summary>
    <BrowsableAttribute(True), _
    CategoryAttribute("Note"), _
    DefaultValueAttribute(NotAuthenticatedActionCode.AllowAccess), _
    DescriptionAttribute("Determines what to do if Page.User.Identity.IsAuthenticated = False"), _
    BindableAttribute(False)> _
    Public Property NotAuthenticatedAction() As NotAuthenticatedActionCode
        Get
            If Me.ViewState("DenyNotAuthenticated") IsNot Nothing Then
                notAuthAct = CType(Me.ViewState("DenyNotAuthenticated"), NotAuthenticatedActionCode)
            End If
            Return notAuthAct
        End Get
        Set(ByVal Value As NotAuthenticatedActionCode)
            notAuthAct = Value
            Me.ViewState("DenyNotAuthenticated") = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, both the display and the submit paths use the cookie named by dgCookieKey, and no
    ''' event is raised.
    ''' </summary>
    <CategoryAttribute("Note"), _
    BrowsableAttribute(True), _
    DescriptionAttribute("If True - stores user notes in the client cookies, othervise uses database or ProcessNotes event handler"), _
    BindableAttribute(False)> _
    Public Property StoreNotesInCookies() As Boolean
        Get
            If Me.ViewState("StoreNotesInCookies") IsNot Nothing Then
                stCookie = CType(Me.ViewState("StoreNotesInCookies"), Boolean)
            End If
            Return stCookie
        End Get
        Set(ByVal Value As Boolean)
            stCookie = Value
            Me.ViewState("StoreNotesInCookies") = Value
        End Set
    End Property

    <CategoryAttribute("Note"), _
    BrowsableAttribute(True), _
    DescriptionAttribute("Title of the browser window opened for the notes"), _
    BindableAttribute(False)> _
    Public Property PageTitle() As String
        Get
            If Me.ViewState("PageTitle") IsNot Nothing Then
                frmTitle = CType(Me.ViewState("PageTitle"), String)
            End If
            Return frmTitle
        End Get
        Set(ByVal Value As String)
            frmTitle = Value
            Me.ViewState("PageTitle") = Value
        End Set
    End Property

    <CategoryAttribute("Note"), _
    BrowsableAttribute(True), _
    DescriptionAttribute("Name of the target browser window opened for the notes. Use _blanc to open a new window every time, or use different name for different VelrizaNote controls to reuse separate window for each control"), _
    BindableAttribute(False)> _
    Public Property Target() As String
        Get
            If Me.ViewState("TargetWindow") IsNot Nothing Then
                pgTarget = CType(Me.ViewState("TargetWindow"), String)
            End If
            Return pgTarget
        End Get
        Set(ByVal Value As String)
            pgTarget = Value
            Me.ViewState("TargetWindow") = Value
        End Set
    End Property

    <CategoryAttribute("Note"), _
    BrowsableAttribute(True), _
    DescriptionAttribute("Number of columns of the textbox displayed in the notes window"), _
    BindableAttribute(False)> _
    Public Property TextBoxColumns() As Integer
        Get
            If Me.ViewState("TextBoxColumns") IsNot Nothing Then
                tbColumns = CType(Me.ViewState("TextBoxColumns"), Integer)
            End If
            Return tbColumns
        End Get
        Set(ByVal Value As Integer)
            tbColumns = Value
            Me.ViewState("TextBoxColumns") = Value
        End Set
    End Property

    <CategoryAttribute("Note"), _
    BrowsableAttribute(True), _
    DescriptionAttribute("The maximum number of characters that can be entered into the notes text box"), _
    BindableAttribute(False)> _
    Public Property MaxLength() As Integer
        Get
            If Me.ViewState("MaxLength") IsNot Nothing Then
                txtMaxLength = CType(Me.ViewState("MaxLength"), Integer)
            End If
            Return txtMaxLength
        End Get
        Set(ByVal Value As Integer)
            txtMaxLength = Value
            Me.ViewState("MaxLength") = Value
        End Set
    End Property

    <CategoryAttribute("Note"), _
    BrowsableAttribute(True), _
    DescriptionAttribute("Number of rows of the textbox displayed in the notes window"), _
    BindableAttribute(False)> _
    Public Property TextBoxRows() As Integer
        Get
            If Me.ViewState("TextBoxRows") IsNot Nothing Then
                tbRows = CType(Me.ViewState("TextBoxRows"), Integer)
            End If
            Return tbRows
        End Get
        Set(ByVal Value As Integer)
            tbRows = Value
            Me.ViewState("TextBoxRows") = Value
        End Set
    End Property

    <CategoryAttribute("Note"), _
    BrowsableAttribute(True), _
    DescriptionAttribute("Width of the browser window displayed for the notes"), _
    BindableAttribute(False)> _
    Public Property PageWidth() As Integer
        Get
            If Me.ViewState("PageWidth") IsNot Nothing Then
                pgWidth = CType(Me.ViewState("PageWidth"), Integer)
            End If
            Return pgWidth
        End Get
        Set(ByVal Value As Integer)
            pgWidth = Value
            Me.ViewState("PageWidth") = Value
        End Set
    End Property

    <CategoryAttribute("Note"), _
    BrowsableAttribute(True), _
    DescriptionAttribute("Height of the browser window displayed for the notes"), _
    BindableAttribute(False)> _
    Public Property PageHeight() As Integer
        Get
            If Me.ViewState("PageHeight") IsNot Nothing Then
                pgHeight = CType(Me.ViewState("PageHeight"), Integer)
            End If
            Return pgHeight
        End Get
        Set(ByVal Value As Integer)
            pgHeight = Value
            Me.ViewState("PageHeight") = Value
        End Set
    End Property

    <CategoryAttribute("Note"), _
    BrowsableAttribute(True), _
    DescriptionAttribute("Text displayed on the Submit button"), _
    BindableAttribute(False)> _
    Public Property ButtonSubmitText() As String
        Get
            If Me.ViewState("ButtonSubmitText") IsNot Nothing Then
                btnSbmText = CType(Me.ViewState("ButtonSubmitText"), String)
            End If
            Return btnSbmText
        End Get
        Set(ByVal Value As String)
            btnSbmText = Value
            Me.ViewState("ButtonSubmitText") = Value
        End Set
    End Property

    <CategoryAttribute("Note"), _
    BrowsableAttribute(True), _
    DescriptionAttribute("URL of the image to be used instead of the Submit button"), _
    BindableAttribute(False)> _
    Public Property ButtonSubmitURL() As String
        Get
            If Me.ViewState("ButtonSubmitURL") IsNot Nothing Then
                btnSbmUrl = CType(Me.ViewState("ButtonSubmitURL"), String)
            End If
            Return btnSbmUrl
        End Get
        Set(ByVal Value As String)
            btnSbmUrl = Value
            Me.ViewState("ButtonSubmitURL") = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored under the ViewState key ButtonCloseText, just as ButtonCancelURL is stored under
    ''' ButtonCloseURL.
    ''' </summary>
    <CategoryAttribute("Note"), _
    BrowsableAttribute(True), _
    DescriptionAttribute("Text displayed by the Cancel link"), _
    BindableAttribute(False)> _
    Public Property ButtonCancelText() As String
        Get
            If Me.ViewState("ButtonCloseText") IsNot Nothing Then
                btnCncText = CType(Me.ViewState("ButtonCloseText"), String)
            End If
            Return btnCncText
        End Get
        Set(ByVal Value As String)
            btnCncText = Value
            Me.ViewState("ButtonCloseText") = Value
        End Set
    End Property

    <CategoryAttribute("Note"), _
    BrowsableAttribute(True), _
    DescriptionAttribute("URL of the image to be used instead of the Close link"), _
    BindableAttribute(False)> _
    Public Property ButtonCancelURL() As String
        Get
            If Me.ViewState("ButtonCloseURL") IsNot Nothing Then
                btnCncUrl = CType(Me.ViewState("ButtonCloseURL"), String)
            End If
            Return btnCncUrl
        End Get
        Set(ByVal Value As String)
            btnCncUrl = Value
            Me.ViewState("ButtonCloseURL") = Value
        End Set
    End Property

    <CategoryAttribute("Note"), _
    BrowsableAttribute(True), _
    DescriptionAttribute("Header to be displayed above the text box. Can contain HTML tags when set in the page's markup."), _
    BindableAttribute(False)> _
    Public Property PageHeader() As String
        Get
            If Me.ViewState("PageHeader") IsNot Nothing Then
                pgHeader = CType(Me.ViewState("PageHeader"), String)
            End If
            Return pgHeader
        End Get
        Set(ByVal Value As String)
            pgHeader = Value
            Me.ViewState("PageHeader") = Value
        End Set
    End Property

    <CategoryAttribute("Note"), _
    BrowsableAttribute(True), _
    DescriptionAttribute("URL of the Stilesheet to be used for the notes window"), _
    BindableAttribute(False)> _
    Public Property StyleSheetURL() As String
        Get
            If Me.ViewState("StyleSheetURL") IsNot Nothing Then
                stSheetUrl = CType(Me.ViewState("StyleSheetURL"), String)
            End If
            Return stSheetUrl
        End Get
        Set(ByVal Value As String)
            stSheetUrl = Value
            Me.ViewState("StyleSheetURL") = Value
        End Set
    End Property

    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)

        If Not System.Configuration.ConfigurationSettings.AppSettings(APP_NOTES_DISABLE) Is Nothing Then
            If System.Configuration.ConfigurationSettings.AppSettings(APP_NOTES_DISABLE).ToLower = "true" Then
                Exit Sub
            End If
        End If

        ' Reset here so that the link itself does not navigate anywhere; the onclick opens the
        ' window instead.
        MyBase.NavigateUrl = "#"

        ' AllowAccess and ThrowException still get the onclick, so under ThrowException the
        ' exception is raised by the popup request in EndInit rather than here.
        If Not Me.Page.User.Identity.IsAuthenticated AndAlso NotAuthenticatedAction <> NotAuthenticatedActionCode.AllowAccess AndAlso NotAuthenticatedAction <> NotAuthenticatedActionCode.ThrowException Then Exit Sub

        ' Fourteen values joined by '=' in the order GetPropertiesFromURL reads them, so any
        ' change must be made in both places. Text values are URL-encoded first, which turns an
        ' '=' inside them into %3d, so the split cannot cut them apart. Numbers and booleans
        ' cannot contain '='.
        Dim str As New System.Text.StringBuilder
        str.Append(System.Web.HttpContext.Current.Server.UrlEncode(Me.ID))
        str.Append("="c).Append(System.Web.HttpContext.Current.Server.UrlEncode(frmTitle))
        str.Append("="c).Append(tbColumns)
        str.Append("="c).Append(tbRows)
        str.Append("="c).Append(pgWidth)
        str.Append("="c).Append(pgHeight)
        str.Append("="c).Append(System.Web.HttpContext.Current.Server.UrlEncode(btnSbmText.ToString))
        str.Append("="c).Append(System.Web.HttpContext.Current.Server.UrlEncode(btnCncText.ToString))
        str.Append("="c).Append(System.Web.HttpContext.Current.Server.UrlEncode(btnSbmUrl))
        str.Append("="c).Append(System.Web.HttpContext.Current.Server.UrlEncode(btnCncUrl))
        str.Append("="c).Append(System.Web.HttpContext.Current.Server.UrlEncode(pgHeader))
        str.Append("="c).Append(System.Web.HttpContext.Current.Server.UrlEncode(stSheetUrl))
        str.Append("="c).Append(stCookie.ToString)
        ' The last piece is whether ID and UniqueID differ, which is True when the control sits
        ' inside a naming container. The popup reads it into databound.
        str.Append("="c).Append((Me.ID <> Me.UniqueID).ToString())

        ' The whole string is URL-encoded once more for the query. For example, a title "A=B"
        ' becomes A%3dB in the string and A%253dB in the URL. ASP.NET decodes the query once, so
        ' the split sees A%3dB, and UrlDecode then gives back "A=B". Width and height also become
        ' the window's features.
        Me.Attributes.Add("onclick", "window.open('" + thisPageUrl() + "?" + frmRqst + "=" + System.Web.HttpContext.Current.Server.UrlEncode(str.ToString) + "','" + Target + "','height=" + pgHeight.ToString + ",width=" + pgWidth.ToString + ",status=no,resizable=yes,toolbar=no,menubar=no,location=no');")
    End Sub

    Private Function thisPageUrl() As String
        Return System.Web.HttpContext.Current.Request.Url.Scheme + Uri.SchemeDelimiter + System.Web.HttpContext.Current.Request.Url.Host + System.Web.HttpContext.Current.Request.Url.AbsolutePath
    End Function

    ''' <summary>
    ''' Needs all fourteen pieces written by OnPreRender: fewer pieces give
    ''' IndexOutOfRangeException. A non-number in any of the four size pieces makes CInt throw, and
    ''' the last two pieces must read True or False for Boolean.Parse.
    ''' </summary>
    Private Sub GetPropertiesFromURL()
        Dim str As String = System.Web.HttpContext.Current.Request.QueryString(frmRqst)
        Dim ps() As String = str.Split("="c)

        meID = System.Web.HttpContext.Current.Server.UrlDecode(ps(0))
        frmTitle = System.Web.HttpContext.Current.Server.UrlDecode(ps(1))
        tbColumns = CInt(ps(2))
        tbRows = CInt(ps(3))
        pgWidth = CInt(ps(4))
        pgHeight = CInt(ps(5))
        btnSbmText = System.Web.HttpContext.Current.Server.UrlDecode(ps(6))
        btnCncText = System.Web.HttpContext.Current.Server.UrlDecode(ps(7))
        btnSbmUrl = System.Web.HttpContext.Current.Server.UrlDecode(ps(8))
        btnCncUrl = System.Web.HttpContext.Current.Server.UrlDecode(ps(9))
        pgHeader = System.Web.HttpContext.Current.Server.UrlDecode(ps(10))
        stSheetUrl = System.Web.HttpContext.Current.Server.UrlDecode(ps(11))
        stCookie = Boolean.Parse(ps(12))
        databound = Boolean.Parse(ps(13))
    End Sub

    ''' <summary>
    ''' Nothing to do at the start of initialisation; all the work happens in EndInit.
    ''' </summary>
    Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
    End Sub

    ''' <summary>
    ''' Handles the popup's two requests, chosen by rqstType; a normal page request (None) passes
    ''' through untouched. Both branches end the response, so the rest of the hosting page is not
    ''' rendered for them.
    ''' </summary>
    Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit

        If Not System.Configuration.ConfigurationSettings.AppSettings(APP_NOTES_DISABLE) Is Nothing Then
            If System.Configuration.ConfigurationSettings.AppSettings(APP_NOTES_DISABLE).ToLower = "true" Then
                Exit Sub
            End If
        End If

        Dim cancelled As Boolean = False

        Select Case rqstType
            Case RqstTypeCode.FormRequest

                ' AllowAccess falls through to normal handling. Every other action stops here,
                ' except ThrowException, which raises ApplicationException.
                If Not Page.User.Identity.IsAuthenticated Then
                    Select Case NotAuthenticatedAction
                        Case NotAuthenticatedActionCode.AllowAccess
                        Case NotAuthenticatedActionCode.DoNotRender
                            Exit Sub
                        Case NotAuthenticatedActionCode.IgnoreRequest
                            Exit Sub
                        Case NotAuthenticatedActionCode.ThrowException
                            Throw New ApplicationException(NOT_AUTH_MSG)
                        Case Else
                            Exit Sub
                    End Select
                End If

                GetPropertiesFromURL()
                ' Every note control on the page runs this code for the same request, so each one
                ' compares the ID from the URL with its own, and only the match answers.
                If meID <> Me.ID Then Exit Sub

                Dim rtStr As String

                If stCookie Then

                    If System.Web.HttpContext.Current.Request.Cookies(dgCookieKey) Is Nothing Then
                        rtStr = ""
                    Else
                        rtStr = System.Web.HttpContext.Current.Server.UrlDecode(System.Web.HttpContext.Current.Request.Cookies(dgCookieKey)(System.Web.HttpContext.Current.Server.UrlEncode(meID + thisPageUrl())))
                    End If

                Else

                    Dim ea As New NotesEventArgs
                    ea.Cancel = False : ea.oper = OperationCode.DisplayNotes
                    ea.PageID = thisPageUrl() + "/" + meID
                    ea.UserID = System.Web.HttpContext.Current.User.Identity.Name
                    ea.processed = False
                    RaiseEvent ProcessNotes(meID, ea)

                    ' Either flag means the handler dealt with the request, so the database is not
                    ' used. A Cancel here leaves the popup window empty.
                    If ea.processed Or ea.Cancel Then

                        rtStr = ea.Notes
                        cancelled = ea.Cancel

                    Else

                        ' Otherwise, a SetDatabaseParameters handler may fill in the connection,
                        ' table and columns, or may set Cancel.
                        Dim dbp As New NoteDatabaseParameters
                        dbp.Operation = OperationCode.DisplayNotes
                        dbp.UserID = System.Web.HttpContext.Current.User.Identity.Name
                        dbp.PageID = thisPageUrl() + "/" + meID
                        dbp.Cancel = False

                        RaiseEvent SetDatabaseParameters(meID, dbp)
                        cancelled = dbp.Cancel

                        If Not cancelled Then

                            ' An empty connection string from the handler means that all five
                            ' values come from appSettings, replacing any table or column names
                            ' the handler set.
                            If dbp.ConnectionString Is Nothing OrElse dbp.ConnectionString = String.Empty Then
                                dbp.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings(APP_CONN_STR)
                                dbp.TableName = System.Configuration.ConfigurationSettings.AppSettings(APP_TABLE_NAME)
                                dbp.UserIdColumn = System.Configuration.ConfigurationSettings.AppSettings(APP_USERID_CLMN)
                                dbp.PageIdColumn = System.Configuration.ConfigurationSettings.AppSettings(APP_PAGEID_CLMN)
                                dbp.NotesColumn = System.Configuration.ConfigurationSettings.AppSettings(APP_NOTES_CLMN)
                            End If

                            If dbp.ConnectionString Is Nothing OrElse dbp.ConnectionString = String.Empty Then Throw New ApplicationException("No notes processing defined for DgNotes control. Please handle SetDatabaseParameters or ProcessNotes events, or define database parameters in the web.config file.")

                            rtStr = GetNotesFromDB(dbp)
                        End If
                    End If

                End If

                ' Clears the output buffered so far, so the popup receives only the HTML built
                ' below; when cancelled, it receives an empty page.
                System.Web.HttpContext.Current.Response.Clear()

                If Not cancelled Then
                    Dim sb As New System.Text.StringBuilder("<HTML><HEAD><TITLE>")
                    sb.Append(System.Web.HttpContext.Current.Server.HtmlEncode(frmTitle)).Append("</TITLE>")
                    If stSheetUrl <> String.Empty Then
                        sb.Append("<LINK href=""").Append(System.Web.HttpContext.Current.Server.HtmlEncode(stSheetUrl)).Append(""" type=""text/css"" rel=""stylesheet"">")
                    End If
                    sb.Append("</HEAD><BODY leftmargin=""1"" bottommargin=""1"" topmargin=""1"" rightmargin=""1"" onload=""window.focus();"">")
                    ' The form posts to the same page path, where rqstType finds frmSubm holding
                    ' meID and takes the FormSubmit branch.
                    sb.Append("<FORM name=""Form1"" method=""post"" action=""").Append(thisPageUrl()).Append(""">")
                    sb.Append("<INPUT type=hidden name=""").Append(frmSubm).Append(""" value=""").Append(meID).Append(""">")
                    sb.Append("<INPUT type=hidden name=""databound"" value=""").Append(databound.ToString).Append(""">")
                    sb.Append("<TABLE cellSpacing=""1"" cellPadding=""1"" width=""100%"" height=""100%"" border=""0"">")

                    If Not pgHeader Is Nothing AndAlso pgHeader <> String.Empty Then
                        ' Only the header that the page declares is written as HTML; any other header in the URL is encoded.
                        If pgHeader <> CType(Me.ViewState("PageHeader"), String) Then pgHeader = System.Web.HttpContext.Current.Server.HtmlEncode(pgHeader)
                        sb.Append("<TR align=""center""><TD>").Append(pgHeader).Append("</TD></TR>")
                    End If

                    sb.Append("<TR><TD align=""center"">")

                    ' The note text is HTML-encoded in both forms, so any markup in it is shown as
                    ' text.
                    If tbMultiline Then
                        sb.Append("<TEXTAREA name=""txtNotes"" rows=""").Append(tbRows.ToString)
                        sb.Append(""" cols=""").Append(tbColumns).Append(""">")
                        sb.Append(System.Web.HttpContext.Current.Server.HtmlEncode(rtStr)).Append("</TEXTAREA>")
                    Else
                        sb.Append("<INPUT type=text name=""txtNotes"" size=""").Append(tbColumns.ToString).Append(""" value=""")
                        sb.Append(System.Web.HttpContext.Current.Server.HtmlEncode(rtStr))
                        If txtMaxLength <> 0 Then
                            sb.Append(""" maxlength=""").Append(txtMaxLength)
                        End If
                        sb.Append(""">")
                    End If

                    sb.Append("</TD></TR><TR><TD align=""center"">")

                    sb.Append("<TABLE cellSpacing=""1"" cellPadding=""1"" width=""100%"" border=""0""><TR><TD align=""center"">")

                    ' An empty ButtonSubmitURL gives a plain submit button; otherwise an image
                    ' input posts the form, with the submit text as its alt text.
                    If btnSbmUrl = String.Empty Then
                        sb.Append("<INPUT type=""submit"" value=""").Append(System.Web.HttpContext.Current.Server.HtmlEncode(btnSbmText)).Append(""">")
                    Else
                        sb.Append("<INPUT type=""image"" style=""border:none"" border=""0"" alt=""").Append(System.Web.HttpContext.Current.Server.HtmlEncode(btnSbmText))
                        sb.Append(""" src=""").Append(System.Web.HttpContext.Current.Server.HtmlEncode(btnSbmUrl)).Append(""">")
                    End If

                    sb.Append("</TD>")

                    ' The cancel link is left out only when both its text and its URL are empty.
                    ' It closes the window on the client without posting.
                    If btnCncText <> String.Empty Or btnCncUrl <> String.Empty Then
                        sb.Append("<TD align=""center""><a href=""javascript:window.close();"">")
                        If btnCncUrl = String.Empty Then
                            sb.Append(System.Web.HttpContext.Current.Server.HtmlEncode(btnCncText))
                        Else
                            sb.Append("<img src=""").Append(System.Web.HttpContext.Current.Server.HtmlEncode(btnCncUrl)).Append(""" alt=""").Append(System.Web.HttpContext.Current.Server.HtmlEncode(btnCncText)).Append(""" style=""border:none"" border=""0"">")
                        End If
                        sb.Append("</a></TD>")
                    End If

                    sb.Append("</TR></TABLE>")
                    sb.Append("</TD></TR></TABLE>")
                    sb.Append("</FORM></BODY></HTML>")
                    System.Web.HttpContext.Current.Response.Write(sb.ToString)
                End If

                ' Ends the request here so that nothing from the hosting page is added after the
                ' popup HTML.
                System.Web.HttpContext.Current.Response.End()

            Case RqstTypeCode.FormSubmit

                If Not Page.User.Identity.IsAuthenticated Then
                    Select Case NotAuthenticatedAction
                        Case NotAuthenticatedActionCode.AllowAccess
                        Case NotAuthenticatedActionCode.DoNotRender
                            Exit Sub
                        Case NotAuthenticatedActionCode.IgnoreRequest
                            Exit Sub
                        Case NotAuthenticatedActionCode.ThrowException
                            Throw New ApplicationException(NOT_AUTH_MSG)
                        Case Else
                            Exit Sub
                    End Select
                End If

                ' The ID comes from the hidden field written into the popup form, and the same
                ' single-control match as in the request branch applies.
                meID = System.Web.HttpContext.Current.Request.Form(frmSubm)
                If meID <> Me.ID Then Exit Sub
                Dim txtNotes As String = System.Web.HttpContext.Current.Request.Form("txtNotes")

                ' A response cookie replaces the browser's whole cookie, so every value already in
                ' the request cookie is copied across first. Without this, saving one note would
                ' drop the notes of other controls and pages. The cookie then lasts one year from
                ' this save.
                If stCookie Then
                    If Not System.Web.HttpContext.Current.Request.Cookies(dgCookieKey) Is Nothing Then
                        Dim k As String
                        For Each k In System.Web.HttpContext.Current.Request.Cookies(dgCookieKey).Values.Keys
                            System.Web.HttpContext.Current.Response.Cookies(dgCookieKey).Values(k) = System.Web.HttpContext.Current.Request.Cookies(dgCookieKey).Values(k)
                        Next
                    End If
                    System.Web.HttpContext.Current.Response.Cookies(dgCookieKey).Expires = Date.Now.AddYears(1)

                    ' The key matches the one read in the request branch; the text is URL-encoded
                    ' here and decoded there.
                    System.Web.HttpContext.Current.Response.Cookies(dgCookieKey)(System.Web.HttpContext.Current.Server.UrlEncode(meID + thisPageUrl())) = System.Web.HttpContext.Current.Server.UrlEncode(txtNotes)
                Else

                    ' Same order as for display: the ProcessNotes handler first, then
                    ' SetDatabaseParameters, then appSettings. Either handler flag skips the
                    ' database.
                    Dim ea As New NotesEventArgs
                    ea.Notes = txtNotes
                    ea.PageID = thisPageUrl() + "/" + meID
                    ea.UserID = System.Web.HttpContext.Current.User.Identity.Name
                    ea.Cancel = False : ea.oper = OperationCode.SubmitNotes
                    ea.processed = False
                    RaiseEvent ProcessNotes(meID, ea)

                    If Not ea.processed And Not ea.Cancel Then

                        Dim dbp As New NoteDatabaseParameters
                        dbp.Operation = OperationCode.SubmitNotes
                        dbp.UserID = System.Web.HttpContext.Current.User.Identity.Name
                        dbp.PageID = thisPageUrl() + "/" + meID
                        dbp.Cancel = False
                        RaiseEvent SetDatabaseParameters(meID, dbp)

                        If Not dbp.Cancel Then

                            If dbp.ConnectionString Is Nothing OrElse dbp.ConnectionString = String.Empty Then
                                dbp.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings(APP_CONN_STR)
                                dbp.TableName = System.Configuration.ConfigurationSettings.AppSettings(APP_TABLE_NAME)
                                dbp.UserIdColumn = System.Configuration.ConfigurationSettings.AppSettings(APP_USERID_CLMN)
                                dbp.PageIdColumn = System.Configuration.ConfigurationSettings.AppSettings(APP_PAGEID_CLMN)
                                dbp.NotesColumn = System.Configuration.ConfigurationSettings.AppSettings(APP_NOTES_CLMN)
                            End If
                            If dbp.ConnectionString Is Nothing OrElse dbp.ConnectionString = String.Empty Then Throw New ApplicationException("No notes processing defined for DgNotes control. Please handle SetDatabaseParameters or ProcessNotes events, or define database parameters in the web.config file.")

                            WriteNotesToDB(txtNotes, dbp)
                        End If

                    End If

                End If

                ' The reply only closes the popup window; the saved text is not sent back.
                System.Web.HttpContext.Current.Response.Clear()
                System.Web.HttpContext.Current.Response.Write("<HTML><BODY onload=""window.close();""></BODY></HTML>")
                System.Web.HttpContext.Current.Response.End()

            Case RqstTypeCode.None


        End Select

    End Sub

    ''' <summary>
    ''' Table and column names are placed into the SQL text as given, while the user and page IDs
    ''' are passed as parameters. TryCast yields Nothing when no row matches, when the column is
    ''' NULL, or when it holds a non-string value, and the form then shows an empty note.
    ''' </summary>
    Private Function GetNotesFromDB(ByVal dp As NoteDatabaseParameters) As String
        Dim myConnection As New SqlClient.SqlConnection(dp.ConnectionString)
        Dim cmText As String = "SELECT " + dp.NotesColumn + " FROM " + dp.TableName + " WHERE " + dp.UserIdColumn + " = @UserID AND " + dp.PageIdColumn + " = @PageID"
        Dim myCommand As New SqlClient.SqlCommand(cmText, myConnection)

        myCommand.Parameters.Add("@UserID", SqlDbType.NVarChar).Value = dp.UserID
        myCommand.Parameters.Add("@PageID", SqlDbType.NVarChar).Value = dp.PageID

        myConnection.Open()

        ' The Finally closes the connection even when the query throws.
        Try
            Return TryCast(myCommand.ExecuteScalar, String)
        Finally
            myConnection.Close()
        End Try
    End Function

    Private Sub WriteNotesToDB(ByVal txtNotes As String, ByVal dp As NoteDatabaseParameters)
        Dim myConnection As New SqlClient.SqlConnection(dp.ConnectionString)
        Dim cmText As String = "SELECT " + dp.NotesColumn + " FROM " + dp.TableName + " WHERE " + dp.UserIdColumn + " = @UserID AND " + dp.PageIdColumn + " = @PageID"
        Dim str As Object
        Dim myCommand As New SqlClient.SqlCommand(cmText, myConnection)
        myCommand.CommandType = CommandType.Text
        myCommand.Parameters.Add("@UserID", SqlDbType.NVarChar).Value = dp.UserID
        myCommand.Parameters.Add("@PageID", SqlDbType.NVarChar).Value = dp.PageID

        myConnection.Open()

        Try
            ' Nothing when there is no row; a row whose notes are NULL gives DBNull and is updated.
            str = myCommand.ExecuteScalar
            If str Is Nothing Then
                cmText = "INSERT INTO " + dp.TableName + "(" + dp.UserIdColumn + "," + dp.PageIdColumn + "," + dp.NotesColumn + ") VALUES(@UserID,@PageID,@Notes)"
            Else
                cmText = "UPDATE " + dp.TableName + " SET " + dp.NotesColumn + " = @Notes " + " WHERE " + dp.UserIdColumn + " = @UserID AND " + dp.PageIdColumn + " = @PageID"
            End If
            myCommand.CommandText = cmText
            myCommand.Parameters.Add("@Notes", txtNotes)
            myCommand.ExecuteNonQuery()
        Finally
            myConnection.Close()
        End Try

    End Sub

    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)

        ' Not rendered for a user who is not authenticated when the action says so; the designer still shows it.
        If Not Me.DesignMode AndAlso NotAuthenticatedAction = NotAuthenticatedActionCode.DoNotRender AndAlso Not Me.Page.User.Identity.IsAuthenticated Then Exit Sub

        ' With the disable setting and any action other than DoNotRender, the link is still drawn,
        ' but OnPreRender returned before adding its onclick, so clicking it opens no window.
        If Not System.Configuration.ConfigurationSettings.AppSettings(APP_NOTES_DISABLE) Is Nothing Then
            If System.Configuration.ConfigurationSettings.AppSettings(APP_NOTES_DISABLE).ToLower = "true" _
              AndAlso NotAuthenticatedAction = NotAuthenticatedActionCode.DoNotRender Then Exit Sub
        End If
        MyBase.Render(writer)
    End Sub

End Class
