' Shows the result of a caller-supplied SELECT in an ASP.NET DataGrid, paging and sorting it on
' the database by wrapping that query in generated COUNT, TOP and ORDER BY statements run through
' SqlClient. PopulateGrid first counts the rows and then fetches one page, using a sort order kept
' in Session or ViewState; the sort and page events change that order or the page number and call
' PopulateGrid again. Binary columns are replaced by img tags whose URLs point back to the same
' page with a cache key, and when such a URL is requested, Render streams the cached bytes as an
' image instead of the grid. CreateExcelFile rebinds with paging turned off and sets fields that
' make Render write an HTML table served as a spreadsheet download.
Option Explicit On 
Imports System.Text
Imports System.Security.Cryptography
Imports System.IO
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' The LicenseProvider attribute names the provider that LicenseManager.Validate in the constructor
''' and CheckLicense in the licensing members consult.
''' </summary>
<ToolboxData("<{0}:VelrizaGrid runat=server></{0}:VelrizaGrid>"), _
System.ComponentModel.Designer("QualeNex.VelrizaGridDesigner,QualeNex"), _
System.ComponentModel.DefaultProperty("ConnectionString"), _
System.ComponentModel.LicenseProvider(GetType(VelrizaInternalLicenseProvider))> _
Public Class VelrizaGrid
    Inherits DataGrid

    ' Code references
    ' 1. http://www.aspalliance.com/aldotnet/examples/print.aspx?id=6#Fixing_Common_Problems
    ' 2. http://msdn.microsoft.com/library/default.asp?url=/library/en-us/dnvs05/html/vb2005L_TopOptement.asp
    ' 3. http://www.codeproject.com/cs/database/PagingOfLargeTables.asp
    ' 4. http://www.ondotnet.com/pub/a/dotnet/2004/07/26/daab.html
    ' 5. http://www.devasp.com/net/articles/display/483.html

    ' Data Access members
    Private connStr As String = ""
    ''' <summary>
    ''' Holds the trimmed query. CheckFields requires it to start with "select ", and ACmdString
    ''' inserts text right after those first six characters.
    ''' </summary>
    Private qryStr As String = ""
    ''' <summary>
    ''' Created from ConnectionString on first use, then opened and closed around each population.
    ''' </summary>
    Private Conn As SqlClient.SqlConnection = Nothing
    ''' <summary>
    ''' Shared by the count query and the page query, which only swap CommandText, so parameters
    ''' from AddQueryParameter apply to both. It is not persisted, so parameters must be added again
    ''' on every request.
    ''' </summary>
    Private Cmd As SqlClient.SqlCommand

    ' Sort Order state
    Private stateInSess As Boolean = True
    ''' <summary>
    ''' The backing store is chosen on each access from stateInSess, so changing StateInSession
    ''' between requests hides any order saved in the other store. The key comes from stateID, and
    ''' the value is Nothing until first set.
    ''' </summary>
    Private Property so() As QuerySortOrder
        Get
            If (stateInSess) Then
                Return HttpContext.Current.Session(stateID)
            Else
                Return ViewState(stateID)
            End If
        End Get
        Set(ByVal value As QuerySortOrder)
            If (stateInSess) Then
                HttpContext.Current.Session(stateID) = value
            Else
                ViewState(stateID) = value
            End If
        End Set
    End Property

    ' Member vars to support paging 
    Private mRecordsLeft As Integer
    ''' <summary>
    ''' Zero-based page to fetch. The page event, the sort event (which resets it to 0) and
    ''' CreateExcelFile set it; it starts at 0 on each new instance.
    ''' </summary>
    Private mPgNumber As Integer
    ''' <summary>
    ''' Total row count returned by the COUNT(*) query in PopulateGrid.
    ''' </summary>
    Private mRecCnt As Integer

    ' Status data
    Private recFound As Integer = 0
    Private recDisplayed As Integer = 0

    ' Excel members
    Private xlRender As Boolean = False
    ''' <summary>
    ''' These fields are filled together by CreateExcelFile and read by Render later in the same
    ''' request.
    ''' </summary>
    Private xlAllRecords As Boolean
    Private xlFileName As String
    Private xlInline As Boolean
    ''' <summary>
    ''' Fallback header and footer markup, used when CreateExcelFile passes Nothing. They are plain
    ''' fields, so they must be set on every request.
    ''' </summary>
    Private xlHdr As String = Nothing
    Private xlFtr As String = Nothing
    Private xlHeader As String
    Private xlFooter As String

    Friend Const LICENSED_TO_KEY As String = "VelrizaGrid Licensed to"
    Friend Const LICENSED_KEY_KEY As String = "VelrizaGrid License key"

#Region " Constructor "
    Public Sub New()
        MyBase.New()
        ' Validate throws a LicenseException when the provider grants no license, so the grid
        ' cannot be constructed without one.
        System.ComponentModel.LicenseManager.Validate(Me.GetType())

        MyBase.AllowPaging = True
        ' With custom paging the DataGrid treats the bound data as the current page only and
        ' builds the pager from VirtualItemCount.
        MyBase.AllowCustomPaging = True
        MyBase.AllowSorting = True

        ' The constructor can run with no request or no session (for example at design time), so
        ' the session-hash step is skipped then.
        If Not HttpContext.Current Is Nothing AndAlso _
            Not HttpContext.Current.Session Is Nothing Then

            ' Once per session, stores a Base64 SHA1 hash of the SessionID. sessID reads it back,
            ' and it prefixes every image cache key so RenderImage can refuse keys made for
            ' another session.
            If HttpContext.Current.Session("SessID8171699C1DFF4d33827AF4A661CF5B97") _
                Is Nothing Then

                Dim hasher As SHA1 = New SHA1CryptoServiceProvider()
                HttpContext.Current.Session( _
                    "SessID8171699C1DFF4d33827AF4A661CF5B97") = _
                        Convert.ToBase64String( _
                            hasher.ComputeHash( _
                                System.Text.Encoding.Unicode.GetBytes( _
                                HttpContext.Current.Session.SessionID)))

            End If
        End If
    End Sub
#End Region

#Region " Licensing "
    ''' <summary>Returns true if a license with a key was found for this control</summary>
    <System.ComponentModel.BrowsableAttribute(False), _
    System.ComponentModel.Bindable(False)> _
    Public ReadOnly Property IsLicensed() As Boolean
        Get
            ' Returns True only when the provider returns a license whose key is not empty.
            Dim lic As System.ComponentModel.License = CType( _
                VelrizaInternalLicenseProvider.CheckLicense(Me.GetType()), _
                System.ComponentModel.License)
            If lic Is Nothing OrElse lic.LicenseKey = String.Empty Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Returns the license key text, or Nothing under the same conditions that make IsLicensed
    ''' False.
    ''' </summary>
    Public Function LicenseIssuedTo() As String
        Dim lic As System.ComponentModel.License = CType( _
            VelrizaInternalLicenseProvider.CheckLicense(Me.GetType()), _
            System.ComponentModel.License)
        If lic Is Nothing OrElse lic.LicenseKey = String.Empty Then
            Return Nothing
        End If
        Return lic.LicenseKey
    End Function
#End Region

#Region " Images "

    ''' <summary>
    ''' Separates a normal page request from a request for an image of this grid and from one for an
    ''' image of another grid on the same page.
    ''' </summary>
    Private Enum RequestTypeCode As Integer
        NotAnImageRequest = 0
        ImageRequestThis = 1
        ImageRequestOthers = 2
    End Enum

    ''' <summary>
    ''' The flag parameter is read through Request.Params, which covers the query string, form,
    ''' cookies and server variables. Its value is the UniqueID of the grid that owns the image; a
    ''' match gives ImageRequestThis, and any other non-empty value gives ImageRequestOthers.
    ''' </summary>
    Private ReadOnly Property requestType() As RequestTypeCode
        Get
            If HttpContext.Current Is Nothing Then
                Return RequestTypeCode.NotAnImageRequest

            ElseIf HttpContext.Current.Request Is Nothing Then
                Return RequestTypeCode.NotAnImageRequest

            Else
                Dim imgReq As String = _
                        HttpContext.Current.Request.Params(imgRequestFlag)

                If imgReq Is Nothing OrElse imgReq.Length = 0 Then
                    Return RequestTypeCode.NotAnImageRequest
                ElseIf imgReq = Me.UniqueID Then
                    Return RequestTypeCode.ImageRequestThis
                Else
                    Return RequestTypeCode.ImageRequestOthers
                End If

            End If
        End Get
    End Property

    ''' <summary>
    ''' Sliding cache lifetime for image bytes, in seconds; it is 300 until set and is kept in
    ''' ViewState.
    ''' </summary>
    <System.ComponentModel.Browsable(True), _
                System.ComponentModel.DefaultValue(300), _
                System.ComponentModel.Category("Data")> _
    Public Property KeepImagesInCacheSec() As Integer
        Get
            If ViewState("KeepImagesInCacheSec") Is Nothing Then
                Return 300
            Else
                Return CInt(ViewState("KeepImagesInCacheSec"))
            End If
        End Get
        Set(ByVal value As Integer)
            ViewState("KeepImagesInCacheSec") = value
        End Set
    End Property

    ''' <summary>
    ''' Stores the bytes in the ASP.NET cache and returns a URL to this same page that carries the
    ''' flag (this grid's UniqueID) and the URL-encoded cache key. The column's format falls back to
    ''' Jpeg with no bytes skipped when FormatImageColumn was not called for it.
    ''' </summary>
    Private Function PutImageToCache(ByVal imgBytes() As Byte, _
        ByVal colName As String) As String
        Dim cch As HttpContext = HttpContext.Current
        Dim serv As HttpServerUtility = cch.Server
        Dim imgReq As New System.Text.StringBuilder(cch.Request.Url.AbsoluteUri)
        ' Picks "?" or "&" so the parameters are appended correctly whether or not the current URL
        ' already has a query string.
        If HttpContext.Current.Request.Url.Query = "" Then
            imgReq.Append("?")
        Else
            imgReq.Append("&")
        End If
        imgReq.Append(imgRequestFlag).Append("=").Append(serv.UrlEncode(Me.UniqueID))
        imgReq.Append("&").Append(imgIdKey).Append("=")

        Dim clmnFmt As ImgColumnFormat
        ' Filled by FormatImageColumn and kept in ViewState, so formats set on the first load
        ' still apply on postbacks.
        Dim h As Hashtable = CType(Me.ViewState("ImageColumnFormat"), Hashtable)
        If h Is Nothing Then
            clmnFmt = New ImgColumnFormat(colName, DisplayImageType.Jpeg, 0, 0)
        Else
            clmnFmt = CType(h(colName), ImgColumnFormat)

            If clmnFmt Is Nothing Then
                clmnFmt = New ImgColumnFormat(colName, DisplayImageType.Jpeg, 0, 0)
            End If
        End If

        ' Cache key format:
        'sessID;RequestPath/GridID/guid;imgType;#headerBytesSkipped;#footerBytesSkipped

        Dim sb As New System.Text.StringBuilder(sessID)
        sb.Append(";").Append(cch.Request.Url.AbsolutePath).Append("/").Append(Me.UniqueID)
        ' A new GUID per image keeps keys distinct even for identical bytes in the same column.
        sb.Append("/").Append(System.Guid.NewGuid.ToString("N"))
        sb.Append(";").Append(clmnFmt.ColumnImageType.ToString)
        sb.Append(";").Append(clmnFmt.headerBytesOffset)
        sb.Append(";").Append(clmnFmt.footerBytesOffset)

        Dim cacheKey As String = sb.ToString
        imgReq.Append(serv.UrlEncode(cacheKey))

        ' Passing DateTime.MaxValue as the absolute expiry gives a sliding expiry, so with 300 an
        ' image stays cached until five minutes after its last fetch.
        Dim CacheDur As New System.TimeSpan(0, 0, Me.KeepImagesInCacheSec)
        cch.Cache.Insert(cacheKey, imgBytes, Nothing, _
            System.DateTime.MaxValue, CacheDur)

        Return imgReq.ToString
    End Function

    ''' <summary>
    ''' Reads back the hash stored by the constructor. It is Nothing when the constructor found no
    ''' session.
    ''' </summary>
    Private ReadOnly Property sessID() As String
        Get
            Return CStr(HttpContext.Current.Session( _
                "SessID8171699C1DFF4d33827AF4A661CF5B97"))
        End Get
    End Property

    ''' <summary>
    ''' Query-string parameter names used in image URLs. requestType reads the first, and
    ''' RenderImage reads the second.
    ''' </summary>
    Private Const imgRequestFlag As String = "I9BBDD1D504DE4D8FB7AD96C5181F186A"
    Private Const imgIdKey As String = "k36C09CFA3D204db492FF30283DFFB488"

#End Region

#Region " Data Access Properties "

    ''' <summary>Connection string</summary>
    <System.ComponentModel.DefaultValue(""), _
    System.ComponentModel.Category("Data"), _
    System.ComponentModel.Bindable(True), _
    System.ComponentModel.Browsable(False)> _
    Public Property ConnectionString() As System.String
        Get
            Return connStr
        End Get
        Set(ByVal connStrValue As System.String)
            connStr = connStrValue
        End Set
    End Property

    ''' <summary>Query string (should start with "SELECT")</summary>
    <System.ComponentModel.DefaultValue(""), _
    System.ComponentModel.Category("Data"), _
    System.ComponentModel.Bindable(True), _
    System.ComponentModel.Browsable(False)> _
    Public Property QueryString() As System.String
        Get
            Return qryStr
        End Get
        Set(ByVal queryStrValue As System.String)
            ' Trimming stops leading spaces from failing CheckFields' "select " test. Nothing
            ' stays Nothing, and CheckFields reports it as missing.
            If queryStrValue Is Nothing Then
                qryStr = Nothing
            Else
                qryStr = queryStrValue.Trim()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Records the output format and the number of leading and trailing bytes to strip from the
    ''' stored value of one column. It must run before PopulateGrid, because PutImageToCache writes
    ''' these values into each cache key; calling it again for the same column replaces the earlier
    ''' entry.
    ''' </summary>
    Public Sub FormatImageColumn(ByVal columnName As String, _
        ByVal displayImgType As DisplayImageType, ByVal skipHeaderBytes As Integer, _
        ByVal skipFooterBytes As Integer)

        ' Together these two checks let the method run only on a normal page request; image
        ' requests only stream cached bytes.
        If requestType = RequestTypeCode.ImageRequestThis Then Return
        If requestType = RequestTypeCode.ImageRequestOthers Then Return

        Dim h As Hashtable = CType(Me.ViewState("ImageColumnFormat"), Hashtable)
        If h Is Nothing Then
            h = New Hashtable
            Me.ViewState("ImageColumnFormat") = h
        End If

        Dim clmnFmt As New ImgColumnFormat(columnName, displayImgType, skipHeaderBytes, skipFooterBytes)
        h(columnName) = clmnFmt
    End Sub

    ''' <summary>
    ''' Same as the other overload, with no bytes skipped.
    ''' </summary>
    Public Sub FormatImageColumn(ByVal columnName As String, _
        ByVal displayImgType As DisplayImageType)

        If requestType = RequestTypeCode.ImageRequestThis Then Return
        If requestType = RequestTypeCode.ImageRequestOthers Then Return

        Dim h As Hashtable = CType(Me.ViewState("ImageColumnFormat"), Hashtable)
        If h Is Nothing Then
            h = New Hashtable
            Me.ViewState("ImageColumnFormat") = h
        End If

        Dim clmnFmt As New ImgColumnFormat(columnName, displayImgType, 0, 0)
        h(columnName) = clmnFmt
    End Sub

    ''' <summary>Set to True (default) to save the paging and sort order state in HttpContext.Current.Session</summary>
    <System.ComponentModel.DefaultValue(True), _
    System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.Description("If true - saves current sort order in the Session object"), _
    System.ComponentModel.Bindable(True)> _
    Public Property StateInSession() As Boolean
        Get
            Return stateInSess
        End Get
        Set(ByVal value As Boolean)
            stateInSess = value
        End Set
    End Property
#End Region

#Region " Control Properties "

    ''' <summary>Gets whether the DataGrid bind to a custom data source and supports custom paging</summary>
    <System.ComponentModel.DefaultValue(True), _
    System.ComponentModel.Category("Paging"), _
    System.ComponentModel.Bindable(True)> _
    Public Overrides Property AllowCustomPaging() As Boolean
        Get
            Return MyBase.AllowCustomPaging
        End Get
        Set(ByVal value As Boolean)
            MyBase.AllowCustomPaging = value
        End Set
    End Property

    ''' <summary>Gets whether the grid allows paging</summary>
    <System.ComponentModel.Category("Paging"), _
    System.ComponentModel.Bindable(True), _
    System.ComponentModel.DefaultValue(True)> _
    Public Overrides Property AllowPaging() As Boolean
        Get
            Return MyBase.AllowPaging
        End Get
        Set(ByVal value As Boolean)
            MyBase.AllowPaging = value
        End Set
    End Property
#End Region

#Region " Read-only Properties "

    ''' <summary>Number of records in this query (read only)</summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property RecordsFound() As Integer
        Get
            Return recFound
        End Get
    End Property

    ''' <summary>Number of records actually displayed (read only)</summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property RecordsDisplayed() As Integer
        Get
            Return recDisplayed
        End Get
    End Property

    ''' <summary>Sequence number of the first record in the page (read only)</summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property FirstRecordNumber() As Integer
        Get
            ' Example: PageSize 10 on page 2 gives 2 * 10 + 1 = 21. When no rows were found the
            ' result is 0.
            If mRecCnt = 0 Then
                Return 0
            ElseIf mPgNumber = 0 Then
                Return 1
            Else
                Return mPgNumber * PageSize + 1
            End If
        End Get
    End Property

    ''' <summary>Sequence number of the last record in the page (read only)</summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property LastRecordNumber() As Integer
        Get
            ' Example: PageSize 10, page 2 and 25 rows gives 30, which is capped to 25. With no
            ' rows it returns 0.
            Dim lastRecNum As Integer = PageSize * (mPgNumber + 1)
            If lastRecNum > mRecCnt Then
                Return mRecCnt
            Else
                Return lastRecNum
            End If
        End Get
    End Property

    ''' <summary>
    ''' Written as raw markup into a centred row above the grid in the spreadsheet output.
    ''' </summary>
    Public Property ExcelHeader() As String
        Get
            Return xlHdr
        End Get
        Set(ByVal Value As String)
            xlHdr = Value
        End Set
    End Property

    Public Property ExcelFooter() As String
        Get
            Return xlFtr
        End Get
        Set(ByVal Value As String)
            xlFtr = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Creates the shared command if needed. Because both generated statements embed QueryString,
    ''' the parameters are visible to the count query and the page query alike.
    ''' </summary>
    Public Sub AddQueryParameter(ByVal name As String, ByVal sqlDbType As System.Data.SqlDbType, _
      ByVal size As Integer, ByVal value As Object)

        If requestType = RequestTypeCode.ImageRequestThis Then Return
        If requestType = RequestTypeCode.ImageRequestOthers Then Return

        If Cmd Is Nothing Then
            Cmd = New SqlClient.SqlCommand
        End If

        Cmd.Parameters.Add(name, sqlDbType, size).Value = value
    End Sub

    Public Sub AddQueryParameter(ByVal name As String, ByVal sqlDbType As System.Data.SqlDbType, _
      ByVal value As Object)

        If requestType = RequestTypeCode.ImageRequestThis Then Return
        If requestType = RequestTypeCode.ImageRequestOthers Then Return

        If Cmd Is Nothing Then
            Cmd = New SqlClient.SqlCommand
        End If

        Cmd.Parameters.Add(name, sqlDbType).Value = value
    End Sub

#Region " Sort Order Support "

    ' Supports SortItems: Column name and boolean Desc flag
    <Serializable()> _
    Private Class SortItem
        ''' <summary>
        ''' A data column name or sort expression. Numeric values are left as they are, so they work
        ''' as column positions in ORDER BY.
        ''' </summary>
        Public Column As String
        Public Desc As Boolean

        Public Sub New(ByVal clmn As String)
            Column = clmn
            Desc = False
        End Sub

        Public Sub ReverseSortOrder()
            Desc = Not Desc
        End Sub
    End Class

    ' QuerySortOrder class holds state info and produces SortString; view state serializes it
    <Serializable()> _
    Private Class QuerySortOrder

        ''' <summary>
        ''' Binary columns found in the last population; the sort event refuses these.
        ''' </summary>
        Private dontSortBy As New System.Collections.Specialized.StringCollection
        ''' <summary>
        ''' Oldest choice first; the last item becomes the primary sort key.
        ''' </summary>
        Private sortBy As New ArrayList

        Public Sub New()
        End Sub

        Public Sub New(ByVal Column As String)
            Me.sortBy.Add(New SortItem(Column))
        End Sub

        Public ReadOnly Property IsEmpty() As Boolean
            Get
                Return sortBy.Count = 0
            End Get
        End Property

        Public Sub AddDontSortColumn(ByVal Column As String)
            If Not Me.dontSortBy.Contains(Column) Then
                Me.dontSortBy.Add(Column)
            End If
        End Sub

        Public Sub ClearDontSort()
            Me.dontSortBy.Clear()
        End Sub

        Public Function AllowSortBy(ByVal Column As String) As Boolean
            Return Not Me.dontSortBy.Contains(Column)
        End Function

        ''' <summary>
        ''' Example: with [A, B], choosing B again flips B's direction, while choosing A moves A to
        ''' the end, giving [B, A], which produces ORDER BY A, B.
        ''' </summary>
        Public Sub AddSortColumn(ByVal Column As String)
            If sortBy.Count = 0 Then
                Me.sortBy.Add(New SortItem(Column))
            ElseIf CType(sortBy(sortBy.Count - 1), SortItem).Column = Column Then
                ' Toggle Asc/Desc for the last Sort Column
                CType(sortBy(sortBy.Count - 1), SortItem).ReverseSortOrder()
            Else
                ' Remove existing item from the list
                For x As Integer = sortBy.Count - 1 To 0 Step -1
                    If CType(sortBy(x), SortItem).Column = Column Then sortBy.RemoveAt(x)
                Next
                ' Add re-sort column
                sortBy.Add(New SortItem(Column))
            End If
        End Sub

        ''' <summary>
        ''' Walks from the newest item to the oldest. Example: [B desc, A] gives " ORDER BY [A], [B]
        ''' DESC". An empty list gives just a single space.
        ''' </summary>
        Public Function GetSortString(Optional ByVal removeColumnPrefix As Boolean = False) As String
            Dim strSort As New StringBuilder(" ")
            For i As Integer = sortBy.Count - 1 To 0 Step -1
                Dim name As String = CType(sortBy(i), SortItem).Column
                If Not IsNumeric(name) Then
                    name = ProcessColumnName(name, removeColumnPrefix)
                End If

                If i = sortBy.Count - 1 Then
                    strSort.Append("ORDER BY ")
                Else
                    strSort.Append(", ")
                End If

                strSort.Append(name)
                If CType(sortBy(i), SortItem).Desc Then
                    strSort.Append(" DESC")
                End If
            Next
            Return strSort.ToString
        End Function

        ''' <summary>
        ''' Same walk as GetSortString with every direction flipped, so a TOP applied under it takes
        ''' rows from the end of the ordered result.
        ''' </summary>
        Public Function GetReverseSortString( _
            Optional ByVal removeColumnPrefix As Boolean = False) As String
            Dim strSort As New StringBuilder(" ")
            For i As Integer = sortBy.Count - 1 To 0 Step -1
                Dim name As String = CType(sortBy(i), SortItem).Column
                If Not IsNumeric(name) Then
                    name = ProcessColumnName(name, removeColumnPrefix)
                End If

                If i = sortBy.Count - 1 Then
                    strSort.Append("ORDER BY ")
                Else
                    strSort.Append(", ")
                End If

                strSort.Append(name)
                If Not CType(sortBy(i), SortItem).Desc Then
                    strSort.Append(" DESC")
                End If
            Next
            Return strSort.ToString
        End Function

        Private Function ProcessColumnName(ByVal name As String, _
            ByVal removeColumnPrefix As Boolean) As String
            ' Splits off a prefix of words, each followed by a dot, and brackets the rest. Any ']'
            ' is doubled so it stays one identifier. "Orders.Name" gives "Orders.[Name]", or
            ' "[Name]" when removeColumnPrefix is set.
            Dim rgx As New System.Text.RegularExpressions.Regex( _
                "\w+\.", _
                System.Text.RegularExpressions.RegexOptions.Compiled)
            ' Removes every run of word characters followed by a dot, wherever it occurs, and
            ' leaves the final name.
            Dim simpleName As String = rgx.Replace(name, "")
            If removeColumnPrefix Then
                Return "[" & simpleName.Replace("]", "]]") & "]"
            Else
                Dim prefix As String = name.Substring(0, name.Length - simpleName.Length)
                ' Example: "a.b c.d" leaves "b d", so the prefix is "a.b ", which fails the test,
                ' and the whole name is bracketed as "[a.b c.d]".
                If Not System.Text.RegularExpressions.Regex.IsMatch(prefix, "^(\w+\.)*$") Then
                    Return "[" & name.Replace("]", "]]") & "]"
                End If
                Return prefix _
                    & "[" & simpleName.Replace("]", "]]") & "]"
            End If
        End Function
    End Class

#End Region

    ''' <summary>
    ''' Creates the stored order on first use; later calls go through AddSortColumn's add, toggle or
    ''' move rules.
    ''' </summary>
    Private Sub sortByCol(ByVal column As String)
        If so Is Nothing Then
            so = New QuerySortOrder(column)
        Else
            so.AddSortColumn(column)
        End If
    End Sub

    ''' <summary>
    ''' Adds the names from last to first, so the first name ends up as the primary key. Example:
    ''' ("A", "B") gives ORDER BY A, B. A repeat call toggles A's direction, because A is already
    ''' the last item.
    ''' </summary>
    Public Sub SortByColumns(ByVal ParamArray columnNames() As String)
        ' Sort By Expression
        If requestType = RequestTypeCode.ImageRequestThis Then Return
        If requestType = RequestTypeCode.ImageRequestOthers Then Return

        If Not columnNames Is Nothing AndAlso columnNames.Length > 0 Then
            For x As Integer = columnNames.Length - 1 To 0 Step -1
                sortByCol(columnNames(x))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Applies the defaults only when the session has no saved order, so a user's choice survives
    ''' reloads. With StateInSession False it never applies them.
    ''' </summary>
    Public Sub SortByColumnsRestore(ByVal ParamArray columnNames() As String)
        If requestType = RequestTypeCode.ImageRequestThis Then Return
        If requestType = RequestTypeCode.ImageRequestOthers Then Return

        If stateInSess And HttpContext.Current.Session(stateID) Is Nothing Then
            SortByColumns(columnNames)
        End If
    End Sub

#Region " Grid Population "
    ''' <summary>Populate the grid based on the data source and query string</summary>
    Public Sub PopulateGrid()
        If requestType = RequestTypeCode.ImageRequestThis Then Return
        If requestType = RequestTypeCode.ImageRequestOthers Then Return

        CheckFields()
        ' Makes sure an order object exists so the column loop below can record binary columns and
        ' a default sort.
        If so Is Nothing Then so = New QuerySortOrder
        ' Wraps the user query as a derived table so its row count can be read without changing
        ' it.
        Dim queryStr As String = "SELECT COUNT(*) as cnt FROM (" & qryStr & ") as VelrizaGrid_QueryString"

        If Conn Is Nothing Then Conn = New SqlClient.SqlConnection(ConnectionString)
        If Cmd Is Nothing Then Cmd = New SqlClient.SqlCommand()
        Cmd.Connection = Conn

        Dim ds As DataSet
        Dim data As New DataTable("Data")
        Conn.Open()
        Try
            Cmd.CommandText = queryStr
            Cmd.CommandType = CommandType.Text
            mRecCnt = CType(Cmd.ExecuteScalar, Integer)
            ' Rows from the start of the current page to the end. Example: 25 rows, page 2,
            ' PageSize 10 gives 5, which ACmdString uses as the inner TOP.
            Me.mRecordsLeft = mRecCnt - (mPgNumber * Me.PageSize)
            ' Lets the custom pager show the full page count even though only one page is bound.
            Me.VirtualItemCount = mRecCnt
            Me.CurrentPageIndex = mPgNumber

            Cmd.CommandText = ACmdString()
            Dim da As New SqlClient.SqlDataAdapter(Cmd)
            ds = New DataSet("Data")
            da.Fill(ds, "Data")
        Catch ex As Global.System.Data.SqlClient.SqlException
            ' Error 209 is an ambiguous column name. The message is rewrapped with the failing
            ' command text and the explanation below; 21 is the length of the compared text.
            If ex.Number = 209 AndAlso _
                    ex.Message.Substring(0, 21) = "Ambiguous column name" Then
                Dim errMsg As New System.Text.StringBuilder(ex.Message)
                errMsg.Append(" Your query was: """).Append(Cmd.CommandText).Append("""")
                errMsg.Append(errMsgExpl)
                Throw New ApplicationException(errMsg.ToString)
            Else
                Throw ex
            End If
        Finally
            ' Runs whether or not a query failed, so the connection is not left open.
            Conn.Close()
        End Try

        recFound = mRecCnt
        recDisplayed = ds.Tables("Data").Rows.Count

        Dim imgclmns As Boolean = False
        Dim indx As Integer
        ' Rebuilt from the current result on every population.
        so.ClearDontSort()
        For indx = 0 To ds.Tables("Data").Columns.Count - 1
            Dim dc As DataColumn = ds.Tables("Data").Columns(indx)
            ' Binary columns become String columns that hold img markup, and they are barred from
            ' sorting. The first other column becomes the default sort, but because the page query
            ' has already run, that default first affects the next population.
            If dc.DataType.FullName = "System.Byte[]" Then
                imgclmns = True
                so.AddDontSortColumn(dc.ColumnName)
                data.Columns.Add(New DataColumn(dc.ColumnName, GetType(String)))
            Else
                data.Columns.Add(New DataColumn(dc.ColumnName, dc.DataType))

                If so.IsEmpty Then so.AddSortColumn(dc.ColumnName)
            End If
        Next

        ' Rows are copied only when images are present. Columns keep their positions, so indexes
        ' into the source and into the copy line up.
        If imgclmns Then
            For Each dr As DataRow In ds.Tables("Data").Rows
                Dim uprow As DataRow = data.NewRow
                For indx = 0 To ds.Tables("Data").Columns.Count - 1
                    Dim dc As DataColumn = ds.Tables("Data").Columns(indx)

                    ' Null binary values are copied as they are, so those cells get no image.
                    If dc.DataType.FullName = "System.Byte[]" AndAlso Not dr.IsNull(indx) Then
                        uprow(indx) = GetImageHTML(CType(dr(indx), Byte()), dc.ColumnName)
                    Else
                        uprow(indx) = dr(indx)
                    End If
                Next
                data.Rows.Add(uprow)
            Next
            DataSource = data
        Else
            DataSource = ds
            DataMember = "Data"
        End If

        DataBind()

        ' Both sets are disposed only after DataBind has built the grid items from them.
        ds.Dispose()
        data.Dispose()
    End Sub

    Private Const errMsgExpl As String = vbCrLf & " Most often this error happens when you join " & _
                "tables having columns with the same name and you do not specify table " & _
                "name or alias in the Sort Expression for corresponding column in the " & _
                "VelrizaGrid. " & vbCrLf & "Right-click on the VelrizaGrid in the Design View " & _
                "of the aspx page, select Property Builder, go to the Columns tab and " & _
                "include table name or alias in the Sort Expression box. " & vbCrLf & _
                "VelrizaGrid cannot create columns automatically at run time if some of the " & _
                "grid columns reference database columns with ambiguous column name."

    ''' <summary>
    ''' Caches the bytes and renders an Image control pointing at the returned URL into an HTML
    ''' string for the cell.
    ''' </summary>
    Private Function GetImageHTML(ByVal imgBytes() As Byte, ByVal colName As String) As String
        Dim imgUrl As String = PutImageToCache(imgBytes, colName)

        Dim sb As New System.Text.StringBuilder
        Dim html32 As New System.Web.UI.Html32TextWriter(New IO.StringWriter(sb))
        Dim img As New System.Web.UI.WebControls.Image
        img.ImageUrl = imgUrl
        img.RenderControl(html32)

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Serves one cached image for this grid. It returns without output when the key is missing,
    ''' has expired, is too short or belongs to another session; parts 2, 3 and 4 of the key hold
    ''' the format and the header and footer byte counts.
    ''' </summary>
    Private Sub RenderImage()
        If requestType <> RequestTypeCode.ImageRequestThis Then Return

        Dim cacheKey As String = HttpContext.Current.Request.QueryString(imgIdKey)
        If cacheKey Is Nothing OrElse cacheKey.Length = 0 Then Return

        Dim imgBytes() As Byte = CType( _
            HttpContext.Current.Cache(cacheKey), Byte())

        If imgBytes Is Nothing Then Return

        Dim cacheKeyArr() As String = cacheKey.Split(";"c)
        If cacheKeyArr.Length < 4 Then Return

        Dim cacheSess As String = cacheKeyArr(0)
        If cacheSess <> sessID Then Return

        Dim imgType As DisplayImageType = CType( _
            System.Enum.Parse(GetType(DisplayImageType), cacheKeyArr(2)), _
                DisplayImageType)

        Dim headerBytesOffset As Integer = CInt(cacheKeyArr(3))
        Dim footerBytesOffset As Integer = CInt(cacheKeyArr(4))

        Dim rsp As System.Web.HttpResponse = HttpContext.Current.Response

        Dim imgStream As New IO.MemoryStream
        ' Writes only the middle of the value. Example: 1000 bytes with 78 header bytes and 0
        ' footer bytes writes 922 bytes.
        imgStream.Write(imgBytes, headerBytesOffset, _
            imgBytes.Length - headerBytesOffset - footerBytesOffset)

        Dim bmap As New Bitmap(imgStream)
        ' Clears anything already buffered so that only the image reaches the client.
        rsp.Clear()
        Select Case imgType
            Case DisplayImageType.Bmp
                rsp.ContentType = "image/bmp"
                rsp.AddHeader("Content-Disposition", "inline;filename=""img.bmp""")
                ' BMP and PNG are encoded into a MemoryStream and then copied, because the PNG
                ' encoder needs a seekable stream; JPEG is saved straight to the output stream.
                Dim ms As New IO.MemoryStream
                bmap.Save(ms, System.Drawing.Imaging.ImageFormat.Bmp)
                ms.WriteTo(rsp.OutputStream)
                ms.Close()
            Case DisplayImageType.Jpeg
                rsp.ContentType = "image/jpeg"
                rsp.AddHeader("Content-Disposition", "inline;filename=""img.jpg""")
                bmap.Save(rsp.OutputStream, System.Drawing.Imaging.ImageFormat.Jpeg)
            Case DisplayImageType.Png
                rsp.ContentType = "image/png"
                rsp.AddHeader("Content-Disposition", "inline;filename=""img.png""")
                Dim ms As New IO.MemoryStream
                bmap.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
                ms.WriteTo(rsp.OutputStream)
                ms.Close()
            ' Sends the trimmed bytes unchanged and picks the headers from the decoded format. For
            ' any other format the bytes go out with no image content type set.
            Case DisplayImageType.Native
                If bmap.RawFormat.Equals(Imaging.ImageFormat.Bmp) Then
                    rsp.ContentType = "image/bmp"
                    rsp.AddHeader("Content-Disposition", "inline;filename=""img.bmp""")
                ElseIf bmap.RawFormat.Equals(Imaging.ImageFormat.Gif) Then
                    rsp.ContentType = "image/gif"
                    rsp.AddHeader("Content-Disposition", "inline;filename=""img.gif""")
                ElseIf bmap.RawFormat.Equals(Imaging.ImageFormat.Jpeg) Then
                    rsp.ContentType = "image/jpeg"
                    rsp.AddHeader("Content-Disposition", "inline;filename=""img.jpg""")
                ElseIf bmap.RawFormat.Equals(Imaging.ImageFormat.Png) Then
                    rsp.ContentType = "image/png"
                    rsp.AddHeader("Content-Disposition", "inline;filename=""img.png""")
                ElseIf bmap.RawFormat.Equals(Imaging.ImageFormat.Tiff) Then
                    rsp.ContentType = "image/tiff"
                    rsp.AddHeader("Content-Disposition", "inline;filename=""img.tif""")
                End If
                imgStream.WriteTo(rsp.OutputStream)
        End Select
        imgStream.Close()
        bmap.Dispose()
        ' Ending the response keeps the page's own markup from being appended after the image
        ' bytes.
        rsp.End()
    End Sub

    ''' <summary>
    ''' Runs the whole query with its ORDER BY and binds a data reader directly; CloseConnection
    ''' makes closing the reader also close the connection.
    ''' </summary>
    Private Sub PopulateGridAllRecordsForXl()
        CheckFields()

        If Conn Is Nothing Then Conn = New SqlClient.SqlConnection(ConnectionString)
        If Cmd Is Nothing Then Cmd = New SqlClient.SqlCommand()
        Cmd.Connection = Conn
        Conn.Open()

        Cmd.CommandText = AllCmdString()
        Cmd.CommandType = CommandType.Text

        Dim rdr As SqlClient.SqlDataReader
        Try
            rdr = Cmd.ExecuteReader(CommandBehavior.CloseConnection)
            DataSource = rdr
            DataBind()
        Finally
            If Not rdr Is Nothing AndAlso Not rdr.IsClosed Then
                rdr.Close()
            End If
            ' With no reader, nothing else closes the connection.
            If rdr Is Nothing Then Conn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The shorter overloads chain to the full one, passing False for inline and Nothing for header
    ''' and footer, which later fall back to ExcelHeader and ExcelFooter.
    ''' </summary>
    Public Sub CreateExcelFile(ByVal allRecords As Boolean, ByVal fileName As String)
        CreateExcelFile(allRecords, fileName, False)
    End Sub

    Public Sub CreateExcelFile(ByVal allRecords As Boolean, ByVal fileName As String, _
                                ByVal inline As Boolean)
        CreateExcelFile(allRecords, fileName, inline, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Binds the data now and only records the output settings; Render writes the file later.
    ''' Turning off paging and sorting removes the pager and sort links from the grid markup.
    ''' </summary>
    Public Sub CreateExcelFile( _
            ByVal allRecords As Boolean, ByVal fileName As String, _
            ByVal inline As Boolean, ByVal header As String, ByVal footer As String)

        If requestType = RequestTypeCode.ImageRequestThis Then Return
        If requestType = RequestTypeCode.ImageRequestOthers Then Return

        ' Do not allow custom paging
        AllowCustomPaging = False
        AllowPaging = False
        AllowSorting = False

        ' Exporting all records skips the paged queries, so no PageSize check or count query
        ' applies.
        If allRecords Then
            Me.CurrentPageIndex = 0
            PopulateGridAllRecordsForXl()
        Else
            ' Uses the page index restored from ViewState, so the exported page matches the one
            ' the user is viewing.
            mPgNumber = Me.CurrentPageIndex
            PopulateGrid()
        End If

        xlRender = True
        xlAllRecords = allRecords
        xlFileName = fileName
        xlInline = inline
        xlHeader = header
        xlFooter = footer
    End Sub
#End Region

#Region " Construct a query "

    ''' <summary>
    ''' Collects every missing setting into one message, for example "These properties are required:
    ''' ConnectionString,QueryString".
    ''' </summary>
    Private Sub CheckFields()
        Dim miss As New System.Text.StringBuilder
        If connStr Is Nothing OrElse connStr = "" Then
            miss.Append("ConnectionString")
        End If
        If qryStr Is Nothing OrElse qryStr = "" Then
            If miss.Length > 0 Then
                miss.Append(",")
            End If
            miss.Append("QueryString")
        End If
        ' PageSize is required only while paging is on; CreateExcelFile turns paging off before it
        ' checks.
        If PageSize <= 0 AndAlso AllowPaging Then
            If miss.Length > 0 Then
                miss.Append(",")
            End If
            miss.Append("PageSize")
        End If

        If miss.Length > 0 Then
            miss.Insert(0, "These properties are required: ")
            Throw New ApplicationException(miss.ToString)
        End If

        ' The space after "select" is required, so a query such as "select*" is rejected.
        If Not qryStr.ToLower.StartsWith("select ") Then
            Throw New ApplicationException("QueryString should start with the word ""SELECT"" followed by the white space")
        End If
    End Sub

    ''' <summary>
    ''' Ignores binary columns, makes the chosen column the primary key, and returns to the first
    ''' page.
    ''' </summary>
    Private Sub dgrPageSql_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles MyBase.SortCommand
        If Not (so Is Nothing) AndAlso so.AllowSortBy(e.SortExpression) Then
            so.AddSortColumn(e.SortExpression)
            mPgNumber = 0
            PopulateGrid()
        End If
    End Sub

    Private Sub dgrPageSql_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles MyBase.PageIndexChanged
        mPgNumber = e.NewPageIndex
        PopulateGrid()
    End Sub

    ' Sort by string with the last item sorted first
    Private Function ACmdString() As String
        ' Example: 25 rows, PageSize 10, page 2 and a sort on A give SELECT TOP 10 * FROM (SELECT
        ' TOP 5 ... ORDER BY [A] DESC) as VelrizaGrid_QueryString ORDER BY [A]. The inner query
        ' takes the last five rows in reverse order, and the outer query puts them back in order.
        ' With no sort order it takes the first PageSize rows in no stated order.
        Dim result As New System.Text.StringBuilder("SELECT TOP ")

        If so Is Nothing OrElse so.IsEmpty Then
            With result
                .Append(PageSize)
                .Append(" * FROM (").Append(qryStr).Append(") as VelrizaGrid_QueryString ")
            End With
        Else
            With result
                .Append(PageSize).Append(" * FROM (")
                ' Position 6 is just after "SELECT", which CheckFields guarantees.
                .Append(qryStr.Insert(6, " TOP " & mRecordsLeft.ToString))
                .Append(" ").Append(so.GetReverseSortString).Append(") as VelrizaGrid_QueryString ")
                ' The outer ORDER BY sees only the derived table's column names, so table prefixes
                ' are removed here while the inner ORDER BY keeps them.
                .Append(so.GetSortString(True))
            End With
        End If

        Return result.ToString
    End Function

    Private Function AllCmdString() As String
        ' With no order object the query runs unsorted; an empty order appends only a space.
        If so Is Nothing Then Return qryStr
        Dim result As New System.Text.StringBuilder(qryStr)
        With result
            .Append(" ").Append(so.GetSortString)
        End With
        Return result.ToString
    End Function
#End Region

#Region " Properties "
    ''' <summary>
    ''' Made from host, path and grid UniqueID, so the same grid on different pages keeps separate
    ''' sort orders.
    ''' </summary>
    Private ReadOnly Property stateID() As String
        Get
            Return HttpContext.Current.Request.Url.Host & "/" & _
                    HttpContext.Current.Request.Url.AbsolutePath & _
                        "/gridSortOrder/" & Me.UniqueID
        End Get
    End Property
#End Region

#Region " Render Method "

    ' This method does the following:
    ' 1. Should display embedded image if the current request's URL is to embedded image
    ' 2. Should render Excel if CreateExcelFile was invoked;
    ' 3. Should render the grid normally if it is invoked from the Visual Studio Designer
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        ' Requests for another grid's image render nothing for this grid.
        Select Case requestType
            Case RequestTypeCode.NotAnImageRequest
                If xlRender Then
                    RenderExcelFile(xlAllRecords, _
                        xlFileName, xlInline, xlHeader, xlFooter)
                Else
                    MyBase.Render(writer)
                End If
            Case RequestTypeCode.ImageRequestThis
                RenderImage()
        End Select
    End Sub

    ''' <summary>
    ''' Sends the grid markup inside an HTML table with a spreadsheet content type; inline chooses
    ''' between inline and attachment disposition. Header and footer are written without encoding.
    ''' </summary>
    Private Sub RenderExcelFile( _
            ByVal allRecords As Boolean, ByVal fileName As String, _
            ByVal inline As Boolean, ByVal header As String, ByVal footer As String)

        Dim Response As HttpResponse = HttpContext.Current.Response
        ' Writes through Response.Output so the grid markup lands between the Response.Write calls
        ' in the same stream.
        Dim output As New Html32TextWriter(Response.Output)
        Response.Clear()
        Response.ContentType = "application/vnd.ms-excel"
        Dim contentDisposition As String
        If inline Then
            contentDisposition = "inline;filename=""" & fileName & """"
        Else
            contentDisposition = "attachment;filename=""" & fileName & """"
        End If
        Response.AddHeader("Content-Disposition", contentDisposition)

        Response.Write("<HTML><META HTTP-EQUIV=""Content-Type"" CONTENT=""text/html; CHARSET=utf-8"">")
        Response.Write("<TABLE>")

        If header Is Nothing Then header = xlHdr
        If footer Is Nothing Then footer = xlFtr

        If Not header Is Nothing Then
            Response.Write("<TR><TD align=""center"">" & header & "</TD></TR>")
        End If
        Response.Write("<TR><TD>")
        MyBase.Render(output)
        Response.Write("</TD></TR>")
        If Not footer Is Nothing Then
            Response.Write("<TR><TD align=""center"">" & footer & "</TD></TR>")
        End If
        Response.Write("</TABLE></HTML>")
        ' Ending the response stops the rest of the page from being written after the table.
        Response.End()
    End Sub
#End Region

End Class
