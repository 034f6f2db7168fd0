''' <summary>
''' Checks that ChangeSetting and RemoveSetting edit one appSettings key in an XmlDocument. A second
''' change replaces the value rather than adding an entry, and removal restores the exact text, even
''' with no appSettings.
''' </summary>
Public Class SettingsConfigTests

    Private Const Key As String = "VelrizaNote TableName"
    Private Const WebConfig As String = "<configuration><appSettings><add key=""other"" value=""1"" /></appSettings></configuration>"

    Private Shared Function ValuesOfKey(doc As XmlDocument) As String()
        ' Every add element with the key is returned, so a duplicate would show as two values.
        Return doc.SelectNodes("/configuration/appSettings/add[@key='" & Key & "']").Cast(Of XmlElement)().
            Select(Function(e) e.GetAttribute("value")).ToArray()
    End Function

    <Fact>
    Public Sub ChangeSettingAddsTheKeyOnceAndChangesItThenRemoveSettingTakesItOut()
        Dim doc As New XmlDocument()
        doc.LoadXml(WebConfig)
        Dim appSettings = CType(doc.SelectSingleNode("/configuration/appSettings"), XmlElement)

        SettingsConfig.ChangeSetting(doc, appSettings, Key, "Notes")
        Assert.Equal({"Notes"}, ValuesOfKey(doc))
        SettingsConfig.ChangeSetting(doc, appSettings, Key, "MoreNotes")
        Assert.Equal({"MoreNotes"}, ValuesOfKey(doc))
        SettingsConfig.RemoveSetting(doc, Key)
        ' Matching the original text also shows that the "other" entry is untouched.
        Assert.Equal(WebConfig, doc.OuterXml)
    End Sub

    <Fact>
    Public Sub RemoveSettingLeavesADocumentWithoutAppSettingsAlone()
        Const noAppSettings As String = "<configuration><system.web /></configuration>"
        Dim doc As New XmlDocument()
        doc.LoadXml(noAppSettings)
        ' With no appSettings element, removal neither throws nor adds anything.
        SettingsConfig.RemoveSetting(doc, Key)
        Assert.Equal(noAppSettings, doc.OuterXml)
    End Sub

End Class
