Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports InvertNominaCore.DataLayer

Namespace InvertNomina.Forms
    ''' <summary>
    ''' Key AAL, Reporte General Visor SAT: each concept's payroll totals of the year and of each
    ''' month beside the SAT's and their difference, for a company (CLS_VisorSatNomina_DAL.GetData).
    ''' </summary>
    Public Class xINC200010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        Private ReadOnly Business As ComboBoxEdit
        Private ReadOnly Year As TextEdit
        Private ReadOnly Grid As GridControl

        Public Sub New()
            Text = "Reporte de conciliación de total"
            Business = AddBusiness(ClientPanel)
            Year = AddYear(ClientPanel)
            Grid = AddGrid(ClientPanel)
            AddButton(RibbonControl, "Consultar", Sub() Bind(Grid, New CLS_VisorSatNomina_DAL().GetData(RFCOf(Business), CInt(Year.Text))))
        End Sub
    End Class
End Namespace
