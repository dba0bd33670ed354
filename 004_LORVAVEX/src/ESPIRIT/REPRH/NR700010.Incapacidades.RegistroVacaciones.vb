' Loads worker incapacity records from a spreadsheet into the form's shared DataTable `dt`, checks
' each row against the catalogs, and then sends the rows one by one to the business layer through
' a `CLS_CATALOGOS` instance. RegistroIncapacidades must run before Cargar_RegistroIncapacidades,
' because loading writes to `dt` by column name and those names exist only after this schema is
' built. Revisar_RegistroIncapacidades and Exportar_RegistroIncapacidades then walk the loaded
' rows, reporting progress through `Label3` and the shared `_linea`. The value of `cmbOperacion`
' decides both the validation class and whether export first sends a blank "I" record.
' RegistroVacaciones rebuilds the same `dt` and `TableStyle1` for a vacation layout, which
' discards any incapacity rows and columns.
Imports CrystalDecisions.CrystalReports.Engine
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports PROCNASA.UILayer.GlobalClass

Namespace ESPIRIT.REPRH
Partial Public Class NR700010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Resets `dt` to the incapacity layout: Clear drops the rows and Columns.Clear drops any
    ''' earlier layout, such as the vacation one, so the same table object can be reused. The column
    ''' order matches spreadsheet positions 0 to 9 as read by Cargar_RegistroIncapacidades.
    ''' </summary>
    Private Sub RegistroIncapacidades()
        dt.Clear()
        dt.Columns.Clear()
        ' `id` is the only Integer column and holds the count of kept rows. `fecha` is DateTime,
        ' so a spreadsheet cell that cannot convert to a date fails when the row is filled, not
        ' here.
        dt.Columns.Add("id", GetType(Integer))
        dt.Columns.Add("clave_trabajador", GetType(String))
        dt.Columns.Add("num_incapacidad", GetType(String))
        dt.Columns.Add("fecha", GetType(DateTime))
        dt.Columns.Add("duracion", GetType(String))
        dt.Columns.Add("tipo", GetType(String))
        dt.Columns.Add("cve_riesgo", GetType(String))
        dt.Columns.Add("clasificacion", GetType(String))
        dt.Columns.Add("control", GetType(String))
        dt.Columns.Add("nota", GetType(String))
        dt.Columns.Add("empresa", GetType(String))

        ' Clearing the styles first keeps repeated calls, or a switch from the vacation layout,
        ' from stacking duplicate grid columns.
        TableStyle1.GridColumnStyles.Clear()

        ' Each DataGridTextBoxColumn shows the `dt` column whose name equals its MappingName, so
        ' renaming a column above without renaming its style leaves that grid column unbound.
        ' NullText "" shows DBNull cells as blank.
        Dim t1 As New DataGridTextBoxColumn
        t1.HeaderText = "Id"
        t1.NullText = ""
        t1.Width = 25
        t1.MappingName = "id"
        t1.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(t1)

        Dim t2 As New DataGridTextBoxColumn
        t2.HeaderText = "clave_trabajador"
        t2.NullText = ""
        t2.Width = 50
        t2.MappingName = "clave_trabajador"
        t2.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(t2)

        Dim t3 As New DataGridTextBoxColumn
        t3.HeaderText = "num_incapacidad"
        t3.NullText = ""
        t3.Width = 50
        t3.MappingName = "num_incapacidad"
        t3.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(t3)


        Dim t4 As New DataGridTextBoxColumn
        t4.HeaderText = "fecha"
        t4.NullText = ""
        t4.Width = 50
        t4.MappingName = "fecha"
        t4.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(t4)


        Dim t5 As New DataGridTextBoxColumn
        t5.HeaderText = "duracion"
        t5.NullText = ""
        t5.Width = 50
        t5.MappingName = "duracion"
        t5.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(t5)

        Dim t6 As New DataGridTextBoxColumn
        t6.HeaderText = "tipo"
        t6.NullText = ""
        t6.Width = 50
        t6.MappingName = "tipo"
        t6.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(t6)

        Dim t7 As New DataGridTextBoxColumn
        t7.HeaderText = "cve_riesgo"
        t7.NullText = ""
        t7.Width = 50
        t7.MappingName = "cve_riesgo"
        t7.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(t7)

        Dim t8 As New DataGridTextBoxColumn
        t8.HeaderText = "clasificacion"
        t8.NullText = ""
        t8.Width = 50
        t8.MappingName = "clasificacion"
        t8.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(t8)


        Dim t9 As New DataGridTextBoxColumn
        t9.HeaderText = "control"
        t9.NullText = ""
        t9.Width = 50
        t9.MappingName = "control"
        t9.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(t9)


        Dim t10 As New DataGridTextBoxColumn
        t10.HeaderText = "nota"
        t10.NullText = ""
        t10.Width = 50
        t10.MappingName = "nota"
        t10.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(t10)


        Dim t11 As New DataGridTextBoxColumn
        t11.HeaderText = "empresa"
        t11.NullText = ""
        t11.Width = 50
        t11.MappingName = "empresa"
        t11.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(t11)

    End Sub

    ''' <summary>
    ''' Reads the first table returned by CLS_Excel.GetExcelData and copies its cells by position
    ''' into `dt`. Rows whose first cell trims to empty are skipped, so ids count only kept rows.
    ''' For example, sheet keys "A1", "", "B2" give ids 1 and 2.
    ''' </summary>
    Private Sub Cargar_RegistroIncapacidades()
        Dim dr As DataRow
        Dim drExcel As DataRow

        ' With an empty path nothing is cleared or loaded, and the grid keeps its current rows.
        If txtarchivo.Text.Trim <> String.Empty Then
            Try
                lblcargando.Visible = True
                ' DoEvents lets the "loading" label paint before the blocking spreadsheet read
                ' starts.
                Application.DoEvents()
                ' Clear removes only rows; the columns built by RegistroIncapacidades must already
                ' be present.
                dt.Clear()
                Try
                    If txtarchivo.Text.Trim <> String.Empty Then
                        ' `_cmp` and `_linea` act as breadcrumbs for the error message. `_cmp`
                        ' reads "Archivo" while the file opens, then holds the source column index
                        ' just before each cell is copied.
                        _cmp = "Archivo"
                        Dim dsExcel As DataSet = CLS_Excel.GetExcelData(txtarchivo.Text.Trim)
                        dtExcel = dsExcel.Tables(0)

                        pbar.Value = 0
                        ' Maximum is the total sheet row count, but the bar steps only for kept
                        ' rows, so with skipped blank rows it stops short of Maximum.
                        pbar.Maximum = dtExcel.Rows.Count
                        _linea = 0

                        For Each drExcel In dtExcel.Rows
                            ' DBNull.ToString gives an empty string, so null key cells are skipped
                            ' the same way as blank ones.
                            If drExcel(0).ToString.Trim <> "" Then
                                _linea += 1
                                dr = dt.NewRow
                                dr("id") = _linea
                                _cmp = "0"
                                dr("clave_trabajador") = drExcel(0)
                                _cmp = "1"
                                dr("num_incapacidad") = drExcel(1)
                                _cmp = "2"
                                ' Assigning into the DateTime column converts the cell; a failure
                                ' jumps to the inner Catch with `_cmp` = "2" and the current
                                ' `_linea`.
                                dr("fecha") = drExcel(2)
                                _cmp = "3"
                                dr("duracion") = drExcel(3)
                                _cmp = "4"
                                dr("tipo") = drExcel(4)
                                _cmp = "5"
                                dr("cve_riesgo") = drExcel(5)
                                _cmp = "6"
                                dr("clasificacion") = drExcel(6)
                                _cmp = "7"
                                dr("control") = drExcel(7)
                                _cmp = "8"
                                dr("nota") = drExcel(8)
                                _cmp = "9"
                                dr("empresa") = drExcel(9)
                                dt.Rows.Add(dr)
                                pbar.PerformStep()
                            End If
                        Next
                        ' Runs only after every kept row was copied without an exception.
                        verleidos(dt)
                    End If
                Catch ex As Exception
                    ' A read or conversion failure stops the load at that row. Rows added before
                    ' it stay in `dt`.
                    MessageBox.Show("Error al Abrir Archivo " & txtarchivo.Text.Trim & " (Linea: " & _linea & ",  Col: " & _cmp & ")", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            Catch ex As Exception
                MessageBox.Show("Cargar_RegistroIncapacidades: " & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Sends `dt` to ImportaRegistroIncapacidades, one call per row, using a single reused
    ''' `CLS_CATALOGOS` instance. A True result is treated as failure and aborts the remaining rows.
    ''' </summary>
    Private Sub Exportar_RegistroIncapacidades()
        Dim drIncapacidades As DataRow
        Dim cls As New CLS_CATALOGOS


        Try
            ' Only for operation index 0, a placeholder record with Operacion "I" is sent before
            ' any data row. If that call returns True, no rows are sent.
            If cmbOperacion.SelectedIndex = 0 Then
                cls.linea = 0
                cls.CveTrab = ""
                cls.Numero = "0"
                cls.fecha_inicio = Now.Date
                cls.dias = "0"
                cls.tipo_inca = ""
                cls.cve_riesgo = ""
                cls.cve_clasi = ""
                cls.control = ""
                cls.nota = ""
                cls.CveEmpresa = ""
                cls.Operacion = "I"
                If cls.ImportaRegistroIncapacidades() Then
                    MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

            End If

            Label3.Visible = True

            ' Every property is reassigned on each pass, so nothing carries over from the previous
            ' row or from the placeholder record.
            For Each drIncapacidades In dt.Rows
                With cls
                    _linea = drIncapacidades("id")
                    Label3.Text = "Cargando Registro : " & Format(_linea, "#,##0")
                    Application.DoEvents()

                    ' The business layer receives the grid id plus one; row id 1 is sent as linea
                    ' 2. Review, by contrast, sends the id unchanged.
                    .linea = _linea + 1
                    ' IIf evaluates both branches, which is harmless here because both are plain
                    ' values. DBNull becomes "" for text fields and "0" for Numero and dias.
                    .CveTrab = IIf(Not IsDBNull(drIncapacidades("clave_trabajador")), drIncapacidades("clave_trabajador"), "")
                    .Numero = IIf(Not IsDBNull(drIncapacidades("num_incapacidad")), drIncapacidades("num_incapacidad"), "0")
                    .fecha_inicio = IIf(Not IsDBNull(drIncapacidades("fecha")), drIncapacidades("fecha"), "")
                    .dias = IIf(Not IsDBNull(drIncapacidades("duracion")), drIncapacidades("duracion"), "0")
                    .tipo_inca = IIf(Not IsDBNull(drIncapacidades("tipo")), drIncapacidades("tipo"), "")
                    .cve_riesgo = IIf(Not IsDBNull(drIncapacidades("cve_riesgo")), drIncapacidades("cve_riesgo"), "")
                    .cve_clasi = IIf(Not IsDBNull(drIncapacidades("clasificacion")), drIncapacidades("clasificacion"), "")
                    .control = IIf(Not IsDBNull(drIncapacidades("control")), drIncapacidades("control"), "")
                    .nota = IIf(Not IsDBNull(drIncapacidades("nota")), drIncapacidades("nota"), "")
                    .CveEmpresa = IIf(Not IsDBNull(drIncapacidades("empresa")), drIncapacidades("empresa"), "")

                    ' Every data row uses Operacion "C", whichever operation was selected.
                    .Operacion = "C"
                    If .ImportaRegistroIncapacidades() Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End With
            Next

            Label3.Visible = False
            ' The export button is disabled only when every row succeeds; an abort or exception
            ' leaves it enabled.
            Me.btnexportar.Enabled = False
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            Label3.Visible = True
            ' `_linea` still holds the grid id of the row being sent when the exception occurred.
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Validates every row through ValidaIntegridadCatalogos with Operacion "HINC", mapping
    ''' incapacity fields onto the object's catalog properties. A failing row does not stop the
    ''' loop: errors build up in a flag that is handed to ValidaErrores once all rows are checked.
    ''' </summary>
    Private Sub Revisar_RegistroIncapacidades()
        Dim dr As DataRow
        Dim cls As CLS_CATALOGOS
        Dim erroresXArchivo As Boolean = False

        cls = New CLS_CATALOGOS()
        Try
            Label3.Visible = True
            ' Runs once before the loop, so every row is checked against the same initialized
            ' review state.
            InicializaRevisionCatalogos()

            For Each dr In dt.Rows
                With cls
                    _linea = dr("id")
                    Label3.Text = "Revisando Registro : " & Format(_linea, "#,##0")
                    Application.DoEvents()
                    .Operacion = "HINC"
                    .linea = _linea

                    ' Mapping of `dt` columns to properties: num_incapacidad to CveLogin, tipo to
                    ' CveSucursal, cve_riesgo to CveDepartamento, clasificacion to CveCentroCosto,
                    ' control to CvePuesto, and fecha to alta_reingreso. Changing any of these
                    ' changes which check each field receives.
                    .CveLogin = IIf(Not IsDBNull(dr("num_incapacidad")), dr("num_incapacidad"), "")
                    .CveTrab = IIf(Not IsDBNull(dr("clave_trabajador")), dr("clave_trabajador"), "")
                    .CveEmpresa = IIf(Not IsDBNull(dr("empresa")), dr("empresa"), "")
                    .CveSucursal = IIf(Not IsDBNull(dr("tipo")), dr("tipo"), "")
                    .CveDepartamento = IIf(Not IsDBNull(dr("cve_riesgo")), dr("cve_riesgo"), "")
                    .CveCentroCosto = IIf(Not IsDBNull(dr("clasificacion")), dr("clasificacion"), "")
                    .CvePuesto = IIf(Not IsDBNull(dr("control")), dr("control"), "")
                    ' Properties with no incapacity counterpart are reset to "" or "0" on every
                    ' row, so values from other uses of the class cannot leak into the check.
                    .CveFactor = ""
                    .TipoFactor = ""
                    .tipo_nomina = ""
                    .turno = ""
                    .alta_reingreso = IIf(Not IsDBNull(dr("fecha")), dr("fecha"), "")
                    .ImporteTotal = 0.0
                    ' Follows the same operation choice that Exportar_RegistroIncapacidades uses
                    ' to decide whether to send the "I" placeholder first.
                    .Clase = IIf(cmbOperacion.SelectedIndex = 0, "I", "C")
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

                    _error = .ValidaIntegridadCatalogos

                    ' Once any row returns True, `erroresXArchivo` stays True for the rest of the
                    ' loop.
                    If _error Then
                        erroresXArchivo = True
                    End If

                End With

            Next
            ' Reached only if no exception occurred; an exception skips ValidaErrores and shows
            ' the failing line instead.
            ValidaErrores(erroresXArchivo)
        Catch ex As Exception
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds `dt` and `TableStyle1` for the vacation layout in the same way the incapacity
    ''' layout is built, with twelve columns. Only `fecha_ini` and `fecha_fin` are DateTime; `anio`,
    ''' `saldo` and the day counts are String, so their values are not converted.
    ''' </summary>
    Private Sub RegistroVacaciones()
        dt.Clear()
        dt.Columns.Clear()
        dt.Columns.Add("id", GetType(Integer))
        dt.Columns.Add("clave_trabajador", GetType(String))
        dt.Columns.Add("anio", GetType(String))
        dt.Columns.Add("periodo_ini", GetType(String))
        dt.Columns.Add("periodo_fin", GetType(String))
        dt.Columns.Add("fecha_ini", GetType(DateTime))
        dt.Columns.Add("duracion", GetType(String))
        dt.Columns.Add("fecha_fin", GetType(DateTime))
        dt.Columns.Add("saldo", GetType(String))
        dt.Columns.Add("antiguedad", GetType(String))
        dt.Columns.Add("dias_vacaciones", GetType(String))
        dt.Columns.Add("empresa", GetType(String))

        ' Clearing the styles first removes the incapacity grid columns, which would otherwise map
        ' to names that no longer exist in `dt`.
        TableStyle1.GridColumnStyles.Clear()

        Dim t1 As New DataGridTextBoxColumn
        t1.HeaderText = "Id"
        t1.NullText = ""
        t1.Width = 25
        t1.MappingName = "id"
        t1.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(t1)

        Dim t2 As New DataGridTextBoxColumn
        t2.HeaderText = "clave_trabajador"
        t2.NullText = ""
        t2.Width = 50
        t2.MappingName = "clave_trabajador"
        t2.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(t2)

        Dim t3 As New DataGridTextBoxColumn
        t3.HeaderText = "anio"
        t3.NullText = ""
        t3.Width = 50
        t3.MappingName = "anio"
        t3.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(t3)

        Dim t4 As New DataGridTextBoxColumn
        t4.HeaderText = "periodo_ini"
        t4.NullText = ""
        t4.Width = 50
        t4.MappingName = "periodo_ini"
        t4.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(t4)

        Dim t5 As New DataGridTextBoxColumn
        t5.HeaderText = "periodo_fin"
        t5.NullText = ""
        t5.Width = 50
        t5.MappingName = "periodo_fin"
        t5.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(t5)

        Dim t6 As New DataGridTextBoxColumn
        t6.HeaderText = "fecha_ini"
        t6.NullText = ""
        t6.Width = 50
        t6.MappingName = "fecha_ini"
        t6.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(t6)

        Dim t7 As New DataGridTextBoxColumn
        t7.HeaderText = "duracion"
        t7.NullText = ""
        t7.Width = 50
        t7.MappingName = "duracion"
        t7.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(t7)

        Dim t8 As New DataGridTextBoxColumn
        t8.HeaderText = "fecha_fin"
        t8.NullText = ""
        t8.Width = 50
        t8.MappingName = "fecha_fin"
        t8.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(t8)

        Dim t9 As New DataGridTextBoxColumn
        t9.HeaderText = "saldo"
        t9.NullText = ""
        t9.Width = 50
        t9.MappingName = "saldo"
        t9.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(t9)

        Dim t10 As New DataGridTextBoxColumn
        t10.HeaderText = "antiguedad"
        t10.NullText = ""
        t10.Width = 50
        t10.MappingName = "antiguedad"
        t10.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(t10)

        Dim t11 As New DataGridTextBoxColumn
        t11.HeaderText = "dias_vacaciones"
        t11.NullText = ""
        t11.Width = 50
        t11.MappingName = "dias_vacaciones"
        t11.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(t11)

        ' `empresa` stays the last column in both layouts.
        Dim t12 As New DataGridTextBoxColumn
        t12.HeaderText = "empresa"
        t12.NullText = ""
        t12.Width = 50
        t12.MappingName = "empresa"
        t12.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(t12)

    End Sub

End Class
End Namespace
