Imports System.Web.UI
Imports System.Web.UI.Design.WebControls
Imports System.ComponentModel.Design


''' <summary>
''' Provides Designer support for the VelrizaNote control (VS.Net)
''' </summary>
Public Class VelrizaNoteDesigner
	Inherits System.Web.UI.Design.WebControls.HyperLinkDesigner

	''' <summary>
	''' The ampersand marks the next letter as the access key of the verb in the designer menu.
	''' </summary>
	Private Const CONFIGURE_DB As String = "Configure &Database settings..."
	''' <summary>
	''' Both dialogs are created on first use and then reused, so values entered earlier stay
	''' while this designer exists.
	''' </summary>
	Private dlgB As DgNoteDbConfigFrm
	Private dlgL As LicConfigFrm
	Private Const CONFIGURE_LICENSE As String = "Configure &License..."
	Private Const CONFIGURE_HELP As String = "Get &Help from velriza.com ..."

	''' <summary>
	''' Verbs can be read many times, and MyBase.Verbs is the same collection each time; this
	''' flag keeps the three verbs from being added again on every read.
	''' </summary>
	Private verbsAdded As Boolean = False
	''' <summary>
	''' Overrides the Verbs method to add a new verb_s.
	''' </summary>
	Public Overrides ReadOnly Property Verbs() As DesignerVerbCollection
		Get
			If (Not verbsAdded) Then
				MyBase.Verbs.Add(New DesignerVerb(CONFIGURE_DB, New System.EventHandler(AddressOf OnConfigureDbSettings)))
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
		' Set on every call so the license form always works on the type of the component this
		' designer is attached to.
		dlgL.licControl = Me.Component.GetType()

		With dlgL.opf
			' A folder is only supplied when none is set, so a folder chosen in an earlier
			' call is kept for the reused dialog.
			If (.InitialDirectory Is Nothing) OrElse (.InitialDirectory = String.Empty) Then
				.InitialDirectory = "c:\inetpub\wwwroot\"
			End If
			' The settings form opens only after a file is picked; cancelling the file dialog
			' ends the command.
			If (.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
				dlgL.ShowDialog()
			End If
		End With
	End Sub

	''' <summary>
	''' Will launch the browser and send a request to www.Velriza.com
	''' </summary>
	Private Sub OnGetHelp(ByVal sender As Object, ByVal e As System.EventArgs)
		' Hands the URL to the shell, which opens it with the default handler.
		Process.Start("http://velriza.com")
	End Sub

	''' <summary>
	''' Pops up a dialog window to allow user to configure some settings.
	''' </summary>
	Private Sub OnConfigureDbSettings(ByVal sender As Object, ByVal e As System.EventArgs)
		If (dlgB Is Nothing) Then dlgB = New DgNoteDbConfigFrm()

		With dlgB.opf
			If (.InitialDirectory Is Nothing) OrElse (.InitialDirectory = String.Empty) Then
				.InitialDirectory = "c:\inetpub\wwwroot\"
			End If
			If (.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
				dlgB.ShowDialog()
			End If
		End With
	End Sub

End Class
