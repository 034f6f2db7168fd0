''' <summary>
''' Checks HealthCounter and HealthCntrBuilder: each section's default rows, the Title and
''' ResultString formats, and a failed second sample. The sampling test needs its order: firstSample
''' succeeds first, then the private counter is swapped, so only getResult meets the failure.
''' </summary>
Public Class HealthCounterTests

    ' Each section starts with its header row; every other row is a counter, shown by its Title.
    <Theory>
    <InlineData(GroupId.General, "General|Processor: % Processor Time (_Total)|Memory: Available MBytes ()|LogicalDisk: % Free Space ()|PhysicalDisk: % Disk Read Time ()|PhysicalDisk: % Disk Write Time ()|Network Interface: Bytes Total/sec ()")>
    <InlineData(GroupId.WebServer, "ASP.NET|ASP.NET Applications: Requests/Sec (__Total__)|ASP.NET: Requests Queued ()|ASP.NET Applications: Errors Total (__Total__)|ASP.NET: Application Restarts ()")>
    <InlineData(GroupId.SqlServer, "SQL Server|SQLServer:Memory Manager: Total Server Memory (KB) ()|SQLServer:Buffer Manager: Buffer cache hit ratio ()|SQLServer:SQL Statistics: Batch Requests/sec ()|SQLServer:Locks: Average Wait Time (ms) ()")>
    Public Sub DefaultCollectionOfEachSectionIsItsHeaderThenItsCounters(section As GroupId, expected As String)
        Dim rows = HealthCntrBuilder.ResetDefaultCollection(section).Cast(Of HealthCounter)().ToList()
        Assert.Equal(expected, String.Join("|", rows.Select(Function(c) c.ToString())))
        ' The indexed Select gives True only at position 0, so IsHeader must be True for the
        ' header and False after it; General's seven rows must read True and then six False.
        Assert.Equal(rows.Select(Function(c, i) i = 0), rows.Select(Function(c) c.IsHeader))
    End Sub

    <Fact>
    Public Sub TitleAndResultStringFollowTheirFormats()
        ' The format's {0} to {3} take the result and then 100, 50 and 90.
        Dim c As New HealthCounter("Processor", "% Processor Time", "_Total", 100, 50, 90, "{0:0} of {1}, warn {2}, alert {3}")
        c.Result = 42.4
        Assert.Equal("Processor: % Processor Time (_Total)", c.Title)
        ' "{0:0}" rounds 42.4 to 42, and Title reads "category: counter (instance)".
        Assert.Equal("42 of 100, warn 50, alert 90", c.ResultString)
    End Sub

    ' The second sample fails, as when the machine stops answering between the two samples.
    <Fact>
    Public Sub FailedSecondSampleGivesZeroAndItsError()
        Dim c As New HealthCounter("Processor", "% Processor Time", "_Total", 100, 50, 90, "{0}")
        ' "." is the local machine, so this sample reads the computer's own processor counter.
        c.firstSample(".")
        Assert.Null(c.ErrorMessage)
        ' A PerformanceCounter with no category set throws when read, so getResult must catch it,
        ' keep its message and set Result to 0.
        GetType(HealthCounter).GetField("cntr", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(c, New PerformanceCounter())
        c.getResult()
        Assert.NotNull(c.ErrorMessage)
        Assert.Equal(0, c.Result)
    End Sub

End Class
