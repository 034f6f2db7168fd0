' VelrizaSureBtnDesigner.vb
' This class extends underlying standard designer and 
' adds design time configuration verbs
Imports System.ComponentModel.Design
Imports System.Windows.Forms
Public Class VelrizaSureBtnDesigner
  Inherits System.Web.UI.Design.ControlDesigner

  Const CONFIGURE_MAX_CONNECTIONS As String = "Max Number of &Internet Connections..."
  Const CONFIGURE_LICENSE As String = "Configure &License..."
  Const CONFIGURE_HELP As String = "Get &Help from velriza.com ..."
  ''' <summary>
  ''' Keeps the three entries from being appended to the base collection again on later reads of
  ''' Verbs.
  ''' </summary>
  Dim verbsAdded As Boolean = False

  ''' <summary>
  ''' Both dialogs are created on first use and then kept, so their file pickers keep their state
  ''' between commands.
  ''' </summary>
  Dim dlgL As LicConfigFrm
  Dim dlgC As HttpConnConfigFrm

  Public Overrides ReadOnly Property Verbs() As System.ComponentModel.Design.DesignerVerbCollection
    Get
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
    If dlgC Is Nothing Then dlgC = New HttpConnConfigFrm
    With dlgC.opf
      ' The default web root folder is applied only while no folder is set, so a folder browsed to
      ' earlier is not overwritten.
      If .InitialDirectory Is Nothing OrElse .InitialDirectory = String.Empty Then
        .InitialDirectory = "c:\inetpub\wwwroot\"
      End If
      ' The settings dialog opens only after a file is picked with OK; cancelling the picker ends
      ' the command.
      If .ShowDialog() = DialogResult.OK Then
        dlgC.ShowDialog()
      End If
    End With
  End Sub

  Private Sub OnConfigureLicense(ByVal sender As Object, ByVal e As System.EventArgs)
    If dlgL Is Nothing Then dlgL = New LicConfigFrm
    ' The control's runtime type is assigned on every call because the dialog instance may be
    ' reused.
    dlgL.licControl = Me.Component.GetType
    With dlgL.opf
      If .InitialDirectory Is Nothing OrElse .InitialDirectory = String.Empty Then
        .InitialDirectory = "c:\inetpub\wwwroot\"
      End If
      If .ShowDialog() = DialogResult.OK Then
        dlgL.ShowDialog()
      End If
    End With
  End Sub

  Private Sub OnGetHelp(ByVal sender As Object, ByVal e As System.EventArgs)
    System.Diagnostics.Process.Start("http://velriza.com")
  End Sub

End Class
