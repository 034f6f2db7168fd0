' Provides design-time support for the server health control. The preview comes from the control's
' own RenderControl written into a string. When no section would show counters, the designer shows
' setup instructions instead. Any exception during the preview becomes red error text. Three verbs
' are offered: two edit the counter collections, either through a dialog or by resetting them to
' defaults, and then raise a component-changed notification so the designer host keeps the edit.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms

''' <summary>
''' Design-time support for VelrizaServerHealth: a preview, counter commands and help.
''' </summary>
Public Class VelrizaSrvHlthDesigner
  Inherits System.Web.UI.Design.ControlDesigner

  Const CONFIGURE_HELP As String = "Get &Help from velriza.com ..."

  Public Overrides Function GetDesignTimeHtml() As String
    Try
      Dim DSHControl As VelrizaServerHealth = CType(Component, VelrizaServerHealth)

      ' The nested checks return the instructions only when every section is missing, empty or
      ' hidden. For example, three general counters with ShowGeneralSection False, no web counters
      ' and a Nothing SQL collection still give the instructions, while any one visible, non-empty
      ' section renders the control.
      If DSHControl.GeneralCounters Is Nothing OrElse DSHControl.GeneralCounters.Count = 0 OrElse Not DSHControl.ShowGeneralSection Then
        If DSHControl.WebServerCounters Is Nothing OrElse DSHControl.WebServerCounters.Count = 0 OrElse Not DSHControl.ShowWebSection Then
          If DSHControl.SqlServerCounters Is Nothing OrElse DSHControl.SqlServerCounters.Count = 0 OrElse Not DSHControl.ShowSqlSection Then
            Return GetEmptyDesignTimeHtml()
          End If
        End If
      End If

      Dim sw As New System.IO.StringWriter
      Dim tw As New System.Web.UI.HtmlTextWriter(sw)

      ' Rendering through the control itself keeps the preview the same as its runtime output.
      DSHControl.RenderControl(tw)

      Return sw.ToString

    Catch ex As Exception
      Return GetErrorDesignTimeHtml(ex)
    End Try

  End Function

  ''' <summary>
  ''' A new collection is built on every read, so the three verbs never pile up across reads.
  ''' </summary>
  Public Overrides ReadOnly Property Verbs() As System.ComponentModel.Design.DesignerVerbCollection
    Get
      Dim myVerbs As New DesignerVerbCollection
      myVerbs.Add(New DesignerVerb("Performance counters manager...", New System.EventHandler(AddressOf OnAddPerfCounters)))
      myVerbs.Add(New DesignerVerb("Default Performance counters", New System.EventHandler(AddressOf OnDefaultCounters)))
      myVerbs.Add(New DesignerVerb(CONFIGURE_HELP, New System.EventHandler(AddressOf OnGetHelp)))
      Return myVerbs
    End Get
  End Property

  Private Sub OnDefaultCounters(ByVal sender As Object, _
    ByVal e As System.EventArgs)

    ' Any answer but OK leaves all three counter collections untouched.
    Dim res As DialogResult = MessageBox.Show("Are you sure you want to reset all counters to default values?", _
        "Confirm", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
    If res <> DialogResult.OK Then Exit Sub

    Dim DSHControl As VelrizaServerHealth
    DSHControl = CType(Component, VelrizaServerHealth)
    DSHControl.GeneralCounters = HealthCntrBuilder.ResetDefaultCollection(GroupId.General)
    DSHControl.WebServerCounters = HealthCntrBuilder.ResetDefaultCollection(GroupId.WebServer)
    DSHControl.SqlServerCounters = HealthCntrBuilder.ResetDefaultCollection(GroupId.SqlServer)

    Dim newPerfCols_Prop As PropertyDescriptor
    Dim DSHProperties As PropertyDescriptorCollection = _
                   TypeDescriptor.GetProperties(DSHControl)

    ' Find with ignoreCase False needs the exact property name. RaiseComponentChanged then tells
    ' the designer host that the control changed, so the document is marked modified.
    newPerfCols_Prop = DSHProperties.Find("GeneralCounters", False)

    RaiseComponentChanged(newPerfCols_Prop, "", _
      DSHControl.GeneralCounters)
  End Sub

  Private Sub OnAddPerfCounters(ByVal sender As Object, _
    ByVal e As System.EventArgs)

    Dim DSHControl As VelrizaServerHealth
    DSHControl = CType(Component, VelrizaServerHealth)
    'adding counters
    Dim cntrBuilder As New HealthCntrBuilder()
    cntrBuilder.PerfMntr = DSHControl

    ' The dialog edits the control passed through PerfMntr directly; this method only reports the
    ' change, and only on OK.
    Dim res As DialogResult = cntrBuilder.ShowDialog()

    If res <> DialogResult.OK Then Exit Sub

    Dim newPerfCols_Prop As PropertyDescriptor
    Dim DSHProperties As PropertyDescriptorCollection = _
                   TypeDescriptor.GetProperties(DSHControl)

    newPerfCols_Prop = DSHProperties.Find("GeneralCounters", False)
    RaiseComponentChanged(newPerfCols_Prop, "", _
      DSHControl.GeneralCounters)
  End Sub

  ''' <summary>
  ''' Quotes are doubled for VB, and angle brackets are written as entities so the identity element
  ''' shows as text.
  ''' </summary>
  Protected Overrides Function GetEmptyDesignTimeHtml() As String
    Return "To create default configuration:" + _
        "<BR>Right-click here and select ""Default Performance counters""" + _
        "<BR><BR>Please note:" + _
        "<BR>This page should have proper permissions to read performance counters." + _
        "<BR>1. Using IIS Manager disable Anonymous access to this page" + _
        "<BR>&nbsp;&nbsp; and enable Integrated Windows authentication" + _
        "<BR>2. Add <B>&lt;identity impersonate=""true"" /&gt;</B> line" + _
        "<BR>&nbsp;&nbsp; to the system.web section of the web.config file" + _
        "<BR><BR>To monitor Logical Disk counters, you must activate them" + _
        "<BR>by typing the following at the command prompt:" + _
        "<BR><B>diskperf -yv</B>"
  End Function

  Protected Overrides Function GetErrorDesignTimeHtml( _
        ByVal e As Exception) As String
    Return "<B><FONT color=red>Error:</FONT></B><BR>" + e.Message + _
                    "<BR>Source:<BR>" + e.Source
  End Function

  ''' <summary>
  ''' Starting a process with a web address hands it to the system's default browser.
  ''' </summary>
  Private Sub OnGetHelp(ByVal sender As Object, ByVal e As System.EventArgs)
    System.Diagnostics.Process.Start("http://velriza.com")
  End Sub
End Class
