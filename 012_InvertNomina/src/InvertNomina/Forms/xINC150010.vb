Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports InvertNominaCore.BusinessLayer

Namespace InvertNomina.Forms
    ''' <summary>
    ''' Key AAG, Confronta XML vs Acumulados: the company's accumulated totals of a month, or of the
    ''' year, beside what its imported receipts add up to, every worker's or one's
    ''' (CLS_AcumuladosMensualBAL.GetAcumConciliacion, CLS_AcumuladosAnualBAL.GetAcumConciliacionAnual).
    ''' </summary>
    Public Class xINC150010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        Private ReadOnly Business, Month As ComboBoxEdit
        Private ReadOnly Year, Worker As TextEdit
        Private ReadOnly Grid As GridControl

        Public Sub New()
            Text = "Confronta XML vs Acumulados"
            Business = AddBusiness(ClientPanel)
            Year = AddYear(ClientPanel)
            Month = AddField(ClientPanel, "Mes", New ComboBoxEdit)
            Month.Properties.Items.AddRange({"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"})
            Month.SelectedIndex = Now.Month - 1
            Worker = AddField(ClientPanel, "Trabajador", New TextEdit With {.Width = 80})
            Grid = AddGrid(ClientPanel)
            AddButton(RibbonControl, "Mensual", Sub() Bind(Grid, New CLS_AcumuladosMensualBAL().GetAcumConciliacion(WorkerKey(), Year.Text, Month.Text, "INVERT", BusinessKey())))
            AddButton(RibbonControl, "Anual", Sub() Bind(Grid, New CLS_AcumuladosAnualBAL().GetAcumConciliacionAnual(WorkerKey(), Year.Text, "INVERT", BusinessKey())))
        End Sub

        ''' <summary>The worker typed in, or Nothing for every worker.</summary>
        Private Function WorkerKey() As String
            Return If(String.IsNullOrWhiteSpace(Worker.Text), Nothing, Worker.Text.Trim)
        End Function

        Private Function BusinessKey() As String
            Return Business.Text.Split("-"c)(0).Trim
        End Function
    End Class
End Namespace
