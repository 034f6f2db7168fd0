' VelrizaSureButton.vb
' The class represents VelrizaSureButton control
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' The designer is named by type and assembly, and licensing goes through the given provider, which
''' the constructor's Validate call consults.
''' </summary>
<DefaultEvent("AllUrlsFailed"), _
   ToolboxData("<{0}:VelrizaSureButton runat=server></{0}:VelrizaSureButton>"), _
   DefaultProperty("ImageUrl"), _
   Designer("QualeNex.VelrizaSureBtnDesigner,QualeNex"), _
   LicenseProvider(GetType(VelrizaInternalLicenseProvider))> _
Public Class VelrizaSureButton
    Inherits ImageButton

    '********** STANDARD PROPERTIES ***************
    Public Event AllUrlsFailed(ByVal sender As Object, ByVal e As SureButtonEventArgs)
    ''' <summary>
    ''' Both events receive the same args object that OnClick checks afterwards, so a handler can
    ''' change Redirect or ToUrl to retarget or cancel the redirect.
    ''' </summary>
    Public Event BeforeRedirect(ByVal sender As Object, ByVal e As SureButtonEventArgs)

    ''' <summary>
    ''' The URL list is a plain field, not view state; InnerProperty persistence lets page markup
    ''' fill it through NavigateUrls.
    ''' </summary>
    Dim urls As New VelrizaSLinksCollection

    Friend Const LICENSED_TO_KEY As String = "VelrizaSureLink Licensed to"
    Friend Const LICENSED_NBR_KEY As String = "VelrizaSureLink License number"
    Friend Const LICENSED_KEY_KEY As String = "VelrizaSureLink License key"

    <Description("Collection of Backup URLs"), BindableAttribute(True), _
      PersistenceModeAttribute(System.Web.UI.PersistenceMode.InnerProperty), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
      Public ReadOnly Property NavigateUrls() As VelrizaSLinksCollection
          Get
              ' Read-only, so callers change the list's contents but never replace it; Content
              ' serialization makes the designer write out the items.
              Return urls
          End Get
      End Property

      <BindableAttribute(True), DefaultValueAttribute(5), _
       CategoryAttribute("Data"), PersistenceModeAttribute(System.Web.UI.PersistenceMode.Attribute), _
       Description("Maximum time to wait for a url to respond")> _
      Public Property TimeoutSeconds() As Integer
          Get
              ' A missing view state entry means 5, matching DefaultValueAttribute, so the default
              ' is not written to markup.
              If Me.ViewState("TimeoutSeconds") Is Nothing Then Return 5
              Return (CType(Me.ViewState("TimeoutSeconds"), Integer))
          End Get
          Set(ByVal Value As Integer)
              ' Zero and negative values are rejected before storing, so the getter only returns
              ' positive numbers.
              If Value <= 0 Then

                  'The value for this property should be greater than 0; 
                  'if not, throw an exception.
                  Throw New System.ArgumentException( _
                    "Timeout should be greater than 0", "TimeoutSeconds")
              End If
              Me.ViewState("TimeoutSeconds") = Value
          End Set
      End Property

      <BindableAttribute(True), DefaultValueAttribute(""), _
      CategoryAttribute("Appearance"), PersistenceModeAttribute(System.Web.UI.PersistenceMode.Attribute), _
      Description("The Url user will be redirected to if none of the links is accessible")> _
      Public Property BrokenLinkUrl() As String
          Get
              If Me.ViewState("BrokenLinkUrl") Is Nothing Then Return String.Empty
              Return (CType(Me.ViewState("BrokenLinkUrl"), String))
          End Get
          Set(ByVal Value As String)
              Me.ViewState("BrokenLinkUrl") = Value
          End Set
      End Property

      ''' <summary>
      ''' LicenseManager.Validate throws when no valid license is found for this type, so creating
      ''' the control fails.
      ''' </summary>
      Public Sub New()
          MyBase.New()
          'req. license reference
          System.ComponentModel.LicenseManager.Validate(Me.GetType())
      End Sub

      Protected Overrides Sub OnClick(ByVal e As System.Web.UI.ImageClickEventArgs)
      ' The args start with no redirect and no target, and carry the click coordinates.
      Dim sbeaLink As New SureButtonEventArgs(False, Nothing, e.X, e.Y)

      Dim LinkTst As VelrizaLinksTest
      Dim aLink As String

      ' With no URLs to test, only the fallback can apply; a blank or whitespace BrokenLinkUrl
      ' leaves Redirect False.
      If urls Is Nothing OrElse urls.Count = 0 Then
          If Not BrokenLinkUrl Is Nothing AndAlso BrokenLinkUrl.Trim <> String.Empty Then
              sbeaLink.Redirect = True
              sbeaLink.ToUrl = BrokenLinkUrl
          End If
          RaiseEvent AllUrlsFailed(Me, sbeaLink)
      Else
          LinkTst = New VelrizaLinksTest()
          aLink = LinkTst.SelectUrl(urls, TimeoutSeconds)

          ' A Nothing result gets one retry with a fresh tester before the fallback path is taken.
          If (aLink Is Nothing) Then
              LinkTst = New VelrizaLinksTest()
              aLink = LinkTst.SelectUrl(urls, TimeoutSeconds)
          End If

          If aLink Is Nothing Then
              If Not BrokenLinkUrl Is Nothing AndAlso BrokenLinkUrl.Trim <> String.Empty Then
                  sbeaLink.Redirect = True
                  sbeaLink.ToUrl = BrokenLinkUrl
              End If
              RaiseEvent AllUrlsFailed(Me, sbeaLink)
          Else
              sbeaLink.Redirect = True
              sbeaLink.ToUrl = aLink
              RaiseEvent BeforeRedirect(Me, sbeaLink)
          End If
      End If

      ' This is checked after the events, so whatever the handlers left decides. The False
      ' argument lets the response continue instead of ending the request inside Redirect.
      If sbeaLink.Redirect AndAlso Not sbeaLink.ToUrl Is Nothing AndAlso sbeaLink.ToUrl.Trim <> String.Empty Then
          Page.Response.Redirect(sbeaLink.ToUrl, False)
      End If
  End Sub


End Class
