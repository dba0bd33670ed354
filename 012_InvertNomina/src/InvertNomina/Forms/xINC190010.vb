Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports InvertNominaCore.BusinessLayer

Namespace InvertNomina.Forms
    ''' <summary>
    ''' Key AAK, Calcular Visor SAT: a company's payroll of the year under the viewer's rules, month
    ''' by month: perceptions, deductions, other payments, exempt perceptions and deductions of rule
    ''' 8 (CLS_VisorSatNomina_DAL.GetConceptos), one result at a time; the ruled totals are kept as
    ''' the payroll side of the viewer (CLS_VisorSatNomina_BAL.CalculaVisor).
    ''' </summary>
    Public Class xINC190010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        Private Shared ReadOnly Results As String() = {"Percepciones", "Deducciones", "Otros pagos", "Exentos", "Deducciones regla 8"}
        Private ReadOnly Business As ComboBoxEdit
        Private WithEvents Result As ComboBoxEdit
        Private ReadOnly Year As TextEdit
        Private ReadOnly Grid As GridControl
        Private Totals As DataSet

        Public Sub New()
            Text = "Calcular Total Nomina"
            Business = AddBusiness(ClientPanel)
            Year = AddYear(ClientPanel)
            Result = AddField(ClientPanel, "Resultado", New ComboBoxEdit)
            Result.Properties.Items.AddRange(Results)
            Grid = AddGrid(ClientPanel)
            AddButton(RibbonControl, "Calcular", Sub()
                                                     Totals = New CLS_VisorSatNomina_BAL().CalculaVisor(RFCOf(Business), CInt(Year.Text))
                                                     Result.SelectedIndex = -1
                                                     Result.SelectedIndex = 0
                                                 End Sub)
        End Sub

        Private Sub Result_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Result.SelectedIndexChanged
            If Totals IsNot Nothing AndAlso Result.SelectedIndex >= 0 AndAlso Result.SelectedIndex < Totals.Tables.Count Then Bind(Grid, Totals.Tables(Result.SelectedIndex))
        End Sub
    End Class
End Namespace
