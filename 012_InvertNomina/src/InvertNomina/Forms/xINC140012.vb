' Validar and Importar mes share one CLS_ImportCatalogoNomina_BAL, wired to the form's callback,
' so the file staged by PrepareNew is what the month migration then works on. Year and month are
' read only when Importar mes is pressed.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports InvertNominaCore.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask

Namespace InvertNomina.Forms
    ''' <summary>
    ''' Key AAE3: the yearly totals of a text file, its fields parted by pipes, staged and checked
    ''' (CLS_ImportCatalogoNomina_BAL.PrepareNew), then moved to the payroll's totals for one month
    ''' alone (ExectStoredMigrationbyMonth).
    ''' </summary>
    Public Class xINC140012
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        Public Property ByRFC As Boolean = True
        Private WithEvents CallBack As New CLS_BackgroundCallBack
        ''' <summary>
        ''' VB runs field initializers in declaration order, so CallBack above already exists when
        ''' it is handed to the BAL here.
        ''' </summary>
        Private ReadOnly ImportBAL As New CLS_ImportCatalogoNomina_BAL With {.CallBack = CallBack}
        Private ReadOnly File, Year As TextEdit
        Private ReadOnly Month As ComboBoxEdit
        Private ReadOnly Grid As GridControl

        Public Sub New()
            Text = "Importación Acumulados por Mes"
            File = AddPath(ClientPanel, "Archivo", "Texto|*.txt")
            Year = AddYear(ClientPanel)
            Month = AddMonth(ClientPanel)
            Grid = AddGrid(ClientPanel)
            AddButton(RibbonControl, "Validar", Sub()
                                                    ImportBAL.CreateTableError()
                                                    ImportBAL.PrepareNew(CallBack, File.Text.Trim, ByRFC, Nothing)
                                                End Sub)
            ' The parameters carry numbers: ByRFC True goes as 1, and year and month pass through
            ' CInt, so a blank year raises before anything is migrated.
            AddButton(RibbonControl, "Importar mes", Sub() ImportBAL.ExectStoredMigrationbyMonth(New Hashtable From {{"@Anio", CInt(Year.Text)}, {"@Mes", CInt(Month.Text)}, {"@ByRFC", If(ByRFC, 1, 0)}}))
        End Sub

        Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse) Handles CallBack.GralCallBack
            ' A FINISHED step that still carries a table gets no message and is only shown in the
            ' grid.
            If e.Response.StepCustom = "FINISHED" AndAlso e.Response.TableValue Is Nothing Then MessageBox.Show("Proceso terminado", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ShowStep(Grid, e)
        End Sub
    End Class
End Namespace
