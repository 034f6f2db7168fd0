''' <summary>
''' Lets the user edit three ordered lists of health counters (general, web server and SQL server)
''' together with a show flag for each list, all held by the VelrizaServerHealth object given
''' through PerfMntr, which must be set before the form loads because Load reads it. Load copies the
''' three lists and flags into the form's own collections and ShowSection array, and only
''' btnOK_Click writes them back. The section picked in cmbSection selects which collection the list
''' view shows and which collection Add, Up, Down, Remove and Reset change. The tree is filled from
''' the performance counters of the machine named in txtServer when Update is clicked. Add turns the
''' selected tree node and the format and threshold boxes into HealthCounter entries.
''' </summary>
Public Class HealthCntrBuilder

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Read in Load and written back only in btnOK_Click, so it must be assigned through PerfMntr
    ''' before the form is shown.
    ''' </summary>
    Private prfMgr As VelrizaServerHealth
    ''' <summary>
    ''' Working collections for the three sections. Edits stay here until btnOK_Click hands them to
    ''' prfMgr, and btnReset_Click may replace a variable with a new collection.
    ''' </summary>
    Private genCol As New HealthCntrsCollection
    Private webCol As New HealthCntrsCollection
    Private sqlCol As New HealthCntrsCollection
    ''' <summary>
    ''' Comparers passed to Array.Sort so the tree lists categories and counters in a stable order.
    ''' </summary>
    Private cmpCtg As New PerfCategoryComparer
    Private cmpCnt As New PerfCounterComparer
    ''' <summary>
    ''' Three show flags, indexed directly by cmbSection.SelectedIndex (0 to 2) as well as by
    ''' GroupId, so the combo order must match the GroupId values.
    ''' </summary>
    Private ShowSection(2) As Boolean

    Public Property PerfMntr() As VelrizaServerHealth
        Get
            Return prfMgr
        End Get
        Set(ByVal Value As VelrizaServerHealth)
            prfMgr = Value
        End Set
    End Property

    Private Overloads Sub CntrBuilder_Load(ByVal sender As System.Object, _
                                           ByVal e As System.EventArgs) Handles MyBase.Load

        'assign machine to server text box
        txtServer.Text = System.Environment.MachineName
        ' If the combo had no selection, this first assignment raises
        ' cmbSection_SelectedIndexChanged while the collections are still empty and ShowSection is
        ' still all False.
        cmbSection.SelectedIndex = 0

        'decide what data to show for which section         
        ShowSection(GroupId.General) = prfMgr.ShowGeneralSection
        ShowSection(GroupId.WebServer) = prfMgr.ShowWebSection
        ShowSection(GroupId.SqlServer) = prfMgr.ShowSqlSection
        ' Setting the same index again raises no change event, so the checkbox is set explicitly
        ' on the next statement instead. That raises chShowSection_CheckedChanged, which writes
        ' the same value back.
        cmbSection.SelectedIndex = 0

        'set show data checkbox

        chShowSection.Checked = ShowSection(GroupId.General)

        'get custom lists
        Dim c As HealthCounter, d As HealthCounter, _
                    f As HealthCounter

        ' Each counter list of prfMgr is appended to its section collection, keeping its order, so
        ' the list view shows it in the same order.
        For Each c In prfMgr.GeneralCounters
            genCol.Add(c)
        Next

        For Each d In prfMgr.WebServerCounters
            webCol.Add(d)
        Next

        For Each f In prfMgr.SqlServerCounters
            sqlCol.Add(f)
        Next

        ' Fills the list for section 0, then resets the buttons and panels for the case of nothing
        ' selected.
        PopulateList()
        ListFocus()

    End Sub

    ''' <summary>
    ''' Rebuilds the list view from the collection of the current section, in collection order. This
    ''' lets btnUp_Click and btnDown_Click use a row index as a collection index. Each row's Tag
    ''' holds its HealthCounter, so selection, moving and removal work on the object itself.
    ''' </summary>
    Private Sub PopulateList()
        'show current collection in list view

        'select appropriate collection        
        Dim hcc As HealthCntrsCollection

        Select Case cmbSection.SelectedIndex
            Case GroupId.General
                hcc = genCol
            Case GroupId.WebServer
                hcc = webCol
            Case GroupId.SqlServer
                hcc = sqlCol
        End Select

        ' Rows are always recreated, so any earlier selection is lost and callers that need one
        ' must reselect it.
        lvCounters.Items.Clear()

        'populate list view
        Dim c As HealthCounter
        Dim i As ListViewItem

        For Each c In hcc
            'fill in list view
            i = New ListViewItem(c.CategoryName)
            i.SubItems.Add(c.CounterName)
            i.SubItems.Add(c.InstanceName)
            i.SubItems.Add(IIf(c.ShowGraph, "Yes", "No"))
            ' btnUp_Click and btnDown_Click find the moved row again by comparing this reference.
            i.Tag = c ' fill in tag for instant access
            If c.CounterHelp Is Nothing Then
                'this counter is not available at this computer
                i.ForeColor = Color.Red
            End If
            lvCounters.Items.Add(i)

        Next

    End Sub

    ''' <summary>
    ''' Builds a three-level tree: categories tagged with PerformanceCounterCategory, counters
    ''' tagged with PerformanceCounter and instances tagged with a String. TreeFocus and
    ''' btnAdd_Click tell the levels apart only by the type of the Tag.
    ''' </summary>
    Private Sub PopulateTree()

        ' BeginUpdate suspends repainting while many nodes are added. btnUpdate_Click calls
        ' EndUpdate in its Catch because an exception here skips the EndUpdate at the end.
        Me.trwCounters.BeginUpdate()

        'empty tree view
        Me.trwCounters.Nodes.Clear()

        'fill tree with Performance Counters Categories
        Dim pcl As System.Diagnostics.PerformanceCounterCategory() = _
                PerformanceCounterCategory.GetCategories(txtServer.Text)

        ' GetCategories reads from the machine named in txtServer, and a wrong or unreachable name
        ' throws to btnUpdate_Click.
        Array.Sort(pcl, cmpCtg)

        Dim c As PerformanceCounterCategory
        Dim n As TreeNode

        For Each c In pcl
            'add counter categories
            n = New TreeNode(c.CategoryName)
            n.Tag = c ' Perf Counter Category

            Me.trwCounters.Nodes.Add(n)
            ' add counters belonging to this category
            TreeAddCounters(n)
        Next

        Me.trwCounters.EndUpdate()

    End Sub

    ''' <summary>
    ''' Adds counter nodes, and under each of them instance nodes, to the given category node, whose
    ''' Tag must be a PerformanceCounterCategory.
    ''' </summary>
    Private Sub TreeAddCounters(ByVal rtn As TreeNode)
        'add counters for given treenode
        'check to see if category includes more than 1 instance
        Dim cat As PerformanceCounterCategory
        cat = CType(rtn.Tag, PerformanceCounterCategory)


        'check if category has instances
        'if yes, use 1st instance to get the counters

        Dim inst() As String
        ' A category whose instances cannot be read keeps its node but gets no counter children.
        Try
            inst = cat.GetInstanceNames() 'string array
        Catch e As Exception
            'do nothing get out
            Return
        End Try

        ' Sorting first means inst(0) below is the first name in sorted order, not the first one
        ' returned.
        Array.Sort(inst)

        Dim sn As TreeNode
        Dim c As PerformanceCounter
        Dim cntrs() As System.Diagnostics.PerformanceCounter

        'verify instance names count
        If inst Is Nothing OrElse inst.Length = 0 Then
            ' A category with no instances gives its counters directly. Otherwise the counter list
            ' is read through the first instance and used for all instances.
            cntrs = cat.GetCounters()
        Else
            cntrs = cat.GetCounters(inst(0))
        End If

        Array.Sort(cntrs, cmpCnt)
        For Each c In cntrs
            Dim i As String
            Dim xn As TreeNode
            ' add counter category
            sn = New TreeNode(c.CounterName)
            sn.Tag = c ' Perf Counter 
            rtn.Nodes.Add(sn)
            'add counter instances
            If Not inst Is Nothing AndAlso inst.Length > 0 Then
                For Each i In inst
                    xn = New TreeNode(i)
                    xn.Tag = i ' string
                    sn.Nodes.Add(xn)
                Next
            End If

        Next
    End Sub

    ''' <summary>
    ''' Rereads the whole tree for the machine in txtServer. Any error, such as an unknown server,
    ''' is shown in a message box and leaves the tree as far as it was built.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        'get all counters for given machine      
        Cursor.Current = Cursors.WaitCursor
        Try
            PopulateTree()
        Catch ex As Exception
            ' The server cannot be read (unreachable or misspelled): the tree repaints again.
            Me.trwCounters.EndUpdate()
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' AfterSelect only fires when the selection changes. trwCounters_Click covers clicks on the
    ''' node that is already selected.
    ''' </summary>
    Private Sub trwCounters_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trwCounters.AfterSelect
        'add form data to counter object in list based on selected node
        If Not Me.trwCounters.SelectedNode Is Nothing Then
            TreeFocus()
        End If
    End Sub

    ''' <summary>
    ''' Sets the edit controls for the selected tree node. It first clears the list selection so the
    ''' form edits either a tree node or a list row, never both. Clearing the list selection raises
    ''' lvCounters_SelectedIndexChanged, but with no selected items that handler does nothing.
    ''' </summary>
    Private Sub TreeFocus()
        'get instance of PerformanceCounterCategory from
        'selected node
        Dim cntr As PerformanceCounter = Nothing
        Dim cat As PerformanceCounterCategory = Nothing

        Dim n As TreeNode = trwCounters.SelectedNode
        If n Is Nothing Then Return

        btnUp.Enabled = False
        btnDown.Enabled = False
        lvCounters.SelectedItems.Clear()
        btnRemove.Enabled = False

        ' A category node cannot be added, so Add is disabled and only its help text is shown.
        If TypeOf n.Tag Is PerformanceCounterCategory Then
            btnAdd.Enabled = False
            cat = CType(n.Tag, PerformanceCounterCategory)
            txtHelp.Text = "Category " & cat.CategoryName & vbCrLf & _
                           cat.CategoryHelp
            stBar1.Panels(0).Text = cat.CategoryName
        ElseIf TypeOf n.Tag Is PerformanceCounter Then
            btnAdd.Enabled = True
            'use format code
            pnlFormat.Enabled = True
            chGraph.Enabled = True
            ' A counter with instance children is added as one entry per instance, and the button
            ' caption tells the user so.
            If n.Nodes.Count > 0 Then
                btnAdd.Text = "Add all Inst."
            Else
                btnAdd.Text = "Add"
            End If

            ' pnlData follows chGraph here. ConfigureCntrValues may then change chGraph, and
            ' chGraph_CheckedChanged keeps pnlData in step.
            If chGraph.Checked Then
                pnlData.Enabled = True
            Else
                pnlData.Enabled = False
            End If
            cntr = CType(n.Tag, PerformanceCounter)
            ' Loads default formats and thresholds for this counter type, replacing whatever was
            ' in the boxes.
            ConfigureCntrValues(cntr)
            txtHelp.Text = "Category " & cntr.CategoryName & _
                           ", counter " & cntr.CounterName & _
                           vbCrLf & cntr.CounterHelp

            stBar1.Panels(0).Text = cntr.CategoryName & ": " & _
                                     cntr.CounterName
        ElseIf TypeOf n.Tag Is String Then
            btnAdd.Enabled = True
            pnlFormat.Enabled = True

            chGraph.Enabled = True
            If n.Nodes.Count > 0 Then
                btnAdd.Text = "Add all Inst."
            Else
                btnAdd.Text = "Add"
            End If

            If chGraph.Checked Then
                pnlData.Enabled = True
            Else
                pnlData.Enabled = False
            End If
            ' An instance node carries only its name, so the counter comes from its parent node.
            cntr = CType(n.Parent.Tag, PerformanceCounter)
            ConfigureCntrValues(cntr)
            ' An instance node always adds a single entry, whatever the caption check above chose.
            btnAdd.Text = "Add"
            txtHelp.Text = "Category " & cntr.CategoryName & _
                           ", counter " & cntr.CounterName & _
                           ", instance " & n.Tag.ToString() & _
                           vbCrLf & cntr.CounterHelp

            stBar1.Panels(0).Text = cntr.CategoryName & ": " & _
                                     cntr.CounterName & " (" & _
                                     n.Tag.ToString & ")"
        End If

    End Sub

    ''' <summary>
    ''' Fills the format, graph and threshold boxes with defaults chosen by the counter type. Timer
    ''' types turn the graph on with max 100, yellow 50 and red 20, and their Inverse forms use red
    ''' 80. Every other type turns the graph off with all thresholds at 0.
    ''' </summary>
    Private Sub ConfigureCntrValues(ByVal cn As PerformanceCounter)
        'configure maximum value, yellow value, red value required to add                
        txtNameFormat.Text = "{0}: {1} ({2})"

        ' Example: CounterTimerInverse gives "{0.##}%", graph on, 100/50/80, while NumberOfItems64
        ' gives "{0}", graph off, 0/0/0.
        Select Case cn.CounterType
            Case PerformanceCounterType.AverageCount64
                txtNbrFormat.Text = "{0}"
                chGraph.Checked = False
                txtMax.Text = "0"
                txtYellow.Text = "0"
                txtRed.Text = "0"

            Case PerformanceCounterType.AverageTimer32, PerformanceCounterType.CounterDelta32, PerformanceCounterType.CounterDelta64
                txtNbrFormat.Text = "{0}"
                chGraph.Checked = False
                txtMax.Text = "0"
                txtYellow.Text = "0"
                txtRed.Text = "0"

            Case PerformanceCounterType.CounterMultiTimer, PerformanceCounterType.CounterMultiTimer100Ns, PerformanceCounterType.CounterTimer
                txtNbrFormat.Text = "{0.##}%"
                chGraph.Checked = True
                txtMax.Text = "100"
                txtYellow.Text = "50"
                txtRed.Text = "20"

            Case PerformanceCounterType.CounterMultiTimer100NsInverse, PerformanceCounterType.CounterMultiTimerInverse, PerformanceCounterType.CounterTimerInverse
                txtNbrFormat.Text = "{0.##}%"
                chGraph.Checked = True
                txtMax.Text = "100"
                txtYellow.Text = "50"
                txtRed.Text = "80"

            Case PerformanceCounterType.CountPerTimeInterval32, PerformanceCounterType.CountPerTimeInterval64
                txtNbrFormat.Text = "{0}"
                chGraph.Checked = False
                txtMax.Text = "0"
                txtYellow.Text = "0"
                txtRed.Text = "0"

            Case PerformanceCounterType.ElapsedTime
                txtNbrFormat.Text = "{0.##} sec."
                chGraph.Checked = False
                txtMax.Text = "0"
                txtYellow.Text = "0"
                txtRed.Text = "0"

            Case PerformanceCounterType.NumberOfItems32, PerformanceCounterType.NumberOfItems64, PerformanceCounterType.NumberOfItemsHEX32, PerformanceCounterType.NumberOfItemsHEX64
                txtNbrFormat.Text = "{0}"
                chGraph.Checked = False
                txtMax.Text = "0"
                txtYellow.Text = "0"
                txtRed.Text = "0"

            Case PerformanceCounterType.RateOfCountsPerSecond32, PerformanceCounterType.RateOfCountsPerSecond64
                txtNbrFormat.Text = "{0.##} /sec."
                chGraph.Checked = False
                txtMax.Text = "0"
                txtYellow.Text = "0"
                txtRed.Text = "0"

            Case PerformanceCounterType.RawFraction
                txtNbrFormat.Text = "{0.##}%"
                chGraph.Checked = False
                txtMax.Text = "0"
                txtYellow.Text = "0"
                txtRed.Text = "0"

            Case PerformanceCounterType.SampleCounter
                txtNbrFormat.Text = "{0}"
                chGraph.Checked = False
                txtMax.Text = "0"
                txtYellow.Text = "0"
                txtRed.Text = "0"

            Case PerformanceCounterType.SampleFraction
                txtNbrFormat.Text = "{0.##}%"
                chGraph.Checked = False
                txtMax.Text = "0"
                txtYellow.Text = "0"
                txtRed.Text = "0"

            Case PerformanceCounterType.Timer100Ns
                txtNbrFormat.Text = "{0.##}%"
                chGraph.Checked = True
                txtMax.Text = "100"
                txtYellow.Text = "50"
                txtRed.Text = "20"

            Case PerformanceCounterType.Timer100NsInverse
                txtNbrFormat.Text = "{0.##}%"
                chGraph.Checked = True
                txtMax.Text = "100"
                txtYellow.Text = "50"
                txtRed.Text = "80"

            ' Any type not listed gets two optional decimals and no graph.
            Case Else
                txtNbrFormat.Text = "{0.##}"
                chGraph.Checked = False
                txtMax.Text = "0"
                txtYellow.Text = "0"
                txtRed.Text = "0"
        End Select
    End Sub

    ''' <summary>
    ''' Switching section shows that section's flag and list. Setting the checkbox raises
    ''' chShowSection_CheckedChanged, which stores the same value under the new index.
    ''' </summary>
    Private Sub cmbSection_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSection.SelectedIndexChanged
        'change the selected collection
        chShowSection.Checked = ShowSection(cmbSection.SelectedIndex)
        PopulateList()
        ListFocus()
    End Sub

    ''' <summary>
    ''' Validates the threshold boxes, then adds one entry or one entry per instance, depending on
    ''' the type of the selected node's Tag. The entries are added to the current section, and the
    ''' list is then rebuilt.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        'add counter (instance) if instanceName string selectedNode
        'add counters if PerformanceCounter selected
        'get all the values from the screen


        Dim warn As Double, alrt As Double
        Dim cnt As PerformanceCounter = Nothing

        If trwCounters.SelectedNode Is Nothing Then
            Return
        End If

        If TypeOf CObj(trwCounters.SelectedNode) Is PerformanceCounterCategory Then
            Return
        End If

        ' Max must be numeric only when a graph is wanted. The error provider marks the box and
        ' the add is abandoned.
        If chGraph.Checked Then
            If IsNumeric(txtMax.Text) Then
                ErrorProvider1.SetError(txtMax, "")
            Else
                ErrorProvider1.SetError(txtMax, "Max value should be numeric")
                Return
            End If
        End If
        ' Yellow and red may be empty or numeric. The loop stops at the first bad box, leaving its
        ' error mark.
        For Each t As TextBox In New TextBox() {txtYellow, txtRed}
            If t.Text = String.Empty OrElse IsNumeric(t.Text) Then
                ErrorProvider1.SetError(t, "")
            Else
                ErrorProvider1.SetError(t, "Value should be numeric")
                Return
            End If
        Next

        Dim maxValue As Double
        ' An empty box counts as 0 for max, yellow and red alike.
        If txtMax.Text = String.Empty Then
            maxValue = 0
        Else
            maxValue = CType(txtMax.Text, Double)
        End If

        If txtYellow.Text = String.Empty Then
            warn = 0
        Else
            warn = CType(txtYellow.Text, Double)
        End If

        If txtRed.Text = String.Empty Then
            alrt = 0
        Else
            alrt = CType(txtRed.Text, Double)
        End If
        Dim hct As HealthCounter, _
                    hci As HealthCounter

        ' The Tag type decides which level was chosen. A category node, tagged with neither type,
        ' adds nothing.
        If TypeOf Me.trwCounters.SelectedNode.Tag Is PerformanceCounter Then

            cnt = CType(Me.trwCounters.SelectedNode.Tag, PerformanceCounter)
            ' A counter with no instance nodes becomes one entry with an empty instance name. Its
            ' missing help is stored as "" so PopulateList does not colour the row red.
            If Me.trwCounters.SelectedNode.Nodes.Count = 0 Then
                hct = New HealthCounter(cnt.CategoryName, cnt.CounterName, "", _
                                    maxValue, warn, alrt, txtNbrFormat.Text)
                If cnt.CounterHelp Is Nothing Then
                    hct.CounterHelp = ""
                Else
                    hct.CounterHelp = cnt.CounterHelp
                End If
                hct.NameFormat = txtNameFormat.Text
                hct.ShowGraph = chGraph.Checked

                'add to collection
                AddHlthCntrToCollection(hct)
            Else

                'add all instances
                Dim n As TreeNode
                ' One entry per instance child, using the child's Tag string as the instance name.
                ' For example, instances "0" and "1" add two entries that share all the other
                ' settings.
                For Each n In Me.trwCounters.SelectedNode.Nodes
                    cnt = CType(Me.trwCounters.SelectedNode.Tag, PerformanceCounter)
                    hci = New HealthCounter(cnt.CategoryName, cnt.CounterName, _
                                            n.Tag.ToString, _
                                            maxValue, warn, alrt, _
                                            txtNbrFormat.Text)
                    hci.CounterHelp = cnt.CounterHelp
                    hci.NameFormat = txtNameFormat.Text
                    hci.ShowGraph = chGraph.Checked

                    'add to collection
                    AddHlthCntrToCollection(hci)
                Next
            End If

        ElseIf TypeOf Me.trwCounters.SelectedNode.Tag Is String Then
            ' An instance node adds a single entry for that instance, taking category, counter and
            ' help from the parent counter node.
            cnt = CType(Me.trwCounters.SelectedNode.Parent.Tag, PerformanceCounter)
            hci = New HealthCounter(cnt.CategoryName, cnt.CounterName, _
                                   Me.trwCounters.SelectedNode.Tag.ToString, _
                                    maxValue, _
                                    warn, alrt, _
                                    txtNbrFormat.Text)
            hci.CounterHelp = cnt.CounterHelp
            hci.NameFormat = txtNameFormat.Text
            hci.ShowGraph = chGraph.Checked

            'add to collection
            AddHlthCntrToCollection(hci)
        End If

        ' Nothing checks for duplicates, so adding the same counter twice gives two rows.
        PopulateList()

    End Sub

    ''' <summary>
    ''' Appends the entry to the end of the collection of the current section. An index outside the
    ''' three GroupId cases adds nothing.
    ''' </summary>
    Private Sub AddHlthCntrToCollection(ByVal hc As HealthCounter)

        'add counter to appropriate collection
        Select Case cmbSection.SelectedIndex
            Case GroupId.General
                genCol.Add(hc)
            Case GroupId.WebServer
                webCol.Add(hc)
            Case GroupId.SqlServer
                sqlCol.Add(hc)
        End Select

    End Sub


    ''' <summary>
    ''' The threshold panel is only usable when a graph is to be shown.
    ''' </summary>
    Private Sub chGraph_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chGraph.CheckedChanged
        If chGraph.Checked Then
            pnlData.Enabled = True
        Else
            pnlData.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Only non-empty selections are handled here. Clicks are also routed to ListFocus by
    ''' lvCounters_Click.
    ''' </summary>
    Private Sub lvCounters_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvCounters.SelectedIndexChanged
        If lvCounters.SelectedItems.Count > 0 Then
            ListFocus()
        End If

    End Sub

    ''' <summary>
    ''' Sets the edit controls for the list selection. It clears the tree selection so Add stays
    ''' disabled while a list row is being shown. One row loads its stored settings, and several
    ''' rows only allow Remove.
    ''' </summary>
    Private Sub ListFocus()
        'Update screen for counter selected in list view (one or more)
        btnAdd.Enabled = False
        ' With no selected node, trwCounters_AfterSelect skips TreeFocus, so the two focus
        ' routines do not call each other.
        trwCounters.SelectedNode = Nothing
        Select Case lvCounters.SelectedItems.Count
            Case 0
                'N.B.: For this application, Cntr Builder can only 
                'change one item so only 0 or 1 items possible
                btnUp.Enabled = False
                btnDown.Enabled = False
                btnRemove.Enabled = False
                pnlData.Enabled = False
                pnlFormat.Enabled = False
                stBarPnl1.Text = ""
                txtHelp.Text = ""
                chGraph.Enabled = False

            Case 1
                btnUp.Enabled = True
                btnDown.Enabled = True
                btnRemove.Enabled = True
                chGraph.Enabled = True

                pnlFormat.Enabled = True
                ' The row's Tag is the HealthCounter stored in the section collection.
                Dim c As HealthCounter = CType(lvCounters.SelectedItems(0).Tag, HealthCounter)
                'update screen with current values
                'namely number format and name format    

                txtNbrFormat.Text = c.NumbersFormat
                txtNameFormat.Text = c.NameFormat
                txtMax.Text = c.MaxValue
                txtYellow.Text = c.YellowValue
                txtRed.Text = c.RedValue
                chGraph.Checked = c.ShowGraph
                ' pnlData follows the stored flag even if setting chGraph raised no change event.
                pnlData.Enabled = c.ShowGraph

                ' An empty instance name picks the text without an instance part.
                If c.InstanceName = String.Empty Then
                    txtHelp.Text = "Category " & c.CategoryName & _
                               ", counter " & c.CounterName & _
                               vbCrLf & c.CounterHelp

                    stBar1.Panels(0).Text = c.CategoryName & ": " & c.CounterName
                Else
                    txtHelp.Text = "Category " & c.CategoryName & _
                                   ", counter " & c.CounterName & _
                                   ", instance " & c.InstanceName & _
                                   vbCrLf & c.CounterHelp

                    stBar1.Panels(0).Text = _
                           c.CategoryName & ": " & _
                           c.CounterName & " (" & _
                           c.InstanceName & ")"
                End If

            ' Several rows can be removed together, but their settings are not shown.
            Case Else
                btnUp.Enabled = False
                btnDown.Enabled = False
                btnRemove.Enabled = True
                pnlData.Enabled = False
                pnlFormat.Enabled = False
                stBarPnl1.Text = ""
                txtHelp.Text = ""
                chGraph.Enabled = False

        End Select

    End Sub


    ''' <summary>
    ''' Keeps the tree no wider than the form width minus 320, but only while that limit exceeds
    ''' 120. For example, an 800-wide form trims a 500-wide tree to 480, while a 400-wide form gives
    ''' a limit of 80 and nothing changes.
    ''' </summary>
    Private Sub trwCounters_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles trwCounters.Resize
        If trwCounters.Width > (Me.Width - 320) AndAlso _
            (Me.Width - 320) > 120 Then

            trwCounters.Width = Me.Width - 320

        End If

    End Sub

    ''' <summary>
    ''' Moves the single selected entry one place up in the section collection, rebuilds the list
    ''' and reselects the entry. It does nothing for the first row or when the selection is not
    ''' exactly one row.
    ''' </summary>
    Private Sub btnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUp.Click

        If lvCounters.SelectedItems.Count <> 1 Then Me.lvCounters.Focus() : Return

        'Position of row has changed
        'update collection and repopulate list
        'set focus after repopulation

        'get affected row
        Dim lvi As ListViewItem = lvCounters.SelectedItems(0)

        ' Row index equals collection index because PopulateList lists the collection in order.
        Dim pos As Integer = lvi.Index

        'if 1st row, just get out
        If pos = 0 Then lvCounters.Focus() : Return

        'get collection
        Dim hcc As HealthCntrsCollection

        Select Case cmbSection.SelectedIndex
            Case GroupId.General
                hcc = genCol
            Case GroupId.WebServer
                hcc = webCol
            Case GroupId.SqlServer
                hcc = sqlCol
        End Select

        'replace upper item by inserting affected item one position up
        hcc.Remove(CType(lvi.Tag, HealthCounter))
        ' For example, A,B,C with C at 2: removing it leaves A,B, and inserting it at 1 gives
        ' A,C,B.
        hcc.Insert(pos - 1, CType(lvi.Tag, HealthCounter))

        'repopulate list to reflect change
        PopulateList()
        lvCounters.Focus()

        'reselect and make visible most recently updated item
        Dim i As ListViewItem
        For Each i In lvCounters.Items
            ' PopulateList made new rows, so the moved entry is found by its HealthCounter
            ' reference.
            If i.Tag Is lvi.Tag Then
                i.Selected = True
                i.EnsureVisible()
                Return
            End If
        Next

    End Sub

    ''' <summary>
    ''' Moves the single selected entry one place down, the mirror of btnUp_Click. The last row
    ''' stays where it is.
    ''' </summary>
    Private Sub btnDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDown.Click

        If lvCounters.SelectedItems.Count <> 1 Then Me.lvCounters.Focus() : Return

        'Position of row has changed
        'update collection and repopulate list
        'set focus after repopulation

        'get affected row
        Dim lvi As ListViewItem = lvCounters.SelectedItems(0)
        Dim pos As Integer = lvi.Index

        'if last row, just get out
        If pos = lvCounters.Items.Count - 1 Then lvCounters.Focus() : Return

        'get collection
        Dim hcc As HealthCntrsCollection

        Select Case cmbSection.SelectedIndex
            Case GroupId.General
                hcc = genCol
            Case GroupId.WebServer
                hcc = webCol
            Case GroupId.SqlServer
                hcc = sqlCol
        End Select

        'replace lower item by inserting affected item one position down
        hcc.Remove(CType(lvi.Tag, HealthCounter))
        ' After the removal, the next item sits at pos. Inserting at pos + 1 puts the moved item
        ' after it. For example, A,B,C moving A: B,C, then B,A,C.
        hcc.Insert(pos + 1, CType(lvi.Tag, HealthCounter))

        'repopulate list to reflect change
        PopulateList()
        lvCounters.Focus()

        'reselect and make visible most recently updated item
        Dim i As ListViewItem
        ' PopulateList made new rows, so the moved entry is found by its HealthCounter reference
        ' and selected again.
        For Each i In lvCounters.Items
            If i.Tag Is lvi.Tag Then
                i.Selected = True
                i.EnsureVisible()
                Return
            End If
        Next

    End Sub

    ''' <summary>
    ''' Stores the checkbox under the current section. The -1 guard skips the write while the combo
    ''' has no selection.
    ''' </summary>
    Private Sub chShowSection_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chShowSection.CheckedChanged
        If cmbSection.SelectedIndex <> -1 Then
            ShowSection(cmbSection.SelectedIndex) = chShowSection.Checked
        End If
    End Sub

    ''' <summary>
    ''' Removes every selected entry from the current section's collection by object reference, then
    ''' rebuilds the list.
    ''' </summary>
    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        'delete selected cntr
        If lvCounters.SelectedItems.Count = 0 Then
            lvCounters.Focus() : Return
        End If

        Dim lvi As ListViewItem

        ' Only the collections change inside this loop. The list view is not touched until
        ' PopulateList, so the selection being enumerated stays intact.
        For Each lvi In lvCounters.SelectedItems
            Select Case cmbSection.SelectedIndex
                Case GroupId.General
                    genCol.Remove(CType(lvi.Tag, HealthCounter))
                Case GroupId.WebServer
                    webCol.Remove(CType(lvi.Tag, HealthCounter))
                Case GroupId.SqlServer
                    sqlCol.Remove(CType(lvi.Tag, HealthCounter))
            End Select
        Next

        'repopulate list to reflect change
        PopulateList()

        'update screen as necessary
        If lvCounters.SelectedItems.Count = 0 Then
            ' PopulateList recreated all rows, so no rows are selected at this point and ListFocus
            ' takes its zero-selection branch.
            btnRemove.Enabled = False
        End If
        ListFocus()
    End Sub

    ''' <summary>
    ''' After confirmation, replaces the current section's collection with the default list, built
    ''' with help read for the machine in txtServer. As with every edit, prfMgr only sees it after
    ''' OK.
    ''' </summary>
    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        'restore default list
        Dim rsp As DialogResult
        rsp = MessageBox.Show( _
            "Are you sure you want to reset counters to default list for this section?", _
                             "Confirm", MessageBoxButtons.OKCancel, _
                             MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

        If rsp <> DialogResult.OK Then Return

        Cursor.Current = Cursors.WaitCursor

        Dim hcc As HealthCntrsCollection
        ' The new collection replaces the variable itself, so the old collection object is no
        ' longer used by the form.
        hcc = ResetDefaultCollection(cmbSection.SelectedIndex, txtServer.Text())

        Select Case cmbSection.SelectedIndex
            Case GroupId.General
                genCol = hcc
            Case GroupId.WebServer
                webCol = hcc
            Case GroupId.SqlServer
                sqlCol = hcc
        End Select

        PopulateList()
        ListFocus()
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Builds the default list for one section, in the order shown. Each list starts with an entry
    ''' built from a single string. An unknown colID returns an empty collection.
    ''' </summary>
    Public Shared Function ResetDefaultCollection(ByVal colID As Integer) _
                        As HealthCntrsCollection

        'retrieve default counter settings for reset of collections
        Dim hcc As New HealthCntrsCollection

        Select Case colID
            Case GroupId.General
                hcc.Add(New HealthCounter("General"))
                ' The arguments follow the order used in btnAdd_Click: category, counter,
                ' instance, max, yellow, red, number format. Entries with only a format give no
                ' thresholds.
                hcc.Add(New HealthCounter("Processor", "% Processor Time", "_Total", 100, 50, 90, "{0:0.00}%"))
                hcc.Add(New HealthCounter("Memory", "Available MBytes", "", 100, 64, 10, "{0:0.00} MBytes"))
                hcc.Add(New HealthCounter("LogicalDisk", "% Free Space", "", 100, 50, 10, "{0:0.0}%"))
                hcc.Add(New HealthCounter("PhysicalDisk", "% Disk Read Time", "", 100, 200, 200, "{0:0.0}%"))
                hcc.Add(New HealthCounter("PhysicalDisk", "% Disk Write Time", "", 100, 200, 200, "{0:0.0}%"))
                hcc.Add(New HealthCounter("Network Interface", "Bytes Total/sec", "", "{0:0} Bytes/sec"))

            Case GroupId.WebServer
                hcc.Add(New HealthCounter("ASP.NET"))
                hcc.Add(New HealthCounter("ASP.NET Applications", "Requests/Sec", "__Total__", "{0:0.##}"))
                hcc.Add(New HealthCounter("ASP.NET", "Requests Queued", "", "{0:0}"))
                hcc.Add(New HealthCounter("ASP.NET Applications", "Errors Total", "__Total__", "{0:0.##}"))
                hcc.Add(New HealthCounter("ASP.NET", "Application Restarts", "", "{0:0}"))


            Case GroupId.SqlServer
                hcc.Add(New HealthCounter("SQL Server"))
                hcc.Add(New HealthCounter("SQLServer:Memory Manager", "Total Server Memory (KB)", "", "{0:0} KB"))
                hcc.Add(New HealthCounter("SQLServer:Buffer Manager", "Buffer cache hit ratio", "", 100, 90, 70, "{0:0.0}%"))
                hcc.Add(New HealthCounter("SQLServer:SQL Statistics", "Batch Requests/sec", "", "{0:0.##}"))
                hcc.Add(New HealthCounter("SQLServer:Locks", "Average Wait Time (ms)", "", "{0:0.###} ms"))

        End Select
        Return hcc

    End Function

    ''' <summary>
    ''' Same defaults, but GetHelp is called on every entry with the given machine name before the
    ''' list is returned. PopulateList colours red any entry whose CounterHelp is still Nothing.
    ''' </summary>
    Public Shared Function ResetDefaultCollection(ByVal colID As Integer, ByVal machineName As String) _
                        As HealthCntrsCollection

        Dim hcc As HealthCntrsCollection = ResetDefaultCollection(colID)
        Dim c As HealthCounter

        For Each c In hcc
            c.GetHelp(machineName)
        Next

        Return hcc

    End Function

    ''' <summary>
    ''' Clicking the already selected node raises no AfterSelect, so the click refreshes the
    ''' controls itself, for example after the list took focus.
    ''' </summary>
    Private Sub trwCounters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles trwCounters.Click
        TreeFocus()
    End Sub


    ''' <summary>
    ''' Clicking a row refreshes the controls even when the selection did not change, such as after
    ''' the tree took focus.
    ''' </summary>
    Private Sub lvCounters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvCounters.Click
        ListFocus()
    End Sub

    ''' <summary>
    ''' The only handler that writes back to prfMgr. It hands over the three working collections and
    ''' the three show flags, including any collection that btnReset_Click replaced.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        prfMgr.GeneralCounters = genCol
        prfMgr.WebServerCounters = webCol
        prfMgr.SqlServerCounters = sqlCol
        prfMgr.ShowGeneralSection = ShowSection(GroupId.General)
        prfMgr.ShowWebSection = ShowSection(GroupId.WebServer)
        prfMgr.ShowSqlSection = ShowSection(GroupId.SqlServer)

    End Sub


End Class
