Option Strict On
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath

Friend Class HttpConnConfigFrm
  Inherits System.Windows.Forms.Form

  Private doc As XmlDocument
  Private flName As String

#Region " Windows Form Designer generated code "

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call

  End Sub

#End Region

  ''' <summary>
  ''' Reads maxconnection from the first add element whose address is "*". If there is none, or its
  ''' value is not a whole number from 2 to 1000, the up-down keeps its designer value of 40.
  ''' </summary>
  Private Sub getCurrentNumber()
    Dim reader As Stream = New FileStream(Me.flName, FileMode.Open)
    If reader Is Nothing Then
      Throw New ApplicationException("Can not read file " + Me.opf.FileName)
    End If
    Me.doc = New XmlDocument
    ' Nothing referenced from outside the file is fetched while loading.
    Me.doc.XmlResolver = Nothing
    Try
      Me.doc.Load(reader)
    Finally
      ' The stream is closed here so the file can be written again on save.
      reader.Close()
    End Try

    lblFile.Text = "file: " + Me.flName

    ' get the root element: it must be configuration
    Dim ConfigRoot As XmlElement = Me.doc.DocumentElement
    If (ConfigRoot.Name <> "configuration") Then
      Throw New ApplicationException("The root element was supposed to be <configuration>")
    End If

    Dim nav As XPathNavigator = ConfigRoot.CreateNavigator()


    ' look in the root first
    Dim i As XPathNodeIterator = _
       nav.Select("/configuration/system.net/connectionManagement/add")
    While i.MoveNext()
      If (i.Current.GetAttribute("address", "") = "*") Then
        Dim n As Integer
        If Integer.TryParse(i.Current.GetAttribute("maxconnection", ""), n) AndAlso n >= Me.nudNumber.Minimum AndAlso n <= Me.nudNumber.Maximum Then
          Me.nudNumber.Value = n
        End If
        Exit While
      End If
    End While


  End Sub

  ''' <summary>
  ''' Builds any missing system.net, connectionManagement and add elements in parent-first order,
  ''' because each one is appended to the one before it. Then it overwrites the same file.
  ''' </summary>
  Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
    If Me.doc Is Nothing Then Exit Sub
    Dim DlgRes As DialogResult = MessageBox.Show("Are you sure you want to update the file" & vbCrLf & Me.flName & "?", "Confirm", MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, MessageBoxOptions.DefaultDesktopOnly)
    If DlgRes <> Windows.Forms.DialogResult.OK Then Exit Sub

    ' get the root element: it must be configuration
    Dim ConfigRoot As XmlElement = Me.doc.DocumentElement
    If (ConfigRoot.Name <> "configuration") Then
      Throw New ApplicationException("The root element was supposed to be <configuration>")
    End If


    Dim sysNetNode As XmlElement = CType(Me.doc.SelectSingleNode("/configuration/system.net"), XmlElement)
    If sysNetNode Is Nothing Then
      sysNetNode = doc.CreateElement("system.net")
      ConfigRoot.AppendChild(sysNetNode)
    End If

    Dim connMngmntNode As XmlElement = CType(doc.SelectSingleNode("/configuration/system.net/connectionManagement"), XmlElement)
    If connMngmntNode Is Nothing Then
      connMngmntNode = doc.CreateElement("connectionManagement")
      sysNetNode.AppendChild(connMngmntNode)
    End If

    ' Same selection as on load, so the entry that was read is the one that gets updated.
    Dim addNode As XmlElement = CType(doc.SelectSingleNode("/configuration/system.net/connectionManagement/add[@address='*']"), XmlElement)
    Dim attr As XmlAttribute
    If addNode Is Nothing Then
      addNode = doc.CreateElement("add")

      attr = doc.CreateAttribute("address")
      attr.Value = "*"
      addNode.Attributes.Append(attr)

      attr = doc.CreateAttribute("maxconnection")
      attr.Value = Me.nudNumber.Value.ToString
      addNode.Attributes.Append(attr)

      connMngmntNode.AppendChild(addNode)
    Else
      attr = addNode.Attributes.ItemOf("maxconnection")
      If attr Is Nothing Then
        attr = doc.CreateAttribute("maxconnection")
        attr.Value = Me.nudNumber.Value.ToString
        addNode.Attributes.Append(attr)
      Else
        attr.Value = Me.nudNumber.Value.ToString
      End If ' if attr IsNot Nothing
    End If ' addNode IsNot Nothing
    doc.Save(Me.flName)
    MessageBox.Show("file " + Me.flName + " has been updated successfully", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
    Me.Close()
  End Sub

  Protected Overrides Sub OnLoad(ByVal e As EventArgs)
    ' The designer shows opf before this form, so this is the file the user chose.
    flName = Me.opf.FileName
    getCurrentNumber()
    MyBase.OnLoad(e)
  End Sub

End Class
