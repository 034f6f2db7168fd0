Imports System.Resources

Public Class FormIconTests

    ' Each dialog's InitializeComponent loads "$this.Icon" through a ResourceManager of its own type;
    ' the build must embed those resources in a format Mono reads.
    <Fact>
    Public Sub EachDesignerDialogFindsItsIcon()
        For Each form In {"DgNoteDbConfigFrm", "HttpConnConfigFrm", "LicConfigFrm"}
            Dim formType = GetType(VelrizaGrid).Assembly.GetType("QualeNex." & form, True)
            Dim icon = Assert.IsType(Of Icon)(New ResourceManager(formType).GetObject("$this.Icon"))
            Assert.Equal(New Size(16, 16), icon.Size)
        Next
    End Sub

End Class
