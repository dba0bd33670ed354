' Consultar runs the month query through the callback, whose steps fill the grid. Ver XML reads
' the UUID of the grid's focused row, so it needs rows with a UUID column from an earlier
' Consultar. The same Origen goes to both calls.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports InvertNominaCore.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask

Namespace InvertNomina.Forms
    ''' <summary>
    ''' Key AAI, Recibos Nomina: the imported receipts of a company's month
    ''' (CLS_ReciboNomina_BAL.GetRecibosFecha; Origen 1 for those with their XML kept), and the XML
    ''' of the chosen one (GetXMLRecibo).
    ''' </summary>
    Public Class xINC170010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        ''' <summary>
        ''' Left at 0 unless whoever opens the form sets it.
        ''' </summary>
        Public Property Origen As Integer
        Private WithEvents CallBack As New CLS_BackgroundCallBack
        Private ReadOnly Business, Month As ComboBoxEdit
        Private ReadOnly Year As TextEdit
        Private ReadOnly ShowCancel As CheckEdit
        Private ReadOnly Grid As GridControl

        Public Sub New()
            Text = "Recibos Nomina"
            Business = AddBusiness(ClientPanel)
            Year = AddYear(ClientPanel)
            Month = AddMonth(ClientPanel)
            ShowCancel = AddField(ClientPanel, "Cancelados", New CheckEdit)
            Grid = AddGrid(ClientPanel)
            ' The fourth argument is fixed at 0, as in xINC230010's summary query.
            AddButton(RibbonControl, "Consultar", Sub() Call New CLS_ReciboNomina_BAL().GetRecibosFecha(CallBack, CInt(Year.Text), CInt(Month.Text), 0, RFCOf(Business), ShowCancel.Checked, Origen))
            AddButton(RibbonControl, "Ver XML", Sub()
                                                    ' CStr raises on a DBNull UUID, so a row without one
                                                    ' shows no XML.
                                                    Dim uuid As String = CStr(FocusedRow(Grid)("UUID"))
                                                    ' The UUID doubles as the title of the text shown.
                                                    ShowText(uuid, New CLS_ReciboNomina_BAL().GetXMLRecibo(uuid, Origen))
                                                End Sub)
        End Sub

        Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse) Handles CallBack.GralCallBack
            ShowStep(Grid, e)
        End Sub
    End Class
End Namespace
