<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HttpConnConfigFrm
  Inherits System.Windows.Forms.Form

  'Form overrides dispose to clean up the component list.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  Friend WithEvents opf As System.Windows.Forms.OpenFileDialog

  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents btnSave As System.Windows.Forms.Button

  Friend WithEvents nudNumber As System.Windows.Forms.NumericUpDown

  Friend WithEvents lblFile As System.Windows.Forms.Label

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(HttpConnConfigFrm))
    Me.opf = New System.Windows.Forms.OpenFileDialog
    Me.Label1 = New System.Windows.Forms.Label
    Me.nudNumber = New System.Windows.Forms.NumericUpDown
    Me.btnSave = New System.Windows.Forms.Button
    Me.lblFile = New System.Windows.Forms.Label
    CType(Me.nudNumber, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'opf
    '
    Me.opf.FileName = "Web.config"
    Me.opf.Filter = "config files (*.config)|*.config|All files (*.*)|*.*"
    Me.opf.Title = "Select web.config or machine.config file"
    '
    'Label1
    '
    Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Top
    Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label1.Location = New System.Drawing.Point(16, 48)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(344, 32)
    Me.Label1.TabIndex = 0
    Me.Label1.Text = "Configure the maximum number of connections to an Internet host:"
    Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'nudNumber
    '
    Me.nudNumber.Anchor = System.Windows.Forms.AnchorStyles.Top
    Me.nudNumber.Location = New System.Drawing.Point(368, 56)
    Me.nudNumber.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
    Me.nudNumber.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
    Me.nudNumber.Name = "nudNumber"
    Me.nudNumber.Size = New System.Drawing.Size(56, 20)
    Me.nudNumber.TabIndex = 1
    Me.nudNumber.Value = New Decimal(New Integer() {40, 0, 0, 0})
    '
    'btnSave
    '
    Me.btnSave.Anchor = System.Windows.Forms.AnchorStyles.Bottom
    Me.btnSave.Location = New System.Drawing.Point(149, 90)
    Me.btnSave.Name = "btnSave"
    Me.btnSave.Size = New System.Drawing.Size(120, 24)
    Me.btnSave.TabIndex = 27
    Me.btnSave.Text = "Update .config file"
    '
    'lblFile
    '
    Me.lblFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblFile.Location = New System.Drawing.Point(8, 16)
    Me.lblFile.Name = "lblFile"
    Me.lblFile.Size = New System.Drawing.Size(416, 16)
    Me.lblFile.TabIndex = 28
    Me.lblFile.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'HttpConnConfigFrm
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.ClientSize = New System.Drawing.Size(434, 126)
    Me.Controls.Add(Me.lblFile)
    Me.Controls.Add(Me.btnSave)
    Me.Controls.Add(Me.nudNumber)
    Me.Controls.Add(Me.Label1)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MaximizeBox = False
    Me.MaximumSize = New System.Drawing.Size(1000, 154)
    Me.MinimizeBox = False
    Me.MinimumSize = New System.Drawing.Size(442, 154)
    Me.Name = "HttpConnConfigFrm"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "Maximum number of connections to an Internet host"
    CType(Me.nudNumber, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub

End Class
