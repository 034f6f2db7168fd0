' A Windows Forms dialog that reads an XML configuration file, shows the licensee and license key
' stored under appSettings for one selected product, and writes or removes those two entries.
' OnLoad picks a list entry from licControl and takes the file name from opf. GetLicConfigFields
' then loads the file into the shared doc field and fills the text boxes. SetCofigurationKeys
' turns the current list index into the pair of appSettings key names that the load, save and
' clear paths all use. Save and Clear do nothing until doc has been loaded.
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml
Imports System.Configuration

Friend Class LicConfigFrm : Inherits System.Windows.Forms.Form

   Public Sub New()
       MyBase.New()

       'This call is required by the Windows Form Designer.
       InitializeComponent()

   End Sub

#Region " Form help methods "

   ''' <summary>
   ''' Key that covers all products; if the file already has it, loading selects list entry 0
   ''' instead of the entry chosen from licControl.
   ''' </summary>
   Friend Const ALL_LICENSED_TO_KEY As String = "QualeNex Licensed to"
   Friend Const ALL_LICENSED_KEY_KEY As String = "QualeNex License key"

   ''' <summary>
   ''' Stays Nothing until GetLicConfigFields loads the file; Save and Clear both check it and exit
   ''' early.
   ''' </summary>
   Private doc As XmlDocument
   ''' <summary>
   ''' LICTOKEY and LICKEYKEY hold the key names for the current list selection, so
   ''' SetCofigurationKeys must run again before each use because the user can change the selection.
   ''' </summary>
   Private flName, LICTOKEY, LICKEYKEY As String
   ''' <summary>
   ''' Set by the caller before the form loads; Nothing or any type not tested in OnLoad selects
   ''' entry 6.
   ''' </summary>
   Friend licControl As Type = Nothing
   Private lcHlp As LicConfigHelp

   Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)


       ' The indexes set here must match the cases in SetCofigurationKeys and the leading digit
       ' that Save requires of a license key.
       If licControl Is GetType(VelrizaGrid) Then
           cmbControls.SelectedIndex = 1
       ElseIf licControl Is GetType(VelrizaHumanTest) Then
           cmbControls.SelectedIndex = 2
       ElseIf licControl Is GetType(VelrizaImage) Then
           cmbControls.SelectedIndex = 3
       ElseIf licControl Is GetType(VelrizaNote) Then
           cmbControls.SelectedIndex = 4
       ElseIf licControl Is GetType(VelrizaOnceValidator) Then
           cmbControls.SelectedIndex = 5
       Else
           cmbControls.SelectedIndex = 6
       End If

       ' The path is read from opf when the form loads, and every later load and save uses it.
       Me.flName = opf.FileName
       GetLicConfigFields( _
           True)

   End Sub

   Private Sub GetLicConfigFields(Optional ByVal load As Boolean = False)
       Dim ms As Stream = New FileStream(flName, FileMode.Open)
       If ms Is Nothing Then
           Throw New ApplicationException("Can not read file " & flName)
       End If
       doc = New XmlDocument
       ' With no resolver, Load does not fetch external resources such as a DTD referenced by the
       ' file.
       doc.XmlResolver = Nothing
       doc.Load(ms)
       ms.Close()

       Me.lblFile.Text = _
           "Production License configuration" & vbCrLf & _
           "will be updated in the <appSettings> section" & vbCrLf & _
           "of the file " & flName

       Dim rootElement As XmlElement = doc.DocumentElement
       If rootElement.Name <> "configuration" Then
           Throw New ApplicationException("The root element was supposed to be <configuration>")
       End If

       Dim navigator As XPath.XPathNavigator = rootElement.CreateNavigator()
       Dim nodeIterator As XPath.XPathNodeIterator = navigator.Select("/configuration/appSettings/add")

       ' Only the first load checks for the all-products key. The iterator moves only forward, so
       ' it is selected again before the value loop below.
       If load Then
           Dim licToFound As Boolean = False
           While nodeIterator.MoveNext
               If nodeIterator.Current.GetAttribute("key", "") = ALL_LICENSED_TO_KEY Then
                   licToFound = True
                   Exit While
               End If
           End While
           If licToFound Then
               cmbControls.SelectedIndex = 0
           End If
           nodeIterator = navigator.Select("/configuration/appSettings/add")
       End If

       SetCofigurationKeys()

       Dim sKey, sValue As String

       ' Cleared first so that a key missing from the file shows as empty. If a key appears more
       ' than once, the last value wins.
       Me.txtLicTo.Text = ""
       Me.txtLicKey.Text = ""

       While nodeIterator.MoveNext
           sKey = nodeIterator.Current.GetAttribute("key", "")
           sValue = nodeIterator.Current.GetAttribute("value", "")
           Select Case sKey
               Case Me.LICTOKEY
                   Me.txtLicTo.Text = sValue
               Case Me.LICKEYKEY
                   Me.txtLicKey.Text = sValue
           End Select
       End While

   End Sub

   ''' <summary>
   ''' Any index other than 0 to 5 falls to the SureLink key names.
   ''' </summary>
   Private Sub SetCofigurationKeys()
       Select Case cmbControls.SelectedIndex
           Case 0
               Me.LICTOKEY = ALL_LICENSED_TO_KEY
               Me.LICKEYKEY = ALL_LICENSED_KEY_KEY
           Case 1
               Me.LICTOKEY = "VelrizaGrid Licensed to"
               Me.LICKEYKEY = "VelrizaGrid License key"

           Case 2
               Me.LICTOKEY = "VelrizaHumanTest Licensed to"
               Me.LICKEYKEY = "VelrizaHumanTest License key"

           Case 3
               Me.LICTOKEY = "VelrizaImage Licensed to"
               Me.LICKEYKEY = "VelrizaImage License key"

           Case 4
               Me.LICTOKEY = "VelrizaNote Licensed to"
               Me.LICKEYKEY = "VelrizaNote License key"

           Case 5
               Me.LICTOKEY = "VelrizaOnceValidator Licensed to"
               Me.LICKEYKEY = "VelrizaOnceValidator License key"

           Case Else '6
               Me.LICTOKEY = "VelrizaSureLink Licensed to"
               Me.LICKEYKEY = "VelrizaSureLink License key"

       End Select

   End Sub

   ''' <summary>
   ''' The keys come from the current selection, so Clear removes the entries of whichever product
   ''' is selected now, not necessarily the one that was loaded.
   ''' </summary>
   Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
       If doc Is Nothing Then
           Exit Sub
       End If

       Me.SetCofigurationKeys()

       SettingsConfig.RemoveSetting(doc, LICTOKEY)
       SettingsConfig.RemoveSetting(doc, LICKEYKEY)
       doc.Save(Me.flName)

       MessageBox.Show("License data has been removed from the file " & flName, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)

       Me.Close()

   End Sub

   Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click

       If doc Is Nothing Then
           Exit Sub
       End If

       ' Errors from an earlier attempt are cleared so that only the first failing check below
       ' shows a message.
       Me.ErrorProvider1.SetError(Me.txtLicTo, String.Empty)
       Me.ErrorProvider1.SetError(Me.txtLicKey, String.Empty)
       Me.ErrorProvider1.SetError(Me.cmbControls, String.Empty)

       If Me.txtLicTo.Text.Trim = String.Empty Then
           Me.ErrorProvider1.SetError(Me.txtLicTo, "Enter ""Licence to"" value")
           Exit Sub
       End If
       If Me.txtLicKey.Text.Trim() = String.Empty Then
           Me.ErrorProvider1.SetError(Me.txtLicKey, "Enter ""Licence key"" value")
           Exit Sub
       End If

       ' The trimmed text is written back to the boxes so the saved values have no leading or
       ' trailing spaces.
       Me.txtLicTo.Text = Me.txtLicTo.Text.Trim()
       Me.txtLicKey.Text = Me.txtLicKey.Text.Trim()

       ' The key's first character must be the digit of the selected list index, e.g. the
       ' VelrizaImage entry (index 3) needs a key starting with "3" and "All QualeNex" (index 0)
       ' one starting with "0". The empty check above guarantees Substring(0, 1) has a character.
       If Not cmbControls.SelectedIndex.ToString = Me.txtLicKey.Text.Substring(0, 1) Then
           Me.ErrorProvider1.SetError(Me.cmbControls, "Wrong control selected for the License Key specified")
           Exit Sub
       End If

       ' Runs after validation so the entries are written under the selected product's key names.
       Me.SetCofigurationKeys()

       Dim appSettingsElement As XmlElement
       Dim rootElement As XmlElement = doc.DocumentElement
       If rootElement.Name <> "configuration" Then
           Throw New ApplicationException("The root element was supposed to be <configuration>")
       End If

       ' Find the appSettings element (if any).
       appSettingsElement = CType(doc.SelectSingleNode("/configuration/appSettings"), XmlElement)
       If appSettingsElement Is Nothing Then
           ' We must create a new appSettings element.
           appSettingsElement = doc.CreateElement("appSettings")
           rootElement.AppendChild(appSettingsElement)
       End If

       ' The appSettings element found or created above is passed in so that both entries go under
       ' it.
       SettingsConfig.ChangeSetting(doc, appSettingsElement, LICTOKEY, Me.txtLicTo.Text)
       SettingsConfig.ChangeSetting(doc, appSettingsElement, LICKEYKEY, Me.txtLicKey.Text)

       ' The whole loaded document is written back to the same path, overwriting the file.
       doc.Save(Me.flName)

       MessageBox.Show("file " & flName & " has been updated successfully", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)

       Me.Close()
   End Sub

   Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
       Me.Close()
   End Sub

   ''' <summary>
   ''' Shares one help dialog with btnHelp_Click; it is created on first use and reused afterwards.
   ''' </summary>
   Private Sub opf_HelpRequest(ByVal sender As Object, ByVal e As System.EventArgs) Handles opf.HelpRequest
       If lcHlp Is Nothing Then
           lcHlp = New LicConfigHelp()
       End If
       lcHlp.ShowDialog()
   End Sub

   Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
       If lcHlp Is Nothing Then
           lcHlp = New LicConfigHelp()
       End If
       lcHlp.ShowDialog()
   End Sub

   ''' <summary>
   ''' Typing in a box clears only that box's error, leaving the other errors in place until the
   ''' next save attempt.
   ''' </summary>
   Private Sub txtLicTo_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLicTo.TextChanged
       Me.ErrorProvider1.SetError(Me.txtLicTo, String.Empty)
   End Sub

   Private Sub txtLicKey_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLicKey.TextChanged
       Me.ErrorProvider1.SetError(Me.txtLicKey, String.Empty)
   End Sub

   Private Sub cmbControls_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbControls.SelectedIndexChanged
       Me.ErrorProvider1.SetError(Me.cmbControls, String.Empty)
   End Sub
#End Region

End Class
