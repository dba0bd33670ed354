' Consultar converts the year with CInt, so a blank or non-numeric year raises before the query
' runs.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports InvertNominaCore.DataLayer

Namespace InvertNomina.Forms
    ''' <summary>Key AAM, Reporte Anual SAT: a company's payroll of the year per concept and month (CLS_VisorSatNomina_DAL.DetalleNominaMes).</summary>
    Public Class xINC210010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        Private ReadOnly Business As ComboBoxEdit
        Private ReadOnly Year As TextEdit
        Private ReadOnly Grid As GridControl

        Public Sub New()
            Text = "Calculo Total anual"
            Business = AddBusiness(ClientPanel)
            Year = AddYear(ClientPanel)
            Grid = AddGrid(ClientPanel)
            ' The CType needs DetalleNominaMes to return a DataTable at run time; any other object
            ' raises InvalidCastException.
            AddButton(RibbonControl, "Consultar", Sub() Bind(Grid, CType(New CLS_VisorSatNomina_DAL().DetalleNominaMes(RFCOf(Business), CInt(Year.Text)), DataTable)))
        End Sub
    End Class
End Namespace
