Imports System.Reflection

' The Windows Forms dialogs that the designers open (they need a display: test.sh runs these under Xvfb).
Public Class DialogTests

    ''' <summary>
    ''' Member reads a non-public instance property by name, and Invoke calls a non-public instance
    ''' method by name, so each name below must match a member of the form exactly; a missing name
    ''' leaves Nothing and the call fails with NullReferenceException.
    ''' </summary>
    Private Const Hidden As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic

    Private Shared Function Member(form As Object, name As String) As Object
        Return form.GetType().GetProperty(name, Hidden).GetValue(form)
    End Function

    Private Shared Sub Invoke(form As Object, method As String, ParamArray args As Object())
        form.GetType().GetMethod(method, Hidden).Invoke(form, args)
    End Sub

    ' The designer shows the file dialog, then this form reads the "*" entry of the chosen file.
    <Theory>
    <InlineData("<add address=""*"" maxconnection=""12"" />", 12)>
    <InlineData("<add address=""*"" />", 40)>
    Public Sub MaxConnectionsDialogShowsTheFileValueOrItsDefault(entry As String, expected As Integer)
        ' GetTempFileName creates the empty file, and the Finally deletes it even when an
        ' assertion fails.
        Dim file = Path.GetTempFileName()
        Try
            IO.File.WriteAllText(file, "<configuration><system.net><connectionManagement>" & entry & "</connectionManagement></system.net></configuration>")
            ' The form type is not public, so it is found by name in VelrizaGrid's assembly and
            ' built through its non-public constructor.
            Using form = CType(Activator.CreateInstance(GetType(VelrizaGrid).Assembly.GetType("QualeNex.HttpConnConfigFrm", True), True), Form)
                Member(form, "opf").FileName = file
                ' The file name is set first because OnLoad reads the entry from opf's file.
                Invoke(form, "OnLoad", EventArgs.Empty)
                ' With maxconnection="12" the value is 12; without the attribute it is 40.
                Assert.Equal(expected, Member(form, "nudNumber").Value)
            End Using
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub CounterBuilderRefusesAThresholdThatIsNoNumber()
        Using builder As New HealthCntrBuilder()
            Dim tree = CType(Member(builder, "trwCounters"), TreeView)
            Dim node As New TreeNode("% Processor Time") With {.Tag = New PerformanceCounter("Processor", "% Processor Time", "_Total")}
            tree.Nodes.Add(node)
            ' The add handler needs a selected counter before it checks thresholds.
            tree.SelectedNode = node
            Member(builder, "txtYellow").Text = "some"
            Invoke(builder, "btnAdd_Click", Nothing, EventArgs.Empty)
            Assert.Equal("Value should be numeric", Member(builder, "ErrorProvider1").GetError(Member(builder, "txtYellow")))
        End Using
    End Sub

End Class
