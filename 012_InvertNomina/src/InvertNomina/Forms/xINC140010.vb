Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports InvertNominaCore.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask

Namespace InvertNomina.Forms
    ''' <summary>
    ''' Key AAE, Importación Acumulados: Validar stages the yearly totals of an Excel sheet (a
    ''' column per month) and shows the rows that can't be imported
    ''' (CLS_ImportCatalogoNomina_BAL.Prepare); Importar moves them to the payroll's totals, the
    ''' workers matched by RFC unless ByRFC is off, and Cancelar takes those totals out again
    ''' (ExectStoredMigration).
    ''' </summary>
    Public Class xINC140010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        Public Property ByRFC As Boolean = True
        Private WithEvents CallBack As New CLS_BackgroundCallBack
        Private ReadOnly ImportBAL As New CLS_ImportCatalogoNomina_BAL With {.CallBack = CallBack}
        Private ReadOnly File As TextEdit
        Private ReadOnly Grid As GridControl

        Public Sub New()
            Text = "Importación Acumulados"
            File = AddPath(ClientPanel, "Archivo", "Excel|*.xls;*.xlsx")
            Grid = AddGrid(ClientPanel)
            AddButton(RibbonControl, "Validar", Sub() ImportBAL.Prepare(CallBack, File.Text.Trim, ByRFC, Nothing))
            AddButton(RibbonControl, "Importar", Sub() ImportBAL.ExectStoredMigration(ByRFC, False))
            AddButton(RibbonControl, "Cancelar acumulados", Sub() ImportBAL.ExectStoredMigration(ByRFC, True))
        End Sub

        Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse) Handles CallBack.GralCallBack
            If e.Response.StepCustom = "FINISHED" AndAlso e.Response.TableValue Is Nothing Then MessageBox.Show("Proceso terminado", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ShowStep(Grid, e)
        End Sub
    End Class
End Namespace
