Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports InvertNominaCore.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask

Namespace InvertNomina.Forms
    ''' <summary>
    ''' Key AABAV with parameters: the month's receipts of the configured project, fetched batch by
    ''' batch until none is left (CLS_gMaestra_BAL.InitGetReceipt2; Procesados asks for those
    ''' already processed), and what was staged (CLS_ImportNomiva_BAL.GetSummaryDetails).
    ''' </summary>
    Public Class xINC300011
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        Private WithEvents CallBack As New CLS_BackgroundCallBack
        Private ReadOnly Year As TextEdit
        Private ReadOnly Month As ComboBoxEdit
        Private ReadOnly Processed As CheckEdit
        Private ReadOnly Grid As GridControl

        Public Sub New()
            Text = "Importación de Recibos por lotes"
            Year = AddYear(ClientPanel)
            Month = AddMonth(ClientPanel)
            Processed = AddField(ClientPanel, "Procesados", New CheckEdit)
            Grid = AddGrid(ClientPanel)
            AddButton(RibbonControl, "Importar", Sub()
                                                     Dim gMaestraBAL As New CLS_gMaestra_BAL With {.CallBack = CallBack}
                                                     gMaestraBAL.InitGetReceipt2(CInt(Year.Text), Month.Text, Processed.Checked)
                                                     Call New CLS_ImportNomiva_BAL With {.CallBack = CallBack}.GetSummaryDetails(True)
                                                 End Sub)
        End Sub

        Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse) Handles CallBack.GralCallBack
            ShowStep(Grid, e)
        End Sub
    End Class
End Namespace
