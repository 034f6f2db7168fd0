Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Web.UI.Design
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Web
Imports System.Windows.Forms

'' <summary> The designer class defines properties for 
'' shown in the Properties Explorer </summary>
Public Class VelrizaGridDesigner
    Inherits System.Web.UI.Design.WebControls.DataGridDesigner

  Dim dlgL As LicConfigFrm
  Private Const CONFIGURE_LICENSE As String = "Configure &License..."
  Private Const CONFIGURE_HELP As String = "Get &Help from vendor.example ..."

  Private verbsAdded As Boolean = False

  ''' <summary>
  ''' Adds verbs to the DataGrid. Verbs are additional commands
  ''' to the user when s/he right-clicks on the control.
  ''' </summary>
  Public Overrides ReadOnly Property Verbs() As System.ComponentModel.Design.DesignerVerbCollection
    Get
      If (False = verbsAdded) Then
        MyBase.Verbs.Add(New System.ComponentModel.Design.DesignerVerb(CONFIGURE_LICENSE, New EventHandler(AddressOf OnConfigureLicense)))
        MyBase.Verbs.Add(New System.ComponentModel.Design.DesignerVerb(CONFIGURE_HELP, New EventHandler(AddressOf OnGetHelp)))
        verbsAdded = True
      End If

      Return MyBase.Verbs
    End Get
  End Property

  Private Sub OnConfigureLicense(ByVal sender As Object, ByVal e As EventArgs)
    If IsNothing(dlgL) Then dlgL = New LicConfigFrm
    dlgL.licControl = Me.Component.GetType
    With dlgL.opf ' OpenFileDialog
      If IsNothing(.InitialDirectory) OrElse .InitialDirectory = String.Empty Then
          .InitialDirectory = "c:\inetpub\wwwroot\" ' optional default directory
      End If
      '' Request the location of the LIC file, then, ask the user to 
      '' enter the serial # & extension data from the LIC file.
       If .ShowDialog() = DialogResult.OK Then dlgL.ShowDialog()
    End With
  End Sub

  Private Sub OnGetHelp(ByVal sender As Object, ByVal e As EventArgs)
    Process.Start("http://vendor.example")
  End Sub
End Class
