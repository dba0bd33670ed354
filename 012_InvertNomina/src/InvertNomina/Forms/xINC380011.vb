' Finds a worker's receipts in a month that carry a concept of the chosen type, and shows the SAT
' XML of one of them. The grid query runs through CallBack and ShowStep. Ver XML instead calls
' getXMLPorEmpleado directly and reads the UUID of the grid's focused row, so a Consultar row must
' be focused first.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports InvertNominaCore.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports InvertNomina.Forms

Namespace InvertNomina
    ''' <summary>
    ''' Key AAW: a worker's receipts of a month that carry a concept (type 01 perceptions, 02
    ''' deductions, 03 other payments; CLS_ReciboNomina_BAL.GetNominaPorEmpleadoMes), and the XML
    ''' of the chosen one (getXMLPorEmpleado).
    ''' </summary>
    Public Class xINC380011
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        Private WithEvents CallBack As New CLS_BackgroundCallBack
        Private ReadOnly Month, Type As ComboBoxEdit
        Private ReadOnly Year, Worker, Concept As TextEdit
        Private ReadOnly Grid As GridControl

        Public Sub New()
            Text = "Nómina por Trabajador"
            Worker = AddField(ClientPanel, "Trabajador", New TextEdit With {.Width = 80})
            Year = AddYear(ClientPanel)
            Month = AddMonth(ClientPanel)
            Type = AddField(ClientPanel, "Tipo", New ComboBoxEdit With {.Width = 60})
            ' Type offers only the codes 01, 02 and 03. Index 0 preselects 01, so the first query
            ' already has a type.
            Type.Properties.Items.AddRange({"01", "02", "03"})
            Type.SelectedIndex = 0
            Concept = AddField(ClientPanel, "Clave concepto", New TextEdit With {.Width = 80})
            Grid = AddGrid(ClientPanel)
            AddButton(RibbonControl, "Consultar", Sub() Call New CLS_ReciboNomina_BAL().GetNominaPorEmpleadoMes(CallBack, CInt(Year.Text), CInt(Month.Text), Worker.Text.Trim, Type.Text, Concept.Text.Trim))
            AddButton(RibbonControl, "Ver XML", Sub()
                                                    ' CStr throws on a DBNull UUID, so a row without one
                                                    ' stops the button here.
                                                    Dim uuid As String = CStr(FocusedRow(Grid)("UUID"))
                                                    Dim xml As DataTable = New CLS_ReciboNomina_BAL().getXMLPorEmpleado(Worker.Text.Trim, CInt(Year.Text), uuid)
                                                    ' An empty result shows nothing. Otherwise only the
                                                    ' first row's XmlSat is shown, titled with the UUID.
                                                    If xml.Rows.Count > 0 Then ShowText(uuid, CStr(xml.Rows(0)("XmlSat")))
                                                End Sub)
        End Sub

        Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse) Handles CallBack.GralCallBack
            ShowStep(Grid, e)
        End Sub
    End Class
End Namespace
