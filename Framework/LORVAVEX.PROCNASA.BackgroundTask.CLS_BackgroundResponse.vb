' Wraps one reported step, a CLS_BackgroundResponseInfo, as event arguments; the step is set once
' in the constructor and only read afterwards.
Namespace LORVAVEX.PROCNASA.BackgroundTask
    ''' <summary>The event arguments of CLS_BackgroundCallBack.GralCallBack.</summary>
    Public Class CLS_BackgroundResponse
        Inherits EventArgs
        Public ReadOnly Property Response As CLS_BackgroundResponseInfo

        Public Sub New(ByVal Response As CLS_BackgroundResponseInfo)
            Me.Response = Response
        End Sub
    End Class
End Namespace
