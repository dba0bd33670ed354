' Importar first runs the month's read for the configured project and then requests the staged
' summary, both reporting through the one callback to the grid.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports InvertNominaCore.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask

Namespace InvertNomina.Forms
    ''' <summary>
    ''' Key AABTEST: the month's receipts of the configured project, read from the month's block
    ''' table in one query (CLS_gMaestra_BAL.InitGetReceiptBACK), and what was staged
    ''' (CLS_ImportNomiva_BAL.GetSummaryDetails).
    ''' </summary>
    Public Class xINC120010back
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        ''' <summary>
        ''' Both BAL objects get this callback, so every step from either of them arrives at the
        ''' single handler below.
        ''' </summary>
        Private WithEvents CallBack As New CLS_BackgroundCallBack
        Private ReadOnly Year As TextEdit
        Private ReadOnly Month As ComboBoxEdit
        Private ReadOnly Grid As GridControl

        Public Sub New()
            Text = "Importación de Recibos (prueba)"
            Year = AddYear(ClientPanel)
            Month = AddMonth(ClientPanel)
            Grid = AddGrid(ClientPanel)
            AddButton(RibbonControl, "Importar", Sub()
                                                     Dim gMaestraBAL As New CLS_gMaestra_BAL With {.CallBack = CallBack}
                                                     ' Month goes over as the editor's text without
                                                     ' conversion, while a blank or non-numeric year
                                                     ' makes CInt raise before any read starts.
                                                     gMaestraBAL.InitGetReceiptBACK(CInt(Year.Text), Month.Text)
                                                     Call New CLS_ImportNomiva_BAL With {.CallBack = CallBack}.GetSummaryDetails(True)
                                                 End Sub)
        End Sub

        ''' <summary>
        ''' Unlike xINC120010, LOADDATA tables are not merged here; each response goes to ShowStep
        ''' as received.
        ''' </summary>
        Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse) Handles CallBack.GralCallBack
            ShowStep(Grid, e)
        End Sub
    End Class
End Namespace
