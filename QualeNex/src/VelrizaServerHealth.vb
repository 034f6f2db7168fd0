' Renders a server-health table on an ASP.NET page from three collections of HealthCounter entries
' (general, web server and SQL Server), each section shown only while its Show flag is set. On
' every render the control rebuilds the table. AddTblRows expands counters that have no instance
' name into one entry per instance and adds one row per entry. GetCounters takes a first sample of
' every visible counter, waits SampleTime milliseconds and then collects the results.
' CalculateLayout fills the rows with titles, values, help popups and a colored bar, and rows are
' matched to counters only by position, so the section order and flags must agree across these
' steps.
Imports System
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Threading
Imports System.Text


<DefaultProperty("Text"), ToolboxData("<{0}:VelrizaServerHealth runat=server></{0}:VelrizaServerHealth>"), Designer("QualeNex.VelrizaSrvHlthDesigner,QualeNex")> _
Public Class VelrizaServerHealth
    Inherits System.Web.UI.WebControls.WebControl

    ''' <summary>
    ''' Backing stores for the three sections. Each is exposed both by a public read-only property
    ''' persisted as inner markup and by a hidden Friend property that can replace the whole
    ''' collection.
    ''' </summary>
    Dim genCntrs As New HealthCntrsCollection
    Dim webCntrs As New HealthCntrsCollection
    Dim sqlCntrs As New HealthCntrsCollection
    ''' <summary>
    ''' Recreated on each render by AddTblRows. CalculateLayout and LayoutRow index its rows by
    ''' position, so it is only usable after AddTblRows has run.
    ''' </summary>
    Friend tblMain As Table

    ''' <exclude/>
    <PersistenceMode(PersistenceMode.InnerProperty), Description("Collection of HealthCounter objects")> _
    Public ReadOnly Property GenCounters() As HealthCntrsCollection
        Get
            Return genCntrs
        End Get
    End Property


    ''' <summary>
    ''' Shares genCntrs with GenCounters, so assigning here changes the collection the public
    ''' property returns. It is kept out of the property grid and designer serialization.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend Property GeneralCounters() As HealthCntrsCollection
        Get
            Return genCntrs
        End Get
        Set(ByVal Value As HealthCntrsCollection)
            genCntrs = Value
        End Set
    End Property


    ''' <exclude/>
    <PersistenceMode(PersistenceMode.InnerProperty), Description("Collection of HealthCounter objects")> _
    Public ReadOnly Property WebCounters() As HealthCntrsCollection
        Get
            Return webCntrs
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Friend Property WebServerCounters() As HealthCntrsCollection
        Get
            Return webCntrs
        End Get
        Set(ByVal Value As HealthCntrsCollection)
            webCntrs = Value
        End Set
    End Property


    ''' <exclude/>
    <PersistenceMode(PersistenceMode.InnerProperty), Description("Collection of HealthCounter objects")> _
    Public ReadOnly Property SqlCounters() As HealthCntrsCollection
        Get
            Return sqlCntrs
        End Get
    End Property


    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Friend Property SqlServerCounters() As HealthCntrsCollection
        Get
            Return sqlCntrs
        End Get
        Set(ByVal Value As HealthCntrsCollection)
            sqlCntrs = Value
        End Set
    End Property

    <Browsable(True), DefaultValue(100), Description("Width of the third (graph) column in the table")> _
    Public Property GraphColumnWidth() As Integer
        Get
            ' On first read the default is written into ViewState, so from then on the value is
            ' stored with the page even if it was never set. The style and flag properties below
            ' follow the same pattern.
            If ViewState("GraphColumnWidth") Is Nothing Then
                ViewState("GraphColumnWidth") = 100
            End If
            Return CType(ViewState("GraphColumnWidth"), Integer)
        End Get
        Set(ByVal Value As Integer)
            ViewState("GraphColumnWidth") = Value
        End Set
    End Property

    <Browsable(True), Description("Color of the graph border")> _
    Public Property GraphBorderColor() As Color
        Get
            If ViewState("GraphBorderColor") Is Nothing Then
                ViewState("GraphBorderColor") = Color.Gray
            End If
            Return CType(ViewState("GraphBorderColor"), Color)
        End Get
        Set(ByVal Value As Color)
            ViewState("GraphBorderColor") = Value
        End Set
    End Property

    <Browsable(True), Description("Color of the safe value on the graph")> _
    Public Property GraphGreenColor() As Color
        Get
            If ViewState("GraphGreenColor") Is Nothing Then
                ViewState("GraphGreenColor") = Color.Green
            End If
            Return CType(ViewState("GraphGreenColor"), Color)
        End Get
        Set(ByVal Value As Color)
            ViewState("GraphGreenColor") = Value
        End Set
    End Property

    <Browsable(True), Description("Color of the value exceeding safe level")> _
    Public Property GraphYellowColor() As Color
        Get
            If ViewState("GraphYellowColor") Is Nothing Then
                ViewState("GraphYellowColor") = Color.Gold
            End If
            Return CType(ViewState("GraphYellowColor"), Color)
        End Get
        Set(ByVal Value As Color)
            ViewState("GraphYellowColor") = Value
        End Set
    End Property

    <Browsable(True), Description("Color of the value having dangerous level")> _
    Public Property GraphRedColor() As Color
        Get
            If ViewState("GraphRedColor") Is Nothing Then
                ViewState("GraphRedColor") = Color.Red
            End If
            Return CType(ViewState("GraphRedColor"), Color)
        End Get
        Set(ByVal Value As Color)
            ViewState("GraphRedColor") = Value
        End Set
    End Property

    <Browsable(True), DefaultValue(1), Description("Border width of the graph")> _
    Public Property GraphBorderWidth() As Integer
        Get
            If ViewState("GraphBorderWidth") Is Nothing Then
                ViewState("GraphBorderWidth") = 1
            End If
            Return CType(ViewState("GraphBorderWidth"), Integer)
        End Get
        Set(ByVal Value As Integer)
            ViewState("GraphBorderWidth") = Value
        End Set
    End Property

    ''' <summary>
    ''' Passed to getInstances and firstSample for every counter.
    ''' </summary>
    <Browsable(True), DefaultValue("."), Description("Server name")> _
    Public Property ServerName() As String
        Get
            If ViewState("ServerName") Is Nothing Then
                ViewState("ServerName") = "."
            End If
            Return CType(ViewState("ServerName"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("ServerName") = Value
        End Set
    End Property

    <Browsable(True), Description("Show the General Counters section"), DefaultValue(True)> _
    Public Property ShowGeneralSection() As Boolean
        Get
            If ViewState("ShowGeneralSection") Is Nothing Then
                ViewState("ShowGeneralSection") = True
            End If
            Return CType(ViewState("ShowGeneralSection"), Boolean)
        End Get
        Set(ByVal Value As Boolean)
            ViewState("ShowGeneralSection") = Value
        End Set
    End Property

    <Browsable(True), Description("Show the Web Server section"), DefaultValue(True)> _
    Public Property ShowWebSection() As Boolean
        Get
            If ViewState("ShowWebSection") Is Nothing Then
                ViewState("ShowWebSection") = True
            End If
            Return CType(ViewState("ShowWebSection"), Boolean)
        End Get
        Set(ByVal Value As Boolean)
            ViewState("ShowWebSection") = Value
        End Set
    End Property

    <Browsable(True), Description("Show the SQL Server section"), DefaultValue(True)> _
    Public Property ShowSqlSection() As Boolean
        Get
            If ViewState("ShowSqlSection") Is Nothing Then
                ViewState("ShowSqlSection") = True
            End If
            Return CType(ViewState("ShowSqlSection"), Boolean)
        End Get
        Set(ByVal Value As Boolean)
            ViewState("ShowSqlSection") = Value
        End Set
    End Property

    ''' <summary>
    ''' GetCounters sleeps once for this many milliseconds between first samples and results, so
    ''' each live render is delayed by about this long.
    ''' </summary>
    <Browsable(True), DefaultValue(1000), Description("Time interval between samples, ms")> _
    Public Property SampleTime() As Integer
        Get
            If ViewState("SampleTime") Is Nothing Then
                ViewState("SampleTime") = 1000
            End If
            Return CType(ViewState("SampleTime"), Integer)
        End Get
        Set(ByVal Value As Integer)
            ViewState("SampleTime") = Value
        End Set
    End Property

    ''' <summary>
    ''' When empty, PopUpDiv falls back to a built-in inline style. Otherwise the class is
    ''' HTML-encoded into the div and only display:none stays inline.
    ''' </summary>
    <Browsable(True), DefaultValue(""), Description("CSS Class name applied to the help window (<div>)")> _
    Public Property HelpCssClass() As String
        Get
            If ViewState("HelpCssClass") Is Nothing Then
                ViewState("HelpCssClass") = String.Empty
            End If
            Return CType(ViewState("HelpCssClass"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("HelpCssClass") = Value
        End Set
    End Property

    ''' <summary>
    ''' False whenever Site is Nothing, so at run time without a designer the control always takes
    ''' the live path.
    ''' </summary>
    Private ReadOnly Property isDesignMode() As Boolean
        Get
            If Not (Me.Site Is Nothing) AndAlso Me.Site.DesignMode Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Registers, under a fixed key, two page-level script functions: one clears an element's
    ''' display style to show it and the other sets it to none. PopUpDiv and PopUpAnchorOnClick call
    ''' them by name, so the names must stay in step.
    ''' </summary>
    Private Sub RegisterPopupScripts()
        Page.RegisterClientScriptBlock("05CDB04B4FD84f039DB375954801645A", _
            "<SCRIPT language=""javascript""> function IN05CDB04B4FD84f039DB375954801645A(divID){ document.getElementById(divID).style.display='';}" & _
            " function OUT05CDB04B4FD84f039DB375954801645A(divID){ document.getElementById(divID).style.display='none';} </SCRIPT>")
    End Sub

    ''' <summary>
    ''' Builds the hidden help div for row number i. Its id is UniqueID &amp; "_popupWin" &amp; i,
    ''' the same id that PopUpAnchorOnClick(i) targets. For example, row 3 of a control with
    ''' UniqueID "h1" gets "h1_popupWin3".
    ''' </summary>
    Private Function PopUpDiv(ByVal i As Integer, ByVal hlp As String) As String
        Dim s As String = Me.UniqueID & "_popupWin" & i.ToString

        Dim JSHlp As New StringBuilder("<div title=""Click here to hide"" id=""")
        JSHlp.Append(s).Append(""" ")
        If Me.HelpCssClass Is Nothing OrElse Me.HelpCssClass = String.Empty Then
            JSHlp.Append("style=""display:none;border-right:gray thin solid;padding-right:2px;border-top: gray thin solid;padding-left:2px;" & _
               "padding-bottom:2px;border-left: gray thin solid;width:360px;padding-top:2px;border-bottom: gray thin solid;position:absolute;background-color:lemonchiffon;")
            JSHlp.Append("FILTER:progid:DXImageTransform.Microsoft.Gradient(GradientType=0,StartColorStr='#FFFFE4E1', EndColorStr='#FFFF8C00');"" ")
        Else
            JSHlp.Append("class=""").Append(Page.Server.HtmlEncode(Me.HelpCssClass)).Append(""" ").Append("style=""display:none;"" ")
        End If
        ' Clicking the shown div hides it again by passing its own id to the hide function.
        JSHlp.Append(" onclick=""OUT05CDB04B4FD84f039DB375954801645A('").Append(s).Append("');"">")
        ' The help text is HTML-encoded, so any markup in CounterHelp appears as plain text.
        JSHlp.Append(Page.Server.HtmlEncode(hlp)).Append("</div>")

        Return JSHlp.ToString

    End Function


    ''' <summary>
    ''' Returns the onclick script for a row's hyperlink. It must be built from the same row number
    ''' used for that row's PopUpDiv.
    ''' </summary>
    Private Function PopUpAnchorOnClick(ByVal i As Integer) As String
        Return "IN05CDB04B4FD84f039DB375954801645A('" & Me.UniqueID & "_popupWin" & i.ToString & "');"
    End Function

    ''' <summary>
    ''' Replaces each non-header counter that has no InstanceName with one entry per instance from
    ''' getInstances, placing the entries sorted and adjacent at the counter's position. Does
    ''' nothing in design mode.
    ''' </summary>
    Private Sub AddCountersInstances(ByVal col As HealthCntrsCollection)
        If Me.isDesignMode Then Exit Sub
        ' Walking backwards means entries inserted at index i sit above the indices still to be
        ' visited, so copies are never expanded again.
        For i As Integer = (col.Count - 1) To 0 Step -1
            Dim hc As HealthCounter = col(i)
            If Not hc.IsHeader Then
                With hc
                    If .InstanceName Is Nothing OrElse .InstanceName = String.Empty Then
                        Dim instances As String() = .getInstances(Me.ServerName)
                        ' A Nothing result stops the loop, leaving the remaining earlier counters
                        ' unexpanded. An empty array leaves the whole method.
                        If instances Is Nothing Then
                            Exit For 'nothing - in case of Remote server for IIS 5
                        ElseIf instances.Length = 0 Then
                            Exit Sub
                        End If
                        ' Example: instances {"b","c","a"} sort to a, b, c. The original counter
                        ' takes "c", then copies for "b" and then "a" are each inserted at i,
                        ' giving a, b, c with the original last.
                        System.Array.Sort(instances)
                        .InstanceName = instances(instances.Length - 1)
                        For j As Integer = instances.Length - 2 To 0 Step -1
                            Dim cp As HealthCounter = .MakeCopy
                            cp.InstanceName = instances(j)
                            col.Insert(i, cp)
                        Next
                    End If
                End With
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clears child controls and builds a new main table with one row per counter of each visible
    ''' section, in general, web, SQL order. CalculateLayout walks the same order with the same
    ''' flags, so its row numbers line up.
    ''' </summary>
    Private Sub AddTblRows()
        Me.Controls.Clear()
        Me.tblMain = New Table
        Me.Controls.Add(Me.tblMain)
        Me.tblMain.GridLines = GridLines.Both
        If ShowGeneralSection Then
            AddCountersInstances(genCntrs)
            Dim perfCount As HealthCounter
            For Each perfCount In genCntrs
                addTableRow(perfCount)
            Next
        End If
        If ShowWebSection Then
            AddCountersInstances(webCntrs)
            Dim perfCount As HealthCounter
            For Each perfCount In webCntrs
                addTableRow(perfCount)
            Next
        End If
        If ShowSqlSection Then
            AddCountersInstances(sqlCntrs)
            Dim perfCount As HealthCounter
            For Each perfCount In sqlCntrs
                addTableRow(perfCount)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The control positions set here form a contract with LayoutRow. A header row has one cell
    ''' spanning three columns that holds a Label. A data row has cell 0 with a HyperLink then a
    ''' Literal, cell 1 with a value Label, and cell 2 with a one-row, two-cell graph table.
    ''' </summary>
    Private Sub addTableRow(ByVal pc As HealthCounter)
        Dim newRowNbr As Integer
        Dim tc As TableCell

        'data row
        Dim rw As New TableRow
        ' newRowNbr is the row's index in tblMain and names its help popup. LayoutRow later
        ' passes the same index as rwNbr. Mono's Rows.Add returns the count, not the index.
        Me.tblMain.Rows.Add(rw)
        newRowNbr = Me.tblMain.Rows.GetRowIndex(rw)

        'first column
        tc = New TableCell
        rw.Cells.Add(tc)
        If pc.IsHeader Then
            tc.ColumnSpan = 3
            tc.HorizontalAlign = pc.HeaderAllign
            Dim lbl As New Label
            If pc.HeaderText Is Nothing Then
                lbl.Text = String.Empty
            Else
                lbl.Text = pc.HeaderText
            End If
            If pc.HeaderCssClass Is Nothing Then
                lbl.CssClass = String.Empty
            Else
                lbl.CssClass = pc.HeaderCssClass
            End If
            tc.Controls.Add(lbl)

        Else

            Dim hypL As New HyperLink
            hypL.NavigateUrl = "#"
            ' In design mode no onclick is attached, matching LayoutRow, which leaves the help
            ' Literal empty there.
            If Not Me.isDesignMode Then
                hypL.Attributes.Add("onclick", PopUpAnchorOnClick(newRowNbr))
            End If
            tc.Controls.Add(hypL)

            ' Placeholder that LayoutRow fills with the popup div markup.
            Dim litr As New Literal
            tc.Controls.Add(litr)

            'second column
            tc = New TableCell
            rw.Cells.Add(tc)
            Dim lbl As New Label
            tc.Controls.Add(lbl)

            'third column
            tc = New TableCell
            rw.Cells.Add(tc)

            'graph table
            Dim tbl As New Table
            tbl.CellPadding = 0
            tbl.CellSpacing = 0
            tbl.GridLines = WebControls.GridLines.Both
            tc.Controls.Add(tbl)
            Dim graphCell As TableCell
            Dim graphRow As New TableRow
            tbl.Rows.Add(graphRow)
            graphCell = New TableCell
            graphRow.Cells.Add(graphCell)
            ' The first cell becomes the colored bar and the second the remaining space. LayoutRow
            ' sets both widths.
            graphCell.Height = New Unit(10)
            graphCell = New TableCell
            graphRow.Cells.Add(graphCell)
        End If
    End Sub

    ''' <summary>
    ''' Samples in two phases: firstSample for every counter in the visible sections, one shared
    ''' wait, then getResult for each. The total delay is therefore one SampleTime however many
    ''' counters there are. Header entries go through both calls too, since no IsHeader check is
    ''' made here.
    ''' </summary>
    Public Sub GetCounters()
        Dim pc As HealthCounter
        If Me.ShowGeneralSection Then
            For Each pc In genCntrs
                pc.firstSample(Me.ServerName)
            Next
        End If
        If Me.ShowWebSection Then
            For Each pc In webCntrs
                pc.firstSample(Me.ServerName)
            Next
        End If
        If Me.ShowSqlSection Then
            For Each pc In sqlCntrs
                pc.firstSample(Me.ServerName)
            Next
        End If
        Thread.Sleep(Me.SampleTime)
        If Me.ShowGeneralSection Then
            For Each pc In genCntrs
                pc.getResult()
            Next
        End If
        If Me.ShowWebSection Then
            For Each pc In webCntrs
                pc.getResult()
            Next
        End If
        If Me.ShowSqlSection Then
            For Each pc In sqlCntrs
                pc.getResult()
            Next
        End If

    End Sub

    ''' <summary>
    ''' Copies the control's width, colors, border, font, CSS class, ID and tooltip onto the
    ''' rendered table, then fills each row through LayoutRow.
    ''' </summary>
    Friend Sub CalculateLayout()
        tblMain.Width = Me.Width
        tblMain.BackColor = Me.BackColor
        tblMain.BorderColor = Me.BorderColor
        tblMain.BorderWidth = Me.BorderWidth
        tblMain.CellPadding = 2
        tblMain.CellSpacing = 0
        tblMain.CssClass = Me.CssClass
        tblMain.Font.Bold = Me.Font.Bold
        tblMain.Font.Italic = Me.Font.Italic
        tblMain.Font.Name = Me.Font.Name
        tblMain.Font.Names = Me.Font.Names
        tblMain.Font.Overline = Me.Font.Overline
        tblMain.Font.Size = Me.Font.Size
        tblMain.Font.Strikeout = Me.Font.Strikeout
        tblMain.Font.Underline = Me.Font.Underline
        tblMain.ForeColor = Me.ForeColor
        tblMain.ID = Me.ID
        tblMain.ToolTip = Me.ToolTip
        ' In design mode the table's Visible setting is left as it is.
        If Not Me.isDesignMode Then
            tblMain.Visible = Me.Visible
        End If

        ' Advances once per counter, header or not, because AddTblRows added exactly one row per
        ' counter. That keeps rwNbr equal to the row index used for the popup ids.
        Dim rwNbr As Integer = 0
        If Me.ShowGeneralSection Then
            Dim i As Integer
            For i = 0 To genCntrs.Count - 1
                Dim pc As HealthCounter = genCntrs(i)
                Me.LayoutRow(rwNbr, pc)
                rwNbr += 1
            Next
        End If
        If Me.ShowWebSection Then
            Dim i As Integer
            For i = 0 To webCntrs.Count - 1
                Dim pc As HealthCounter = webCntrs(i)
                Me.LayoutRow(rwNbr, pc)
                rwNbr += 1
            Next
        End If
        If Me.ShowSqlSection Then
            Dim i As Integer
            For i = 0 To sqlCntrs.Count - 1
                Dim pc As HealthCounter = sqlCntrs(i)
                Me.LayoutRow(rwNbr, pc)
                rwNbr += 1
            Next
        End If
    End Sub

    Private Sub LayoutRow(ByVal rwNbr As Integer, ByVal pc As HealthCounter)

        ' Fetches the row by position and casts its controls by index, so any change to the layout
        ' in addTableRow must be mirrored here.
        Dim tbRow As TableRow = Me.tblMain.Rows(rwNbr)
        'first column
        If pc.IsHeader Then
            If pc.HeaderText Is Nothing Then
                CType(tbRow.Cells(0).Controls(0), Label).Text = String.Empty
            Else
                CType(tbRow.Cells(0).Controls(0), Label).Text = pc.HeaderText
            End If

        Else

            Dim hypL As HyperLink = CType(tbRow.Cells(0).Controls(0), HyperLink)

            hypL.Text = pc.Title
            ' Outside design mode the row gets a help popup. When the counter has an ErrorMessage,
            ' the value label turns red, reads "Not available" and shows the message as its
            ' tooltip. In design mode only ResultString is shown.
            If Not Me.isDesignMode Then
                If pc.CounterHelp Is Nothing OrElse pc.CounterHelp = String.Empty Then
                    hypL.ToolTip = "No help available"
                    CType(tbRow.Cells(0).Controls(1), Literal).Text = PopUpDiv(rwNbr, "No help available")
                Else
                    hypL.ToolTip = "Click here to display help"
                    CType(tbRow.Cells(0).Controls(1), Literal).Text = PopUpDiv(rwNbr, pc.CounterHelp)
                End If
                Dim lbl As Label = CType(tbRow.Cells(1).Controls(0), Label)
                If pc.ErrorMessage Is Nothing Then
                    lbl.Text = pc.ResultString
                Else
                    lbl.ToolTip = pc.ErrorMessage
                    lbl.Text = "Not available"
                    lbl.ForeColor = Color.Red
                End If
            Else
                CType(tbRow.Cells(1).Controls(0), Label).Text = pc.ResultString
            End If

            'third column
            Dim reversed As Boolean = pc.YellowValue >= pc.RedValue
            Dim tc As TableCell = tbRow.Cells(2)
            tc.Width = New Unit(Me.GraphColumnWidth)
            'draw the graph
            Dim tb As Table = CType(tbRow.Cells(2).Controls(0), Table)
            If pc.ShowGraph Then
                tb.BorderWidth = New Unit(Me.GraphBorderWidth)
                tb.BorderColor = Me.GraphBorderColor
                Dim result As Single = CType(pc.Result, Single)
                Dim maxValue As Single = pc.MaxValue
                Dim totalWidth As Single = Me.GraphColumnWidth
                tb.Width = New Unit(totalWidth)
                Dim w As Integer
                Dim backCol As TableCell
                ' The bar is drawn only for a positive column width and a non-negative result.
                ' Otherwise both graph cells keep no set width or color.
                If totalWidth > 0 And result >= 0 Then
                    backCol = tb.Rows(0).Cells(0)
                    ' A MaxValue of zero or below fills the whole column.
                    If maxValue <= 0 Then
                        w = CType(totalWidth, Integer)
                    Else

                        ' Example: width 100, result 30 and MaxValue 60 give 50. A result of 90
                        ' gives 150, which is capped at 100. The Integer conversion rounds rather
                        ' than truncates.
                        w = CType(System.Math.Min(CType(result * totalWidth / maxValue, Integer), totalWidth), Integer)
                    End If
                    backCol.Width = New Unit(w)
                    ' Example, reversed with Yellow 30 and Red 10: a result of 50 is green, 20 is
                    ' yellow and 5 is red. Normal with Yellow 70 and Red 90: 95 is red, 80 is
                    ' yellow and 50 is green.
                    If reversed Then
                        If result > pc.YellowValue Then
                            backCol.BackColor = Me.GraphGreenColor
                        Else
                            If result > pc.RedValue Then
                                backCol.BackColor = Me.GraphYellowColor
                            Else
                                backCol.BackColor = Me.GraphRedColor
                            End If
                        End If
                    Else
                        If result > pc.RedValue Then
                            backCol.BackColor = Me.GraphRedColor
                        Else
                            If result > pc.YellowValue Then
                                backCol.BackColor = Me.GraphYellowColor
                            Else
                                backCol.BackColor = Me.GraphGreenColor
                            End If
                        End If
                    End If
                    ' The second cell takes the rest of the column, so both cells add up to its
                    ' width; for example 100 - 50 leaves 50.
                    tb.Rows(0).Cells(1).Width = New Unit(totalWidth - w)
                End If

            Else
                ' Counters with ShowGraph off hide the graph table, but cell 2 keeps its width.
                tb.Visible = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Each render rebuilds, samples and lays out the table. Counters are not sampled in design
    ''' mode, so rows there show ResultString as it already is.
    ''' </summary>
    Protected Overloads Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        AddTblRows()
        If Not isDesignMode Then GetCounters()
        CalculateLayout()
        tblMain.RenderControl(writer)
    End Sub

    ''' <summary>
    ''' The script is registered here, before Render emits the divs and anchors that call it.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        RegisterPopupScripts()
        MyBase.OnLoad(e)
    End Sub

End Class
