Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports InvertNominaCore.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask

Namespace InvertNomina.Forms
    ''' <summary>
    ''' Key AAE2: the yearly totals of a text file, its fields parted by pipes; Validar stages them
    ''' and shows the lines in error or the rows that can't be imported
    ''' (CLS_ImportCatalogoNomina_BAL.PrepareNew); Importar moves them to the payroll's totals
    ''' (ExectStoredMigration).
    ''' </summary>
    Public Class xINC140011
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        Public Property ByRFC As Boolean = True
        Private WithEvents CallBack As New CLS_BackgroundCallBack
        Private ReadOnly ImportBAL As New CLS_ImportCatalogoNomina_BAL With {.CallBack = CallBack}
        Private ReadOnly File As TextEdit
        Private ReadOnly Grid As GridControl

        Public Sub New()
            Text = "Importación Acumulados TXT"
            File = AddPath(ClientPanel, "Archivo", "Texto|*.txt")
            Grid = AddGrid(ClientPanel)
            AddButton(RibbonControl, "Validar", Sub()
                                                    ImportBAL.CreateTableError()
                                                    ImportBAL.PrepareNew(CallBack, File.Text.Trim, ByRFC, Nothing)
                                                End Sub)
            AddButton(RibbonControl, "Importar", Sub() ImportBAL.ExectStoredMigration(ByRFC, False))
        End Sub

        Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse) Handles CallBack.GralCallBack
            If e.Response.StepCustom = "FINISHED" AndAlso e.Response.TableValue Is Nothing Then MessageBox.Show("Proceso terminado", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ShowStep(Grid, e)
        End Sub
    End Class
End Namespace
