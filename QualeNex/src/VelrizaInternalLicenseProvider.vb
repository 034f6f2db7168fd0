Imports System.Collections
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Configuration
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web

Public NotInheritable Class VelrizaInternalLicenseProvider
    '
    ' A LicenseProvider is an object that decides how to grant instances of a component.
    ' They pair with License classes.
    Inherits LicenseProvider

    ' Licensing.LicenseManager.CreateWithContext looks for this constructor
    Public Sub New()
    End Sub 'New
    ' We hold created licenses in a collection.
    ' This helps ensure our created license is a singleton
    ' within the AppDomain, not exposed directly to callers, and prevents it from being used
    ' in inappropriate contexts.
    Private Shared ReadOnly LicenseCollector As New ServerLicenseCollector

    Public Overloads Overrides Function GetLicense(ByVal context As LicenseContext, ByVal compType As System.Type, ByVal instance As Object, ByVal allowExceptions As Boolean) As License
        Dim message As String = ("Component " & compType.FullName & " is not licensed for production use or license is not valid. " & "Restart Application to continue evaluation. " & "Go to http://www.Velriza.com to purchase a license")
        Dim lic As InternalServerLicense = Nothing
        If context.UsageMode = LicenseUsageMode.Designtime Then
            lic = New InternalServerLicense(compType, String.Empty, True)
        Else
            lic = LicenseCollector.GetLicense(compType)
            If (lic Is Nothing) Then
                lic = ValidateLicenseData(compType)
                If Not (lic Is Nothing) Then
                    LicenseCollector.AddLicense(compType, lic)
                End If
            End If
        End If

        If allowExceptions AndAlso (lic Is Nothing) Then
            Throw New LicenseException(compType, instance, message)
        End If
        If lic Is Nothing Then
            Return Nothing
        End If
        lic.IncrementUsageCounter()
        If allowExceptions AndAlso lic.IsExpired Then
            Throw New LicenseException(compType, instance, message)
        End If
        Return lic
    End Function 'GetLicense

    Friend Shared Function CheckLicense(ByVal compType As Type) As Object
        Dim lic As InternalServerLicense = Nothing
        lic = LicenseCollector.GetLicense(compType)
        If (lic Is Nothing) Then
            lic = ValidateLicenseData(compType)
            If Not (lic Is Nothing) Then
                LicenseCollector.AddLicense(compType, lic)
            End If
        End If
        Return lic
    End Function


    Private Shared Function ValidateLicenseData(ByVal compType As Type) As InternalServerLicense
        Dim hash As Byte()
        Dim licPw As String, keyKey As String, licenseKey As String
        Dim typeName As String = compType.Assembly.GetName.Name
        Dim licKey As String = typeName & " Licensed to"
        If ConfigurationSettings.AppSettings.Item(licKey) Is Nothing Then
            typeName = compType.Name
            If typeName.Substring(0, 11).ToLower = "velrizasure" Then
                typeName = "VelrizaSureLink"
            End If
            licKey = typeName & " Licensed to"
        End If
        Dim licensee As String = ConfigurationSettings.AppSettings.Item(licKey)
        Dim productTypeCode As String
        Select Case typeName
            Case "VelrizaGrid"
                productTypeCode = "1"
            Case "VelrizaHumanTest"
                productTypeCode = "2"
            Case "VelrizaImage"
                productTypeCode = "3"
            Case "VelrizaNote"
                productTypeCode = "4"
            Case "VelrizaOnceValidator"
                productTypeCode = "5"
            Case "VelrizaSureLink", "VelrizaSureButton"
                productTypeCode = "6"
            Case Else
                productTypeCode = "0"
        End Select
        keyKey = typeName & " License Key"
        licPw = "LICENSE_SALT_PLACEHOLDER"
        licenseKey = ConfigurationSettings.AppSettings.Item(keyKey)
        If licensee Is Nothing And licenseKey Is Nothing Then
            Return New InternalServerLicense(compType, String.Empty, False)
        ElseIf licenseKey Is Nothing OrElse licenseKey.Length < 27 Then
            Return Nothing
        End If
        Dim licSeed As String = licenseKey.Substring(26)
        Dim strLic As New StringBuilder()
        strLic.Append(licPw).Append(licKey).Append(licensee).Append(keyKey).Append(licSeed)

        Dim sha1Hasher As New SHA1CryptoServiceProvider()
        hash = sha1Hasher.ComputeHash(Encoding.Unicode.GetBytes(strLic.ToString.ToLower))

        Dim licSb As New StringBuilder(productTypeCode)
        Dim i As Int32
        For i = 0 To 9 Step 1
            licSb.Append(String.Format("{0:x2}", hash(i)))
            If i < 9 AndAlso (i + 1) Mod 2 = 0 Then
                licSb.Append("-")
            End If
        Next
        licSb.Append("-").Append(licSeed)

        If licSb.ToString.ToLower = licenseKey.ToLower Then
            Return New InternalServerLicense(compType, licKey & " " & licensee, True)
        End If
        Return Nothing
    End Function 'ValidateLicenseData

    ' Helper class that collects created licenses
    Private NotInheritable Class ServerLicenseCollector
        Private _collectedLicenses As IDictionary
        Public Sub New()
            _collectedLicenses = New Specialized.HybridDictionary
        End Sub

        ' Add a new license to the collector
        Public Sub AddLicense(ByVal objectType As Type, ByVal license As InternalServerLicense)
            If (objectType Is Nothing) Then
                Throw New ArgumentNullException("objectType")
            End If
            If (license Is Nothing) Then
                Throw New ArgumentNullException("license")
            End If
            _collectedLicenses(objectType) = license
        End Sub

        ' Given a type, find a license in our collection
        Public Function GetLicense(ByVal objectType As Type) As InternalServerLicense
            If (objectType Is Nothing) Then
                Throw New ArgumentNullException("objectType")
            End If
            If (_collectedLicenses.Count = 0) Then
                Return Nothing
            End If
            Dim lic As InternalServerLicense = CType(_collectedLicenses(objectType), InternalServerLicense)
            Return lic
        End Function 'GetLicense

        ' Given a type, remove its license from our collection
        Public Sub RemoveLicense(ByVal objectType As Type)
            If (objectType Is Nothing) Then
                Throw New ArgumentNullException("objectType")
            End If
            _collectedLicenses.Remove(objectType)
        End Sub
    End Class 'ServerLicenseCollector
End Class 'VelrizaInternalLicenseProvider

' Simple class that derives from License
Public NotInheritable Class InternalServerLicense
    Inherits License

    Private _type As Type
    Private _key As String
    Private _usageCount As Int32 = 0
    Private prod As Boolean = False
    Private Const usgLmt As Int16 = 500
    ' Constructor
    Public Sub New(ByVal compType As Type, ByVal key As String, ByVal prd As Boolean)
        _type = compType
        _key = key
        prod = prd
    End Sub 'New

    ' Custom license property
    Public ReadOnly Property IsExpired() As Boolean
        Get
            If _usageCount > usgLmt Then
                Return True
            End If
            Return False
        End Get
    End Property

    Friend Sub IncrementUsageCounter()
        If prod Then
            _usageCount = 0
            Return
        End If
        If _usageCount > usgLmt Then
            _usageCount = (usgLmt + 1)
            Return
        End If
        _usageCount = (_usageCount + 1)
    End Sub

    Public Overrides Sub Dispose()
        ' Clean up when we're called. Licenses coming from the 
        ' LicenseProvider should be tracked and disposed to help with
        ' managing unmanaged resources.
        '
        ' In this case there is nothing to do. If our license holds 
        ' unmanaged resources (such as Win32 handles) they should be freed
        ' at this time
    End Sub 'Dispose

    Public Overrides ReadOnly Property LicenseKey() As String
        Get
            Return _key
        End Get
    End Property
End Class 'InternalServerLicense
