' Checks whether one URL answers an HTTP HEAD request with status OK, and reports the outcome
' asynchronously through DoneSuccess or DoneFailure. BeginDnsTest starts the request and registers
' a one-shot timeout wait. RespCallback handles the response, TimeoutCallback runs if rqTimeout
' seconds pass first, and Abort cancels from outside. The shared done flag marks the request as
' settled.
Imports System
Imports System.Net
Imports System.Threading

Public Class DgAsyncRequest

Public Event DoneFailure(ByVal sender As DgAsyncRequest)
Public Event DoneSuccess(ByVal sender As DgAsyncRequest)

#Region "Private Variables"
    Public rqUrl As String
    ''' <summary>
    ''' Measured in seconds and multiplied by 1000 for the wait, so the default of 10 gives 10000
    ''' ms.
    ''' </summary>
    Public rqTimeout As Integer = 10
    Public done As Boolean = False

    Private rqst As HttpWebRequest
    Private rsp As HttpWebResponse

#End Region


    Public Sub BeginDnsTest()
        done = False
        ' An address that is not a valid URI fails here and is reported through DoneFailure too.
        Try
            rqUrl = UrlTransformer.ToAbsoluteHttp(rqUrl)
            rqst = CType(WebRequest.Create(rqUrl), HttpWebRequest)
            rqst.KeepAlive = False
            rqst.Method = "HEAD"
            rqst.UserAgent = "zzzzzzzzzzz"

            Dim asResult As IAsyncResult
            asResult = rqst.BeginGetResponse(AddressOf RespCallback, Nothing)
            ' The final True makes the wait fire only once; if the handle is not signalled in
            ' time, TimeoutCallback runs with timedOut True.
            ThreadPool.RegisterWaitForSingleObject(asResult.AsyncWaitHandle, AddressOf TimeoutCallback, Nothing, rqTimeout * 1000, True)
        Catch ex As Exception

            done = True
            RaiseEvent DoneFailure(Me)
        End Try
    End Sub

    Private Sub RespCallback(ByVal asynchronousResult As IAsyncResult)
        Dim alreadyDone As Boolean = False
        ' Checking and setting done under the lock lets only the first caller go on to raise an
        ' event.
        SyncLock (Me)
            If done Then
                alreadyDone = True
            Else
                done = True
            End If
        End SyncLock

        If alreadyDone Then
            Return
        End If

        Try
            rsp = CType(rqst.EndGetResponse(asynchronousResult), HttpWebResponse)
            ' Any status other than OK, or an exception from EndGetResponse, ends in DoneFailure.
            If rsp.StatusCode = HttpStatusCode.OK Then
                rsp.Close()
                RaiseEvent DoneSuccess(Me)
            Else
                RaiseEvent DoneFailure(Me)
            End If


        Catch ex As Exception

            RaiseEvent DoneFailure(Me)
        End Try
    End Sub

    Private Sub TimeoutCallback(ByVal state As Object, ByVal timedOut As Boolean)
        If timedOut Then
            done = True
            If Not rqst Is Nothing Then
                rqst.Abort()
            End If

            RaiseEvent DoneFailure(Me)
        End If
    End Sub

    Public Sub Abort()

        ' Setting done before aborting means the response callback triggered by the abort returns
        ' without raising an event.
        If Not rqst Is Nothing AndAlso Not done Then
            done = True
            rqst.Abort()

        End If

    End Sub

End Class
