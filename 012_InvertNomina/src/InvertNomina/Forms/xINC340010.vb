' Lists a company's receipts of a year that appear more than once, and the Cancelados box chooses
' whether cancelled ones are included. Here CallBack is set on the BAL's CallBack property rather
' than passed as an argument, and its responses return through CallBack_GralCallBack to ShowStep.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports InvertNominaCore.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask

Namespace InvertNomina.Forms
    ''' <summary>Key AEB, Recibos Duplicados: a company's receipts of the year that stand more than once (CLS_ReciboNomina_BAL.GetRecibosDuplicados).</summary>
    Public Class xINC340010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        Private WithEvents CallBack As New CLS_BackgroundCallBack
        Private ReadOnly Business As ComboBoxEdit
        Private ReadOnly Year As TextEdit
        Private ReadOnly ShowCancel As CheckEdit
        Private ReadOnly Grid As GridControl

        Public Sub New()
            Text = "Recibos Duplicados"
            Business = AddBusiness(ClientPanel)
            Year = AddYear(ClientPanel)
            ShowCancel = AddField(ClientPanel, "Cancelados", New CheckEdit)
            Grid = AddGrid(ClientPanel)
            ' The company is passed as whatever RFCOf reads from the company box, and the year
            ' must convert with CInt.
            AddButton(RibbonControl, "Consultar", Sub() Call New CLS_ReciboNomina_BAL With {.CallBack = CallBack}.GetRecibosDuplicados(CInt(Year.Text), RFCOf(Business), ShowCancel.Checked))
        End Sub

        Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse) Handles CallBack.GralCallBack
            ShowStep(Grid, e)
        End Sub
    End Class
End Namespace
