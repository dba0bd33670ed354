' Loads a spreadsheet of affiliation movements into the form-level DataTable dt, checks its rows
' against catalogs, and sends each row to CLS_CATALOGOS for import. Movimientos_Afiliatorios must
' run first, because it gives dt the thirteen named columns and the matching grid styles that
' Cargar_Movimientos_Afiliatorios fills by position. The two review methods pass each row to
' ValidaIntegridadCatalogos and hand one combined failure flag to ValidaErrores.
' Exportar_Movimientos_Afiliatorios sends the rows one at a time with
' ImportaMovimientosAfiliatorios. The form-level fields _linea and _cmp record the row and column
' being handled, so each catch block can name where the work stopped.
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.InterfaceLayer

Namespace ESPIRIT.REPRH
Partial Public Class NR700010
    Inherits System.Windows.Forms.Form


#Region " Windows Form"

    ''' <summary>
    ''' Checks each row of dt as a worker record with operation "CT". It reads columns such as
    ''' forma_pago, cve_sucursal and turno, which the schema built in Movimientos_Afiliatorios does
    ''' not have, so dt must hold a worker layout when this runs. Every row is checked even after
    ''' one fails.
    ''' </summary>
    Private Sub Revisar_Trabajadores()
        ' Only ever moves from False to True. For example, with three rows where only the second
        ' fails, it ends as True and ValidaErrores gets True.
        Dim _report As Boolean = False

        Dim _registro As DataRow

        ' One instance is reused for every row, so each property is reassigned on every pass and
        ' no value carries over from the previous row.
        Dim clsCatalogos As New CLS_CATALOGOS

        Try

            Label3.Visible = True

            ' Runs once, before any row is validated.
            InicializaRevisionCatalogos()

            For Each _registro In dt.Rows
                With clsCatalogos
                    ' Kept in a form-level field so the catch block can report the id of the last
                    ' row that was reached.
                    _linea = _registro("id")
                    Label3.Text = "Revisando Registro : " & Format(_linea, "#,##0")
                    ' Lets the label repaint during a long loop. It also lets the form handle user
                    ' input while the loop runs.
                    Application.DoEvents()

                    .Operacion = "CT" ' Revision Trabajadores
                    .linea = _linea
                    ' IIf evaluates both branches, so a DBNull column simply becomes an empty
                    ' string. CveLogin takes the forma_pago value as it stands.
                    .CveLogin = IIf(Not IsDBNull(_registro("forma_pago")), _registro("forma_pago"), "")
                    .CveTrab = IIf(Not IsDBNull(_registro("clave")), _registro("clave"), "")
                    .CveEmpresa = IIf(Not IsDBNull(_registro("cve_empresa")), _registro("cve_empresa"), "")
                    .CveSucursal = IIf(Not IsDBNull(_registro("cve_sucursal")), _registro("cve_sucursal"), "")
                    .CveDepartamento = IIf(Not IsDBNull(_registro("cve_depto")), _registro("cve_depto"), "")
                    .CveCentroCosto = IIf(Not IsDBNull(_registro("cve_ccosto")), _registro("cve_ccosto"), "")
                    .CvePuesto = IIf(Not IsDBNull(_registro("cve_puesto")), _registro("cve_puesto"), "")
                    ' CveFactor is always blank here, while TipoFactor comes from the row.
                    .CveFactor = ""
                    .TipoFactor = IIf(Not IsDBNull(_registro("t_factor")), _registro("t_factor"), "")
                    .tipo_nomina = IIf(Not IsDBNull(_registro("tipo_nomina")), _registro("tipo_nomina"), "")
                    .turno = IIf(Not IsDBNull(_registro("turno")), _registro("turno"), "")
                    ' For this check the date is always today's date, not a value from the row.
                    .alta_reingreso = Now.Date
                    .ImporteTotal = 0
                    ' "I" when the first entry of cmbOperacion is selected, "C" for any other
                    ' entry. Revisar_Movimientos_Afiliatorios uses the same rule.
                    .Clase = IIf(Me.cmbOperacion.SelectedIndex = 0, "I", "C")
                    .descanso1 = IIf(Not IsDBNull(_registro("descanso1")), _registro("descanso1"), "")
                    .descanso2 = IIf(Not IsDBNull(_registro("descanso2")), _registro("descanso2"), "")

                    ' The amount-like properties are fixed at the string "0" for a catalog check.
                    .Aguinaldo = "0"
                    .Vacaciones = "0"
                    .Pvaca = "0"
                    .Extra1 = "0"
                    .Extra2 = "0"
                    .Factor = "0"
                    .variable = "0"
                    .importe = "0"

                    ' As used here, True means the row failed. The result also stays in the
                    ' form-level _error field.
                    _error = .ValidaIntegridadCatalogos

                    ' A later row that passes never clears _report, so one failure anywhere is
                    ' enough.
                    If _error = True Then
                        _report = True
                    End If
                End With
            Next

            ' Reached only when the whole loop finishes. If an exception occurs, the catch shows
            ' the abort message and ValidaErrores is not called.
            ValidaErrores(_report)
        Catch ex As Exception
            ' Shows the last id stored in _linea. If the failure came before the current row's id
            ' was read, this is the previous row's id.
            Label3.Visible = True
            Label3.Text = "Error Linea : " & CStr(_linea)
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub


    ''' <summary>
    ''' Resets dt to a thirteen-column layout whose order matches the spreadsheet columns 0 to 11,
    ''' plus a leading id. It then rebuilds TableStyle1 with one text column per data column, using
    ''' the same names.
    ''' </summary>
    Private Sub Movimientos_Afiliatorios()

        ' Rows are removed first, so the schema is replaced on an empty table.
        dt.Clear()
        dt.Columns.Clear()

        Dim dc As DataColumn

        ' Holds the one-based sequence that Cargar_Movimientos_Afiliatorios gives to each row it
        ' loads.
        dc = New DataColumn("id", GetType(System.Int32))
        dt.Columns.Add(dc)

        dc = New DataColumn("clave", GetType(System.String))
        dt.Columns.Add(dc)

        ' Both date columns are typed DateTime, so a spreadsheet cell that cannot convert to a
        ' date throws when it is assigned during loading.
        dc = New DataColumn("fecha", GetType(System.DateTime))
        dt.Columns.Add(dc)

        dc = New DataColumn("fecha_ant", GetType(System.DateTime))
        dt.Columns.Add(dc)

        dc = New DataColumn("movimiento", GetType(System.String))
        dt.Columns.Add(dc)

        dc = New DataColumn("clasificacion_mov", GetType(System.String))
        dt.Columns.Add(dc)

        dc = New DataColumn("tipo_baja", GetType(System.String))
        dt.Columns.Add(dc)

        dc = New DataColumn("clasificacion_baja", GetType(System.String))
        dt.Columns.Add(dc)

        ' The salary columns are typed as strings, so their values pass through as text without
        ' numeric conversion.
        dc = New DataColumn("s_diario", GetType(System.String))
        dt.Columns.Add(dc)

        dc = New DataColumn("s_variable", GetType(System.String))
        dt.Columns.Add(dc)

        dc = New DataColumn("s_integrado", GetType(System.String))
        dt.Columns.Add(dc)

        dc = New DataColumn("empresa", GetType(System.String))
        dt.Columns.Add(dc)

        dc = New DataColumn("gen_idse", GetType(System.String))
        dt.Columns.Add(dc)


        '------------------------
        '--- Configura Columnas
        TableStyle1.GridColumnStyles.Clear()

        ' Each MappingName must equal a dt column name for the DataGrid to bind that style to the
        ' column.
        Dim ColumnStyle As DataGridTextBoxColumn

        ColumnStyle = New DataGridTextBoxColumn
        ColumnStyle.HeaderText = "Id"
        ColumnStyle.NullText = ""
        ' Only the Id column is narrower, at 25. Every other column is 50 wide.
        ColumnStyle.Width = 25
        ColumnStyle.MappingName = "id"
        ColumnStyle.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnStyle)

        ColumnStyle = New DataGridTextBoxColumn
        ColumnStyle.HeaderText = "clave"
        ColumnStyle.NullText = ""
        ColumnStyle.Width = 50
        ColumnStyle.MappingName = "clave"
        ColumnStyle.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnStyle)

        ColumnStyle = New DataGridTextBoxColumn
        ColumnStyle.HeaderText = "fecha"
        ColumnStyle.NullText = ""
        ColumnStyle.Width = 50
        ColumnStyle.MappingName = "fecha"
        ColumnStyle.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnStyle)

        ColumnStyle = New DataGridTextBoxColumn
        ColumnStyle.HeaderText = "fecha_ant"
        ColumnStyle.NullText = ""
        ColumnStyle.Width = 50
        ColumnStyle.MappingName = "fecha_ant"
        ColumnStyle.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnStyle)

        ColumnStyle = New DataGridTextBoxColumn
        ColumnStyle.HeaderText = "movimiento"
        ColumnStyle.NullText = ""
        ColumnStyle.Width = 50
        ColumnStyle.MappingName = "movimiento"
        ColumnStyle.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnStyle)

        ColumnStyle = New DataGridTextBoxColumn
        ColumnStyle.HeaderText = "clasificacion_mov"
        ColumnStyle.NullText = ""
        ColumnStyle.Width = 50
        ColumnStyle.MappingName = "clasificacion_mov"
        ColumnStyle.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnStyle)

        ColumnStyle = New DataGridTextBoxColumn
        ColumnStyle.HeaderText = "tipo_baja"
        ColumnStyle.NullText = ""
        ColumnStyle.Width = 50
        ColumnStyle.MappingName = "tipo_baja"
        ColumnStyle.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnStyle)

        ColumnStyle = New DataGridTextBoxColumn
        ColumnStyle.HeaderText = "clasificacion_baja"
        ColumnStyle.NullText = ""
        ColumnStyle.Width = 50
        ColumnStyle.MappingName = "clasificacion_baja"
        ColumnStyle.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnStyle)

        ColumnStyle = New DataGridTextBoxColumn
        ColumnStyle.HeaderText = "s_diario"
        ColumnStyle.NullText = ""
        ColumnStyle.Width = 50
        ColumnStyle.MappingName = "s_diario"
        ColumnStyle.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnStyle)

        ColumnStyle = New DataGridTextBoxColumn
        ColumnStyle.HeaderText = "s_variable"
        ColumnStyle.NullText = ""
        ColumnStyle.Width = 50
        ColumnStyle.MappingName = "s_variable"
        ColumnStyle.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnStyle)

        ColumnStyle = New DataGridTextBoxColumn
        ColumnStyle.HeaderText = "s_integrado"
        ColumnStyle.NullText = ""
        ColumnStyle.Width = 50
        ColumnStyle.MappingName = "s_integrado"
        ColumnStyle.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnStyle)


        ColumnStyle = New DataGridTextBoxColumn
        ColumnStyle.HeaderText = "empresa"
        ColumnStyle.NullText = ""
        ColumnStyle.Width = 50
        ColumnStyle.MappingName = "empresa"
        ColumnStyle.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnStyle)

        ColumnStyle = New DataGridTextBoxColumn
        ColumnStyle.HeaderText = "gen_idse"
        ColumnStyle.NullText = ""
        ColumnStyle.Width = 50
        ColumnStyle.MappingName = "gen_idse"
        ColumnStyle.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnStyle)


    End Sub

    ''' <summary>
    ''' Fills dt from the first table of the selected workbook. It skips rows whose first cell is
    ''' blank and numbers only the rows it keeps. For example, with the rows A, blank, B, the ids
    ''' are 1 and 2; the progress maximum is 3 and the bar is stepped twice.
    ''' </summary>
    Private Sub Cargar_Movimientos_Afiliatorios()


        ' Does nothing at all when no file path has been entered.
        If txtarchivo.Text.Trim() <> String.Empty Then

            Try

                Me.lblcargando.Visible = True
                Application.DoEvents()

                ' Only the rows are cleared. The columns are kept, so Movimientos_Afiliatorios
                ' must already have built the schema.
                dt.Clear()

                '-----------------------------
                ' Importa archivo EXCEL
                '-----------------------------
                Try

                    If txtarchivo.Text.Trim() <> String.Empty Then

                        Dim dts As DataSet
                        Dim drExcel As DataRow
                        Dim dr As DataRow

                        ' Set to "Archivo" while the workbook opens, and later to the index of the
                        ' column being copied. The error message uses it to name the column that
                        ' failed.
                        _cmp = "Archivo"
                        dts = CLS_Excel.GetExcelData(txtarchivo.Text.Trim())

                        ' Only the first table of the returned DataSet is read. Any other sheets
                        ' are ignored.
                        dtExcel = dts.Tables(0)

                        Me.pbar.Value = 0
                        ' The maximum counts every spreadsheet row, including blank ones that are
                        ' never stepped.
                        Me.pbar.Maximum = dtExcel.Rows.Count

                        ' Reset so the ids restart at 1 on each load.
                        _linea = 0

                        For Each drExcel In dtExcel.Rows

                            ' ToString on a DBNull cell gives an empty string, so a null first
                            ' cell counts as blank and the row is skipped.
                            If drExcel(0).ToString.Trim() <> "" Then

                                _linea = _linea + 1

                                dr = dt.NewRow()
                                dr("id") = _linea

                                _cmp = "0"
                                ' Each assignment converts the cell to the column's type. A failed
                                ' conversion jumps to the inner catch, and the rows already added
                                ' stay in dt.
                                dr("clave") = drExcel(0)

                                _cmp = "1"
                                dr("fecha") = drExcel(1)

                                _cmp = "2"
                                dr("fecha_ant") = drExcel(2)

                                _cmp = "3"
                                dr("movimiento") = drExcel(3)

                                _cmp = "4"
                                dr("clasificacion_mov") = drExcel(4)

                                _cmp = "5"
                                dr("tipo_baja") = drExcel(5)

                                _cmp = "6"
                                dr("clasificacion_baja") = drExcel(6)

                                _cmp = "7"
                                dr("s_diario") = drExcel(7)

                                _cmp = "8"
                                dr("s_variable") = drExcel(8)

                                _cmp = "9"
                                dr("s_integrado") = drExcel(9)

                                _cmp = "10"
                                dr("empresa") = drExcel(10)

                                _cmp = "11"
                                dr("gen_idse") = drExcel(11)

                                ' A row is added only after all twelve cells have been copied, so
                                ' a partly filled row is never added.
                                dt.Rows.Add(dr)

                                ' Advances the bar by its Step value once for each kept row.
                                pbar.PerformStep()

                            End If

                        Next

                        ' Called only when every row has been copied without an exception.
                        verleidos(dt)

                    End If

                Catch ex As Exception
                    ' Names the file, the last id assigned and the column stage. For example, a
                    ' bad date on the fifth kept row reads "Linea: 5, Col: 1".
                    MessageBox.Show("Error al Abrir Archivo " & txtarchivo.Text.Trim _
                        & " (Linea: " & CStr(_linea) & ",  Col: " & _cmp & ")", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            Catch ex As Exception
                ' Catches failures outside the inner import block, such as those raised while
                ' showing the loading label.
                MessageBox.Show("Cargar_Movimientos_Afiliatorios: " & ex.Message)
            End Try

        End If

    End Sub

    ''' <summary>
    ''' When the first operation is selected, one call with blank data, linea 0 and Operacion "I" is
    ''' made before any row is sent. Then each row is sent with Operacion "C". Processing stops at
    ''' the first row the call reports as failed, and the rows before it have already been sent.
    ''' </summary>
    Private Sub Exportar_Movimientos_Afiliatorios()

        Dim _registro As DataRow

        Dim clsCatalogos As New CLS_CATALOGOS

        Try

            ' The preliminary "I" call is skipped for any other selection.
            If Me.cmbOperacion.SelectedIndex = 0 Then
                With clsCatalogos

                    .linea = 0
                    .CveTrab = ""
                    .alta_reingreso = Now.Date
                    .fecha_ant = Now.Date
                    .movimiento = ""
                    .clasi_mov = ""
                    .tipo_baja = ""
                    .clasi_baja = ""
                    .s_diario = ""
                    .s_variable = ""
                    .s_integrado = ""
                    .CveEmpresa = ""
                    .gen_idse = ""
                    .Aplica_RespAnt = ""
                    .AfectaMovs = "NO"
                    .Operacion = "I"

                    ' A True result aborts before any row is sent.
                    If .ImportaMovimientosAfiliatorios = True Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If

                End With

            End If

            Label3.Visible = True

            For Each _registro In dt.Rows
                With clsCatalogos
                    _linea = _registro("id")
                    Label3.Text = "Cargando Registro : " & Format(_linea, "#,##0")
                    Application.DoEvents()

                    ' The sent line is the id plus one, so the row with id 1 goes out as 2. The
                    ' review methods pass the id unchanged.
                    .linea = _linea + 1
                    .CveTrab = IIf(Not IsDBNull(_registro("clave")), _registro("clave"), "")
                    ' A null date yields an empty string here rather than a date, because IIf
                    ' returns Object.
                    .alta_reingreso = IIf(Not IsDBNull(_registro("fecha")), _registro("fecha"), "")
                    .fecha_ant = IIf(Not IsDBNull(_registro("fecha_ant")), _registro("fecha_ant"), "")
                    .movimiento = IIf(Not IsDBNull(_registro("movimiento")), _registro("movimiento"), "")
                    .clasi_mov = IIf(Not IsDBNull(_registro("clasificacion_mov")), _registro("clasificacion_mov"), "")
                    .tipo_baja = IIf(Not IsDBNull(_registro("tipo_baja")), _registro("tipo_baja"), "")
                    .clasi_baja = IIf(Not IsDBNull(_registro("clasificacion_baja")), _registro("clasificacion_baja"), "")

                    .s_diario = IIf(Not IsDBNull(_registro("s_diario")), _registro("s_diario"), "")
                    .s_variable = IIf(Not IsDBNull(_registro("s_variable")), _registro("s_variable"), "")
                    .s_integrado = IIf(Not IsDBNull(_registro("s_integrado")), _registro("s_integrado"), "")
                    .CveEmpresa = IIf(Not IsDBNull(_registro("empresa")), _registro("empresa"), "")
                    .gen_idse = IIf(Not IsDBNull(_registro("gen_idse")), _registro("gen_idse"), "")
                    ' The two check boxes are read again for each row and sent as "SI" or "NO".
                    .AfectaMovs = IIf(chkAfectar.Checked = True, "SI", "NO")
                    .Aplica_RespAnt = IIf(chkResAnt.Checked = True, "SI", "NO")
                    .Operacion = "C"

                    ' On failure the method exits with Label3 still showing that row, and
                    ' btnexportar stays enabled.
                    If .ImportaMovimientosAfiliatorios = True Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End With
            Next

            Label3.Visible = False

            ' Disabled only after every row has been sent without a failure or an exception.
            Me.btnexportar.Enabled = False

            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            ' Reports the last id stored in _linea, the same way the review methods do.
            Label3.Visible = True
            Label3.Text = "Error Linea : " & CStr(_linea)
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same loop as Revisar_Trabajadores, but with operation "MAF". Only clave, empresa
    ''' and fecha come from the row, so it fits the layout built by Movimientos_Afiliatorios; every
    ''' other catalog key is blank.
    ''' </summary>
    Private Sub Revisar_Movimientos_Afiliatorios()
        Dim _report As Boolean = False

        Dim _registro As DataRow

        Dim clsCatalogos As New CLS_CATALOGOS

        Try

            Label3.Visible = True

            ' Runs once before the loop, as in Revisar_Trabajadores.
            InicializaRevisionCatalogos()

            For Each _registro In dt.Rows
                With clsCatalogos
                    _linea = _registro("id")
                    Label3.Text = "Revisando Registro : " & Format(_linea, "#,##0")
                    Application.DoEvents()

                    ' The operation code is what sets this check apart from the worker check,
                    ' which uses "CT".
                    .Operacion = "MAF"
                    .linea = _linea
                    .CveLogin = ""
                    .CveTrab = IIf(Not IsDBNull(_registro("clave")), _registro("clave"), "")
                    ' Read from the empresa column, unlike the worker check, which reads
                    ' cve_empresa.
                    .CveEmpresa = IIf(Not IsDBNull(_registro("empresa")), _registro("empresa"), "")

                    .CveSucursal = ""
                    .CveDepartamento = ""
                    .CveCentroCosto = ""
                    .CvePuesto = ""
                    .CveFactor = ""
                    .TipoFactor = ""
                    .tipo_nomina = ""
                    .turno = ""
                    ' The movement date is checked here, whereas the worker check always uses
                    ' today's date.
                    .alta_reingreso = IIf(Not IsDBNull(_registro("fecha")), _registro("fecha"), "")
                    .ImporteTotal = 0
                    ' The class follows the selected operation, so the same rows can be checked as
                    ' "I" or "C".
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

                    ' Any True result marks the whole review as failed.
                    _error = .ValidaIntegridadCatalogos

                    If _error = True Then
                        _report = True
                    End If

                End With
            Next

            ' Receives True if any row failed. It is skipped if an exception ends the loop.
            ValidaErrores(_report)

        Catch ex As Exception
            ' Shows the last id stored in _linea before the abort message.
            Label3.Visible = True
            Label3.Text = "Error Linea : " & CStr(_linea)
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

#End Region

End Class
End Namespace
