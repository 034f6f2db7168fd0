''' <summary>
''' Checks that CssClass and CausesValidation set on a VelrizaSureLink reach its first child
''' LinkButton, and that a DgAsyncRequest with spaces in its host raises DoneFailure and ends done.
''' </summary>
Public Class SureLinkTests

    ' Markup sets these attributes before anything else has made the inner link.
    <Fact>
    Public Sub CssClassAndCausesValidationGoToTheInnerLinkSetFirst()
        Dim link As New VelrizaSureLink With {.CssClass = "backup", .CausesValidation = True}
        Dim inner = Assert.IsType(Of UI.WebControls.LinkButton)(link.Controls(0))
        Assert.Equal("backup", inner.CssClass)
        Assert.True(inner.CausesValidation)
    End Sub

    <Fact>
    Public Sub BackupAddressThatIsNoUriIsReportedAsAFailure()
        Dim request As New DgAsyncRequest With {.rqUrl = "http://no such host/"}
        Dim failed As Boolean
        AddHandler request.DoneFailure, Sub(sender) failed = True
        ' Asserting right after the call requires DoneFailure to be raised before BeginDnsTest
        ' returns.
        request.BeginDnsTest()
        Assert.True(failed)
        Assert.True(request.done)
    End Sub

End Class
