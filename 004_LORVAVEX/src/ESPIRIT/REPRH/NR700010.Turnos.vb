Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.DataLayer
Namespace ESPIRIT.REPRH
Partial Public Class NR700010
    Inherits System.Windows.Forms.Form

#Region "FUNCIONES"
    Private Sub CatTurnos()
        ' Clearing the rows and then the columns leaves dt empty, so the schema below can be
        ' rebuilt on every call without adding a duplicate column name, which would throw.
        dt.Clear()
        dt.Columns.Clear()
        dt.Columns.Add("id", GetType(Integer))
        dt.Columns.Add("cve_empresa", GetType(String))
        dt.Columns.Add("cve_turno", GetType(String))
        dt.Columns.Add("descripcion", GetType(String))
        dt.Columns.Add("dia", GetType(String))
        dt.Columns.Add("hr_entrada", GetType(String))
        dt.Columns.Add("hr_salcom", GetType(String))
        dt.Columns.Add("hr_entcom", GetType(String))
        dt.Columns.Add("hr_salida", GetType(String))
        dt.Columns.Add("categoria", GetType(Integer))

        ' The grid styles are cleared so that repeated calls don't stack duplicate columns. Each
        ' style below binds to a dt column through its MappingName.
        TableStyle1.GridColumnStyles.Clear()

        Dim ColumnId As New DataGridTextBoxColumn()
        ColumnId.HeaderText = "Id"
        ColumnId.NullText = ""
        ColumnId.Width = 25
        ColumnId.MappingName = "id"
        ColumnId.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnId)

        '================================================================================

        Dim ColumnCia As New DataGridTextBoxColumn()
        ColumnCia.HeaderText = "empresa"
        ColumnCia.NullText = ""
        ColumnCia.Width = 50
        ColumnCia.MappingName = "cve_empresa"
        ColumnCia.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnCia)

        ''================================================================================
        Dim ColumnTurno As New DataGridTextBoxColumn()
        ColumnTurno.HeaderText = "turno"
        ColumnTurno.NullText = ""
        ColumnTurno.Width = 50
        ColumnTurno.MappingName = "cve_turno"
        ColumnTurno.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTurno)

        ''================================================================================
        Dim ColumnDescripcion As New DataGridTextBoxColumn()
        ColumnDescripcion.HeaderText = "descripcion"
        ColumnDescripcion.NullText = ""
        ColumnDescripcion.Width = 50
        ColumnDescripcion.MappingName = "descripcion"
        ColumnDescripcion.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnDescripcion)
        ''================================================================================
        Dim ColumnDias As New DataGridTextBoxColumn()
        ColumnDias.HeaderText = "dia"
        ColumnDias.NullText = ""
        ColumnDias.Width = 50
        ColumnDias.MappingName = "dia"
        ColumnDias.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnDias)
        ''================================================================================
        Dim ColumnHr_entrada As New DataGridTextBoxColumn()
        ColumnHr_entrada.HeaderText = "hr_entrada"
        ColumnHr_entrada.NullText = ""
        ColumnHr_entrada.Width = 50
        ColumnHr_entrada.MappingName = "hr_entrada"
        ColumnHr_entrada.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnHr_entrada)
        ''================================================================================
        Dim ColumnHr_salcom As New DataGridTextBoxColumn()
        ColumnHr_salcom.HeaderText = "hr_salcom"
        ColumnHr_salcom.NullText = ""
        ColumnHr_salcom.Width = 50
        ColumnHr_salcom.MappingName = "hr_salcom"
        ColumnHr_salcom.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnHr_salcom)
        ''================================================================================
        Dim ColumnHr_entcom As New DataGridTextBoxColumn()
        ColumnHr_entcom.HeaderText = "hr_entcom"
        ColumnHr_entcom.NullText = ""
        ColumnHr_entcom.Width = 50
        ColumnHr_entcom.MappingName = "hr_entcom"
        ColumnHr_entcom.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnHr_entcom)
        ''================================================================================
        Dim ColumnHr_salida As New DataGridTextBoxColumn()
        ColumnHr_salida.HeaderText = "hr_salida"
        ColumnHr_salida.NullText = ""
        ColumnHr_salida.Width = 50
        ColumnHr_salida.MappingName = "hr_salida"
        ColumnHr_salida.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnHr_salida)
        ''================================================================================
        Dim ColumnCategoria As New DataGridTextBoxColumn()
        ColumnCategoria.HeaderText = "Categoria"
        ColumnCategoria.NullText = ""
        ColumnCategoria.Width = 25
        ColumnCategoria.MappingName = "Categoria"
        ColumnCategoria.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnCategoria)
    End Sub

    ''' <summary>
    ''' Replaces dt's rows with the non-blank rows of the first table read from the file named in
    ''' txtarchivo, numbers them, and passes dt to verleidos.
    ''' </summary>
    Private Sub Cargar_Turnos()
        If txtarchivo.Text.Trim = String.Empty Then Exit Sub
        Try
            lblcargando.Visible = True
            ' DoEvents lets the loading label paint before the blocking file read starts.
            Application.DoEvents()
            ' Only the rows are cleared here; the schema stays. The rows below are filled by
            ' column name, so CatTurnos must already have run.
            dt.Clear()
            Try
                Dim dsExcel As DataSet
                Dim drExcel As DataRow
                Dim drNew As DataRow

                If txtarchivo.Text.Trim <> String.Empty Then
                    ' _cmp starts as "Archivo" so that a failure while opening or reading the
                    ' file, before any column is copied, is reported that way in the error
                    ' message.
                    _cmp = "Archivo"
                    dsExcel = CLS_Excel.GetExcelData(txtarchivo.Text.Trim)
                    dtExcel = dsExcel.Tables(0)
                    pbar.Value = 0
                    ' Maximum counts every row read, including the blank ones skipped below, while
                    ' PerformStep runs only for the rows that are kept.
                    pbar.Maximum = dtExcel.Rows.Count
                    _linea = 0
                    For Each drExcel In dtExcel.Rows
                        ' A row whose first cell is blank is skipped and gets no id, so ids run 1,
                        ' 2, 3 over kept rows only. For example, source rows A, blank, B get ids 1
                        ' and 2.
                        If drExcel.Item(0).ToString.Trim <> "" Then

                            _linea += 1
                            drNew = dt.NewRow
                            drNew("id") = _linea
                            ' _cmp is set to the source column index before each copy. If an
                            ' assignment throws, the message reports that column with the current
                            ' _linea. Examples are a non-numeric value copied into the Integer
                            ' categoria column, or a table with fewer than nine columns.
                            _cmp = "0"
                            drNew("cve_empresa") = drExcel.Item(0)
                            _cmp = "1"
                            drNew("cve_turno") = drExcel.Item(1)
                            _cmp = "2"
                            drNew("descripcion") = drExcel.Item(2)
                            _cmp = "3"
                            drNew("dia") = drExcel.Item(3)
                            _cmp = "4"
                            drNew("hr_entrada") = drExcel.Item(4)
                            _cmp = "5"
                            drNew("hr_salcom") = drExcel.Item(5)
                            _cmp = "6"
                            drNew("hr_entcom") = drExcel.Item(6)
                            _cmp = "7"
                            drNew("hr_salida") = drExcel.Item(7)
                            _cmp = "8"
                            drNew("categoria") = drExcel.Item(8)


                            dt.Rows.Add(drNew)
                            pbar.PerformStep()
                        End If
                    Next
                    verleidos(dt)
                End If
            Catch ex As Exception
                ' This inner handler catches read and conversion errors and names the file, row id
                ' and column. The outer handler only reports any other exception by its message.
                MessageBox.Show("Error al Abrir Archivo " & txtarchivo.Text.Trim & " (Linea: " & _linea & ",  Col: " & _cmp & ")", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Catch ex As Exception
            MessageBox.Show("Cargar_Turnos: " & ex.Message)
        End Try

    End Sub

    Private Sub Exportar_Turnos()
        Dim dr As DataRow
        Dim _CatGral As New CLS_CATALOGOS

        Try

            If cmbOperacion.SelectedIndex = 0 Then
                _CatGral.linea = Nothing
                _CatGral.CveEmpresa = ""
                _CatGral.turno = ""
                _CatGral.Descripcion = ""
                _CatGral.dias = ""
                _CatGral.Hr_entrada = ""
                _CatGral.Hr_salcom = ""
                _CatGral.Hr_entcom = ""
                _CatGral.Hr_salida = ""
                _CatGral.CategoriaT = Nothing
                _CatGral.Operacion = "I"
                ' A True result is treated as failure in the row loop too, so here it stops the
                ' import before any row is sent, with the abort message.
                If _CatGral.ImportaCatTurnos Then
                    MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If

            Label3.Visible = True
            For Each dr In dt.Rows

                With _CatGral
                    ' _linea keeps the row id so the catch block can report where the run stopped.
                    _linea = dr("id")
                    Me.Label3.Text = "Cargando Registro : " & Format(_linea, "#,##0")
                    Application.DoEvents()
                    ' The value sent is the row id plus one. For example, the row with id 1 is
                    ' sent with linea 2.
                    .linea = _linea + 1
                    ' DBNull cells become empty strings and a null categoria becomes 0, so
                    ' ImportaCatTurnos is never handed DBNull for these fields.
                    .CveEmpresa = IIf(Not IsDBNull(dr("cve_empresa")), dr("cve_empresa"), "")
                    .turno = IIf(Not IsDBNull(dr("cve_turno")), dr("cve_turno"), "")
                    .Descripcion = IIf(Not IsDBNull(dr("descripcion")), dr("descripcion"), "")
                    .dias = IIf(Not IsDBNull(dr("dia")), dr("dia"), "")
                    .Hr_entrada = IIf(Not IsDBNull(dr("hr_entrada")), dr("hr_entrada"), "")
                    .Hr_salcom = IIf(Not IsDBNull(dr("hr_salcom")), dr("hr_salcom"), "")
                    .Hr_entcom = IIf(Not IsDBNull(dr("hr_entcom")), dr("hr_entcom"), "")
                    .Hr_salida = IIf(Not IsDBNull(dr("hr_salida")), dr("hr_salida"), "")
                    .CategoriaT = IIf(Not IsDBNull(dr("categoria")), dr("categoria"), 0)
                    .Operacion = "C"
                    ' A True result stops the run at that row. Rows already sent are not undone
                    ' here, and the export button stays enabled.
                    If .ImportaCatTurnos Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End With
            Next
            Label3.Visible = False
            ' The export button is disabled only after every row has returned False, which keeps
            ' the same rows from being sent a second time.
            Me.btnexportar.Enabled = False
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ' After an exception, Label3 stays visible and shows the id of the row that was being
            ' processed.
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Checks every row of dt through ValidaIntegridadCatalogos with operation "CTU", then hands
    ''' the combined result to ValidaErrores.
    ''' </summary>
    Private Sub Revisar_Turnos()
        Dim dr As DataRow
        Dim WHAY_ERR As Boolean = False
        Dim thisCAT As New CLS_CATALOGOS
        Try
            Label3.Visible = True
            ' InicializaRevisionCatalogos is called once, before any row is checked.
            InicializaRevisionCatalogos()
            For Each dr In dt.Rows
                With thisCAT
                    _linea = dr("id")
                    Me.Label3.Text = "Revisando Registro : " & Format(_linea, "#,##0")
                    Application.DoEvents()

                    .Operacion = "CTU"
                    ' Unlike the export, linea here is the row id itself, not id + 1.
                    .linea = _linea
                    ' Every field of the reused object is assigned on each pass, so no value
                    ' carries over from the previous row. Only the company, turno and dia values
                    ' (dia goes into TipoFactor) come from the row; the rest are fixed blanks,
                    ' zeros or today's date.
                    .CveLogin = ""
                    .CveTrab = ""
                    .CveEmpresa = IIf(Not IsDBNull(dr("cve_empresa")), dr("cve_empresa"), "")
                    .CveSucursal = ""
                    .CveDepartamento = ""
                    .CveCentroCosto = ""
                    .CvePuesto = ""
                    .CveFactor = ""
                    .TipoFactor = IIf(Not IsDBNull(dr("dia")), dr("dia"), "")
                    .tipo_nomina = ""
                    .turno = IIf(Not IsDBNull(dr("cve_turno")), dr("cve_turno"), "")
                    .alta_reingreso = Now.Date
                    .ImporteTotal = 0
                    ' Clase follows the combo: index 0 gives "I" and any other index gives "C",
                    ' matching the choice made in Exportar_Turnos.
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
                    ' WHAY_ERR only ever changes from False to True, so the loop checks all rows
                    ' and the result is reported once. For example, results False, True, False
                    ' leave it True.
                    If _error Then WHAY_ERR = True
                End With
            Next
            ValidaErrores(WHAY_ERR)

        Catch ex As Exception
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

#End Region


End Class
End Namespace
