' Checks each row of the form's dt table against the catalogs through one CLS_CATALOGOS call per
' row under operation "CRPT", showing progress in Label3. Once every row is done, it hands a
' single combined error flag to ValidaErrores. The operation combo sets the Clase sent with each
' row, and its change handler decides whether btnAceptar stays enabled for the chosen catalog.
Imports Minetra.Reportes.Nomina

Namespace ESPIRIT.REPRH
Partial Public Class NR700010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A failing row does not stop the loop, and BOL_ERROR only ever goes from False to True, so
    ''' one bad row among many still yields True.
    ''' </summary>
    Private Sub Revisar_RelacionProgTrabajadores()
        Dim dr As DataRow
        Dim BOL_ERROR As Boolean = False
        Dim CATALOGOS As New CLS_CATALOGOS
        Try
            Label3.Visible = True

            InicializaRevisionCatalogos()
            For Each dr In dt.Rows
                _linea = dr("id")
                Label3.Text = "Revisando Registro : " & Format(_linea, "#,##0")
                ' DoEvents lets Label3 repaint while this loop keeps the UI thread busy.
                Application.DoEvents()

                With CATALOGOS
                    .Operacion = "CRPT"
                    .linea = _linea

                    ' Null cells become "" so the validator always gets a value, and columns map
                    ' onto the properties as written here, e.g. clave_curso goes into CveSucursal.
                    .CveEmpresa = IIf(Not IsDBNull(dr("clave_empresa")), dr("clave_empresa"), "")
                    .CveLogin = IIf(Not IsDBNull(dr("clave_instructor")), dr("clave_instructor"), "")
                    .CveSucursal = IIf(Not IsDBNull(dr("clave_curso")), dr("clave_curso"), "")
                    .alta_reingreso = IIf(Not IsDBNull(dr("fecha")), dr("fecha"), "")
                    .CveTrab = IIf(Not IsDBNull(dr("clave_trabajador")), dr("clave_trabajador"), "")
                    .TipoFactor = ""
                    .CveDepartamento = ""
                    .ImporteTotal = 0
                    .turno = ""
                    .CveCentroCosto = ""
                    .CvePuesto = ""
                    .tipo_nomina = ""
                    ' Operation index 0 sends "I", and any other index sends "C".
                    .Clase = IIf(Me.cmbOperacion.SelectedIndex = 0, "I", "C")
                    .descanso1 = ""
                    .descanso2 = ""

                    .Aguinaldo = "0"
                    .Vacaciones = "0"
                    .Pvaca = "0"
                    .Extra1 = "0"
                    .Extra2 = "0"
                    .Factor = "0"
                    .variable = "0"
                    .importe = "0"
                    _error = .ValidaIntegridadCatalogos()
                    If _error Then BOL_ERROR = True
                End With
            Next
            Call ValidaErrores(BOL_ERROR)
        Catch ex As Exception

            Label3.Visible = True
            ' _linea still holds the id of the row being checked when the exception hit, so the
            ' label names that record, and ValidaErrores is not called on this path.
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", _
                 "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
    End Sub

    Private Sub cmbOperacion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbOperacion.SelectedIndexChanged
        ' Operation index 2 is allowed only for catalog index 8, so any other catalog disables
        ' btnAceptar and shows a warning.
        If cmbCatalogo.SelectedIndex <> 8 And cmbOperacion.SelectedIndex = 2 Then
            btnAceptar.Enabled = False
            MessageBox.Show("Opcion no Disponible para este Catalogo", _
             "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

    End Sub
End Class
End Namespace
