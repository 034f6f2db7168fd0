Imports System.Web
Imports System.Web.UI
Imports System.ComponentModel
Imports System.Web.UI.WebControls
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Text

''' <summary>
''' Renders an image from a source repository.
''' </summary>
''' <remarks>
''' Use this control in conjunction with the Velriza Image Manager to serve images 
''' from unconventional image repositories such as Sql Server.
''' </remarks>
''' <example><![CDATA[
''' <%@ Register TagPrefix="velriza" NameSpace="QualeNex" Assembly="QualeNex" %>
''' <velriza:VelrizaImage ID="VelrizaImage1" runat="server" FileName="flower.jpg" MimeType="image/jpeg" />
''' <velriza:VelrizaImageManager id="VelrizaImageManager1" runat="server" />
''' 
''' <script language="VB" runat="server">
'''     Protected Sub VelrizaImageManager1_ProvideImageBytes(ByVal sender As String, ByVal imageData As VelrizaImageData) _
'''       Handles VelrizaImageManager1.ProvideImageBytes
'''         If sender = "VelrizaImage1" Then
'''             imageData.ImageBytes = GetBytesFromSomewhere()
'''         End If
'''     End Sub
'''   </script>
''' ]]></example>
<DefaultPropertyAttribute("FileName"), _
Designer("QualeNex.VelrizaImageDesigner,QualeNex"), _
LicenseProvider(GetType(VelrizaInternalLicenseProvider)), _
ToolboxData("<{0}:VelrizaImage runat=server></{0}:VelrizaImage>")> _
Public Class VelrizaImage
    Inherits WebControls.Image

    Friend Const LICENSED_TO_KEY As String = "VelrizaImage Licensed to"
    Friend Const LICENSED_KEY_KEY As String = "VelrizaImage License key"
    Const imgRequestFlag As String = "IB3A5370601B84bc582AFBF8405A499C2"
    Dim dtParams As New ArrayList

    Public Sub New()
        MyBase.new()
        LicenseManager.Validate(Me.GetType)
    End Sub

    ''' <summary>
    ''' Gets or sets the dependent value that represents the name of the file to be served.
    ''' </summary>
    <Bindable(True), Category("Appearance"), DefaultValue(""), _
    Browsable(True)> Property FileName() As String
        Get
            Return CType(ViewState("FileName"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("FileName") = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the dependent value that represents the mime type of the file 
    ''' to be served.
    ''' </summary>
    <Bindable(True), Category("Appearance"), DefaultValue(""), _
    Browsable(True)> Property MimeType() As String
        Get
            Return CType(ViewState("MimeType"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("MimeType") = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value that indicates whether the parameters sent to the Image 
    ''' Manager should be encrypted
    ''' </summary>
    ''' <value>Default is False</value>
    <DefaultValue(False), Browsable(True)> Property EncryptParameters() As Boolean
        Get
            'The default value for Boolean is false
            'ViewState for boolean in c# will raise exception for a nonassigned property
            If ViewState("EncryptParameters") Is Nothing Then
                Return False
            End If
            Return CType(ViewState("EncryptParameters"), Boolean)
        End Get
        Set(ByVal Value As Boolean)
            ViewState("EncryptParameters") = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value associated with the Parameters collection's first element.
    ''' </summary>
    <Bindable(True), Browsable(True)> Property Parameter0() As Object
        Get
            If dtParams.Count > 0 Then
                Return dtParams.Item(0)
            End If
            Return Nothing
        End Get
        Set(ByVal Value As Object)
            ImageUrl = String.Empty
            If dtParams.Count > 0 Then
                dtParams.Item(0) = Value
            Else
                dtParams.Add(Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value associated with the Parameters collection's second element.
    ''' </summary>
    <Bindable(True), Browsable(True)> Property Parameter1() As Object
        Get
            If dtParams.Count > 1 Then
                Return dtParams.Item(1)
            End If
            Return Nothing
        End Get
        Set(ByVal Value As Object)
            ImageUrl = String.Empty
            Dim lIndx As Int32 = dtParams.Count
            If Value Is Nothing AndAlso lIndx = 2 Then
                dtParams.RemoveAt(lIndx - 1)
            ElseIf lIndx > 1 Then
                dtParams.Item(1) = Value
            Else
                For i As Int32 = lIndx To 0
                    dtParams.Add(Nothing)
                Next
                dtParams.Add(Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value associated with the Parameters collection's third element.
    ''' </summary>
    <Bindable(True), Browsable(True)> Property Parameter2() As Object
        Get
            If dtParams.Count > 2 Then
                Return dtParams.Item(2)
            End If
            Return Nothing
        End Get
        Set(ByVal Value As Object)
            ImageUrl = String.Empty
            Dim lIndx As Int32 = dtParams.Count
            If Value Is Nothing AndAlso lIndx = 3 Then
                dtParams.RemoveAt(lIndx - 1)
            ElseIf lIndx > 2 Then
                dtParams.Item(2) = Value
            Else
                For i As Int32 = lIndx To 1
                    dtParams.Add(Nothing)
                Next
                dtParams.Add(Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value associated with the Parameters collection's fourth element.
    ''' </summary>
    <Bindable(True), Browsable(True)> Property Parameter3() As Object
        Get
            If dtParams.Count > 3 Then
                Return dtParams.Item(3)
            End If
            Return Nothing
        End Get
        Set(ByVal Value As Object)
            ImageUrl = String.Empty
            Dim lIndx As Int32 = dtParams.Count
            If Value Is Nothing AndAlso lIndx = 4 Then
                dtParams.RemoveAt(lIndx - 1)
            ElseIf lIndx > 3 Then
                dtParams.Item(3) = Value
            Else
                For i As Int32 = lIndx To 2
                    dtParams.Add(Nothing)
                Next
                dtParams.Add(Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Removes all elements from the Parameters collection.
    ''' </summary>
    ''' <remarks>
    ''' This operation sets the ImageUrl property to String.Empty which is the 
    ''' identifier to the control that the Parameters collection has been changed 
    ''' after the control has been rendered.
    ''' </remarks>
    ''' <example>
    ''' Sample usage:
    ''' <code>
    ''' VelrizaImage1.ParametersClear()
    ''' </code>
    ''' </example>
    Public Sub ParametersClear()
        ImageUrl = String.Empty
        dtParams.Clear()
    End Sub

    ''' <summary>
    ''' Adds an element to the end of the Parameters collection.
    ''' </summary>
    ''' <param name="value">The Object to be added to the end of the Parameters collection</param>
    ''' <remarks>It sets the ImageUrl to String.Empty to indicate to the control that 
    ''' changes have been made to the Parameters collection once the control has been rendered.</remarks>
    ''' <example>
    ''' Sample usage:
    ''' <code>
    ''' VelrizaImage1.ParametersAdd(myObject)
    ''' </code>
    ''' </example>
    Public Sub ParametersAdd(ByVal value As Object)
        ImageUrl = String.Empty
        dtParams.Add(value)
    End Sub

    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        If Not HttpContext.Current Is Nothing AndAlso Not HttpContext.Current.Request Is Nothing Then
            If ImageUrl Is Nothing OrElse ImageUrl = String.Empty Then
                'Collect information in a VelrizaImageParameters object.
                'Serialize/pack that object into a stream.
                'Get the stream's byteArray.
                'Add the new string of bytes to the statically tagged URI.

                Dim sb As New StringBuilder(HttpContext.Current.Request.Url.AbsoluteUri)
                If HttpContext.Current.Request.Url.Query = "" Then
                    sb.Append("?")
                Else
                    sb.Append("&")
                End If
                sb.Append(imgRequestFlag).Append("=")

                Dim imp As New VelrizaImageParameters()

                imp.ID = Me.ID
                imp.FileName = FileName
                imp.MimeType = MimeType
                imp.Parameters = dtParams.ToArray

                Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter

                Dim m As New MemoryStream
                bf.Serialize(m, imp)
                m.Seek(0, SeekOrigin.Begin)

                Dim b(CInt(m.Length - 1)) As Byte

                m.Read(b, 0, CInt(m.Length))
                m.Close()

                If EncryptParameters Then
                    Dim enc As New VelrizaEncryption
                    Dim s As String = Convert.ToBase64String(enc.Encrypt(b)) & ";e"
                    sb.Append(HttpContext.Current.Server.UrlEncode(s))
                Else
                    sb.Append(HttpContext.Current.Server.UrlEncode(Convert.ToBase64String(b)))
                End If
                ImageUrl = sb.ToString
            End If
        End If
    End Sub

End Class
