Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Web.UI.Design.WebControls


''' <summary>
''' Provides Designer support for a Velriza Validators (VS.Net)
''' </summary>
Public Class VelrizaOnceDesigner
	Inherits System.Web.UI.Design.WebControls.BaseValidatorDesigner
	Private dlgL As LicConfigFrm
	Private Const CONFIGURE_LICENSE As String = "Configure &License..."
	Private Const CONFIGURE_HELP As String = "Get &Help from velriza.com ..."

	''' <summary>
	''' Keeps the two verbs from being added to the base collection again on every read of
	''' Verbs.
	''' </summary>
	Private verbsAdded As Boolean = False
	''' <summary>
	''' Overrides the Verbs method to add a new verb_s.
	''' </summary>
	Public Overrides ReadOnly Property Verbs() As DesignerVerbCollection
		Get
			If (Not verbsAdded) Then
				MyBase.Verbs.Add(New DesignerVerb(CONFIGURE_LICENSE, New System.EventHandler(AddressOf OnConfigureLicense)))
				MyBase.Verbs.Add(New DesignerVerb(CONFIGURE_HELP, New System.EventHandler(AddressOf OnGetHelp)))
				verbsAdded = True
			End If

			Return MyBase.Verbs
		End Get
	End Property

	''' <summary>
	''' Pops up a dialog window to allow user to configure some settings.
	''' </summary>
	Private Sub OnConfigureLicense(ByVal sender As Object, ByVal e As System.EventArgs)
		If (dlgL Is Nothing) Then dlgL = New LicConfigFrm()
		dlgL.licControl = Me.Component.GetType()

		With dlgL.opf
			If (.InitialDirectory Is Nothing) OrElse (.InitialDirectory = String.Empty) Then
				.InitialDirectory = "c:\inetpub\wwwroot\"
			End If
			If (.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
				dlgL.ShowDialog()
			End If
		End With
	End Sub
	''' <summary>
	''' Will launch the browser and send a request to www.Velriza.com
	''' </summary>
	Private Sub OnGetHelp(ByVal sender As Object, ByVal e As System.EventArgs)
		Process.Start("http://velriza.com")
	End Sub

End Class

''' <summary>
''' This validator allows you to protect your Web Pages from double-posting 
''' </summary>
<ToolboxData("<{0}:VelrizaOnceValidator runat=server></{0}:VelrizaOnceValidator>"), _
	LicenseProviderAttribute(GetType(VelrizaInternalLicenseProvider)), _
	DefaultProperty("Text"), _
	Designer("QualeNex.VelrizaOnceDesigner,QualeNex") _
	> _
Public Class VelrizaOnceValidator
		Inherits CustomValidator
	''' <summary>
	''' Starts as True, so a request where EvaluateIsValid is not called still issues a new
	''' token at PreRender.
	''' </summary>
	Private wasOK As Boolean = True
	Private contUrl As String
	Private contTxt As String
	Private backErrMsg As String
	Private screenID As Guid

	''' <summary>
	''' This key is also present in the assembly info class for this Control AND ITS DESIGNER.
	''' It's purpose is to add to the assembly's executable file a License with the name of the
	''' owner of the valid License key. You can omit this key if you are not concerned with 
	''' copywrong protection.
	''' </summary>
	Friend Const LICENSED_TO_KEY As String = "VelrizaOnceValidator Licensed to"

	''' <summary>
	'''  This key is also present in the assembly info class for this Control AND ITS DESIGNER.
	''' It's purpose is to add to the assembly's executable file a valid License key, in case
	''' you are changing the DemoExpireDate in the source file you will have to compute a new
	''' Key for the PC you are compiling in.
	''' </summary>
	Friend Const LICENSED_KEY_KEY As String = "VelrizaOnceValidator License key"

	''' <summary>
	''' The default constructor.
	''' </summary>
	Public Sub New()
		MyBase.New()
		' This call is required so the license provider is called;
		LicenseManager.Validate(Me.GetType())
		' These write the base members directly; the read-only Shadows properties below only
		' hide them when the control is used through this type.
		MyBase.EnableViewState = True
		MyBase.ClientValidationFunction = ""
		MyBase.ControlToValidate = ""
		' Also used as the alert text in the client script for browsers other than IE.
		MyBase.ErrorMessage = "This page has been submited already! Plase wait..."
		contUrl = "ContinueUrl.htm"
		contTxt = "Click here to continue"
		backErrMsg = "This page has been submited already!"
	End Sub

	''' <summary>
	''' ContinueUrl is the Url the user should go if the page is already
	''' submited, it defaults to "ContinueUrl.htm"
	''' </summary>
	<Bindable(True), _
	 DefaultValue(""), _
	 Category("Behavior") _
	 > _
	Public Property ContinueUrl() As String
		Get
			Return contUrl
		End Get
		Set(ByVal Value As String)
			contUrl = Value
		End Set
	End Property

	''' <summary>
	''' ContinueText is the text displayed to the user if the page has been submited already.
	''' It is used only if ContinueUrl not empty string, and defaulted to "Click here to continue".
	''' </summary>
	<Bindable(True), _
	 DefaultValue(""), _
	 Category("Behavior") _
	 > _
	Public Property ContinueText() As String
		Get
			Return contTxt
		End Get
		Set(ByVal Value As String)
			contTxt = Value
		End Set
	End Property

	''' <summary>
	''' BackErrorMessage is the text displayed to the user if the page has been submited already,
	''' it defaults to "This page has been submited already!". If BackErrorMessage = "", no
	''' message is diplayed.
	''' </summary>
	<Bindable(True), _
	 DefaultValue(""), _
	 Category("Behavior") _
	 > _
	Public Property BackErrorMessage() As String
		Get
			Return backErrMsg
		End Get
		Set(ByVal Value As String)
			backErrMsg = Value
		End Set
	End Property

	''' <summary>
	''' EnableViewState --> Forced to TRUE. Cannot be changed.
	''' </summary>
	<Bindable(False), _
	 DefaultValue(True), _
	 Category("Disabled"), _
	 Browsable(False) _
	 > _
	Public Shadows ReadOnly Property EnableViewState() As Boolean
		Get
			Return True
		End Get
	End Property

	''' <summary>
	''' ClientValidationFunction --> Forced to "". Cannot be changed.
	''' </summary>
	<Bindable(False), _
	 DefaultValue(""), _
	 Category("Disabled"), _
	 Browsable(False) _
	 > _
	Public Shadows ReadOnly Property ClientValidationFunction() As String
		Get
			Return ""
		End Get
	End Property

	''' <summary>
	''' ControlToValidate --> Forced to "". Cannot be changed.
	''' </summary>
	<Bindable(False), _
	 DefaultValue(""), _
	 Category("Disabled"), _
	 Browsable(False) _
	 > _
	Public Shadows ReadOnly Property ControlToValidate() As String
		Get
			Return ""
		End Get
	End Property

	''' <summary>
	''' This procedure is of the Internal kind. It runs in the server-side.
	''' </summary>
	Protected Sub SetState(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreRender
		Dim sSc As String
		If (Me.EnableClientScript) Then
			Dim frm As HtmlForm
			Dim ctrlInt As Control
			' Only direct children of the page are checked for an HtmlForm.
			For Each ctrlInt In Page.Controls
				If (TypeOf ctrlInt Is HtmlForm) Then
					frm = CType(ctrlInt, HtmlForm)
					' For IE the handler's return value is not used; it only clears the
					' submitted flag when the submit was cancelled. Elsewhere it returns false
					' to stop a repeated submit.
					If HttpContext.Current.Request.Browser.Browser = "IE" Then
						frm.Attributes.Add("onsubmit", "fn49DE0B8A29C24ae0A8737A0F41D9EC02();")
					Else
						frm.Attributes.Add("onsubmit", "return fn49DE0B8A29C24ae0A8737A0F41D9EC02();")
					End If
				End If
			Next
			' On IE 4 and later the first client validation passes and sets the submitted
			' flag; later ones fail until a cancelled submit clears the flag.
			If (HttpContext.Current.Request.Browser.Browser = "IE") AndAlso (HttpContext.Current.Request.Browser.MajorVersion >= 4) Then
				sSc = "<SCRIPT language=""javascript"">" & _
				  "var sbmtEC0F18A86E1942108255585EAD2804E9 = false;" & _
				  "var vld6F2BF7D8EFCF4f33860CB46D43F809B7 = false;" & _
		"function fn49DE0B8A29C24ae0A8737A0F41D9EC02(){" & _
		"if((event.returnValue == false) && (vld6F2BF7D8EFCF4f33860CB46D43F809B7 == true))" & _
		"{sbmtEC0F18A86E1942108255585EAD2804E9 = false;}" & _
		"}" & _
		  "function fn6652B6A78DCB4b95A13A9B9534B02999(source, args){" & _
		  "if(sbmtEC0F18A86E1942108255585EAD2804E9){args.IsValid = false;vld6F2BF7D8EFCF4f33860CB46D43F809B7 = false;}" & _
		  "else{args.IsValid = true;sbmtEC0F18A86E1942108255585EAD2804E9 = true;vld6F2BF7D8EFCF4f33860CB46D43F809B7 = true;}}" & _
		 "</SCRIPT>"
				' Written on the base class, because the shadowed property here is read-only.
				MyBase.ClientValidationFunction = "fn6652B6A78DCB4b95A13A9B9534B02999"
			Else
				sSc = "<SCRIPT language=""javascript"">" & _
				  "var sbmtEC0F18A86E1942108255585EAD2804E9 = false;" & _
		"function fn49DE0B8A29C24ae0A8737A0F41D9EC02(){" & _
		"if(sbmtEC0F18A86E1942108255585EAD2804E9 == true)" & _
		"{alert('" & HttpUtility.JavaScriptStringEncode(ErrorMessage) & "'); return false;}" & _
		"else{sbmtEC0F18A86E1942108255585EAD2804E9 = true; return true;}" & _
		"}" & _
		  "</SCRIPT>"
			End If
			' Registered under one key, so several validators on one page emit the script
			' once.
			Page.RegisterClientScriptBlock("fn49DE0B8A29C24ae0A8737A0F41D9EC02", sSc)
		End If

		' A new token on every render; the page just sent always carries the newest one.
		screenID = Guid.NewGuid()

		If (wasOK) Then
			' The token goes into both session and view state. Page rendered with A; first
			' post matches A with A and renders B into both. Posting the A page again compares
			' session B with view state A, so it fails.
			HttpContext.Current.Session("3C86563B-5C8E-4a54-AF02-0170994130A3") = screenID
			ViewState("3C86563B-5C8E-4a54-AF02-0170994130A3") = screenID
		Else
			' On failure no new token is stored, unless the session lost its token (it timed
			' out): then the page rendered now can be posted. The message is rebuilt. With the
			' defaults: "This page has been submited already! <a href="ContinueUrl.htm">Click
			' here to continue</a>".
			If HttpContext.Current.Session("3C86563B-5C8E-4a54-AF02-0170994130A3") Is Nothing Then
				HttpContext.Current.Session("3C86563B-5C8E-4a54-AF02-0170994130A3") = screenID
				ViewState("3C86563B-5C8E-4a54-AF02-0170994130A3") = screenID
			End If
			ErrorMessage = ""
			If (contUrl IsNot Nothing) AndAlso (contUrl <> "") Then
				ErrorMessage = "<a href=""" & contUrl & """>" & contTxt & "</a>"
			End If
			If (backErrMsg IsNot Nothing) AndAlso (backErrMsg <> "") Then
				ErrorMessage = backErrMsg & " " & ErrorMessage
			End If
		End If
	End Sub

	Protected Overrides Function EvaluateIsValid() As Boolean
		' Also sets wasOK, which SetState reads, so validation must run before PreRender to
		' change what is rendered.
		wasOK = CType(HttpContext.Current.Session("3C86563B-5C8E-4a54-AF02-0170994130A3"), Guid).Equals(CType(ViewState("3C86563B-5C8E-4a54-AF02-0170994130A3"), Guid))
		Return wasOK
	End Function

	Protected Overrides Sub OnLoad(ByVal e As EventArgs)
		' The token is kept in session state, so the control cannot work with session state
		' off.
		If (Me.Page.Session.Mode = SessionStateMode.Off) Then
			Throw New System.ApplicationException("VelrizaOnceValidator requires the Session state to be enabled")
		End If
		MyBase.OnLoad(e)
	End Sub

End Class
