' Shows the ISR withheld and the employment subsidy of each worker for one company and month.
' Consultar sets the form's CallBack on a new CLS_ReciboNomina_BAL and calls GetOnlyImpuestos, and
' each response comes back through CallBack_GralCallBack to ShowStep.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports InvertNominaCore.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask

Namespace InvertNomina.Forms
    ''' <summary>Key AED: the ISR withheld and the employment subsidy of each worker in a company's month (CLS_ReciboNomina_BAL.GetOnlyImpuestos).</summary>
    Public Class xINC350010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        Private WithEvents CallBack As New CLS_BackgroundCallBack
        Private ReadOnly Business, Month As ComboBoxEdit
        Private ReadOnly Year As TextEdit
        Private ReadOnly Grid As GridControl

        Public Sub New()
            Text = "Impuestos por Trabajador"
            Business = AddBusiness(ClientPanel)
            Year = AddYear(ClientPanel)
            Month = AddMonth(ClientPanel)
            Grid = AddGrid(ClientPanel)
            ' The year and month go through CInt, so their text must be numeric. The company is
            ' passed as RFCOf of the company box.
            AddButton(RibbonControl, "Consultar", Sub() Call New CLS_ReciboNomina_BAL With {.CallBack = CallBack}.GetOnlyImpuestos(CInt(Year.Text), CInt(Month.Text), RFCOf(Business)))
        End Sub

        Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse) Handles CallBack.GralCallBack
            ShowStep(Grid, e)
        End Sub
    End Class
End Namespace
