' Probes a collection of URLs in parallel and returns the first one that succeeds. It returns
' Nothing if every probe fails or the wait expires first.
Imports System.Threading
Imports QualeNex.DgAsyncRequest

Friend Class VelrizaLinksTest
    Private WithEvents rq As DgAsyncRequest
    Dim urlFound As String = Nothing
    Dim allDone As New ManualResetEvent(False)
    Dim AsRqsts() As DgAsyncRequest

    Friend Function SelectUrl(ByVal urls As VelrizaSLinksCollection, ByVal tmout As Integer) As String

        ' With an empty collection the array is empty and no request starts, so SelectUrl waits
        ' the full period and returns Nothing.
        ReDim AsRqsts(urls.Count - 1)

        Dim i As Integer
        For i = 0 To urls.Count - 1
            rq = New DgAsyncRequest
            rq.rqUrl = urls(i).NavigateUrl
            rq.rqTimeout = tmout
            AddHandler rq.DoneSuccess, AddressOf OnDoneSuccess
            AddHandler rq.DoneFailure, AddressOf OnDoneFailure
            AsRqsts(i) = rq
        Next i

        Dim d As DgAsyncRequest
        For Each d In AsRqsts
            d.BeginDnsTest()
        Next d

        ' Waits for twice the per-request timeout; for example, a tmout of 10 waits 20000 ms.
        ' allDone is set by a success or by the last failure.
        allDone.WaitOne(2 * tmout * 1000, True)

        Return urlFound

    End Function

    Public Sub OnDoneSuccess(ByVal sender As DgAsyncRequest)
        urlFound = sender.rqUrl

        Dim d As DgAsyncRequest
        For Each d In AsRqsts
            ' Cancels the other probes; Abort skips any that are already done.
            d.Abort()
        Next d

        allDone.Set()
    End Sub

    Public Sub OnDoneFailure(ByVal sender As DgAsyncRequest)

        Dim d As DgAsyncRequest
        For Each d In AsRqsts
            ' Returns early while any probe is still pending, so a later success can still be
            ' reported.
            If Not d.done Then
                Return
            End If

        Next d

        allDone.Set()

    End Sub

End Class
