Partial Class HealthCntrBuilder
    Inherits System.Windows.Forms.Form

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtServer As System.Windows.Forms.TextBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents trwCounters As System.Windows.Forms.TreeView
    Friend WithEvents cmbSection As System.Windows.Forms.ComboBox
    Friend WithEvents lvCounters As System.Windows.Forms.ListView
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents txtHelp As System.Windows.Forms.TextBox
    Friend WithEvents pnlData As System.Windows.Forms.Panel
    Friend WithEvents txtRed As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtYellow As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtMax As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chShowSection As System.Windows.Forms.CheckBox
    Friend WithEvents stBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents chGraph As System.Windows.Forms.CheckBox
    Friend WithEvents stBarPnl1 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents btnUp As System.Windows.Forms.Button
    Friend WithEvents btnDown As System.Windows.Forms.Button
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents pnlFormat As System.Windows.Forms.Panel
    Friend WithEvents txtNameFormat As System.Windows.Forms.TextBox
    Friend WithEvents txtNbrFormat As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.stBar1 = New System.Windows.Forms.StatusBar
        Me.stBarPnl1 = New System.Windows.Forms.StatusBarPanel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.btnUpdate = New System.Windows.Forms.Button
        Me.txtServer = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.pnlFormat = New System.Windows.Forms.Panel
        Me.txtNameFormat = New System.Windows.Forms.TextBox
        Me.txtNbrFormat = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnDown = New System.Windows.Forms.Button
        Me.btnUp = New System.Windows.Forms.Button
        Me.chGraph = New System.Windows.Forms.CheckBox
        Me.chShowSection = New System.Windows.Forms.CheckBox
        Me.pnlData = New System.Windows.Forms.Panel
        Me.txtRed = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtYellow = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtMax = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtHelp = New System.Windows.Forms.TextBox
        Me.btnReset = New System.Windows.Forms.Button
        Me.btnAdd = New System.Windows.Forms.Button
        Me.btnRemove = New System.Windows.Forms.Button
        Me.lvCounters = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader
        Me.cmbSection = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.trwCounters = New System.Windows.Forms.TreeView
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider
        CType(Me.stBarPnl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.pnlFormat.SuspendLayout()
        Me.pnlData.SuspendLayout()
        Me.SuspendLayout()
        '
        'stBar1
        '
        Me.stBar1.Location = New System.Drawing.Point(0, 364)
        Me.stBar1.Name = "stBar1"
        Me.stBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.stBarPnl1})
        Me.stBar1.ShowPanels = True
        Me.stBar1.Size = New System.Drawing.Size(490, 22)
        Me.stBar1.TabIndex = 3
        Me.stBar1.Text = "StatusBar1"
        '
        'stBarPnl1
        '
        Me.stBarPnl1.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.stBarPnl1.Text = "Ready"
        Me.stBarPnl1.Width = 474
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnUpdate)
        Me.Panel1.Controls.Add(Me.txtServer)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(490, 32)
        Me.Panel1.TabIndex = 4
        '
        'btnUpdate
        '
        Me.btnUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUpdate.Location = New System.Drawing.Point(333, 5)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(82, 20)
        Me.btnUpdate.TabIndex = 1
        Me.btnUpdate.Text = "Get Counters"
        '
        'txtServer
        '
        Me.txtServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtServer.Location = New System.Drawing.Point(96, 5)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.Size = New System.Drawing.Size(232, 20)
        Me.txtServer.TabIndex = 0
        Me.txtServer.Text = ""
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(24, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Server Name"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Panel3)
        Me.Panel2.Controls.Add(Me.Splitter1)
        Me.Panel2.Controls.Add(Me.trwCounters)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 32)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(490, 332)
        Me.Panel2.TabIndex = 5
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.pnlFormat)
        Me.Panel3.Controls.Add(Me.btnCancel)
        Me.Panel3.Controls.Add(Me.btnOK)
        Me.Panel3.Controls.Add(Me.btnDown)
        Me.Panel3.Controls.Add(Me.btnUp)
        Me.Panel3.Controls.Add(Me.chGraph)
        Me.Panel3.Controls.Add(Me.chShowSection)
        Me.Panel3.Controls.Add(Me.pnlData)
        Me.Panel3.Controls.Add(Me.txtHelp)
        Me.Panel3.Controls.Add(Me.btnReset)
        Me.Panel3.Controls.Add(Me.btnAdd)
        Me.Panel3.Controls.Add(Me.btnRemove)
        Me.Panel3.Controls.Add(Me.lvCounters)
        Me.Panel3.Controls.Add(Me.cmbSection)
        Me.Panel3.Controls.Add(Me.Label2)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(171, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(319, 332)
        Me.Panel3.TabIndex = 2
        '
        'pnlFormat
        '
        Me.pnlFormat.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlFormat.Controls.Add(Me.txtNameFormat)
        Me.pnlFormat.Controls.Add(Me.txtNbrFormat)
        Me.pnlFormat.Controls.Add(Me.Label7)
        Me.pnlFormat.Controls.Add(Me.Label6)
        Me.pnlFormat.Location = New System.Drawing.Point(5, 216)
        Me.pnlFormat.Name = "pnlFormat"
        Me.pnlFormat.Size = New System.Drawing.Size(247, 49)
        Me.pnlFormat.TabIndex = 18
        '
        'txtNameFormat
        '
        Me.txtNameFormat.Location = New System.Drawing.Point(81, 25)
        Me.txtNameFormat.Name = "txtNameFormat"
        Me.txtNameFormat.Size = New System.Drawing.Size(159, 20)
        Me.txtNameFormat.TabIndex = 25
        Me.txtNameFormat.Text = ""
        '
        'txtNbrFormat
        '
        Me.txtNbrFormat.Location = New System.Drawing.Point(81, 4)
        Me.txtNbrFormat.Name = "txtNbrFormat"
        Me.txtNbrFormat.Size = New System.Drawing.Size(159, 20)
        Me.txtNbrFormat.TabIndex = 24
        Me.txtNbrFormat.Text = ""
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(5, 28)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(73, 16)
        Me.Label7.TabIndex = 23
        Me.Label7.Text = "Name format"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(5, 7)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(84, 16)
        Me.Label6.TabIndex = 22
        Me.Label6.Text = "Number format"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(244, 303)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(71, 24)
        Me.btnCancel.TabIndex = 17
        Me.btnCancel.Text = "Cancel"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(244, 274)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(71, 24)
        Me.btnOK.TabIndex = 16
        Me.btnOK.Text = "OK"
        '
        'btnDown
        '
        Me.btnDown.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnDown.Enabled = False
        Me.btnDown.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnDown.Font = New System.Drawing.Font("Wingdings", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.btnDown.Location = New System.Drawing.Point(301, 81)
        Me.btnDown.Name = "btnDown"
        Me.btnDown.Size = New System.Drawing.Size(18, 23)
        Me.btnDown.TabIndex = 15
        Me.btnDown.Text = "â"
        '
        'btnUp
        '
        Me.btnUp.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnUp.Enabled = False
        Me.btnUp.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnUp.Font = New System.Drawing.Font("Wingdings", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.btnUp.Location = New System.Drawing.Point(301, 48)
        Me.btnUp.Name = "btnUp"
        Me.btnUp.Size = New System.Drawing.Size(18, 23)
        Me.btnUp.TabIndex = 14
        Me.btnUp.Text = "á"
        '
        'chGraph
        '
        Me.chGraph.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chGraph.Enabled = False
        Me.chGraph.Location = New System.Drawing.Point(167, 196)
        Me.chGraph.Name = "chGraph"
        Me.chGraph.Size = New System.Drawing.Size(60, 14)
        Me.chGraph.TabIndex = 8
        Me.chGraph.Text = "Graph"
        '
        'chShowSection
        '
        Me.chShowSection.Checked = True
        Me.chShowSection.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chShowSection.Location = New System.Drawing.Point(257, 6)
        Me.chShowSection.Name = "chShowSection"
        Me.chShowSection.Size = New System.Drawing.Size(58, 17)
        Me.chShowSection.TabIndex = 4
        Me.chShowSection.Text = "Show"
        '
        'pnlData
        '
        Me.pnlData.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlData.Controls.Add(Me.txtRed)
        Me.pnlData.Controls.Add(Me.Label5)
        Me.pnlData.Controls.Add(Me.txtYellow)
        Me.pnlData.Controls.Add(Me.Label4)
        Me.pnlData.Controls.Add(Me.txtMax)
        Me.pnlData.Controls.Add(Me.Label3)
        Me.pnlData.Enabled = False
        Me.pnlData.Location = New System.Drawing.Point(5, 263)
        Me.pnlData.Name = "pnlData"
        Me.pnlData.Size = New System.Drawing.Size(141, 68)
        Me.pnlData.TabIndex = 14
        '
        'txtRed
        '
        Me.txtRed.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtRed.Location = New System.Drawing.Point(80, 43)
        Me.txtRed.Name = "txtRed"
        Me.txtRed.Size = New System.Drawing.Size(52, 20)
        Me.txtRed.TabIndex = 12
        Me.txtRed.Text = ""
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label5.Location = New System.Drawing.Point(4, 46)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(64, 16)
        Me.Label5.TabIndex = 17
        Me.Label5.Text = "Red Value"
        '
        'txtYellow
        '
        Me.txtYellow.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtYellow.Location = New System.Drawing.Point(80, 22)
        Me.txtYellow.Name = "txtYellow"
        Me.txtYellow.Size = New System.Drawing.Size(52, 20)
        Me.txtYellow.TabIndex = 11
        Me.txtYellow.Text = ""
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.Location = New System.Drawing.Point(4, 25)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(72, 16)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "Yellow Value"
        '
        'txtMax
        '
        Me.txtMax.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtMax.Location = New System.Drawing.Point(80, 1)
        Me.txtMax.Name = "txtMax"
        Me.txtMax.Size = New System.Drawing.Size(52, 20)
        Me.txtMax.TabIndex = 10
        Me.txtMax.Text = ""
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label3.Location = New System.Drawing.Point(4, 4)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(64, 16)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "Max Value"
        '
        'txtHelp
        '
        Me.txtHelp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHelp.BackColor = System.Drawing.SystemColors.Control
        Me.txtHelp.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtHelp.Location = New System.Drawing.Point(2, 120)
        Me.txtHelp.Multiline = True
        Me.txtHelp.Name = "txtHelp"
        Me.txtHelp.ReadOnly = True
        Me.txtHelp.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtHelp.Size = New System.Drawing.Size(316, 61)
        Me.txtHelp.TabIndex = 13
        Me.txtHelp.TabStop = False
        Me.txtHelp.Text = ""
        '
        'btnReset
        '
        Me.btnReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReset.Location = New System.Drawing.Point(262, 191)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(51, 24)
        Me.btnReset.TabIndex = 9
        Me.btnReset.Text = "Reset"
        '
        'btnAdd
        '
        Me.btnAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAdd.Enabled = False
        Me.btnAdd.Location = New System.Drawing.Point(75, 191)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(80, 24)
        Me.btnAdd.TabIndex = 7
        Me.btnAdd.Text = "Add"
        '
        'btnRemove
        '
        Me.btnRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRemove.Enabled = False
        Me.btnRemove.Location = New System.Drawing.Point(6, 191)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(59, 24)
        Me.btnRemove.TabIndex = 6
        Me.btnRemove.Text = "Remove"
        '
        'lvCounters
        '
        Me.lvCounters.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvCounters.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lvCounters.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4})
        Me.lvCounters.FullRowSelect = True
        Me.lvCounters.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvCounters.HideSelection = False
        Me.lvCounters.Location = New System.Drawing.Point(0, 29)
        Me.lvCounters.Name = "lvCounters"
        Me.lvCounters.Size = New System.Drawing.Size(299, 88)
        Me.lvCounters.TabIndex = 5
        Me.lvCounters.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Category"
        Me.ColumnHeader1.Width = 100
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Counter"
        Me.ColumnHeader2.Width = 90
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Instance"
        Me.ColumnHeader3.Width = 55
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Graph"
        Me.ColumnHeader4.Width = 50
        '
        'cmbSection
        '
        Me.cmbSection.Items.AddRange(New Object() {"General", "Web Server", "SQL Server"})
        Me.cmbSection.Location = New System.Drawing.Point(58, 4)
        Me.cmbSection.Name = "cmbSection"
        Me.cmbSection.Size = New System.Drawing.Size(188, 21)
        Me.cmbSection.TabIndex = 3
        Me.cmbSection.Text = "ComboBox1"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(56, 16)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Section"
        '
        'Splitter1
        '
        Me.Splitter1.Location = New System.Drawing.Point(168, 0)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(3, 332)
        Me.Splitter1.TabIndex = 1
        Me.Splitter1.TabStop = False
        '
        'trwCounters
        '
        Me.trwCounters.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.trwCounters.Dock = System.Windows.Forms.DockStyle.Left
        Me.trwCounters.HideSelection = False
        Me.trwCounters.ImageIndex = -1
        Me.trwCounters.Location = New System.Drawing.Point(0, 0)
        Me.trwCounters.Name = "trwCounters"
        Me.trwCounters.SelectedImageIndex = -1
        Me.trwCounters.Size = New System.Drawing.Size(168, 332)
        Me.trwCounters.TabIndex = 2
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'HealthCntrBuilder
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(490, 386)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.stBar1)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(498, 413)
        Me.Name = "HealthCntrBuilder"
        Me.Text = "CntrBuilder"
        CType(Me.stBarPnl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.pnlFormat.ResumeLayout(False)
        Me.pnlData.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
