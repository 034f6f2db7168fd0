Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.Design
Imports System.Web.UI.WebControls
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms

''' <summary>
''' Designer class for a Velriza control
''' </summary>
Public Class VelrizaImageDesigner
    Inherits ControlDesigner

#Region " Class Variables "
    Dim dlgL As LicConfigFrm
#End Region

#Region " Class Constants "
    'Verbs associated with our designer
    Const CONFIGURE_LICENSE As String = "Configure &License..."
    Const CONFIGURE_HELP As String = "Get &Help from velriza.com ..."
#End Region


    ''' <summary>
    ''' Provides the verbs for our custom ControlDesigner
    ''' </summary>
    Public Overrides ReadOnly Property Verbs() As DesignerVerbCollection
        Get
            If Not m_verbsAdded Then
                MyBase.Verbs.Add(New DesignerVerb(CONFIGURE_LICENSE, AddressOf OnConfigureLicense))
                MyBase.Verbs.Add(New DesignerVerb(CONFIGURE_HELP, AddressOf OnGetHelp))
                m_verbsAdded = True
            End If

            Return MyBase.Verbs
        End Get
    End Property

#Region " Class Members "
    'Where we keep track of whether we've added our verbs or not
    Private m_verbsAdded As Boolean = False

    'Verb Event Handlers
    Private Sub OnConfigureLicense(ByVal sender As [Object], ByVal e As EventArgs)
        If dlgL Is Nothing Then
            dlgL = New LicConfigFrm
        End If

        dlgL.licControl = Component.GetType

        With dlgL.opf
            If .InitialDirectory Is Nothing OrElse .InitialDirectory = String.Empty Then
                .InitialDirectory = "c:\inetpub\wwwroot\"
            End If
            If .ShowDialog = DialogResult.OK Then
                dlgL.ShowDialog()
            End If
        End With
    End Sub 'OnConfigureLicense

    Private Sub OnGetHelp(ByVal sender As [Object], ByVal e As EventArgs)
        System.Diagnostics.Process.Start("http://velriza.com")
    End Sub 'OnGetHelp

#End Region

End Class
