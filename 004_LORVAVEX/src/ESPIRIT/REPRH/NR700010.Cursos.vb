' Loads a course catalog from an Excel file into the form's shared table dt, checks it, and sends
' it row by row through CLS_CATALOGOS. Cargar_Cursos fills dt from the first table returned by
' CLS_Excel.GetExcelData. It gives each kept row a sequential id and a default for each null cell.
' Revisar_Cursos and Exportar_Cursos both walk dt and copy each row's id into _linea. The
' form-level fields _linea and _cmp hold the record and column being handled, so error messages
' and Label3 can point at the failing record.
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports DevExpress.XtraGrid.Views.Grid
Imports Espirit_INVERT

Namespace ESPIRIT.REPRH
Partial Public Class NR700010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Does nothing when the path box is blank. dt is cleared before reading, so loading a second
    ''' file replaces the earlier rows instead of appending to them.
    ''' </summary>
    Private Sub Cargar_Cursos()
        Dim dr As DataRow
        Dim rw As DataRow
        Dim dSet As DataSet

        If Me.txtarchivo.Text.Trim <> String.Empty Then
            Try
                lblcargando.Visible = True
                ' Lets the loading label paint before the blocking file read starts.
                Application.DoEvents()
                dt.Clear()
                'cargue archivo excel
                Try
                    If Me.txtarchivo.Text.Trim <> String.Empty Then
                        ' Marks the file-open step so that a failure inside GetExcelData reports
                        ' "Col: Archivo" instead of a column number.
                        _cmp = "Archivo"
                        dSet = CLS_Excel.GetExcelData(Me.txtarchivo.Text.Trim)
                        dtExcel = dSet.Tables(0)
                        pbar.Value = 0
                        pbar.Maximum = dtExcel.Rows.Count
                        _linea = 0
                        For Each dr In dtExcel.Rows
                            ' Rows whose first cell trims to empty are skipped and take no id. A
                            ' null first cell also yields an empty string here, so it is skipped
                            ' too. Example: data in sheet rows 1 and 3 with row 2 blank gives ids
                            ' 1 and 2.
                            If dr(0).ToString.Trim <> "" Then
                                _linea += 1
                                rw = dt.NewRow
                                rw("id") = _linea
                                ' Each _cmp assignment records the source column index before that
                                ' cell is read, so the inner catch can name the column that
                                ' failed. Columns 0 through 18 are read by fixed position, so the
                                ' sheet's column order must match this mapping.
                                _cmp = "0"
                                ' A null cell is replaced by a default: "001" for keys, "NO"/"SI"
                                ' for the flags, "0" for numbers, "178"/"1"/"1" for the STPS codes
                                ' and an empty string for text.
                                rw("clave_empresa") = IIf(IsDBNull(dr(0)) = False, dr(0), "001")
                                _cmp = "1"
                                rw("clave") = IIf(IsDBNull(dr(1)) = False, dr(1), "001")
                                _cmp = "2"
                                rw("nombre") = IIf(IsDBNull(dr(2)) = False, dr(2), "")
                                _cmp = "3"
                                rw("tipo") = IIf(IsDBNull(dr(3)) = False, dr(3), "NO")
                                _cmp = "4"
                                rw("obligatorio") = IIf(IsDBNull(dr(4)) = False, dr(4), "SI")
                                _cmp = "5"
                                rw("valor_curricular") = IIf(IsDBNull(dr(5)) = False, dr(5), "0")
                                _cmp = "6"
                                rw("cupo_min") = IIf(IsDBNull(dr(6)) = False, dr(6), "0")
                                _cmp = "7"
                                rw("cupo_max") = IIf(IsDBNull(dr(7)) = False, dr(7), "0")
                                _cmp = "8"
                                rw("costo_instructor") = IIf(IsDBNull(dr(8)) = False, dr(8), "0")
                                _cmp = "9"
                                rw("costo_recursos") = IIf(IsDBNull(dr(9)) = False, dr(9), "0")
                                _cmp = "10"
                                rw("costo_xpersona") = IIf(IsDBNull(dr(10)) = False, dr(10), "0")
                                _cmp = "11"
                                rw("tematica_stps") = IIf(IsDBNull(dr(11)) = False, dr(11), "178")
                                _cmp = "12"
                                rw("modalidad_stps") = IIf(IsDBNull(dr(12)) = False, dr(12), "1")
                                _cmp = "13"
                                rw("objetivo_stps") = IIf(IsDBNull(dr(13)) = False, dr(13), "1")
                                _cmp = "14"
                                rw("num_horas") = IIf(IsDBNull(dr(14)) = False, dr(14), "0")
                                _cmp = "15"
                                rw("requisitos") = IIf(IsDBNull(dr(15)) = False, dr(15), "")
                                _cmp = "16"
                                rw("observaciones") = IIf(IsDBNull(dr(16)) = False, dr(16), "")
                                _cmp = "17"
                                rw("dirigido") = IIf(IsDBNull(dr(17)) = False, dr(17), "")
                                _cmp = "18"
                                rw("temario") = IIf(IsDBNull(dr(18)) = False, dr(18), "")
                                dt.Rows.Add(rw)
                                pbar.PerformStep()
                            Else
                                Continue For
                            End If
                        Next
                        ' Reached only after every row is read, so any failing row means verleidos
                        ' is never called for that load.
                        verleidos(dt)
                    End If
                Catch ex As Exception
                    ' _linea here is the count of kept rows, not the spreadsheet row number, and
                    ' _cmp is the last column started.
                    MessageBox.Show("Error al Abrir Archivo " & txtarchivo.Text.Trim & " (Linea: " & _linea & ",  Col: " & _cmp & ")", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            Catch ex As Exception
                MessageBox.Show("Cargar_Cursos: " & ex.Message)
            End Try
        End If

    End Sub
    ''' <summary>
    ''' When the operation combo is at index 0, one blank record with Operacion "I" and linea 0 is
    ''' sent before any data. Then each row is sent with "C". A True result from
    ''' ImportaCatalogoCursos counts as failure and stops the run, and rows already sent are not
    ''' undone.
    ''' </summary>
    Private Sub Exportar_Cursos()
        Dim rw As DataRow
        Dim obj As New CLS_CATALOGOS

        Try
            If cmbOperacion.SelectedIndex = 0 Then
                obj.linea = 0
                obj.CveEmpresa = ""
                obj.CveCurso = ""
                obj.NomCurso = ""
                obj.TipoCurso = ""
                obj.Obligatorio = ""
                obj.Requisitos = ""
                obj.ValorCurricular = 0
                obj.CupoMin = 1
                obj.CupoMax = 1
                obj.Observaciones = ""
                obj.Dirigido = ""
                obj.CostoInstructor = 0
                obj.CostoRecursos = 0
                obj.CostoXPersona = 0
                obj.Temario = ""
                obj.CveSTPSTematica = ""
                obj.CveSTPSModalidad = ""
                obj.CveSTPSObjetivo = ""
                obj.NumHoras = ""
                obj.Operacion = "I"
                If obj.ImportaCatalogoCursos() Then
                    MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If
            Label3.Visible = True
            ' One CLS_CATALOGOS object is reused for all rows. Every field is reassigned on each
            ' pass, so no value carries over from the previous row.
            For Each rw In dt.Rows

                With obj
                    _linea = rw("id")
                    Label3.Text = "Cargando Registro : " + Format(_linea, "#,##0")
                    Application.DoEvents()
                    ' Sends id plus one, so id 1 goes out as linea 2. Revisar_Cursos sends the id
                    ' unchanged.
                    .linea = _linea + 1
                    ' Uses the same null defaults as Cargar_Cursos.
                    .CveEmpresa = IIf(Not IsDBNull(rw("clave_empresa")), rw("clave_empresa"), "001")
                    .CveCurso = IIf(Not IsDBNull(rw("clave")), rw("clave"), "001")
                    .NomCurso = IIf(Not IsDBNull(rw("nombre")), rw("nombre"), "")
                    .TipoCurso = IIf(Not IsDBNull(rw("tipo")), rw("tipo"), "NO")
                    .Obligatorio = IIf(Not IsDBNull(rw("obligatorio")), rw("obligatorio"), "SI")
                    .ValorCurricular = IIf(Not IsDBNull(rw("valor_curricular")), rw("valor_curricular"), "0")
                    .CupoMin = IIf(Not IsDBNull(rw("cupo_min")), rw("cupo_min"), "0")
                    .CupoMax = IIf(Not IsDBNull(rw("cupo_max")), rw("cupo_max"), "0")
                    .CostoInstructor = IIf(Not IsDBNull(rw("costo_instructor")), rw("costo_instructor"), "0")
                    .CostoRecursos = IIf(Not IsDBNull(rw("costo_recursos")), rw("costo_recursos"), "0")
                    .CostoXPersona = IIf(Not IsDBNull(rw("costo_xpersona")), rw("costo_xpersona"), "0")
                    .CveSTPSTematica = IIf(Not IsDBNull(rw("tematica_stps")), rw("tematica_stps"), "178")
                    .CveSTPSModalidad = IIf(Not IsDBNull(rw("modalidad_stps")), rw("modalidad_stps"), "1")
                    .CveSTPSObjetivo = IIf(Not IsDBNull(rw("objetivo_stps")), rw("objetivo_stps"), "1")
                    .NumHoras = IIf(Not IsDBNull(rw("num_horas")), rw("num_horas"), "0")
                    .Requisitos = IIf(Not IsDBNull(rw("requisitos")), rw("requisitos"), "")
                    .Observaciones = IIf(Not IsDBNull(rw("observaciones")), rw("observaciones"), "")
                    .Dirigido = IIf(Not IsDBNull(rw("dirigido")), rw("dirigido"), "")
                    .Temario = IIf(Not IsDBNull(rw("temario")), rw("temario"), "")
                    .Operacion = "C"
                    If .ImportaCatalogoCursos() Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End With
            Next
            Label3.Visible = False
            ' The export button is disabled only after every row has been accepted.
            btnexportar.Enabled = False
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            Label3.Visible = True
            ' Shows the id of the last row started, which is the one that raised the exception.
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Validates every row of dt without stopping at the first bad one, then reports the combined
    ''' result through ValidaErrores.
    ''' </summary>
    Private Sub Revisar_Cursos()
        Dim hayerror As Boolean
        Dim rw As DataRow
        Dim obj As CLS_CATALOGOS

        hayerror = False
        obj = New CLS_CATALOGOS
        Try
            Label3.Visible = True
            ' Runs once before the loop, ahead of any per-row validation.
            InicializaRevisionCatalogos()
            For Each rw In dt.Rows
                With obj
                    _linea = rw("id")
                    Label3.Text = "Revisando Registro : " + Format(_linea, "#,##0")
                    Application.DoEvents()
                    .Operacion = "CCUR"
                    .linea = _linea
                    ' Course columns travel in general catalog fields: clave in CveLogin, tipo in
                    ' TipoFactor, obligatorio in CveTrab, cupos in CveSucursal/CveDepartamento,
                    ' num_horas in turno and STPS codes in CveCentroCosto/CvePuesto/tipo_nomina.
                    ' Nulls become empty strings here, unlike the export defaults.
                    .CveEmpresa = IIf(Not IsDBNull(rw("clave_empresa")), rw("clave_empresa"), "")
                    .CveLogin = IIf(Not IsDBNull(rw("clave")), rw("clave"), "")
                    .TipoFactor = IIf(Not IsDBNull(rw("tipo")), rw("tipo"), "")
                    .CveTrab = IIf(Not IsDBNull(rw("obligatorio")), rw("obligatorio"), "")
                    .CveSucursal = IIf(Not IsDBNull(rw("cupo_min")), rw("cupo_min"), "")
                    .CveDepartamento = IIf(Not IsDBNull(rw("cupo_max")), rw("cupo_max"), "")
                    ' valor_curricular is the only field here that defaults to a numeric 0 instead
                    ' of a string.
                    .ImporteTotal = IIf(Not IsDBNull(rw("valor_curricular")), rw("valor_curricular"), 0)
                    .turno = IIf(Not IsDBNull(rw("num_horas")), rw("num_horas"), "")
                    .CveCentroCosto = IIf(Not IsDBNull(rw("tematica_stps")), rw("tematica_stps"), "")
                    .CvePuesto = IIf(Not IsDBNull(rw("modalidad_stps")), rw("modalidad_stps"), "")
                    .tipo_nomina = IIf(Not IsDBNull(rw("objetivo_stps")), rw("objetivo_stps"), "")
                    .alta_reingreso = Date.Now
                    ' Follows the same combo choice as the export: index 0 gives "I", any other
                    ' gives "C".
                    .Clase = IIf(cmbOperacion.SelectedIndex = 0, "I", "C")
                    ' These general fields are always set to fixed blanks or "0" for courses.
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
                    ' True means the row failed. hayerror only moves from False to True, so a
                    ' single bad row marks the whole table.
                    _error = .ValidaIntegridadCatalogos()
                    If _error Then
                        hayerror = True
                    End If
                End With
            Next
            ' Receives the combined flag only after all rows have been checked.
            ValidaErrores(hayerror)
        Catch ex As Exception
            Label3.Visible = True
            ' An exception skips ValidaErrores entirely, and the label shows the id of the row
            ' being checked.
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
End Namespace
