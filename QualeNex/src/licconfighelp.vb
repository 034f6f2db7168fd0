Imports Microsoft.Win32
Imports Microsoft.VisualBasic
Imports System.Configuration
Imports System
Imports System.IO
Imports System.Management
Imports System.Web
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports System.Xml

#Region "LicConfigHelp Class"
''' <summary>
''' Help window for licence activation. Its text, size and layout are set in InitializeComponent
''' in the designer part of this class.
''' </summary>
Public Class LicConfigHelp

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

End Class
#End Region 'LicConfigHelp Class

#Region "SettingsConfig Class"
' Settings configuration utility class for ControlDesigners of Custom .NET server controls.
Public NotInheritable Class SettingsConfig
    ''' <summary>
    ''' The constructor is private, so the class cannot be created and is used only through its
    ''' shared members.
    ''' </summary>
    Private Sub New()
        'constructor body
    End Sub 'New

    ' Load internal resource icon from resource
    ' strIdentifier - name of icon resource
    Public Shared Function GetResourceIcon(ByVal strIdentifier As String) As System.Drawing.Icon
        ' The icon is looked up in the assembly that called this method, not in this one. If
        ' no resource has that name, the stream is Nothing and the StreamReader constructor
        ' throws.
        Dim sr As New StreamReader(Assembly.GetCallingAssembly().GetManifestResourceStream(strIdentifier))
        Dim icon As New System.Drawing.Icon(sr.BaseStream)
        sr.Close()
        Return icon
    End Function 'GetResourceIcon

    ' Change/Add setting in the web.config appSettings.
    Public Shared Sub ChangeSetting(ByVal doc As XmlDocument, ByVal appNd As XmlElement, ByVal key As String, ByVal vl As String)
        ' SelectSingleNode returns only the first add element whose key matches, so only that
        ' one is changed when duplicates exist.
        Dim nd As XmlElement = doc.SelectSingleNode("/configuration/appSettings/add[@key='" & key & "']")
        If nd Is Nothing Then
            Dim keyAttr As XmlAttribute
            Dim el As XmlElement = doc.CreateElement("add")
            keyAttr = doc.CreateAttribute("key")
            keyAttr.Value = key
            el.Attributes.Append(keyAttr)
            Dim valueAttr As XmlAttribute = doc.CreateAttribute("value")
            valueAttr.Value = vl
            el.Attributes.Append(valueAttr)
            ' The new element goes under appNd, but lookups search /configuration/appSettings.
            ' The caller must pass the appSettings element of doc, or the setting is added
            ' again on every call.
            appNd.AppendChild(el)
        Else
            Dim q As XmlAttribute = nd.Attributes("value")
            ' An existing add element that has no value attribute gets one.
            If q Is Nothing Then
                q = doc.CreateAttribute("value")
                q.Value = vl
                nd.Attributes.Append(q)
            Else
                q.Value = vl
            End If
        End If
    End Sub 'ChangeSetting

    ' Remove setting from the web.config appSettings.
    Public Shared Sub RemoveSetting(ByVal doc As XmlDocument, ByVal key As String)
        ' The document is left unchanged when appSettings is missing.
        Dim el As XmlElement = doc.SelectSingleNode("/configuration/appSettings")
        If el Is Nothing Then
            ' appSettings node does not exist.
            Return
        End If
        Dim nd As XmlElement = doc.SelectSingleNode("/configuration/appSettings/add[@key='" & key & "']")
        If Not (nd Is Nothing) Then
            ' Only the first matching element is removed. Both methods change the document in
            ' memory only, so the caller must save it.
            el.RemoveChild(nd)
        Else
            ' setting does not exist.
            Return
        End If
    End Sub 'RemoveSetting
End Class 'SettingsConfig
#End Region 'SettingsConfig Class
