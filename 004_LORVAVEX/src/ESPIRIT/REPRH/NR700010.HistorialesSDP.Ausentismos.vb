' Handles two spreadsheet imports on this form: SDP history records and absence registrations.
' Each import has four steps that share the form-level table dt. A setup method rebuilds dt's
' columns and the grid style, a load method fills dt from the chosen file, a review method
' validates every row through CLS_CATALOGOS, and an export method sends the rows one at a time.
' The setup must run before the load, because the load writes into dt by column name. The shared
' fields _linea, _cmp and _error carry the current row id, the current column and the last
' validation result into the error messages.
Imports System.Data.SqlClient
Imports System.Data
Imports CR_INVERT
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace ESPIRIT.REPRH
Partial Public Class NR700010
    Inherits System.Windows.Forms.Form

    'Variables para el manejo de Informacion del Archivo excel a cargar

#Region "Historiales SDP"

    ''' <summary>
    ''' Gives dt the SDP history layout: an id plus five file columns. It also builds matching grid
    ''' column styles. Rows are cleared first, so the table is empty when its schema is replaced.
    ''' </summary>
    Private Sub HistorialesSDP()

        dt.Clear()
        dt.Columns.Clear()
        ' id is not read from the file. The load assigns it as a running count of kept rows, and
        ' the review and export steps read it back into _linea for progress and error messages.
        dt.Columns.Add("id", GetType(Integer))
        dt.Columns.Add("clave", GetType(String))
        ' Because fecha is typed Date, a file cell that cannot convert to a date throws during the
        ' load. That error message then names column 1.
        dt.Columns.Add("fecha", GetType(Date))
        dt.Columns.Add("tipo", GetType(String))
        dt.Columns.Add("clave_sdp", GetType(String))
        dt.Columns.Add("empresa", GetType(String))


        ' Clearing the styles removes columns left over from another import layout. Each
        ' MappingName below must match a dt column name exactly.
        TableStyle1.GridColumnStyles.Clear()
        Dim TextCol As DataGridTextBoxColumn

        TextCol = New DataGridTextBoxColumn
        TextCol.HeaderText = "Id"
        TextCol.NullText = ""
        TextCol.Width = 25
        TextCol.MappingName = "id"
        TextCol.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol)


        TextCol = New DataGridTextBoxColumn
        TextCol.HeaderText = "clave"
        TextCol.NullText = ""
        TextCol.Width = 50
        TextCol.MappingName = "clave"
        TextCol.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol)

        TextCol = New DataGridTextBoxColumn
        TextCol.HeaderText = "fecha"
        TextCol.NullText = ""
        TextCol.Width = 50
        TextCol.MappingName = "fecha"
        TextCol.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol)

        TextCol = New DataGridTextBoxColumn
        TextCol.HeaderText = "tipo"
        TextCol.NullText = ""
        TextCol.Width = 50
        TextCol.MappingName = "tipo"
        TextCol.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol)

        TextCol = New DataGridTextBoxColumn
        TextCol.HeaderText = "clave_sdp"
        TextCol.NullText = ""
        TextCol.Width = 50
        TextCol.MappingName = "clave_sdp"
        TextCol.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol)

        TextCol = New DataGridTextBoxColumn
        TextCol.HeaderText = "empresa"
        TextCol.NullText = ""
        TextCol.Width = 50
        TextCol.MappingName = "empresa"
        TextCol.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol)

    End Sub

    ''' <summary>
    ''' Reads the file named in txtarchivo into dt. A blank path does nothing. The inner Try reports
    ''' which row and column failed during reading. The outer Try catches anything else, such as a
    ''' failure while showing the loading label.
    ''' </summary>
    Private Sub Cargar_HistorialSDP()
        If txtarchivo.Text.Trim <> String.Empty Then

            Try

                lblcargando.Visible = True
                ' DoEvents lets the loading label paint before the blocking file read starts.
                Application.DoEvents()

                dt.Clear()

                Dim newRow As DataRow
                Dim rowExcel As DataRow

                Try
                    If txtarchivo.Text.Trim <> String.Empty Then
                        ' _cmp starts as "Archivo", so a failure while opening or reading the file
                        ' is reported as column "Archivo" rather than as a cell index.
                        _cmp = "Archivo"

                        Dim dsExcel As DataSet
                        dsExcel = CLS_Excel.GetExcelData(txtarchivo.Text.Trim)

                        dtExcel = dsExcel.Tables(0)

                        pbar.Value = 0
                        ' Maximum counts every row of the first returned table. A step is taken
                        ' only for kept rows, so skipped rows leave the bar short of full.
                        pbar.Maximum = dtExcel.Rows.Count


                        _linea = 0


                        For Each rowExcel In dtExcel.Rows
                            ' Rows whose first cell is blank after trimming are skipped and do not
                            ' advance the id. For example, file rows A, blank, B get ids 1 and 2,
                            ' so an id is not the row's position in the sheet.
                            If rowExcel(0).ToString.Trim <> "" Then
                                _linea += 1

                                newRow = dt.NewRow
                                newRow("id") = _linea
                                ' _cmp is set before each cell copy, so a conversion failure
                                ' reports the zero-based file column. Together with _linea, that
                                ' points at the failing cell. The column positions are fixed: 0
                                ' clave, 1 fecha, 2 tipo, 3 clave_sdp, 4 empresa.
                                _cmp = "0" : newRow("clave") = rowExcel(0)
                                _cmp = "1" : newRow("fecha") = rowExcel(1)
                                _cmp = "2" : newRow("tipo") = rowExcel(2)
                                _cmp = "3" : newRow("clave_sdp") = rowExcel(3)
                                _cmp = "4" : newRow("empresa") = rowExcel(4)
                                dt.Rows.Add(newRow)
                                pbar.PerformStep()
                            End If
                        Next

                        ' Runs only after every row has loaded. A failure midway skips this call
                        ' and leaves dt partly filled.
                        verleidos(dt)
                    End If


                Catch ex As Exception
                    MessageBox.Show("Error al Abrir Archivo " & txtarchivo.Text.Trim & " (Linea: " & _linea & ",  Col: " & _cmp & ")", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            Catch ex As Exception
                MessageBox.Show("Cargar_HistorialSDP: " & ex.Message)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Sends dt to ImportaHistorialesSDP. When the first operation is selected, one initial call
    ''' with Operacion "I" is made with no row data. After that, each row is sent with Operacion
    ''' "C". A True return means failure and stops the export at that row, and rows already sent
    ''' stay sent.
    ''' </summary>
    Private Sub Exportar_HistorialesSDP()

        Dim cat As New CLS_CATALOGOS

        Try
            If cmbOperacion.SelectedIndex = 0 Then
                With cat
                    ' The initial call uses blank keys and today's date instead of values from any
                    ' row.
                    .linea = 0
                    .CveTrab = ""
                    .alta_reingreso = Now.Date
                    .TipoFactor = ""
                    .CveDepartamento = ""
                    .CveEmpresa = ""
                    .Operacion = "I"

                    If .ImportaHistorialesSDP Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End With
            End If

            Label3.Visible = True
            For Each row As DataRow In dt.Rows
                With cat
                    _linea = row("id")
                    Label3.Text = "Cargando Registro : " & Format(_linea, "#,##0")
                    Application.DoEvents()

                    ' The row's id is sent as linea plus one, so id 1 goes out as 2. The review
                    ' step passes the id unchanged.
                    .linea = _linea + 1

                    ' IIf evaluates both branches before choosing one. Null cells are sent as
                    ' empty strings.
                    .CveTrab = IIf(Not IsDBNull(row("clave")), row("clave"), "")

                    .alta_reingreso = IIf(Not IsDBNull(row("fecha")), row("fecha"), "")
                    .TipoFactor = IIf(Not IsDBNull(row("tipo")), row("tipo"), "")
                    .CveDepartamento = IIf(Not IsDBNull(row("clave_sdp")), row("clave_sdp"), "")
                    .CveEmpresa = IIf(Not IsDBNull(row("empresa")), row("empresa"), "")

                    .Operacion = "C"
                    If .ImportaHistorialesSDP Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End With
            Next
            Label3.Visible = False

            ' The export button is disabled only after a full pass without failure. It is not
            ' re-enabled here, which blocks a second run over the same dt from this button.
            btnexportar.Enabled = False

            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ' _linea still holds the id of the row that threw. The label shows that id, and
            ' earlier rows have already been sent.
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea

            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Validates every row with one reused CLS_CATALOGOS object under Operacion "HSDP". Fields this
    ''' layout lacks are set to blank or zero. ValidaErrores is called once, after all rows have
    ''' been checked.
    ''' </summary>
    Private Sub Revisar_HistorialesSDP()

        Dim aaa As CLS_CATALOGOS
        Dim hayErrores As Boolean = False
        aaa = New CLS_CATALOGOS
        Try
            Label3.Visible = True

            ' Runs once before the loop, so each review starts from its own initial state.
            InicializaRevisionCatalogos()

            For Each row As DataRow In dt.Rows
                With aaa
                    _linea = row("id")
                    Label3.Text = "Revisando Registro : " & Format(_linea, "#,##0")
                    Application.DoEvents()

                    .Operacion = "HSDP"
                    .linea = _linea

                    ' The review puts clave_sdp in CveLogin, while the export puts it in
                    ' CveDepartamento. tipo goes to TipoFactor in both.
                    .CveLogin = IIf(Not IsDBNull(row("clave_sdp")), row("clave_sdp"), "")
                    .CveTrab = IIf(Not IsDBNull(row("clave")), row("clave"), "")
                    .CveEmpresa = IIf(Not IsDBNull(row("empresa")), row("empresa"), "")
                    .CveSucursal = ""
                    .CveDepartamento = ""
                    .CveCentroCosto = ""
                    .CvePuesto = ""
                    .CveFactor = ""
                    .TipoFactor = IIf(Not IsDBNull(row("tipo")), row("tipo"), "")
                    .tipo_nomina = ""
                    .turno = ""
                    .alta_reingreso = IIf(Not IsDBNull(row("fecha")), row("fecha"), "")
                    .ImporteTotal = 0
                    ' Clase follows the same rule that makes the export send its initial "I" call:
                    ' "I" when the first operation is selected, "C" otherwise.
                    .Clase = IIf(cmbOperacion.SelectedIndex = 0, "I", "C")
                    .descanso1 = ""
                    .descanso2 = ""
                    'Conceptos de Importacion de Nomina
                    .Aguinaldo = "0"
                    .Vacaciones = "0"
                    .Pvaca = "0"
                    .Extra1 = "0"
                    .Extra2 = "0"
                    .Factor = "0"
                    .variable = "0"
                    .importe = "0"

                    ' _error is overwritten on every row, but hayErrores latches. One failing row
                    ' marks the whole review even if later rows pass, and checking continues so
                    ' every row gets validated.
                    _error = .ValidaIntegridadCatalogos
                    If _error = True Then
                        hayErrores = True
                    End If
                End With
            Next

            ' Reached only when every row was checked. An exception skips the summary and shows
            ' the failing id instead.
            ValidaErrores(hayErrores)
        Catch ex As Exception
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea

            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
#End Region

#Region "Registro de Ausentismos"

    ''' <summary>
    ''' Gives dt the absence layout: an id plus four file columns, with the company key first. The
    ''' grid styles are rebuilt to match.
    ''' </summary>
    Private Sub RegistroAusentismos()

        dt.Clear()
        dt.Columns.Clear()
        dt.Columns.Add("id", GetType(Integer))
        dt.Columns.Add("clave_empresa", GetType(String))
        dt.Columns.Add("clave_trabajador", GetType(String))
        dt.Columns.Add("ausentismo", GetType(String))
        dt.Columns.Add("fecha", GetType(Date))


        TableStyle1.GridColumnStyles.Clear()
        Dim TextCol As DataGridTextBoxColumn

        TextCol = New DataGridTextBoxColumn
        TextCol.HeaderText = "Id"
        TextCol.NullText = ""
        TextCol.Width = 25
        TextCol.MappingName = "id"
        TextCol.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol)


        TextCol = New DataGridTextBoxColumn
        TextCol.HeaderText = "clave_empresa"
        TextCol.NullText = ""
        TextCol.Width = 50
        TextCol.MappingName = "clave_empresa"
        TextCol.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol)

        TextCol = New DataGridTextBoxColumn
        TextCol.HeaderText = "clave_trabajador"
        TextCol.NullText = ""
        TextCol.Width = 50
        TextCol.MappingName = "clave_trabajador"
        TextCol.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol)

        TextCol = New DataGridTextBoxColumn
        TextCol.HeaderText = "ausentismo"
        TextCol.NullText = ""
        TextCol.Width = 50
        TextCol.MappingName = "ausentismo"
        TextCol.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol)

        TextCol = New DataGridTextBoxColumn
        TextCol.HeaderText = "fecha"
        TextCol.NullText = ""
        TextCol.Width = 50
        TextCol.MappingName = "fecha"
        TextCol.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol)


    End Sub

    ''' <summary>
    ''' Works like the SDP history load, but reads four file columns. Because column 0 here is the
    ''' company key, rows with a blank company are skipped.
    ''' </summary>
    Private Sub Cargar_RegistroAusentismos()
        If txtarchivo.Text.Trim <> String.Empty Then

            Try

                lblcargando.Visible = True
                Application.DoEvents()

                dt.Clear()

                Dim newRow As DataRow
                Dim rowExcel As DataRow

                Try
                    If txtarchivo.Text.Trim <> String.Empty Then
                        _cmp = "Archivo"

                        Dim dsExcel As DataSet
                        dsExcel = CLS_Excel.GetExcelData(txtarchivo.Text.Trim)

                        dtExcel = dsExcel.Tables(0)

                        pbar.Value = 0
                        pbar.Maximum = dtExcel.Rows.Count


                        _linea = 0


                        For Each rowExcel In dtExcel.Rows
                            If rowExcel(0).ToString.Trim <> "" Then
                                _linea += 1

                                newRow = dt.NewRow
                                newRow("id") = _linea
                                _cmp = "0" : newRow("clave_empresa") = rowExcel(0)
                                _cmp = "1" : newRow("clave_trabajador") = rowExcel(1)
                                _cmp = "2" : newRow("ausentismo") = rowExcel(2)
                                ' fecha is read from file column 3 and is typed Date, so a bad
                                ' date reports column 3.
                                _cmp = "3" : newRow("fecha") = rowExcel(3)
                                dt.Rows.Add(newRow)
                                pbar.PerformStep()
                            End If
                        Next

                        verleidos(dt)
                    End If


                Catch ex As Exception
                    MessageBox.Show("Error al Abrir Archivo " & txtarchivo.Text.Trim & " (Linea: " & _linea & ",  Col: " & _cmp & ")", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            Catch ex As Exception
                MessageBox.Show("Cargar_RegistroAusentismos: " & ex.Message)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Sends dt to ImportaRegistroAusentismos using the same pattern as the SDP export. It makes an
    ''' optional initial "I" call, then one "C" call per row, and stops at the first True return.
    ''' Omite_Empresa is "NO" on every call.
    ''' </summary>
    Private Sub Exportar_RegistroAusentismos()

        Dim cat As New CLS_CATALOGOS

        Try
            If cmbOperacion.SelectedIndex = 0 Then
                With cat
                    .linea = 0
                    .CveEmpresa = ""
                    .CveTrab = ""
                    .CveAusentismo = ""
                    ' The initial call uses today's date and blank keys, not data from any row.
                    .fecha_inicio = Now.Date
                    .Operacion = "I"
                    .Omite_Empresa = "NO"

                    If .ImportaRegistroAusentismos Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End With
            End If

            Label3.Visible = True
            For Each row As DataRow In dt.Rows
                With cat
                    _linea = row("id")
                    Label3.Text = "Cargando Registro : " & Format(_linea, "#,##0")
                    Application.DoEvents()

                    ' As in the SDP export, the id is sent plus one.
                    .linea = _linea + 1

                    .CveEmpresa = IIf(Not IsDBNull(row("clave_empresa")), row("clave_empresa"), "")
                    .CveTrab = IIf(Not IsDBNull(row("clave_trabajador")), row("clave_trabajador"), "")
                    .CveAusentismo = IIf(Not IsDBNull(row("ausentismo")), row("ausentismo"), "")
                    ' A null date cell becomes an empty string here, as with the other cells.
                    .fecha_inicio = IIf(Not IsDBNull(row("fecha")), row("fecha"), "")

                    .Operacion = "C"
                    .Omite_Empresa = "NO"
                    If .ImportaRegistroAusentismos Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End With
            Next
            Label3.Visible = False

            ' The button is disabled only after every row has been sent without failure.
            btnexportar.Enabled = False

            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea

            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Validates each absence row under Operacion "HAUS", reusing one CLS_CATALOGOS object. Results
    ''' are collected into hayErrores and reported once through ValidaErrores.
    ''' </summary>
    Private Sub Revisar_RegistroAusentismos()

        Dim aaa As CLS_CATALOGOS
        Dim hayErrores As Boolean = False
        aaa = New CLS_CATALOGOS
        Try
            Label3.Visible = True

            InicializaRevisionCatalogos()

            For Each row As DataRow In dt.Rows
                With aaa
                    _linea = row("id")
                    Label3.Text = "Revisando Registro : " & Format(_linea, "#,##0")
                    Application.DoEvents()

                    .Operacion = "HAUS"
                    .linea = _linea

                    ' The absence code goes into CveLogin. The date goes into alta_reingreso here,
                    ' while the export uses fecha_inicio.
                    .CveLogin = IIf(Not IsDBNull(row("ausentismo")), row("ausentismo"), "")
                    .CveTrab = IIf(Not IsDBNull(row("clave_trabajador")), row("clave_trabajador"), "")
                    .CveEmpresa = IIf(Not IsDBNull(row("clave_empresa")), row("clave_empresa"), "")
                    .CveSucursal = ""
                    .CveDepartamento = ""
                    .CveCentroCosto = ""
                    .CvePuesto = ""
                    .CveFactor = ""
                    ' TipoFactor is blank here, unlike the SDP review, because this layout has no
                    ' type column.
                    .TipoFactor = ""
                    .tipo_nomina = ""
                    .turno = ""
                    .alta_reingreso = IIf(Not IsDBNull(row("fecha")), row("fecha"), "")
                    .ImporteTotal = 0
                    .Clase = IIf(cmbOperacion.SelectedIndex = 0, "I", "C")
                    .descanso1 = ""
                    .descanso2 = ""
                    'Conceptos de Importacion de Nomina
                    .Aguinaldo = "0"
                    .Vacaciones = "0"
                    .Pvaca = "0"
                    .Extra1 = "0"
                    .Extra2 = "0"
                    .Factor = "0"
                    .variable = "0"
                    .importe = "0"

                    ' As in the SDP review, one failing row sets hayErrores for the whole run, and
                    ' checking continues to the last row.
                    _error = .ValidaIntegridadCatalogos
                    If _error = True Then
                        hayErrores = True
                    End If
                End With
            Next

            ' Called only after the loop finishes. An exception shows the failing id instead.
            ValidaErrores(hayErrores)
        Catch ex As Exception
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea

            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
#End Region

End Class
End Namespace
