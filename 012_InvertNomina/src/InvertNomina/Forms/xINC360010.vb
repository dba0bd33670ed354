Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports InvertNominaCore.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask

Namespace InvertNomina.Forms
    ''' <summary>
    ''' Key AEE: the massive load of yearly totals; Cargar stages every row of the workbook's first
    ''' sheet as it stands (CLS_ImportCatalogoNomina_BAL.InsertAcumMaxivo) and shows the rows that
    ''' can't be imported (ValidaData); Importar moves them to the payroll's totals
    ''' (ExectStoredMigration).
    ''' </summary>
    Public Class xINC360010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        Private WithEvents CallBack As New CLS_BackgroundCallBack
        Private ReadOnly ImportBAL As New CLS_ImportCatalogoNomina_BAL With {.CallBack = CallBack}
        Private ReadOnly File As TextEdit
        Private ReadOnly Grid As GridControl

        Public Sub New()
            Text = "Importación Masiva de Acumulados"
            File = AddPath(ClientPanel, "Archivo", "Excel|*.xls;*.xlsx")
            Grid = AddGrid(ClientPanel)
            AddButton(RibbonControl, "Cargar", Sub()
                                                   ImportBAL.InsertAcumMaxivo(CallBack, ImportBAL.GetDataToExcel(File.Text.Trim).Tables(0))
                                                   Bind(Grid, ImportBAL.ValidaData(True))
                                               End Sub)
            AddButton(RibbonControl, "Importar", Sub() ImportBAL.ExectStoredMigration(True, False))
        End Sub

        Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse) Handles CallBack.GralCallBack
            If e.Response.StepCustom = "FINISHED" AndAlso e.Response.TableValue Is Nothing Then MessageBox.Show("Proceso terminado", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ShowStep(Grid, e)
        End Sub
    End Class
End Namespace
