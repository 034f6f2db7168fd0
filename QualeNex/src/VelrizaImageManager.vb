Imports System
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO

''' <summary>
''' Serves images through an event model
''' </summary>
<ToolboxItem(True), DefaultEvent("ProvideImageBytes")> _
Public Class VelrizaImageManager
    Implements IComponent, ISupportInitialize
    Public Event Disposed As EventHandler Implements IComponent.Disposed

    ''' <summary>
    ''' Raised once per image request with the parameters' ID as sender; handlers are expected to
    ''' fill imageData.ImageBytes or set AuthorizationFailed, and the response is built only after
    ''' every handler returns.
    ''' </summary>
    Public Event ProvideImageBytes(ByVal sender As String, ByVal imageData As VelrizaImageData)

    ''' <summary>
    ''' Query-string key whose presence with a non-empty value marks the current request as an image
    ''' request rather than a normal page request.
    ''' </summary>
    Const imgRequestFlag As String = "IB3A5370601B84bc582AFBF8405A499C2"

    Dim m_imgMgrSite As ISite = Nothing

    Public Sub New()
        MyBase.new()
    End Sub

    ''' <summary>
    ''' False when there is no HTTP context or request, or when the flag key is absent or empty;
    ''' every later read of the flag in EndInit relies on this check.
    ''' </summary>
    <Browsable(False), Bindable(False)> ReadOnly Property IsImageRequest() As Boolean
        Get
            If HttpContext.Current Is Nothing OrElse _
                    HttpContext.Current.Request Is Nothing OrElse _
                    HttpContext.Current.Request.QueryString(imgRequestFlag) Is Nothing OrElse _
                    HttpContext.Current.Request.QueryString(imgRequestFlag) = String.Empty Then
                Return False
            End If
            Return True
        End Get
    End Property

    Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    ''' <summary>
    ''' Check the request and attempt de-serialization of string content into an image.
    ''' </summary>
    Sub EndInit() Implements ISupportInitialize.EndInit
        ' On ordinary requests nothing happens and the page continues as usual.
        If IsImageRequest Then
            Dim s As String = HttpContext.Current.Request.QueryString(imgRequestFlag)

            ' The value is "payload" or "payload;e": part 0 is Base64 and a second part equal to
            ' "e" means the decoded bytes must be decrypted first, so "abc;e" is decrypted while
            ' "abc" or "abc;x" is used as decoded.
            Dim strParmsObject() As String = s.Split(";"c)

            Dim b() As Byte
            If strParmsObject.Length > 1 AndAlso strParmsObject(1) = "e" Then
                Dim imageBytes As Byte() = Convert.FromBase64String(strParmsObject(0))
                Dim en As New VelrizaEncryption
                b = en.Decrypt(imageBytes)
            Else
                b = Convert.FromBase64String(strParmsObject(0))
            End If

            Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
            ' The binder limits which types the payload may contain; a disallowed type throws
            ' SerializationException, which escapes EndInit.
            bf.Binder = New ImageParametersBinder

            Dim m As New MemoryStream(b)
            ' The cast throws if the root object is not VelrizaImageParameters.
            Dim o As VelrizaImageParameters = CType(bf.Deserialize(m), VelrizaImageParameters)
            m.Close()

            Dim imgData As New VelrizaImageData
            imgData.ImageParameters = o
            RaiseEvent ProvideImageBytes(imgData.ImageParameters.ID, imgData)

            Dim res As HttpResponse = HttpContext.Current.Response

            With res
                ' Clearing first discards any markup already buffered, so only image bytes reach
                ' the client.
                .Clear()
                ' If authorization failed or no handler supplied bytes, the response body stays
                ' empty.
                If imgData.AuthorizationFailed = False AndAlso imgData.ImageBytes IsNot Nothing Then
                    If Not imgData.ImageParameters.MimeType Is Nothing Then
                        .ContentType = imgData.ImageParameters.MimeType
                    End If
                    If imgData.ImageParameters.FileName Is Nothing Then
                        .AddHeader("Content-Disposition", "inline;filename=""Image""")
                    Else
                        .AddHeader("Content-Disposition", "inline;filename=""" & imgData.ImageParameters.FileName & """")
                    End If
                    .BinaryWrite(imgData.ImageBytes)
                    .Flush()
                End If
                ' Mono's End does not always stop the page, which would then append its markup.
                .SuppressContent = True
                ' ASP.NET's End stops the request by throwing; the exception is swallowed here so
                ' EndInit returns normally, with SuppressContent already blocking later output.
                Try
                    .End()
                Catch
                End Try
            End With
        End If
    End Sub

    Property Site() As ISite Implements IComponent.Site
        Get
            Return m_imgMgrSite
        End Get
        Set(ByVal Value As ISite)
            m_imgMgrSite = Value
        End Set
    End Property

    ''' <summary>
    ''' Nothing is released; subscribers are only notified.
    ''' </summary>
    Sub Dispose() Implements IComponent.Dispose
        RaiseEvent Disposed(Me, EventArgs.Empty)
    End Sub

    ' Only lets the image parameters and simple values be read back from a request
    Private NotInheritable Class ImageParametersBinder
        Inherits SerializationBinder

        ''' <summary>
        ''' The parameters type is matched by full name whatever assembly is named; every other type
        ''' must come from mscorlib and be an object array, string, primitive, Decimal, DateTime,
        ''' Guid or TimeSpan.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            If typeName = GetType(VelrizaImageParameters).FullName Then
                Return GetType(VelrizaImageParameters)
            End If
            Dim t As Type = Nothing
            ' GetType(Object).Assembly is the core library, so the name is resolved there rather
            ' than in any assembly the stream names.
            If assemblyName IsNot Nothing AndAlso assemblyName.StartsWith("mscorlib,", StringComparison.Ordinal) Then
                t = GetType(Object).Assembly.GetType(typeName, False)
            End If
            If t Is Nothing OrElse Not (t Is GetType(Object()) OrElse t Is GetType(String) OrElse t.IsPrimitive OrElse _
                    t Is GetType(Decimal) OrElse t Is GetType(DateTime) OrElse t Is GetType(Guid) OrElse t Is GetType(TimeSpan)) Then
                Throw New SerializationException("Type not allowed in image parameters: " & typeName)
            End If
            Return t
        End Function
    End Class
End Class
