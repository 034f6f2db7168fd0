Imports System.ComponentModel
Imports System.Xml
Imports System.Configuration
Imports System.IO
Imports System.Xml.XPath

''' <summary>
''' Edits five note-database settings in an XML configuration file opened through opf. On load the
''' file is parsed into doc, and each appSettings add entry whose key matches one of the five names
''' fills its text box. Update writes the box values back through SettingsConfig.ChangeSetting and
''' saves. Clear removes the five keys through SettingsConfig.RemoveSetting and saves. doc and
''' flName are set during loading and used by both buttons, so opf must already hold a readable file
''' when the form loads.
''' </summary>
Friend Class DgNoteDbConfigFrm

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

  End Sub

  ''' <summary>
  ''' Parsed document kept from load until Update or Clear saves it. Update returns without writing
  ''' while it is Nothing.
  ''' </summary>
  Private doc As XmlDocument
  Private flName As String


  ''' <summary>
  ''' The boxes are filled before base OnLoad raises Load, so Load handlers see the file's values. A
  ''' read or format failure throws out of OnLoad.
  ''' </summary>
  Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

    GetNoteDbFields()
    MyBase.OnLoad(e)

  End Sub

  Private Sub GetNoteDbFields()

    Dim fs As Stream = opf.OpenFile()
    If fs Is Nothing Then
      Throw New ApplicationException("Can not read file " & opf.FileName)
    End If

    flName = opf.FileName()

    doc = New XmlDocument
    ' Closing in Finally releases the file even when Load throws on malformed XML.
    Try
      doc.Load(fs)
    Finally
      fs.Close()
    End Try

    lblFile.Text = "file: " & flName

    Dim rootElement As XmlElement = doc.DocumentElement
    If rootElement.Name <> "configuration" Then
      Throw New ApplicationException("The root element was supposed to be <configuration>")
    End If

    Dim nav As XPathNavigator = rootElement.CreateNavigator
    Dim iter As XPathNodeIterator
    ' The path is absolute from the document root. Entries with other keys are skipped, and a key
    ' listed twice leaves its last value in the box.
    iter = nav.Select("/configuration/appSettings/add")

    Dim key, value As String
    While (iter.MoveNext())
      ' A missing attribute reads as an empty string, so an entry without a value clears its box.
      key = iter.Current.GetAttribute("key", "")
      value = iter.Current.GetAttribute("value", "")
      Select Case key
        Case "VelrizaNote ConnectionString"
          txtConnStr.Text = value
        Case "VelrizaNote TableName"
          txtTableName.Text = value
        Case "VelrizaNote UserIdColumn"
          txtUserIdClmn.Text = value
        Case "VelrizaNote PageIdColumn"
          txtPageIdClmn.Text = value
        Case "VelrizaNote NotesColumn"
          txtNotesClmn.Text = value
      End Select
    End While
  End Sub


  Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
    If doc Is Nothing Then
      Exit Sub
    End If

    Dim rootElement As XmlElement = doc.DocumentElement
    If rootElement.Name <> "configuration" Then
      Throw New ApplicationException("The root element was supposed to be <configuration>")
    End If

    ' Creating appSettings first gives ChangeSetting a parent element when the file had none.
    Dim appSettings As XmlElement = CType(doc.SelectSingleNode("/configuration/appSettings"), XmlElement)
    If appSettings Is Nothing Then
      appSettings = doc.CreateElement("appSettings")
      rootElement.AppendChild(appSettings)
    End If

    SettingsConfig.ChangeSetting(doc, appSettings, "VelrizaNote ConnectionString", txtConnStr.Text)
    SettingsConfig.ChangeSetting(doc, appSettings, "VelrizaNote TableName", txtTableName.Text)
    SettingsConfig.ChangeSetting(doc, appSettings, "VelrizaNote UserIdColumn", txtUserIdClmn.Text)
    SettingsConfig.ChangeSetting(doc, appSettings, "VelrizaNote PageIdColumn", txtPageIdClmn.Text)
    SettingsConfig.ChangeSetting(doc, appSettings, "VelrizaNote NotesColumn", txtNotesClmn.Text)

    ' Saves to the path read at load, replacing that file's contents.
    doc.Save(flName)

    MessageBox.Show("file " & flName & " has been updated successfully", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)

    Close()

  End Sub

  Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
    ' The five keys are removed whatever the boxes hold. Other appSettings entries stay in the
    ' file.
    SettingsConfig.RemoveSetting(doc, "VelrizaNote ConnectionString")
    SettingsConfig.RemoveSetting(doc, "VelrizaNote TableName")
    SettingsConfig.RemoveSetting(doc, "VelrizaNote UserIdColumn")
    SettingsConfig.RemoveSetting(doc, "VelrizaNote PageIdColumn")
    SettingsConfig.RemoveSetting(doc, "VelrizaNote NotesColumn")
    doc.Save(flName)

    MessageBox.Show("Database configuration data has been removed from the file " & flName, Text, MessageBoxButtons.OK, MessageBoxIcon.Information)

    Close()

  End Sub

  Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

    Close()

  End Sub

End Class
