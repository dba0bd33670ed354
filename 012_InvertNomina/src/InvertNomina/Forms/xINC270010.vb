Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports InvertNominaCore.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask

Namespace InvertNomina.Forms
    ''' <summary>
    ''' Key AAQ, Rep. Subsidio al Empleo: the lines of an other-payment concept (type 03, the
    ''' subsidy's key) in a month, of one worker where given (CLS_ReciboNomina_BAL.GetResumeLayout).
    ''' </summary>
    Public Class xINC270010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        Private WithEvents CallBack As New CLS_BackgroundCallBack
        Private ReadOnly Month As ComboBoxEdit
        Private ReadOnly Year, Concept, Worker As TextEdit
        Private ReadOnly Grid As GridControl

        Public Sub New()
            Text = "Rep. Subsidio al Empleo"
            Year = AddYear(ClientPanel)
            Month = AddMonth(ClientPanel)
            Concept = AddField(ClientPanel, "Clave concepto", New TextEdit With {.Width = 80})
            Worker = AddField(ClientPanel, "Trabajador", New TextEdit With {.Width = 80})
            Grid = AddGrid(ClientPanel)
            AddButton(RibbonControl, "Consultar", Sub() Call New CLS_ReciboNomina_BAL().GetResumeLayout(CallBack, CInt(Year.Text), CInt(Month.Text), "03", Concept.Text.Trim, Worker.Text.Trim))
        End Sub

        Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse) Handles CallBack.GralCallBack
            ShowStep(Grid, e)
        End Sub
    End Class
End Namespace
