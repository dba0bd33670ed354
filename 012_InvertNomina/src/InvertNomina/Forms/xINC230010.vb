' Both queries report through one callback to the same grid, and Ver Recibos builds its request
' from the focused row of whatever the grid holds at that moment.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports InvertNominaCore.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask

Namespace InvertNomina.Forms
    ''' <summary>
    ''' Key AAO, XML timbrados incorrectos vs SAT: each concept of a company's month with the SAT
    ''' type its receipts give it (CLS_ReciboNomina_BAL.GetResumen_XML_LAYOUT), and the receipts of
    ''' the chosen concept (GetRecibosXML_RESUMEN).
    ''' </summary>
    Public Class xINC230010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        Private WithEvents CallBack As New CLS_BackgroundCallBack
        Private ReadOnly Business, Month As ComboBoxEdit
        Private ReadOnly Year As TextEdit
        Private ReadOnly Grid As GridControl

        Public Sub New()
            Text = "Inconsistencias Cat. SAT"
            Business = AddBusiness(ClientPanel)
            Year = AddYear(ClientPanel)
            Month = AddMonth(ClientPanel)
            Grid = AddGrid(ClientPanel)
            ' The fourth argument is fixed at 0, as in xINC170010's Consultar.
            AddButton(RibbonControl, "Consultar", Sub() Call New CLS_ReciboNomina_BAL().GetResumen_XML_LAYOUT(CallBack, CInt(Year.Text), CInt(Month.Text), 0, RFCOf(Business)))
            AddButton(RibbonControl, "Ver Recibos", Sub()
                                                        Dim row As DataRow = FocusedRow(Grid)
                                                        ' Year and month are read again from the editors, so
                                                        ' changing them after Consultar asks for the chosen
                                                        ' concept in another month. Once the grid shows
                                                        ' receipts, a row without TipoConcepto or Clave
                                                        ' makes the indexer raise ArgumentException.
                                                        Call New CLS_ReciboNomina_BAL().GetRecibosXML_RESUMEN(CallBack, CInt(Year.Text), CInt(Month.Text), CStr(row("TipoConcepto")), CStr(row("Clave")), RFCOf(Business))
                                                    End Sub)
        End Sub

        Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse) Handles CallBack.GralCallBack
            ShowStep(Grid, e)
        End Sub
    End Class
End Namespace
