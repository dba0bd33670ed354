Namespace Global.LORVAVEX.CONSOFT.WinForms
    ''' <summary>The wait form shown while a long job runs (SplashScreenManager).</summary>
    Public Class WaitForm1
        Inherits DevExpress.XtraWaitForm.WaitForm

        Public Sub New()
            SetCaption("Por favor espere...")
        End Sub
    End Class
End Namespace
