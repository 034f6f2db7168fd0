Imports System.ComponentModel
Imports System.Xml
Imports System.Configuration
Imports System.IO
Imports System.Xml.XPath

Friend Class DgNoteDbConfigFrm

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

  End Sub

  Private doc As XmlDocument
  Private flName As String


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
    iter = nav.Select("/configuration/appSettings/add")

    Dim key, value As String
    While (iter.MoveNext())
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

    doc.Save(flName)

    MessageBox.Show("file " & flName & " has been updated successfully", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)

    Close()

  End Sub

  Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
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


Public NotInheritable Class VelrizaEncryption

  Dim rij As System.Security.Cryptography.RijndaelManaged
  Private Shared _rKey() As Byte
  Private Shared _rIV() As Byte
  Private Shared _rValsFlag As String = String.Empty

  Public Sub New()
    rij = New Security.Cryptography.RijndaelManaged
  End Sub

  Public Shared Sub SetEncryptionKeyAndIV(ByVal key() As Byte, ByVal iv() As Byte)
    SyncLock _rValsFlag
      _rKey = key
      _rIV = iv
    End SyncLock
  End Sub

  Public Function Encrypt(ByVal toEncrypt() As Byte) As Byte()

    Dim cs As System.Security.Cryptography.CryptoStream
    Dim ict As System.Security.Cryptography.ICryptoTransform
    Dim mStr As System.IO.MemoryStream

    SyncLock _rValsFlag
      If _rKey Is Nothing Then
        rij.GenerateKey()
        _rKey = rij.Key
      End If
      If _rIV Is Nothing Then
        rij.GenerateIV()
        _rIV = rij.IV
      End If
    End SyncLock

    mStr = New System.IO.MemoryStream

    Dim rK() As Byte
    Dim rI() As Byte
    SyncLock _rValsFlag
      rK = CType(_rKey.Clone, Byte())
      rI = CType(_rIV.Clone, Byte())
    End SyncLock

    ict = rij.CreateEncryptor(rK, rI)

    cs = New System.Security.Cryptography.CryptoStream(mStr, ict, Security.Cryptography.CryptoStreamMode.Write)

    cs.Write(toEncrypt, 0, toEncrypt.Length())

    cs.FlushFinalBlock()

    Dim ret As Byte() = mStr.ToArray()

    mStr.Close()

    Return ret

  End Function

  Public Function Decrypt(ByVal encrypted() As Byte) As Byte()

    Dim rK() As Byte
    Dim rI() As Byte
    SyncLock _rValsFlag
      rK = CType(_rKey.Clone, Byte())
      rI = CType(_rIV.Clone, Byte())
    End SyncLock

    Dim mStr As New System.IO.MemoryStream(encrypted)
    Dim ict As System.Security.Cryptography.ICryptoTransform = rij.CreateDecryptor(rK, rI)
    Dim cs As New System.Security.Cryptography.CryptoStream(mStr, ict, Security.Cryptography.CryptoStreamMode.Read)

    Dim plain As New System.IO.MemoryStream
    cs.CopyTo(plain)
    Dim ret As Byte() = plain.ToArray()

    mStr.Close()

    Return ret

  End Function

End Class
