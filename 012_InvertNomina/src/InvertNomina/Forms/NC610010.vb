' Builds a query screen with year, month, type, SAT key and concept fields over a grid. Clicking
' "Consultar" passes those values and CallBack to GetRecibosXML_RESUMENConcepto. Results come back
' through CallBack's GralCallBack event, and ShowStep then binds the returned table or shows an
' error step's message.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports InvertNominaCore.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask

Namespace InvertNomina.Forms
    ''' <summary>
    ''' Key AAX, Comprobación de impuestos: the amount of a concept of a SAT type (ISR: deduction
    ''' 02, SAT 002) per worker in a month (CLS_ReciboNomina_BAL.GetRecibosXML_RESUMENConcepto).
    ''' </summary>
    Public Class NC610010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        ''' <summary>
        ''' WithEvents lets CallBack_GralCallBack handle the job's responses through its Handles
        ''' clause.
        ''' </summary>
        Private WithEvents CallBack As New CLS_BackgroundCallBack
        Private ReadOnly Month, Type As ComboBoxEdit
        Private ReadOnly Year, SAT, Concept As TextEdit
        Private ReadOnly Grid As GridControl

        Public Sub New()
            Text = "Comprobación de impuestos"
            Year = AddYear(ClientPanel)
            Month = AddMonth(ClientPanel)
            Type = AddField(ClientPanel, "Tipo", New ComboBoxEdit With {.Width = 60})
            Type.Properties.Items.AddRange({"01", "02", "03"})
            ' Index 1 preselects "02".
            Type.SelectedIndex = 1
            SAT = AddField(ClientPanel, "Clave SAT", New TextEdit With {.Text = "002", .Width = 60})
            Concept = AddField(ClientPanel, "Clave concepto", New TextEdit With {.Width = 80})
            Grid = AddGrid(ClientPanel)
            ' If the year or month text is not numeric, CInt throws. Run, called from AddButton,
            ' catches the error and shows its message, so no query starts.
            AddButton(RibbonControl, "Consultar", Sub() Call New CLS_ReciboNomina_BAL().GetRecibosXML_RESUMENConcepto(CallBack, CInt(Year.Text), CInt(Month.Text), SAT.Text.Trim, Concept.Text.Trim, Type.Text))
        End Sub

        Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse) Handles CallBack.GralCallBack
            ShowStep(Grid, e)
        End Sub
    End Class
End Namespace
