' Summarises a month's stamped receipts: Consultar asks for totals per company, and Detalle asks
' for one line per receipt. Both buttons build a fresh CLS_ReciboNomina_BAL and pass the same form
' CallBack, so the responses of either query reach the same grid through CallBack_GralCallBack and
' ShowStep.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports InvertNominaCore.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports InvertNomina.Forms

Namespace InvertNomina
    ''' <summary>
    ''' Key AAV: the stamped receipts of a month with their totals per company
    ''' (CLS_ReciboNomina_BAL.GetResumeTimbrado), or one line each (GetResumeDETTimbrado).
    ''' </summary>
    Public Class xINC370010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        Private WithEvents CallBack As New CLS_BackgroundCallBack
        Private ReadOnly Month As ComboBoxEdit
        Private ReadOnly Year As TextEdit
        Private ReadOnly Grid As GridControl

        Public Sub New()
            Text = "Resumen de Timbrado"
            Year = AddYear(ClientPanel)
            Month = AddMonth(ClientPanel)
            Grid = AddGrid(ClientPanel)
            ' CInt throws on empty or non-numeric year or month text.
            AddButton(RibbonControl, "Consultar", Sub() Call New CLS_ReciboNomina_BAL().GetResumeTimbrado(CallBack, CInt(Year.Text), CInt(Month.Text)))
            ' Takes the same inputs as Consultar; only the BAL method differs.
            AddButton(RibbonControl, "Detalle", Sub() Call New CLS_ReciboNomina_BAL().GetResumeDETTimbrado(CallBack, CInt(Year.Text), CInt(Month.Text)))
        End Sub

        Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse) Handles CallBack.GralCallBack
            ShowStep(Grid, e)
        End Sub
    End Class
End Namespace
