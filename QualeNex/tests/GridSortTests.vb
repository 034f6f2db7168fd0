Imports System.Reflection

Public Class GridSortTests

    ' The ORDER BY of the grid's queries; a sort column may carry its table's name or alias.
    <Theory>
    <InlineData(False, " ORDER BY Orders.[OrderID]")>
    <InlineData(True, " ORDER BY [OrderID]")>
    Public Sub TableNameBeforeTheColumnIsKeptOrRemoved(removePrefix As Boolean, expected As String)
        Dim order = Activator.CreateInstance(GetType(VelrizaGrid).GetNestedType("QuerySortOrder", BindingFlags.NonPublic), "Orders.OrderID")
        Assert.Equal(expected, order.GetType().GetMethod("GetSortString").Invoke(order, {removePrefix}))
    End Sub

    <Fact>
    Public Sub SortOrderKeptInViewStateIsWrittenWithIt()
        Assert.NotEmpty(Browser.InSite(Function(b) b.SortedGridViewState()))
    End Sub

End Class
