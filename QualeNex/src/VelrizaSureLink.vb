' A web link control that, on click, tests a list of backup URLs and redirects to the one chosen,
' or to a fallback address, with its designer below. The visible link is an inner LinkButton built
' in CreateChildControls. Text, ForeColor, CssClass and CausesValidation forward to that button,
' and every accessor calls EnsureChildControls first so the button exists before it is touched.
' The button's Click runs OnClick, which raises AllUrlsFailed or BeforeRedirect with one shared
' args object and redirects according to what the handlers leave in it. The designer fills an
' empty Text with the control's unique ID and adds dialog-based configuration verbs.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Web
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Windows.Forms

''' <summary>
''' The designer named here is the class at the end of this file; licensing uses the same provider
''' as the image button variant.
''' </summary>
<DefaultEvent("AllUrlsFailed"), _
  DefaultProperty("Text"), _
    ToolboxData("<{0}:VelrizaSureLink runat=server></{0}:VelrizaSureLink>"), _
      Designer("QualeNex.VelrizaSureLinkDesigner,QualeNex"), _
        LicenseProvider(GetType(VelrizaInternalLicenseProvider))> _
Public Class VelrizaSureLink
  Inherits System.Web.UI.WebControls.WebControl
  Implements INamingContainer

  '********** STANDARD PROPERTIES ***************
  Public Event AllUrlsFailed(ByVal sender As Object, ByVal e As SureLinkEventArgs)
  ''' <summary>
  ''' Handlers get the args object that OnClick reads afterwards, so changing Redirect or ToUrl
  ''' there changes or cancels the redirect.
  ''' </summary>
  Public Event BeforeRedirect(ByVal sender As Object, ByVal e As SureLinkEventArgs)

  ''' <summary>
  ''' The URL list is held in a field and not in view state; page markup fills it through
  ''' NavigateUrls as an inner property.
  ''' </summary>
  Dim urls As New VelrizaSLinksCollection

  Friend Const LICENSED_TO_KEY As String = "VelrizaSureLink Licensed to"
  Friend Const LICENSED_KEY_KEY As String = "VelrizaSureLink License key"

  <PersistenceModeAttribute(System.Web.UI.PersistenceMode.InnerProperty), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
      BindableAttribute(True), _
      Description("Collection of Backup URLs")> _
  Public ReadOnly Property NavigateUrls() As VelrizaSLinksCollection
    Get
      ' EnsureChildControls runs even here, where the list does not depend on the inner button, so
      ' any property access builds the child first.
      Me.EnsureChildControls()
      Return urls
    End Get
  End Property

  <BindableAttribute(True), DefaultValueAttribute(5), _
   CategoryAttribute("Data"), PersistenceModeAttribute(System.Web.UI.PersistenceMode.Attribute), _
   Description("Maximum time to wait for a url to respond")> _
  Public Property TimeoutSeconds() As Integer
    Get
      Me.EnsureChildControls()
      ' Without a stored value the timeout is 5, matching DefaultValueAttribute.
      If Me.ViewState("TimeoutSeconds") Is Nothing Then Return 5
      Return CType(Me.ViewState("TimeoutSeconds"), Integer)
    End Get
    Set(ByVal Value As Integer)
      Me.EnsureChildControls()
      ' Zero and negatives throw before anything is stored, so the timeout stays positive.
      If Value <= 0 Then

        'The value for this property should be greater than 0; 
        'if not, throw an exception.
        Throw New System.ArgumentException( _
          "Timeout should be greater than 0", "TimeoutSeconds")
      End If
      Me.ViewState("TimeoutSeconds") = Value
    End Set
  End Property

  <DefaultValueAttribute(""), CategoryAttribute("Appearance"), _
    PersistenceModeAttribute(System.Web.UI.PersistenceMode.Attribute), _
      Description("The Url user will be redirected to if none of the links is accessible"), _
      BindableAttribute(True)> _
  Public Property BrokenLinkUrl() As String
    Get
      Me.EnsureChildControls()
      If Me.ViewState("BrokenLinkUrl") Is Nothing Then Return String.Empty
      Return CType(Me.ViewState("BrokenLinkUrl"), String)
    End Get
    Set(ByVal Value As String)
      Me.EnsureChildControls()
      Me.ViewState("BrokenLinkUrl") = Value
    End Set
  End Property

  <DefaultValueAttribute(""), CategoryAttribute("Appearance"), _
    PersistenceModeAttribute(System.Web.UI.PersistenceMode.Attribute), _
      Description("Text to be shown for the link"), _
      BindableAttribute(True)> _
  Public Property Text() As String
    Get
      Me.EnsureChildControls()
      ' Text is not stored on this control; it lives entirely on the inner LinkButton.
      Return lBtn.Text
    End Get
    Set(ByVal Value As String)
      Me.EnsureChildControls()
      lBtn.Text = Value
    End Set
  End Property

  ''' <summary>
  ''' The property is hidden from the property grid and always reports True. The setter ignores its
  ''' argument and forces True, because the timeout and fallback URL are kept in view state.
  ''' </summary>
  <Browsable(False), BindableAttribute(False)> _
  Public Overrides Property EnableViewState() As Boolean
    Get
      Me.EnsureChildControls()
      Return True
    End Get
    Set(ByVal Value As Boolean)
      Me.EnsureChildControls()
      MyBase.EnableViewState = True
    End Set
  End Property

  '********** Execute sure test ***********
  Protected Sub OnClick(ByVal sender As Object, ByVal e As EventArgs)
    ' The args start with no redirect and no target; the branches below fill them before raising
    ' an event.
    Dim sleaLink As New SureLinkEventArgs(False, Nothing)

    Dim LinkTst As VelrizaLinksTest
    Dim aLink As String

    ' With no URLs, only a non-blank BrokenLinkUrl can set up a redirect; otherwise AllUrlsFailed
    ' is raised with Redirect False.
    If urls Is Nothing OrElse urls.Count = 0 Then
      If Not BrokenLinkUrl Is Nothing AndAlso BrokenLinkUrl.Trim <> String.Empty Then
        sleaLink.Redirect = True
        sleaLink.ToUrl = BrokenLinkUrl
      End If
      RaiseEvent AllUrlsFailed(Me, sleaLink)
    Else
      LinkTst = New VelrizaLinksTest()
      aLink = LinkTst.SelectUrl(urls, TimeoutSeconds)

      ' If no URL is chosen, the whole list is tested once more with a new tester before falling
      ' back.
      If (aLink Is Nothing) Then
        LinkTst = New VelrizaLinksTest()
        aLink = LinkTst.SelectUrl(urls, TimeoutSeconds)
      End If

      If aLink Is Nothing Then
        If Not BrokenLinkUrl Is Nothing AndAlso BrokenLinkUrl.Trim <> String.Empty Then
          sleaLink.Redirect = True
          sleaLink.ToUrl = BrokenLinkUrl
        End If
        RaiseEvent AllUrlsFailed(Me, sleaLink)
      Else
        sleaLink.Redirect = True
        sleaLink.ToUrl = aLink
        RaiseEvent BeforeRedirect(Me, sleaLink)
      End If
    End If

    ' A target of Nothing or only whitespace suppresses the redirect even when Redirect is True.
    ' The False argument keeps the request from ending inside Redirect.
    If sleaLink.Redirect AndAlso Not sleaLink.ToUrl Is Nothing AndAlso sleaLink.ToUrl.Trim <> String.Empty Then
      Page.Response.Redirect(sleaLink.ToUrl, False)
    End If
  End Sub

  '********** CONCEALED COPY OF LINKBUTTON CONTROL *********
  Friend WithEvents lBtn As LinkButton

  ''' <summary>
  ''' The button defaults to not causing validation, so a click posts back without page validation
  ''' unless CausesValidation turns it on. OnClick is attached here because this is where the button
  ''' comes into existence.
  ''' </summary>
  Protected Overrides Sub CreateChildControls()
    Me.lBtn = New LinkButton()
    Me.lBtn.CausesValidation = False
    Me.Controls.Add(Me.lBtn)
    AddHandler lBtn.Click, AddressOf OnClick
  End Sub
  ''' <summary>
  ''' ForeColor is routed to the inner button so the color applies to the link text itself.
  ''' </summary>
  Public Overrides Property ForeColor() As System.Drawing.Color
    Get
      Me.EnsureChildControls()
      Return lBtn.ForeColor
    End Get
    Set(ByVal Value As Color)
      Me.EnsureChildControls()
      lBtn.ForeColor = Value
    End Set
  End Property
  ''' <summary>
  ''' Forwarded to the inner button; it starts False because CreateChildControls sets it.
  ''' </summary>
  Public Property CausesValidation() As Boolean
    Get
      Me.EnsureChildControls()
      Return lBtn.CausesValidation
    End Get
    Set(ByVal Value As Boolean)
      Me.EnsureChildControls()
      lBtn.CausesValidation = Value
    End Set
  End Property

  ''' <summary>
  ''' The CSS class is put on the inner link rather than on this control's own tag.
  ''' </summary>
  Public Overrides Property CssClass() As String
    Get
      Me.EnsureChildControls()
      Return lBtn.CssClass
    End Get
    Set(ByVal Value As String)
      Me.EnsureChildControls()
      lBtn.CssClass = Value
    End Set
  End Property

  ''' <summary>
  ''' Validate throws when the license provider finds no valid license, so no instance is created.
  ''' </summary>
  Public Sub New()
    MyBase.New()
    'req. license reference
    System.ComponentModel.LicenseManager.Validate(Me.GetType())
  End Sub
End Class
''' <summary>
''' Adds a live preview to the same configuration verbs the image button designer offers.
''' </summary>
Public Class VelrizaSureLinkDesigner
  Inherits System.Web.UI.Design.ControlDesigner

  Const CONFIGURE_MAX_CONNECTIONS As String = "Max Number of &Internet Connections..."
  Const CONFIGURE_LICENSE As String = "Configure &License..."
  Const CONFIGURE_HELP As String = "Get &Help from velriza.com ..."
  Dim verbsAdded As Boolean = False

  Dim dlgL As LicConfigFrm
  Dim dlgC As HttpConnConfigFrm

  Public Overrides Function GetDesignTimeHtml() As String
    Try
      Dim DSLControl As VelrizaSureLink = CType(Component, VelrizaSureLink)

      ' A blank Text would render an empty link, so the control's UniqueID becomes the text; for
      ' example, a newly dropped control shows its own ID. The change is reported so the designer
      ' host persists Text.
      If DSLControl.Text Is Nothing OrElse DSLControl.Text.Trim = String.Empty Then
        DSLControl.Text = DSLControl.UniqueID

        Dim newTextDsl_Prop As PropertyDescriptor
        Dim DSLProperties As PropertyDescriptorCollection = _
                    TypeDescriptor.GetProperties(DSLControl)

        newTextDsl_Prop = DSLProperties.Find("Text", False)

        RaiseComponentChanged(newTextDsl_Prop, "", DSLControl.Text)
      End If

      Dim sw As New System.IO.StringWriter()
      Dim tw As New System.Web.UI.HtmlTextWriter(sw)
      ' Rendering the control itself makes the preview match runtime output; any exception becomes
      ' red error text.
      DSLControl.RenderControl(tw)

      Return sw.ToString()
    Catch ex As Exception
      Return GetErrorDesignTimeHtml(ex)
    End Try
  End Function

  Public Overrides ReadOnly Property Verbs() As System.ComponentModel.Design.DesignerVerbCollection
    Get
      ' The flag stops the three verbs from being appended to the base collection again on later
      ' reads.
      If Not verbsAdded Then
        MyBase.Verbs.Add(New DesignerVerb(CONFIGURE_MAX_CONNECTIONS, New System.EventHandler(AddressOf OnConfigureMaxConn)))
        MyBase.Verbs.Add(New DesignerVerb(CONFIGURE_LICENSE, New System.EventHandler(AddressOf OnConfigureLicense)))
        MyBase.Verbs.Add(New DesignerVerb(CONFIGURE_HELP, New System.EventHandler(AddressOf OnGetHelp)))
        verbsAdded = True
      End If
      Return MyBase.Verbs
    End Get
  End Property

  Private Sub OnConfigureMaxConn(ByVal sender As Object, ByVal e As System.EventArgs)
    ' The dialog is created once and kept, so its file picker's folder survives between commands.
    If dlgC Is Nothing Then dlgC = New HttpConnConfigFrm
    With dlgC.opf
      ' The default web root folder is set only when no folder is set yet.
      If .InitialDirectory Is Nothing OrElse .InitialDirectory = String.Empty Then
        .InitialDirectory = "c:\inetpub\wwwroot\"
      End If
      If .ShowDialog() = DialogResult.OK Then
        dlgC.ShowDialog()
      End If
    End With
  End Sub

  Private Sub OnConfigureLicense(ByVal sender As Object, ByVal e As System.EventArgs)
    If dlgL Is Nothing Then dlgL = New LicConfigFrm
    ' The control type is assigned each time because the kept dialog may be reused.
    dlgL.licControl = Me.Component.GetType
    With dlgL.opf
      If .InitialDirectory Is Nothing OrElse .InitialDirectory = String.Empty Then
        .InitialDirectory = "c:\inetpub\wwwroot\"
      End If
      ' The license dialog opens only after a file is chosen with OK.
      If .ShowDialog() = DialogResult.OK Then
        dlgL.ShowDialog()
      End If
    End With
  End Sub

  Private Sub OnGetHelp(ByVal sender As Object, ByVal e As System.EventArgs)
    ' The help address is passed to the shell, which opens it in the default browser.
    System.Diagnostics.Process.Start("http://velriza.com")
  End Sub
End Class
