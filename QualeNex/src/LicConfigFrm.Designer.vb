Partial Class LicConfigFrm : Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

   'Form overrides dispose to clean up the component list.
   Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
       If disposing Then
           If Not (components Is Nothing) Then
               components.Dispose()
           End If
       End If
       MyBase.Dispose(disposing)
   End Sub

   Friend WithEvents lblFile As System.Windows.Forms.Label
   Friend WithEvents Label6 As System.Windows.Forms.Label
   Friend WithEvents txtLicTo As System.Windows.Forms.TextBox
   Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
   Friend WithEvents Label3 As System.Windows.Forms.Label
   Friend WithEvents btnCancel As System.Windows.Forms.Button
   Friend WithEvents txtLicKey As System.Windows.Forms.TextBox
   Friend WithEvents btnClear As System.Windows.Forms.Button
   Friend WithEvents opf As System.Windows.Forms.OpenFileDialog
   Friend WithEvents btnHelp As System.Windows.Forms.Button
   Friend WithEvents Label1 As System.Windows.Forms.Label
   Friend WithEvents btnSave As System.Windows.Forms.Button
   Friend WithEvents cmbControls As System.Windows.Forms.ComboBox
   'NOTE: The following procedure is required by the Windows Form Designer
   'It can be modified using the Windows Form Designer.  
   'Do not modify it using the code editor.
   Private components As System.ComponentModel.IContainer

<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
	Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(LicConfigFrm))
       Me.lblFile = New System.Windows.Forms.Label()
       Me.Label6 = New System.Windows.Forms.Label()
       Me.btnSave = New System.Windows.Forms.Button()
       Me.btnClear = New System.Windows.Forms.Button()
       Me.txtLicKey = New System.Windows.Forms.TextBox()
       Me.txtLicTo = New System.Windows.Forms.TextBox()
       Me.Label3 = New System.Windows.Forms.Label()
       Me.Label1 = New System.Windows.Forms.Label()
       Me.opf = New System.Windows.Forms.OpenFileDialog()
       Me.cmbControls = New System.Windows.Forms.ComboBox()
       Me.btnCancel = New System.Windows.Forms.Button()
       Me.btnHelp = New System.Windows.Forms.Button()
       Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider()
       Me.SuspendLayout()
       '
       'lblFile
       '
       Me.lblFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
           Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
       Me.lblFile.Location = New System.Drawing.Point(8, 40)
       Me.lblFile.Name = "lblFile"
       Me.lblFile.Size = New System.Drawing.Size(464, 56)
       Me.lblFile.TabIndex = 27
       Me.lblFile.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
       '
       'Label6
       '
       Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
       Me.Label6.Location = New System.Drawing.Point(8, 8)
       Me.Label6.Name = "Label6"
       Me.Label6.Size = New System.Drawing.Size(216, 24)
       Me.Label6.TabIndex = 26
       Me.Label6.Text = "Configure production License for:"
       Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
       '
       'btnSave
       '
       Me.btnSave.Anchor = System.Windows.Forms.AnchorStyles.Bottom
       Me.btnSave.Location = New System.Drawing.Point(328, 160)
       Me.btnSave.Name = "btnSave"
       Me.btnSave.Size = New System.Drawing.Size(120, 24)
       Me.btnSave.TabIndex = 2
       Me.btnSave.Text = "Update .config file"
       '
       'btnClear
       '
       Me.btnClear.Anchor = System.Windows.Forms.AnchorStyles.Bottom
       Me.btnClear.Location = New System.Drawing.Point(224, 160)
       Me.btnClear.Name = "btnClear"
       Me.btnClear.Size = New System.Drawing.Size(88, 24)
       Me.btnClear.TabIndex = 5
       Me.btnClear.Text = "Clear Settings"
       '
       'txtLicKey
       '
       Me.txtLicKey.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
           Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
       Me.txtLicKey.Location = New System.Drawing.Point(80, 128)
       Me.txtLicKey.Name = "txtLicKey"
       Me.txtLicKey.Size = New System.Drawing.Size(384, 20)
       Me.txtLicKey.TabIndex = 1
       Me.txtLicKey.Text = ""
       '
       'txtLicTo
       '
       Me.txtLicTo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
           Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
       Me.txtLicTo.Location = New System.Drawing.Point(80, 104)
       Me.txtLicTo.Name = "txtLicTo"
       Me.txtLicTo.Size = New System.Drawing.Size(384, 20)
       Me.txtLicTo.TabIndex = 0
       Me.txtLicTo.Text = ""
       '
       'Label3
       '
       Me.Label3.Location = New System.Drawing.Point(8, 130)
       Me.Label3.Name = "Label3"
       Me.Label3.Size = New System.Drawing.Size(96, 16)
       Me.Label3.TabIndex = 17
       Me.Label3.Text = "License Key:"
       '
       'Label1
       '
       Me.Label1.Location = New System.Drawing.Point(8, 106)
       Me.Label1.Name = "Label1"
       Me.Label1.Size = New System.Drawing.Size(72, 16)
       Me.Label1.TabIndex = 14
       Me.Label1.Text = "Licensed To:"
       '
       'opf
       '
       Me.opf.FileName = "Web.config"
       Me.opf.Filter = "config files (*.config)|*.config|All files (*.*)|*.*"
       Me.opf.ShowHelp = True
       Me.opf.Title = "Select web.config or machine.config file"
       '
       'cmbControls
       '
       Me.cmbControls.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
           Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
       Me.cmbControls.Items.AddRange(New Object() {"All QualeNex", "VelrizaGrid", "VelrizaHumanTest", "VelrizaImage", "VelrizaNote", "VelrizaOnceValidator", "VelrizaSureLink (Button)"})
       Me.cmbControls.Location = New System.Drawing.Point(224, 8)
       Me.cmbControls.Name = "cmbControls"
       Me.cmbControls.Size = New System.Drawing.Size(240, 21)
       Me.cmbControls.TabIndex = 6
       Me.cmbControls.Text = "--- select control ---"
       '
       'btnCancel
       '
       Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
       Me.btnCancel.Location = New System.Drawing.Point(112, 160)
       Me.btnCancel.Name = "btnCancel"
       Me.btnCancel.Size = New System.Drawing.Size(72, 24)
       Me.btnCancel.TabIndex = 4
       Me.btnCancel.Text = "Cancel"
       '
       'btnHelp
       '
       Me.btnHelp.Location = New System.Drawing.Point(32, 160)
       Me.btnHelp.Name = "btnHelp"
       Me.btnHelp.Size = New System.Drawing.Size(64, 24)
       Me.btnHelp.TabIndex = 3
       Me.btnHelp.Text = "Help"
       '
       'ErrorProvider1
       '
       Me.ErrorProvider1.ContainerControl = Me
       '
       'LicConfigFrm
       '
       Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
       Me.ClientSize = New System.Drawing.Size(480, 188)
       Me.Controls.Add(Me.btnHelp)
       Me.Controls.Add(Me.btnCancel)
       Me.Controls.Add(Me.cmbControls)
       Me.Controls.Add(Me.lblFile)
       Me.Controls.Add(Me.Label6)
       Me.Controls.Add(Me.btnSave)
       Me.Controls.Add(Me.btnClear)
       Me.Controls.Add(Me.txtLicKey)
       Me.Controls.Add(Me.txtLicTo)
       Me.Controls.Add(Me.Label3)
       Me.Controls.Add(Me.Label1)
       Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
       Me.MaximizeBox = False
       Me.MaximumSize = New System.Drawing.Size(1000, 216)
       Me.MinimizeBox = False
       Me.MinimumSize = New System.Drawing.Size(488, 216)
       Me.Name = "LicConfigFrm"
       Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
       Me.Text = "Configure Production License"
       Me.ResumeLayout(False)

   End Sub

#End Region

End Class
