Namespace ESPIRIT.CAPTURAS
''' <summary>
''' The worker's rest days (absences of type D) from a vacation's start, opened by NC310010 once a vacation is recorded or deleted (no file
''' of the first commit holds it; written from its caller in its plainest form): a day is added or the one chosen deleted. Button1 loads the
''' worker typed; the caller gives the worker and disables it.
''' </summary>
Public Class NC400010
    Inherits System.Windows.Forms.Form

    Property fecha_vacaciones As Date = Date.Today

    Friend WithEvents txtClaveTrabajador As New TextBox With {.Location = New Point(100, 15), .Width = 80, .MaxLength = 10}
    Friend WithEvents Button1 As New Button With {.Text = "Buscar", .Location = New Point(190, 13)}
    Friend WithEvents dgDescansos As New DataGridView With {.Location = New Point(15, 50), .Size = New Size(390, 180), .ReadOnly = True, .AllowUserToAddRows = False,
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False}
    Friend WithEvents dtpFecha As New DateTimePicker With {.Location = New Point(15, 245), .Width = 130, .Format = DateTimePickerFormat.Short}
    Friend WithEvents btnAgregar As New Button With {.Text = "Agregar", .Location = New Point(155, 243)}
    Friend WithEvents btnBorrar As New Button With {.Text = "Borrar", .Location = New Point(240, 243)}
    Friend WithEvents btnCerrar As New Button With {.Text = "Cerrar", .Location = New Point(325, 243)}

    Private mTRABAJADOR As CLS_TRABAJADOR

    Public Sub New()
        Text = "Descansos"
        Name = "NC400010"
        ClientSize = New Size(420, 285)
        FormBorderStyle = FormBorderStyle.FixedDialog
        Controls.AddRange({New Label With {.Text = "Trabajador", .Location = New Point(15, 18), .AutoSize = True}, txtClaveTrabajador, Button1, dgDescansos, dtpFecha,
                           btnAgregar, btnBorrar, btnCerrar})
    End Sub

    Private Sub NC400010_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        dtpFecha.Value = fecha_vacaciones
        CargaDescansos()
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        CargaDescansos()
    End Sub

    ''' <summary>The worker's rest days from the vacation's start (ID, fecha_ausentismo).</summary>
    Private Sub CargaDescansos()
        dgDescansos.DataSource = Nothing
        mTRABAJADOR = Nothing
        If txtClaveTrabajador.Text.Trim = "" Then Exit Sub
        mTRABAJADOR = CLS_TRABAJADOR.GetTrabajadorKardexBasico(txtClaveTrabajador.Text.Trim)
        Dim dt As DataTable = mTRABAJADOR.GetAusentismosReloj(mTRABAJADOR.ClaveCompania.Trim)
        dt.DefaultView.RowFilter = "tipo_ausentismo = 'D' AND fecha_ausentismo >= #" & fecha_vacaciones.Date.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#"
        dgDescansos.DataSource = dt.DefaultView.ToTable(False, "ID", "fecha_ausentismo")
    End Sub

    Private Sub btnAgregar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAgregar.Click
        If mTRABAJADOR Is Nothing Then Exit Sub
        mTRABAJADOR.InsertAusentismo(dtpFecha.Value.Date, "D", mTRABAJADOR.ClaveCompania.Trim)
        CargaDescansos()
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBorrar.Click
        If mTRABAJADOR Is Nothing OrElse dgDescansos.CurrentRow Is Nothing Then Exit Sub
        If MessageBox.Show("¿Desea borrar el descanso?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            mTRABAJADOR.DeleteAusentismo(CInt(dgDescansos.CurrentRow.Cells("ID").Value))
            CargaDescansos()
        End If
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCerrar.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub
End Class
End Namespace
