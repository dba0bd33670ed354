' Lists the ISR withheld from each worker in a chosen month. Consultar starts getISREmpleados with
' the form's CallBack, and CallBack_GralCallBack hands each response it raises to ShowStep with
' the grid.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports InvertNominaCore.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask

Namespace InvertNomina.Forms
    ''' <summary>Key AAS, Impuestos: the ISR withheld from each worker in a month (CLS_ReciboNomina_BAL.getISREmpleados).</summary>
    Public Class xINC290010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        Private WithEvents CallBack As New CLS_BackgroundCallBack
        Private ReadOnly Month As ComboBoxEdit
        Private ReadOnly Year As TextEdit
        Private ReadOnly Grid As GridControl

        Public Sub New()
            Text = "Impuestos"
            Year = AddYear(ClientPanel)
            Month = AddMonth(ClientPanel)
            Grid = AddGrid(ClientPanel)
            ' CInt throws on empty or non-numeric year or month text before the query starts.
            AddButton(RibbonControl, "Consultar", Sub() Call New CLS_ReciboNomina_BAL().getISREmpleados(CallBack, CInt(Year.Text), CInt(Month.Text)))
        End Sub

        Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse) Handles CallBack.GralCallBack
            ShowStep(Grid, e)
        End Sub
    End Class
End Namespace
