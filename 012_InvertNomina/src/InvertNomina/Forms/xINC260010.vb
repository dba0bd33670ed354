Imports DevExpress.XtraGrid
Imports InvertNominaCore.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask

Namespace InvertNomina.Forms
    ''' <summary>
    ''' Key AAR, Migración Espirit - InvertNomina: the receipts staged by an import, per payment date
    ''' (CLS_ImportNomiva_BAL.GetSummaryDetails), moved to InvertNomina's tables by Migrar
    ''' (ExectStoredMigration), after which the grid shows the imported ones.
    ''' </summary>
    Public Class xINC260010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        Private WithEvents CallBack As New CLS_BackgroundCallBack
        Private ReadOnly Grid As GridControl

        Public Sub New()
            Text = "Migración Espirit - InvertNomina"
            Grid = AddGrid(ClientPanel)
            AddButton(RibbonControl, "Por migrar", Sub() Call New CLS_ImportNomiva_BAL With {.CallBack = CallBack}.GetSummaryDetails(True))
            AddButton(RibbonControl, "Migrar", Sub()
                                                   Dim bal As New CLS_ImportNomiva_BAL With {.CallBack = CallBack}
                                                   bal.ExectStoredMigration()
                                                   bal.GetSummaryDetails(False)
                                               End Sub)
        End Sub

        Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse) Handles CallBack.GralCallBack
            ShowStep(Grid, e)
        End Sub
    End Class
End Namespace
