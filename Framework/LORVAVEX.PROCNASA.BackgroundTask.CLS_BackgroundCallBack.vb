Imports System.Threading

Namespace LORVAVEX.PROCNASA.BackgroundTask
    ''' <summary>
    ''' Runs a worker thread for a screen and carries the worker's steps back to it through the
    ''' GralCallBack event; CancelTask asks the worker to stop, and the worker reads
    ''' CancellationPending.
    ''' </summary>
    Public Class CLS_BackgroundCallBack
        Public Event GralCallBack(ByVal sender As Object, ByVal e As CLS_BackgroundResponse)

        Public Property ThreadToRun As Thread
        Public Property CancellationPending As Boolean

        Public Sub FireEvent(ByVal Response As CLS_BackgroundResponseInfo)
            RaiseEvent GralCallBack(Me, New CLS_BackgroundResponse(Response))
        End Sub

        Public Sub RunMethod(ByVal Thread As Thread)
            CancellationPending = False
            ThreadToRun = Thread
            Thread.IsBackground = True
            Thread.Start()
        End Sub

        Public Sub CancelTask()
            CancellationPending = True
        End Sub

        ''' <summary>Marks the task cancelled and ends the worker when it calls this on itself.</summary>
        Public Sub Abort()
            CancellationPending = True
            If ThreadToRun IsNot Nothing AndAlso ThreadToRun Is Thread.CurrentThread Then Thread.CurrentThread.Abort()
        End Sub
    End Class
End Namespace
