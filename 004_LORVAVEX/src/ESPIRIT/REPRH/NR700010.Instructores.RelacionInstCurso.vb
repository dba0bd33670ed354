' Loads two kinds of spreadsheet data into the form's shared table `dt`: the instructor catalog
' and the instructor-to-course relation. For each kind, a `Registro*` method rebuilds the columns
' of `dt` and the grid styles in `TableStyle1`. The matching `Cargar_*` method reads the first
' sheet through `CLS_Excel.GetExcelData` into `dtExcel` and copies the rows into `dt` by column
' name, so `Registro*` has to run first. Instructor rows can then be checked by
' `Revisar_Instructores` and sent by `Exportar_Instructores`, both through `CLS_CATALOGOS`. The
' fields `_linea` and `_cmp` record progress so that error messages can name the row and cell
' being handled.
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.TablasCatalogos.TBMSF
Imports MinetraPresentation.TOOLWEB
Imports System.Data.OleDb
Namespace ESPIRIT.REPRH
Partial Public Class NR700010
    Inherits System.Windows.Forms.Form

#Region "Catalogo de Instructores"
    ''' <summary>
    ''' Sets up `dt` with eleven columns and a matching grid style. `id` is Integer and every other
    ''' column is String, so values such as `tarifa` are held as text. `Cargar_Intructores` assigns
    ''' cells by these exact names, and a missing name throws there.
    ''' </summary>
    Private Sub RegistroInstructores()
        ' Rows are dropped before the columns are removed, so the table is empty when the new
        ' schema is added.
        dt.Clear()
        dt.Columns.Clear()

        dt.Columns.Add("id", GetType(Integer))
        dt.Columns.Add("clave_empresa", GetType(String))
        dt.Columns.Add("clave", GetType(String))
        dt.Columns.Add("clave_trabajador", GetType(String))
        dt.Columns.Add("tipo", GetType(String))
        dt.Columns.Add("nombre", GetType(String))
        dt.Columns.Add("rfc", GetType(String))
        dt.Columns.Add("tarifa", GetType(String))
        dt.Columns.Add("clave_escolaridad", GetType(String))
        dt.Columns.Add("direccion", GetType(String))
        dt.Columns.Add("telefono", GetType(String))


        ' The old styles are cleared so no column from another load stays visible. Each
        ' `MappingName` must equal a column name in `dt` or that column will not show. `id` is 20
        ' wide and the rest are 50.
        TableStyle1.GridColumnStyles.Clear()
        Dim TextCol As DataGridTextBoxColumn
        TextCol = New DataGridTextBoxColumn
        TextCol.HeaderText = "id"
        TextCol.NullText = ""
        TextCol.Width = 20
        TextCol.MappingName = "id"
        TextCol.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol)

        Dim TextCol1 As DataGridTextBoxColumn
        TextCol1 = New DataGridTextBoxColumn
        TextCol1.HeaderText = "clave_empresa"
        TextCol1.NullText = ""
        TextCol1.Width = 50
        TextCol1.MappingName = "clave_empresa"
        TextCol1.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol1)

        Dim TextCol2 As DataGridTextBoxColumn
        TextCol2 = New DataGridTextBoxColumn
        TextCol2.HeaderText = "clave"
        TextCol2.NullText = ""
        TextCol2.Width = 50
        TextCol2.MappingName = "clave"
        TextCol2.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol2)

        Dim TextCol3 As DataGridTextBoxColumn
        TextCol3 = New DataGridTextBoxColumn
        TextCol3.HeaderText = "clave_trabajador"
        TextCol3.NullText = ""
        TextCol3.Width = 50
        TextCol3.MappingName = "clave_trabajador"
        TextCol3.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol3)
        Dim TextCol4 As DataGridTextBoxColumn
        TextCol4 = New DataGridTextBoxColumn
        TextCol4.HeaderText = "tipo"
        TextCol4.NullText = ""
        TextCol4.Width = 50
        TextCol4.MappingName = "tipo"
        TextCol4.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol4)

        Dim TextCol5 As DataGridTextBoxColumn
        TextCol5 = New DataGridTextBoxColumn
        TextCol5.HeaderText = "nombre"
        TextCol5.NullText = ""
        TextCol5.Width = 50
        TextCol5.MappingName = "nombre"
        TextCol5.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol5)

        Dim TextCol6 As DataGridTextBoxColumn
        TextCol6 = New DataGridTextBoxColumn
        TextCol6.HeaderText = "rfc"
        TextCol6.NullText = ""
        TextCol6.Width = 50
        TextCol6.MappingName = "rfc"
        TextCol6.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol6)

        Dim TextCol7 As DataGridTextBoxColumn
        TextCol7 = New DataGridTextBoxColumn
        TextCol7.HeaderText = "tarifa"
        TextCol7.NullText = ""
        TextCol7.Width = 50
        TextCol7.MappingName = "tarifa"
        TextCol7.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol7)

        Dim TextCol8 As DataGridTextBoxColumn
        TextCol8 = New DataGridTextBoxColumn
        TextCol8.HeaderText = "clave_escolaridad"
        TextCol8.NullText = ""
        TextCol8.Width = 50
        TextCol8.MappingName = "clave_escolaridad"
        TextCol8.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol8)

        Dim TextCol9 As DataGridTextBoxColumn
        TextCol9 = New DataGridTextBoxColumn
        TextCol9.HeaderText = "direccion"
        TextCol9.NullText = ""
        TextCol9.Width = 50
        TextCol9.MappingName = "direccion"
        TextCol9.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol9)

        ' Last style, for `telefono`, with the same settings as the columns before it.
        Dim TextColumn5 As DataGridTextBoxColumn
        TextColumn5 = New DataGridTextBoxColumn
        TextColumn5.HeaderText = "telefono"
        TextColumn5.NullText = ""
        TextColumn5.Width = 50
        TextColumn5.MappingName = "telefono"
        TextColumn5.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextColumn5)

    End Sub
    ''' <summary>
    ''' Only runs when a file path is entered. The inner `Try` reports read and copy failures with
    ''' the row and cell from `_linea` and `_cmp`. The outer `Try` catches anything raised outside
    ''' it.
    ''' </summary>
    Private Sub Cargar_Intructores()

        If txtarchivo.Text.Trim <> String.Empty Then
            Try
                lblcargando.Visible = True
                ' `DoEvents` lets the "loading" label paint before the read, which may take a
                ' while.
                Application.DoEvents()
                ' Only the rows are cleared here; the columns built by `RegistroInstructores` stay
                ' in place.
                dt.Clear()
                Try
                    If txtarchivo.Text.Trim <> String.Empty Then
                        '--(Leer Archivo de Excel) -------------------
                        _cmp = "Archivo"
                        ' Before this call `_cmp` holds "Archivo", so a failure opening or reading
                        ' the file is reported as `Col: Archivo`.
                        Dim objData As DataSet = CLS_Excel.GetExcelData(txtarchivo.Text.Trim)
                        Dim objRow As DataRow = Nothing
                        ' Only the first table of the returned `DataSet` is used.
                        dtExcel = objData.Tables(0)

                        pbar.Value = 0
                        ' The maximum counts every sheet row, but the bar advances only for kept
                        ' rows, so skipped rows leave it short of the end.
                        pbar.Maximum = dtExcel.Rows.Count
                        ' `_linea` counts kept rows only and becomes each row's `id`. For example,
                        ' sheet rows whose first cells are "A", blank and "B" get ids 1 and 2.
                        ' `Linea` in the error message is therefore this count, not the sheet row.
                        _linea = 0
                        For Each objRow In dtExcel.Rows
                            '-- Omite registros con la clave vacia
                            If objRow(0).ToString.Trim <> "" Then
                                ' Reached only when the first cell, as text, is not blank. A null
                                ' first cell also turns into blank text, so that row is skipped
                                ' too.
                                _linea += 1
                                Dim row As DataRow = dt.NewRow
                                row("id") = _linea
                                ' `_cmp` is set before each cell is read, so a failure names that
                                ' cell. For example, a sheet with only nine columns fails on
                                ' `objRow(9)` and is reported as `Col: 9`.
                                _cmp = "0"
                                ' The default after each check is used only when the cell is
                                ' `DBNull`. Any other value is stored into the String column.
                                row("clave_empresa") = IIf(Not IsDBNull(objRow(0)), objRow(0), "001") 'clave_empresa
                                _cmp = "1"
                                row("clave") = IIf(Not IsDBNull(objRow(1)), objRow(1), "001")
                                _cmp = "2"
                                row("clave_trabajador") = IIf(Not IsDBNull(objRow(2)), objRow(2), "") 'clave_trabajador
                                _cmp = "3"
                                ' A null `tipo` cell becomes "1"; later, a null `tarifa` becomes
                                ' "0" and a null `clave_escolaridad` becomes "10".
                                row("tipo") = IIf(Not IsDBNull(objRow(3)), objRow(3), "1") 'tipo
                                _cmp = "4"
                                row("nombre") = IIf(Not IsDBNull(objRow(4)), objRow(4), "") 'nombre
                                _cmp = "5"
                                row("rfc") = IIf(Not IsDBNull(objRow(5)), objRow(5), "") 'rfc
                                _cmp = "6"
                                row("tarifa") = IIf(Not IsDBNull(objRow(6)), objRow(6), "0") 'tarifa
                                _cmp = "7"
                                row("clave_escolaridad") = IIf(Not IsDBNull(objRow(7)), objRow(7), "10") 'clave_escolaridad
                                _cmp = "8"
                                row("direccion") = IIf(Not IsDBNull(objRow(8)), objRow(8), "") 'DireccCon
                                _cmp = "9"
                                row("telefono") = IIf(Not IsDBNull(objRow(9)), objRow(9), "") 'Telefono
                                dt.Rows.Add(row)
                                pbar.PerformStep()
                            End If
                        Next
                        ' Runs once, after every sheet row has been handled, with the filled
                        ' table.
                        verleidos(dt)
                    End If
                Catch ex As Exception
                    ' `_linea` is the number of rows kept up to the failure. Rows added before it
                    ' stay in `dt`.
                    MessageBox.Show("Error al Abrir Archivo " & txtarchivo.Text.Trim & " (Linea: " & _linea & ",  Col: " & _cmp & ")", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            Catch ex As Exception
                ' Catches failures outside the inner block, such as showing the label.
                MessageBox.Show("Cargar_Intructores: " & ex.Message)
            End Try
        End If

    End Sub
    'Importacion de Instructores a Catalogo de Espirit
    Private Sub Exportar_Instructores()
        ' One `CLS_CATALOGOS` instance is reused for every call. Each field is reassigned per row,
        ' so nothing carries over from the previous row.
        Dim dr As DataRow
        Dim CpoClass As New CLS_CATALOGOS
        Try
            If cmbOperacion.SelectedIndex = 0 Then
                CpoClass.linea = 0
                CpoClass.Clave_Instructor = ""
                CpoClass.Tipo_Instructor = ""
                CpoClass.CveTrab = ""
                CpoClass.nombre = ""
                CpoClass.Calle = ""
                CpoClass.Telefono1 = ""
                CpoClass.escolaridad = ""
                CpoClass.ImporteTotal = 0
                CpoClass.CveEmpresa = ""
                CpoClass.Rfc = ""
                CpoClass.Operacion = "I"
                ' With the first operation selected, one call with Operacion "I" and every field
                ' blank runs before any row. A True result ends the import with an error message
                ' and no row sent.
                If (CpoClass.ImportaCatalogoInstructores()) Then
                    MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If
            Label3.Visible = True
            ' Each row is sent with `Operacion` "C". The first call that returns True stops the
            ' loop, and rows sent before it are not undone.
            For Each dr In dt.Rows
                With CpoClass
                    ' `_linea` takes the row `id` before the call, so the catch block can name the
                    ' failing row.
                    _linea = dr("id")
                    Label3.Text = "Cargando Registro : " & Format(_linea, "#,##0")
                    Application.DoEvents()
                    ' The sent line number is one more than the id; for example, id 1 is sent as
                    ' `linea` 2.
                    .linea = _linea + 1
                    .Clave_Instructor = IIf(Not IsDBNull(dr("clave")), dr("clave"), "") 'CLAVE_INSTRUCTOR
                    .Tipo_Instructor = IIf(Not IsDBNull(dr("tipo")), dr("tipo"), "") 'TIPO_INSTRUCTOR
                    .CveTrab = IIf(Not IsDBNull(dr("clave_trabajador")), dr("clave_trabajador"), "") 'CVE_TRAB,
                    .nombre = IIf(Not IsDBNull(dr("nombre")), dr("nombre"), "") 'NOMBRE,
                    .Calle = IIf(Not IsDBNull(dr("direccion")), dr("direccion"), "") 'DIRECCION
                    .Telefono1 = IIf(Not IsDBNull(dr("telefono")), dr("telefono"), "") 'TELEFONO,
                    .escolaridad = IIf(Not IsDBNull(dr("clave_escolaridad")), dr("clave_escolaridad"), "")  'NIVEL_ESTUDIOS,
                    ' `tarifa` is passed as the text held in `dt`, or "" when null.
                    .ImporteTotal = IIf(Not IsDBNull(dr("tarifa")), dr("tarifa"), "") 'TARIFA
                    .CveEmpresa = IIf(Not IsDBNull(dr("clave_empresa")), dr("clave_empresa"), "") 'CVE_EMPRESA,
                    .Rfc = IIf(Not IsDBNull(dr("rfc")), dr("rfc"), "") 'RFC,
                    .Operacion = "C"
                    If (.ImportaCatalogoInstructores()) Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End With
            Next
            ' Reached only when every row returned False.
            Label3.Visible = False
            ' The button is disabled only after a complete run, so a failed run leaves it enabled.
            btnexportar.Enabled = False
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ' Shows the id of the last row reached before the exception.
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Checks each instructor row with `ValidaIntegridadCatalogos` and imports nothing. The generic
    ''' catalog fields carry the instructor values: `clave` goes to `CveLogin`, `tipo` to
    ''' `TipoFactor`, `nombre` to `CveSucursal`, `rfc` to `CveDepartamento` and `clave_escolaridad`
    ''' to `turno`. The fields this operation does not use get blanks or "0".
    ''' </summary>
    Private Sub Revisar_Instructores()
        Dim dr As DataRow
        Dim _hayerror As Boolean = False
        Dim CpoClass As New CLS_CATALOGOS
        Try

            Label3.Visible = True
            ' Called once, before the first row is checked.
            InicializaRevisionCatalogos()
            For Each dr In dt.Rows
                With CpoClass
                    _linea = dr("id")
                    Label3.Text = "Revisando Registro : " & Format(_linea, "#,##0")
                    Application.DoEvents()
                    .Operacion = "CINSTRU"
                    ' Here `linea` is the id itself, while the export sends id plus one.
                    .linea = _linea
                    .CveEmpresa = IIf(Not IsDBNull(dr("clave_empresa")), dr("clave_empresa"), "") 'clave_empresa
                    .CveLogin = IIf(Not IsDBNull(dr("clave")), dr("clave"), "") 'clave
                    .CveTrab = IIf(Not IsDBNull(dr("clave_trabajador")), dr("clave_trabajador"), "") 'clave_trabajador
                    .TipoFactor = IIf(Not IsDBNull(dr("tipo")), dr("tipo"), "") 'tipo
                    .CveSucursal = IIf(Not IsDBNull(dr("nombre")), dr("nombre"), "") 'nombre
                    .CveDepartamento = IIf(Not IsDBNull(dr("rfc")), dr("rfc"), "") 'rfc
                    ' A null `tarifa` becomes the number 0 here, whereas the export sends "".
                    .ImporteTotal = IIf(Not IsDBNull(dr("tarifa")), dr("tarifa"), 0) 'tarifa
                    .turno = IIf(Not IsDBNull(dr("clave_escolaridad")), dr("clave_escolaridad"), "")  'claveescolaridad
                    .CveCentroCosto = ""
                    .CvePuesto = ""
                    .tipo_nomina = ""
                    ' `alta_reingreso` gets the current date and time.
                    .alta_reingreso = Date.Now
                    ' "I" when the first operation is selected, otherwise "C". These match the
                    ' `Operacion` codes used on the export path.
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

                    ' The result goes to the shared `_error` field, and `_hayerror` keeps any
                    ' True. Validation therefore goes on past a failing row: errors on rows 2 and
                    ' 5 still let every row be checked, and `_hayerror` ends True.
                    _error = .ValidaIntegridadCatalogos
                    If _error Then _hayerror = True
                End With
            Next
            ' Called once, after all rows, with the combined result.
            ValidaErrores(_hayerror)

        Catch ex As Exception
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region
#Region "Relacion Instructores y Cursos"
    ''' <summary>
    ''' Replaces the `dt` schema and grid style with four columns for the instructor-course
    ''' relation. It must run before `Cargar_RelacionInstCurso`, which assigns cells by these names.
    ''' </summary>
    Private Sub RegistroRelacionInstCurso()
        dt.Clear()
        dt.Columns.Clear()

        dt.Columns.Add("id", GetType(Integer))
        dt.Columns.Add("clave_empresa", GetType(String))
        dt.Columns.Add("clave_instructor", GetType(String))
        dt.Columns.Add("clave_curso", GetType(String))

        ' As in the instructor schema, `id` is 20 wide and each other column is 50, with every
        ' `MappingName` matching a column of `dt`.
        TableStyle1.GridColumnStyles.Clear()
        Dim TextCol As DataGridTextBoxColumn
        TextCol = New DataGridTextBoxColumn
        TextCol.HeaderText = "id"
        TextCol.NullText = ""
        TextCol.Width = 20
        TextCol.MappingName = "id"
        TextCol.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol)

        Dim TextCol1 As DataGridTextBoxColumn
        TextCol1 = New DataGridTextBoxColumn
        TextCol1.HeaderText = "clave_empresa"
        TextCol1.NullText = ""
        TextCol1.Width = 50
        TextCol1.MappingName = "clave_empresa"
        TextCol1.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol1)

        Dim TextCol2 As DataGridTextBoxColumn
        TextCol2 = New DataGridTextBoxColumn
        TextCol2.HeaderText = "clave_instructor"
        TextCol2.NullText = ""
        TextCol2.Width = 50
        TextCol2.MappingName = "clave_instructor"
        TextCol2.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol2)

        Dim TextCol3 As DataGridTextBoxColumn
        TextCol3 = New DataGridTextBoxColumn
        TextCol3.HeaderText = "clave_curso"
        TextCol3.NullText = ""
        TextCol3.Width = 50
        TextCol3.MappingName = "clave_curso"
        TextCol3.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol3)

    End Sub
    ''' <summary>
    ''' Follows the same steps as `Cargar_Intructores` but copies only the first three cells of each
    ''' kept row. A null cell in any of the three becomes "001".
    ''' </summary>
    Private Sub Cargar_RelacionInstCurso()

        If txtarchivo.Text.Trim <> String.Empty Then
            Try
                lblcargando.Visible = True
                Application.DoEvents()
                ' Clears only the rows, so the relation columns stay.
                dt.Clear()
                Try
                    If txtarchivo.Text.Trim <> String.Empty Then
                        '--(Leer Archivo de Excel) -------------------
                        _cmp = "Archivo"
                        ' A failure opening the file is reported as `Col: Archivo`.
                        Dim objData As DataSet = CLS_Excel.GetExcelData(txtarchivo.Text.Trim)
                        Dim objRow As DataRow = Nothing
                        dtExcel = objData.Tables(0)

                        pbar.Value = 0
                        pbar.Maximum = dtExcel.Rows.Count
                        ' Ids count only rows whose first cell is not blank, starting at 1.
                        _linea = 0
                        For Each objRow In dtExcel.Rows
                            '-- Omite registros con la clave vacia
                            If objRow(0).ToString.Trim <> "" Then
                                _linea += 1
                                Dim row As DataRow = dt.NewRow
                                row("id") = _linea
                                _cmp = "0"
                                row("clave_empresa") = IIf(Not IsDBNull(objRow(0)), objRow(0), "001") 'clave_empresa
                                _cmp = "1"
                                row("clave_instructor") = IIf(Not IsDBNull(objRow(1)), objRow(1), "001") 'clave_instructor
                                _cmp = "2"
                                ' A sheet with fewer than three columns fails here and is reported
                                ' as `Col: 2`.
                                row("clave_curso") = IIf(Not IsDBNull(objRow(2)), objRow(2), "001") 'clave_curso

                                dt.Rows.Add(row)
                                ' Advances only for kept rows, so skipped rows leave the bar short
                                ' of its maximum.
                                pbar.PerformStep()
                            End If
                        Next
                        ' Receives the table after every sheet row has been handled.
                        verleidos(dt)
                    End If
                Catch ex As Exception
                    ' `Linea` is the number of rows kept before the failure. Rows already added
                    ' stay in `dt`.
                    MessageBox.Show("Error al Abrir Archivo " & txtarchivo.Text.Trim & " (Linea: " & _linea & ",  Col: " & _cmp & ")", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            Catch ex As Exception
                ' Catches failures outside the inner block and shows the exception message with
                ' the method name.
                MessageBox.Show("Cargar_RelacionInstCurso: " & ex.Message)
            End Try
        End If

    End Sub

#End Region
End Class
End Namespace
