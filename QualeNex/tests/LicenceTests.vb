Imports System.Reflection

Public Class LicenceTests

    ' VelrizaOnceValidator is created by no other test, so its count starts at zero here. Validate
    ' hands back the licence only when given an instance.
    <Fact>
    Public Sub EvaluationLicenceGrantsFiveHundredCreationsPerTypeThenRefuses()
        Dim lic = Assert.IsType(Of InternalServerLicense)(LicenseManager.Validate(GetType(VelrizaOnceValidator), New Object()))
        Assert.Equal(String.Empty, lic.LicenseKey)
        For i = 2 To 500
            Dim ok As New VelrizaOnceValidator()
        Next
        Assert.Throws(Of LicenseException)(Function() New VelrizaOnceValidator())
    End Sub

    ' App.config gives VelrizaNote a licensee with a key of the right length that does not match,
    ' and VelrizaImage a key shorter than 27 characters.
    <Theory>
    <InlineData(GetType(VelrizaNote))>
    <InlineData(GetType(VelrizaImage))>
    Public Sub ConfiguredKeyThatIsWrongIsRefused(controlType As Type)
        Assert.Throws(Of LicenseException)(Sub() LicenseManager.Validate(controlType))
        Dim creating = Assert.Throws(Of TargetInvocationException)(Function() Activator.CreateInstance(controlType))
        Assert.IsType(Of LicenseException)(creating.InnerException)
    End Sub

End Class
