Partial Class LicConfigHelp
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(192, Byte))
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBox1.Location = New System.Drawing.Point(0, 0)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TextBox1.Size = New System.Drawing.Size(520, 364)
        Me.TextBox1.TabIndex = 0
        Me.TextBox1.TabStop = False
        Me.TextBox1.Text = "The SOFTWARE has technological measures that are designed to prevent unlicensed u" & _
            "se. You may not be able to exercise your rights to use the SOFTWARE unless you a" & _
            "ctivate your copy of the SOFTWARE in the manner described below or in an associa" & _
            "ted documentation." & ControlChars.CrLf & ControlChars.CrLf & "To activate the SOFTWARE you have to configure your Production License by addin" & _
            "g the following lines to the <appSettings> section of the web.config file of your" & _
            " web application (or machine.config file of your web server):" & ControlChars.CrLf & ControlChars.CrLf & "<appSettings>" & ControlChars.CrLf & ControlChars.CrLf & _
            "    <add key=""VelrizaHumanTest Licensed to"" value=""[your Customer Name here]"" />" & ControlChars.CrLf & "    <add key=""VelrizaHumanTest License Key"" value=""[your License key here]"" />" & _
            "" & ControlChars.CrLf & ControlChars.CrLf & "</appSettings>" & ControlChars.CrLf & ControlChars.CrLf & "Below is the example for VelrizaGrid control licensed to My Company, Inc. with License k" & _
            "ey 1a10b-2e3a-2aa1-b765-c87c-123456-54321:" & ControlChars.CrLf & ControlChars.CrLf & "<appSettings>" & ControlChars.CrLf & ControlChars.CrLf & "    <add key=""VelrizaGrid Licensed to"" value=""My Company, Inc."" />" & ControlChars.CrLf & "    <a" & _
            "dd key=""VelrizaGrid License Key"" value=""1a10b-2e3a-2aa1-b765-c87c-123456-54321"" />" & _
            "" & ControlChars.CrLf & ControlChars.CrLf & "</appSettings>" & ControlChars.CrLf & ControlChars.CrLf & "You can add these lines using any text editor, or by right-clicking the control in th" & _
            "e design view of your web page in the MS Visual Studio .NET and selecting Configu" & _
            "re License menu option." & ControlChars.CrLf & ControlChars.CrLf & "If your license is not configured properly you may experience run-time License Exc" & _
            "eption: ""Component [compType.FullName] is not licensed for production use or lice" & _
            "nse is not valid. Restart Application to continue evaluation. Go to http://www.ve" & _
            "ndor.example to purchase a license""" & ControlChars.CrLf & ControlChars.CrLf & "You can use the SOFTWARE for evaluation or development purposes without configuri" & _
            "ng the License. In that case the SOFTWARE will have limitation on the number of t" & _
            "imes it is instantiated. If this limit is exceeded the License Exception will be " & _
            "generated. You will have to restart  Web Application to continue evaluation." & ControlChars.CrLf
        '
        'LicConfigHelp
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(520, 364)
        Me.Controls.Add(Me.TextBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "LicConfigHelp"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "License Configuration Help"
        Me.ResumeLayout(False)

    End Sub

End Class
