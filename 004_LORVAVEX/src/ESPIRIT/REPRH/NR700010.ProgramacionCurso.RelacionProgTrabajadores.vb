' Loads course-programming and programme-worker relation data from a spreadsheet into the form's
' shared `dt` table, checks it, and sends it row by row through `CLS_CATALOGOS`.
' `RegistroRelacionProgTrabajadores` rebuilds `dt` and its grid style with the six relation
' columns. `Cargar_RelacionProgTrabajadores` then fills `dt` from the first sheet of the chosen
' file. The `Exportar_` methods walk `dt` and hand each row to an import call on a single reused
' `CLS_CATALOGOS` object. The form fields `_linea` and `_cmp` are updated as work proceeds, so
' error messages can report the row, and the column during loading, that was being handled.
Imports LORVAVEX.PROCNASA.BusinessLayer
Namespace ESPIRIT.REPRH
Partial Public Class NR700010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sends every row of `dt` to `ImportaProgramacionCursos`, which signals failure by returning
    ''' True. The first such failure stops the run with the abort message. Only a run that reaches
    ''' the end hides the progress label, disables `btnexportar` and reports completion.
    ''' </summary>
    Private Sub Exportar_ProgramacionCurso()
        Dim dr As DataRow
        Dim lobj As New CLS_CATALOGOS()
        Try
            ' With the first operation selected, a preliminary call is made with blank values,
            ' `CupoMin`/`CupoMax` of 1, zero costs and `Operacion` "I". If it fails, no rows are
            ' sent.
            If cmbOperacion.SelectedIndex = 0 Then

                With lobj
                    .linea = 0
                    .CveCurso = ""
                    .Clave_Instructor = ""
                    .Lugar = ""
                    .Estado = ""
                    .CupoMin = 1
                    .CupoMax = 1
                    .dias = ""
                    .NumHoras = ""
                    .fechai = Date.Now
                    .fechaf = Date.Now
                    .CostoInstructor = 0
                    .CostoRecursos = 0
                    .CostoXPersona = 0
                    .Costo_Gastos = 0
                    .CveEmpresa = ""
                    .Operacion = "I"
                    If .ImportaProgramacionCursos = True Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End With
            End If

            Label3.Visible = True
            ' The same `lobj` is reused for every row, so every property that the call depends on
            ' is reassigned on each pass.
            For Each dr In dt.Rows
                With lobj
                    _linea = dr.Item("id")
                    ' `_linea` comes from the row's `id`, so 1234 is displayed as "Cargando
                    ' Registro : 1,234". `DoEvents` lets the label repaint during the loop.
                    Label3.Text = "Cargando Registro : " & Format(_linea, "#,##0")
                    Application.DoEvents()
                    .linea = _linea + 1
                    ' `IIf` evaluates both branches, so each default is built even when the cell
                    ' has a value. The cell value is used only when it is not `DBNull`.
                    .CveCurso = IIf(Not IsDBNull(dr.Item("clave_curso")), dr.Item("clave_curso"), "001")
                    .Clave_Instructor = IIf(Not IsDBNull(dr.Item("clave_instructor")), dr.Item("clave_instructor"), "001")
                    .Lugar = IIf(Not IsDBNull(dr.Item("lugar")), dr.Item("lugar"), "")
                    .Estado = IIf(Not IsDBNull(dr.Item("estado")), dr.Item("estado"), "Programacion")
                    .CupoMin = IIf(Not IsDBNull(dr.Item("cupo_min")), dr.Item("cupo_min"), 0)
                    .CupoMax = IIf(Not IsDBNull(dr.Item("cupo_max")), dr.Item("cupo_max"), 0)
                    .dias = IIf(Not IsDBNull(dr.Item("dias")), dr.Item("dias"), "0")
                    .NumHoras = IIf(Not IsDBNull(dr.Item("horas")), dr.Item("horas"), "0")
                    .fechai = IIf(Not IsDBNull(dr.Item("fecha_inicial")), dr.Item("fecha_inicial"), Date.Now)
                    .fechaf = IIf(Not IsDBNull(dr.Item("fecha_final")), dr.Item("fecha_final"), Date.Now)
                    .CostoInstructor = IIf(Not IsDBNull(dr.Item("costo_instructor")), dr.Item("costo_instructor"), 0)
                    .CostoRecursos = IIf(Not IsDBNull(dr.Item("costo_recursos")), dr.Item("costo_recursos"), 0)
                    .CostoXPersona = IIf(Not IsDBNull(dr.Item("costo_xpersona")), dr.Item("costo_xpersona"), 0)
                    .Costo_Gastos = IIf(Not IsDBNull(dr.Item("costo_gastos")), dr.Item("costo_gastos"), 0)
                    .CveEmpresa = IIf(Not IsDBNull(dr.Item("clave_empresa")), dr.Item("clave_empresa"), "001")
                    ' Rows are sent with `Operacion` "C", unlike the "I" of the preliminary call.
                    .Operacion = "C"
                    If .ImportaProgramacionCursos = True Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End With
            Next
            Label3.Visible = False
            btnexportar.Enabled = False
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ' An exception leaves the label showing the id of the row being processed when it was
            ' thrown.
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Validates each row of `dt` through `ValidaIntegridadCatalogos` without importing anything.
    ''' The result is passed to `ValidaErrores` only after every row has been checked.
    ''' </summary>
    Private Sub Revisar_ProgramacionCurso()
        Dim dr As DataRow
        Dim lobj As New CLS_CATALOGOS()
        Dim _haserrores As Boolean = False
        Try
            Label3.Visible = True
            ' `InicializaRevisionCatalogos` runs once before the loop, ahead of the first per-row
            ' validation.
            InicializaRevisionCatalogos()
            For Each dr In dt.Rows
                With lobj
                    _linea = dr.Item("id")
                    Label3.Text = "Revisando Registro : " & Format(_linea, "#,##0")
                    Application.DoEvents()
                    .Operacion = "CPROC"
                    ' Here the row id is passed unchanged as the line, whereas the export methods
                    ' add one.
                    .linea = _linea
                    .CveEmpresa = IIf(Not IsDBNull(dr.Item("clave_empresa")), dr.Item("clave_empresa"), "")
                    ' The programme values are carried in the properties `CveLogin`, `CveTrab`,
                    ' `CveSucursal`, `CveDepartamento`, `turno` and `alta_reingreso`. Missing
                    ' cells become empty strings, or the current date for `fecha_inicial`.
                    .CveLogin = IIf(Not IsDBNull(dr.Item("clave_curso")), dr.Item("clave_curso"), "")
                    .CveTrab = IIf(Not IsDBNull(dr.Item("clave_instructor")), dr.Item("clave_instructor"), "")
                    .CveSucursal = IIf(Not IsDBNull(dr.Item("cupo_min")), dr.Item("cupo_min"), "")
                    .CveDepartamento = IIf(Not IsDBNull(dr.Item("cupo_max")), dr.Item("cupo_max"), "")
                    .turno = IIf(Not IsDBNull(dr.Item("estado")), dr.Item("estado"), "")
                    .alta_reingreso = IIf(Not IsDBNull(dr.Item("fecha_inicial")), dr.Item("fecha_inicial"), Date.Now)


                    ' The remaining properties are reset to blanks or "0" on every row, so no
                    ' value lingers on the shared `lobj` from an earlier pass.
                    .TipoFactor = ""
                    .ImporteTotal = 0
                    .CveCentroCosto = ""
                    .CvePuesto = ""
                    .tipo_nomina = ""
                    ' `Clase` mirrors the operation choice: "I" for the first combo entry, "C"
                    ' otherwise.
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
                    ' Errors accumulate and are never cleared inside the loop, so one failing row
                    ' flags the whole run while the later rows are still checked.
                    If _error = True Then _haserrores = True

                End With
            Next
            ValidaErrores(_haserrores)
        Catch ex As Exception
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds `dt` with the six columns that `Cargar_RelacionProgTrabajadores` fills and
    ''' `Exportar_RelacionProgTrabajadores` reads. The grid table style is rebuilt with one text
    ''' column per field.
    ''' </summary>
    Private Sub RegistroRelacionProgTrabajadores()
        dt.Clear() ' borra datos de la tabla

        dt.Columns.Clear() 'borra campos 

        ' `id` is typed `Int32` and `fecha` is typed `DateTime`, so values assigned to those
        ' columns must convert to those types or the assignment throws.
        dt.Columns.Add("id", GetType(System.Int32))
        dt.Columns.Add("clave_empresa", GetType(System.String))
        dt.Columns.Add("clave_instructor", GetType(System.String))
        dt.Columns.Add("clave_curso", GetType(System.String))
        dt.Columns.Add("fecha", GetType(System.DateTime))
        dt.Columns.Add("clave_trabajador", GetType(System.String))


        ' Old grid columns are removed so that repeated calls do not append duplicate styles.
        TableStyle1.GridColumnStyles.Clear()

        Dim column As New DataGridTextBoxColumn()
        column.HeaderText = "id"
        column.NullText = ""
        column.Width = 20
        ' `MappingName` must equal the `dt` column name for the grid to bind this style.
        ' `NullText` set to an empty string shows `DBNull` cells as blank.
        column.MappingName = "id"
        column.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(column)


        Dim column2 As New DataGridTextBoxColumn()
        column2.HeaderText = "clave_empresa"
        column2.NullText = ""
        column2.Width = 50
        column2.MappingName = "clave_empresa"
        column2.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(column2)

        Dim column3 As New DataGridTextBoxColumn()
        column3.HeaderText = "clave_instructor"
        column3.NullText = ""
        column3.Width = 50
        column3.MappingName = "clave_instructor"
        column3.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(column3)


        Dim column4 As New DataGridTextBoxColumn()
        column4.HeaderText = "clave_curso"
        column4.NullText = ""
        column4.Width = 50
        column4.MappingName = "clave_curso"
        column4.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(column4)

        Dim column5 As New DataGridTextBoxColumn()
        column5.HeaderText = "fecha"
        column5.NullText = ""
        column5.Width = 50
        column5.MappingName = "fecha"
        column5.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(column5)

        Dim column6 As New DataGridTextBoxColumn()
        column6.HeaderText = "clave_trabajador"
        column6.NullText = ""
        column6.Width = 50
        column6.MappingName = "clave_trabajador"
        column6.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(column6)


    End Sub
    ''' <summary>
    ''' Does nothing when no file name is entered. Otherwise it reads the workbook through
    ''' `CLS_Excel.GetExcelData` and copies the first table's rows into `dt`, expecting the five
    ''' relation fields in the first five columns.
    ''' </summary>
    Private Sub Cargar_RelacionProgTrabajadores()
        If txtarchivo.Text.Trim <> String.Empty Then
            Try
                lblcargando.Visible = True
                Application.DoEvents()
                dt.Clear()

                Dim ds As DataSet
                Dim dr As DataRow
                Dim drExcel As DataRow

                Try

                    If txtarchivo.Text.Trim <> String.Empty Then
                        ' `_cmp` names the step in progress, first the file and then each column
                        ' index, so the inner error message can give line and column.
                        _cmp = "Archivo"
                        ds = CLS_Excel.GetExcelData(txtarchivo.Text.Trim)
                        dtExcel = ds.Tables(0)
                        pbar.Value = 0
                        ' The progress bar's maximum is the raw sheet row count. The bar advances
                        ' once per row that is kept.
                        pbar.Maximum = dtExcel.Rows.Count
                        _linea = 0
                        For Each drExcel In dtExcel.Rows
                            ' Rows whose first cell is blank are skipped and do not consume an id.
                            ' With sheet rows A, blank, B, row A gets id 1 and row B gets id 2.
                            If drExcel.Item(0).ToString.Trim = "" Then Continue For

                            _linea += 1
                            dr = dt.NewRow
                            dr("id") = _linea
                            _cmp = "0"
                            ' Missing company, instructor and course cells default to "001", a
                            ' missing date to now, and a missing worker to an empty string.
                            dr("clave_empresa") = (IIf(Not IsDBNull(drExcel.Item(0)), drExcel.Item(0), "001"))
                            _cmp = "1"
                            dr("clave_instructor") = (IIf(Not IsDBNull(drExcel.Item(1)), drExcel.Item(1), "001"))
                            _cmp = "2"
                            dr("clave_curso") = (IIf(Not IsDBNull(drExcel.Item(2)), drExcel.Item(2), "001"))
                            _cmp = "3"
                            dr("fecha") = (IIf(Not IsDBNull(drExcel.Item(3)), drExcel.Item(3), Date.Now))

                            _cmp = "4"
                            dr("clave_trabajador") = (IIf(Not IsDBNull(drExcel.Item(4)), drExcel.Item(4), ""))

                            dt.Rows.Add(dr)
                            pbar.PerformStep()

                        Next
                        ' `verleidos` receives the filled table once, after the loop has finished.
                        verleidos(dt)


                    End If

                Catch ex As Exception
                    ' Failures during reading or conversion are reported with the current `_linea`
                    ' and `_cmp`. Errors raised outside the inner block reach the outer handler,
                    ' which shows only the exception message.
                    MessageBox.Show("Error al Abrir Archivo " & txtarchivo.Text.Trim & " (Linea: " & _linea & ",  Col: " & _cmp & ")", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            Catch ex As Exception
                MessageBox.Show("Cargar_RelacionProgTrabajadores: " & ex.Message)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Follows the same flow as `Exportar_ProgramacionCurso`, but calls
    ''' `ImportaRelacionProgTrabajadores` with the five relation fields. A True result aborts the
    ''' run at that row.
    ''' </summary>
    Private Sub Exportar_RelacionProgTrabajadores()
        Dim dr As DataRow
        Dim lobj As New CLS_CATALOGOS()
        Try
            ' When the first operation is selected, a blank call with `Operacion` "I" precedes the
            ' rows, and its failure prevents any row from being sent.
            If cmbOperacion.SelectedIndex = 0 Then

                With lobj
                    .linea = 0
                    .CveEmpresa = ""
                    .Clave_Instructor = ""
                    .CveCurso = ""
                    .fechai = Date.Now
                    .CveTrab = ""
                    .Operacion = "I"
                    If .ImportaRelacionProgTrabajadores = True Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End With
            End If

            Label3.Visible = True
            For Each dr In dt.Rows
                With lobj
                    _linea = dr.Item("id")
                    Label3.Text = "Cargando Registro : " & Format(_linea, "#,##0")
                    Application.DoEvents()
                    ' As in the course export, the line sent is the row id plus one.
                    .linea = _linea + 1
                    ' Missing keys are sent as empty strings, unlike the "001" defaults applied
                    ' while loading, and a missing date is sent as the current time.
                    .CveEmpresa = IIf(Not IsDBNull(dr.Item("clave_empresa")), dr.Item("clave_empresa"), "")
                    .Clave_Instructor = IIf(Not IsDBNull(dr.Item("clave_instructor")), dr.Item("clave_instructor"), "")
                    .CveCurso = IIf(Not IsDBNull(dr.Item("clave_curso")), dr.Item("clave_curso"), "")
                    .fechai = IIf(Not IsDBNull(dr.Item("fecha")), dr.Item("fecha"), Date.Now)
                    .CveTrab = IIf(Not IsDBNull(dr.Item("clave_trabajador")), dr.Item("clave_trabajador"), "")
                    .Operacion = "C"
                    If .ImportaRelacionProgTrabajadores = True Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End With
            Next
            Label3.Visible = False
            ' The completion path disables `btnexportar`. Early exits on failure leave both the
            ' button and the progress label as they were.
            btnexportar.Enabled = False
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
End Namespace
