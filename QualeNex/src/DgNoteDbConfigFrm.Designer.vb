Partial Class DgNoteDbConfigFrm
  Inherits System.Windows.Forms.Form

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

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents txtConnStr As System.Windows.Forms.TextBox
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents Label3 As System.Windows.Forms.Label
  Friend WithEvents Label4 As System.Windows.Forms.Label
  Friend WithEvents Label5 As System.Windows.Forms.Label
  Friend WithEvents btnClear As System.Windows.Forms.Button
  Friend WithEvents btnUpdate As System.Windows.Forms.Button
  Friend WithEvents Label6 As System.Windows.Forms.Label
  Friend WithEvents txtTableName As System.Windows.Forms.TextBox
  Friend WithEvents txtUserIdClmn As System.Windows.Forms.TextBox
  Friend WithEvents txtPageIdClmn As System.Windows.Forms.TextBox
  Friend WithEvents txtNotesClmn As System.Windows.Forms.TextBox
  Friend WithEvents opf As System.Windows.Forms.OpenFileDialog
  Friend WithEvents lblFile As System.Windows.Forms.Label
  Friend WithEvents btnCancel As System.Windows.Forms.Button
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(DgNoteDbConfigFrm))
    Me.Label1 = New System.Windows.Forms.Label
    Me.txtConnStr = New System.Windows.Forms.TextBox
    Me.Label2 = New System.Windows.Forms.Label
    Me.Label3 = New System.Windows.Forms.Label
    Me.Label4 = New System.Windows.Forms.Label
    Me.Label5 = New System.Windows.Forms.Label
    Me.txtTableName = New System.Windows.Forms.TextBox
    Me.txtUserIdClmn = New System.Windows.Forms.TextBox
    Me.txtPageIdClmn = New System.Windows.Forms.TextBox
    Me.txtNotesClmn = New System.Windows.Forms.TextBox
    Me.btnClear = New System.Windows.Forms.Button
    Me.btnUpdate = New System.Windows.Forms.Button
    Me.Label6 = New System.Windows.Forms.Label
    Me.opf = New System.Windows.Forms.OpenFileDialog
    Me.lblFile = New System.Windows.Forms.Label
    Me.btnCancel = New System.Windows.Forms.Button
    Me.SuspendLayout()
    '
    'Label1
    '
    Me.Label1.Location = New System.Drawing.Point(8, 58)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(104, 16)
    Me.Label1.TabIndex = 0
    Me.Label1.Text = "Connection String:"
    '
    'txtConnStr
    '
    Me.txtConnStr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtConnStr.Location = New System.Drawing.Point(104, 56)
    Me.txtConnStr.Name = "txtConnStr"
    Me.txtConnStr.Size = New System.Drawing.Size(368, 20)
    Me.txtConnStr.TabIndex = 1
    Me.txtConnStr.Text = ""
    '
    'Label2
    '
    Me.Label2.Location = New System.Drawing.Point(8, 90)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(96, 16)
    Me.Label2.TabIndex = 2
    Me.Label2.Text = "Table Name:"
    '
    'Label3
    '
    Me.Label3.Location = New System.Drawing.Point(8, 122)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(96, 16)
    Me.Label3.TabIndex = 3
    Me.Label3.Text = "UserID column:"
    '
    'Label4
    '
    Me.Label4.Location = New System.Drawing.Point(8, 154)
    Me.Label4.Name = "Label4"
    Me.Label4.Size = New System.Drawing.Size(96, 16)
    Me.Label4.TabIndex = 4
    Me.Label4.Text = "PageID Column:"
    '
    'Label5
    '
    Me.Label5.Location = New System.Drawing.Point(8, 186)
    Me.Label5.Name = "Label5"
    Me.Label5.Size = New System.Drawing.Size(96, 16)
    Me.Label5.TabIndex = 5
    Me.Label5.Text = "Notes column:"
    '
    'txtTableName
    '
    Me.txtTableName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtTableName.Location = New System.Drawing.Point(104, 88)
    Me.txtTableName.Name = "txtTableName"
    Me.txtTableName.Size = New System.Drawing.Size(368, 20)
    Me.txtTableName.TabIndex = 6
    Me.txtTableName.Text = ""
    '
    'txtUserIdClmn
    '
    Me.txtUserIdClmn.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtUserIdClmn.Location = New System.Drawing.Point(104, 120)
    Me.txtUserIdClmn.Name = "txtUserIdClmn"
    Me.txtUserIdClmn.Size = New System.Drawing.Size(368, 20)
    Me.txtUserIdClmn.TabIndex = 7
    Me.txtUserIdClmn.Text = ""
    '
    'txtPageIdClmn
    '
    Me.txtPageIdClmn.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtPageIdClmn.Location = New System.Drawing.Point(104, 152)
    Me.txtPageIdClmn.Name = "txtPageIdClmn"
    Me.txtPageIdClmn.Size = New System.Drawing.Size(368, 20)
    Me.txtPageIdClmn.TabIndex = 8
    Me.txtPageIdClmn.Text = ""
    '
    'txtNotesClmn
    '
    Me.txtNotesClmn.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtNotesClmn.Location = New System.Drawing.Point(104, 184)
    Me.txtNotesClmn.Name = "txtNotesClmn"
    Me.txtNotesClmn.Size = New System.Drawing.Size(368, 20)
    Me.txtNotesClmn.TabIndex = 9
    Me.txtNotesClmn.Text = ""
    '
    'btnClear
    '
    Me.btnClear.Anchor = System.Windows.Forms.AnchorStyles.Bottom
    Me.btnClear.Location = New System.Drawing.Point(176, 216)
    Me.btnClear.Name = "btnClear"
    Me.btnClear.Size = New System.Drawing.Size(88, 24)
    Me.btnClear.TabIndex = 10
    Me.btnClear.Text = "Clear Settings"
    '
    'btnUpdate
    '
    Me.btnUpdate.Anchor = System.Windows.Forms.AnchorStyles.Bottom
    Me.btnUpdate.Location = New System.Drawing.Point(296, 216)
    Me.btnUpdate.Name = "btnUpdate"
    Me.btnUpdate.Size = New System.Drawing.Size(120, 24)
    Me.btnUpdate.TabIndex = 11
    Me.btnUpdate.Text = "Update Web.config"
    '
    'Label6
    '
    Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label6.Location = New System.Drawing.Point(16, 0)
    Me.Label6.Name = "Label6"
    Me.Label6.Size = New System.Drawing.Size(456, 24)
    Me.Label6.TabIndex = 12
    Me.Label6.Text = "Configure database settings for all VelrizaNote  controls"
    Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'opf
    '
    Me.opf.FileName = "Web.config"
    Me.opf.Filter = "config files (*.config)|*.config|All files (*.*)|*.*"
    Me.opf.Title = "Select web.config or machine.config file"
    '
    'lblFile
    '
    Me.lblFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblFile.Location = New System.Drawing.Point(8, 32)
    Me.lblFile.Name = "lblFile"
    Me.lblFile.Size = New System.Drawing.Size(464, 16)
    Me.lblFile.TabIndex = 13
    '
    'btnCancel
    '
    Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
    Me.btnCancel.Location = New System.Drawing.Point(64, 216)
    Me.btnCancel.Name = "btnCancel"
    Me.btnCancel.Size = New System.Drawing.Size(72, 24)
    Me.btnCancel.TabIndex = 14
    Me.btnCancel.Text = "Cancel"
    '
    'DgNoteDbConfigFrm
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.ClientSize = New System.Drawing.Size(480, 245)
    Me.Controls.Add(Me.btnCancel)
    Me.Controls.Add(Me.lblFile)
    Me.Controls.Add(Me.Label6)
    Me.Controls.Add(Me.btnUpdate)
    Me.Controls.Add(Me.btnClear)
    Me.Controls.Add(Me.txtNotesClmn)
    Me.Controls.Add(Me.txtPageIdClmn)
    Me.Controls.Add(Me.txtUserIdClmn)
    Me.Controls.Add(Me.txtTableName)
    Me.Controls.Add(Me.txtConnStr)
    Me.Controls.Add(Me.Label5)
    Me.Controls.Add(Me.Label4)
    Me.Controls.Add(Me.Label3)
    Me.Controls.Add(Me.Label2)
    Me.Controls.Add(Me.Label1)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MaximizeBox = False
    Me.MaximumSize = New System.Drawing.Size(1000, 300)
    Me.MinimizeBox = False
    Me.MinimumSize = New System.Drawing.Size(488, 270)
    Me.Name = "DgNoteDbConfigFrm"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "VelrizaNote Database settings"
    Me.ResumeLayout(False)

  End Sub

End Class
