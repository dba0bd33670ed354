' Form that takes an occupancy percentage from a combo box and shows the staffing report for it in
' a modal viewer; load preselects a value, print builds and shows the report, close disposes the
' form.
Namespace ESPIRIT.CAPTURAS
Partial Public Class NR340010
    Inherits System.Windows.Forms.Form

#Region " Código generado por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

#End Region

    Private Sub NR340010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Preselects the last entry; with an empty list this sets -1, meaning no selection.
        cmbOcupacion.SelectedIndex = cmbOcupacion.Items.Count - 1

    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Dispose(True)
    End Sub

    Private Sub btnImprimir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImprimir.Click

        Dim rpt As LORVAVEX.RPT_STAFFING
        Dim crvVisor As CR_VISOR

        Try

            rpt = New LORVAVEX.RPT_STAFFING
            ' Non-numeric text makes CInt throw, which the Catch reports.
            rpt.SetParameterValue("@porcentaje", CInt(cmbOcupacion.Text))

            crvVisor = New CR_VISOR
            crvVisor.ReporteLogon(rpt)
            crvVisor.crvVisor.ReportSource = rpt
            crvVisor.ShowDialog()

        Catch ex As Exception
            MessageBox.Show(" : " + ex.Message)
        Finally
            ' Runs after the dialog closes or on error; the Nothing checks cover failures before
            ' creation.
            If rpt IsNot Nothing Then rpt.Dispose()
            If crvVisor IsNot Nothing Then crvVisor.Dispose()
        End Try

    End Sub

End Class
End Namespace
