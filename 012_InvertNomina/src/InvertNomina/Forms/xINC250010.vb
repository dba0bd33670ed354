' Queries a month's payroll grouped by SAT type and concept, or only its totals per type. Each
' Consultar click builds a new CLS_ReciboNomina_BAL that reports through the form's CallBack, and
' CallBack_GralCallBack passes every response to ShowStep with the grid.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports InvertNominaCore.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask

Namespace InvertNomina.Forms
    ''' <summary>Key AAP, Reporte Agrupación SAT: a month's payroll by SAT type and concept, or its totals per type (CLS_ReciboNomina_BAL.getTotNom).</summary>
    Public Class xINC250010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        Private WithEvents CallBack As New CLS_BackgroundCallBack
        Private ReadOnly Month As ComboBoxEdit
        Private ReadOnly Year As TextEdit
        Private ReadOnly OnlyTotals, Viaticos As CheckEdit
        Private ReadOnly Grid As GridControl

        Public Sub New()
            Text = "Reporte Agrupación SAT"
            Year = AddYear(ClientPanel)
            Month = AddMonth(ClientPanel)
            OnlyTotals = AddField(ClientPanel, "Solo totales", New CheckEdit)
            Viaticos = AddField(ClientPanel, "Con viáticos", New CheckEdit)
            Grid = AddGrid(ClientPanel)
            ' The year and month text must convert with CInt, or the click throws before the query
            ' starts. The totals-only box is passed as the integer flag 1 or 0, and the viáticos
            ' box as a Boolean.
            AddButton(RibbonControl, "Consultar", Sub() Call New CLS_ReciboNomina_BAL().getTotNom(CallBack, CInt(Year.Text), CInt(Month.Text), If(OnlyTotals.Checked, 1, 0), Viaticos.Checked))
        End Sub

        Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse) Handles CallBack.GralCallBack
            ShowStep(Grid, e)
        End Sub
    End Class
End Namespace
