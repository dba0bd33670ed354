' Loads a position catalog from a spreadsheet into the shared DataTable dt, shows it through the
' grid style TableStyle1, checks each row and then sends the rows one at a time through
' CLS_CATALOGOS. CatPuestos defines the columns of dt and the matching grid columns,
' Cargar_Puestos fills dt by column position, Revisar_Puestos validates it and Exportar_Puestos
' writes it. Revisar_Factores runs the same validation on a factor table whose columns (anio,
' cve_factor, aguinaldo and others) are not the ones CatPuestos creates. The routines share dt,
' _linea (the row id reported in error messages), _cmp, _error, Label3 and the cmbOperacion
' choice, where index 0 means a first load rather than a continuing one.
Imports System.Data.SqlClient

Imports System.Drawing.Color
Imports System.Drawing.Printing
Imports System.Drawing.Imaging

Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared

Namespace ESPIRIT.REPRH
Partial Public Class NR700010
    Inherits System.Windows.Forms.Form

#Region "REVISIONES--------------------------------------------------------------------------------------------"

    ''' <summary>
    ''' Validates each row of dt as a factor record by loading it into one CLS_CATALOGOS instance
    ''' and calling ValidaIntegridadCatalogos, then reports the combined result once through
    ''' ValidaErrores.
    ''' </summary>
    Private Sub Revisar_Factores()
        Dim dr As DataRow
        Dim dc As CLS_CATALOGOS
        ' Becomes True when any row fails and never resets, so one bad row is enough to mark the
        ' whole review as failed.
        Dim _existeerror As Boolean = False

        ' One instance is reused for every row, and each property is assigned on every pass, so no
        ' value carries over from the previous row.
        dc = New CLS_CATALOGOS
        Try
            Label3.Visible = True

            InicializaRevisionCatalogos()

            ' dt must hold the columns read below, or the DataRow indexer throws and the Catch
            ' stops the review at the row held in _linea.
            For Each dr In dt.Rows
                With dc
                    _linea = dr("id")
                    Me.Label3.Text = "Revisando Registro : " & Format(_linea, "#,##0")
                    ' DoEvents lets Label3 repaint inside this long loop on the UI thread.
                    Application.DoEvents()

                    ' Operation code for the factor check. Fields that a factor row lacks are sent
                    ' as empty strings, zero or today's date.
                    .Operacion = "CFI"

                    .linea = _linea
                    ' The mapping does not follow the names: the year column goes into CveLogin
                    ' and cve_factor goes into TipoFactor.
                    .CveLogin = IIf(Not IsDBNull(dr("anio")), dr("anio"), "")
                    .CveTrab = ""
                    .CveEmpresa = IIf(Not IsDBNull(dr("cve_empresa")), dr("cve_empresa"), "")
                    .CveSucursal = ""
                    .CveDepartamento = ""
                    .CveCentroCosto = ""
                    .CvePuesto = ""
                    .CveFactor = ""
                    .TipoFactor = IIf(Not IsDBNull(dr("cve_factor")), dr("cve_factor"), "")
                    .tipo_nomina = ""
                    .turno = ""
                    .alta_reingreso = Now.Date
                    .ImporteTotal = 0
                    ' Index 0 of cmbOperacion gives "I", and any other index gives "C". This is
                    ' the same choice Exportar_Puestos uses when it decides whether to send its
                    ' blank first record.
                    .Clase = IIf((cmbOperacion.SelectedIndex = 0), "I", "C")
                    .descanso1 = ""
                    .descanso2 = ""

                    ' Null numeric cells are sent as the string "0", not as DBNull.
                    .Aguinaldo = IIf(Not IsDBNull(dr("aguinaldo")), dr("aguinaldo"), "0")
                    .Vacaciones = IIf(Not IsDBNull(dr("vacaciones")), dr("vacaciones"), "0")
                    .Pvaca = IIf(Not IsDBNull(dr("pvaca")), dr("pvaca"), "0")
                    .Extra1 = IIf(Not IsDBNull(dr("extra1")), dr("extra1"), "0")
                    .Extra2 = IIf(Not IsDBNull(dr("extra2")), dr("extra2"), "0")
                    .Factor = IIf(Not IsDBNull(dr("factor")), dr("factor"), "0")
                    .variable = IIf(Not IsDBNull(dr("variable")), dr("variable"), "0")
                    .importe = IIf(Not IsDBNull(dr("importe")), dr("importe"), "0")

                    ' True means the row failed. The loop still goes on, so every row is checked
                    ' before any result is reported.
                    _error = .ValidaIntegridadCatalogos
                    If _error Then _existeerror = True
                End With
            Next

            ' Runs only when the loop finishes without an exception.
            ValidaErrores(_existeerror)

        Catch ex As Exception
            ' If an exception stops the loop, ValidaErrores is never reached, and _linea still
            ' holds the id of the row being processed.
            Me.Label3.Visible = True
            Me.Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


#Region "RUTINAS PARA DATAGRID----------------------------------------------------------------------------------------------------------------------------------------"

    ''' <summary>
    ''' Rebuilds dt with the thirteen position columns and creates one grid text column per data
    ''' column. It must run before Cargar_Puestos, which writes to these column names.
    ''' </summary>
    Private Sub CatPuestos()
        Dim myDataGridTextBoxColumn As DataGridTextBoxColumn

        ' Rows are removed before the columns are replaced, so no data from an earlier layout
        ' stays behind.
        dt.Clear()
        dt.Columns.Clear()
        dt.Columns.Add(New DataColumn("id", GetType(Integer)))
        dt.Columns.Add(New DataColumn("cve_empresa", GetType(String)))
        dt.Columns.Add(New DataColumn("cve_depto", GetType(String)))
        dt.Columns.Add(New DataColumn("cve_puesto", GetType(String)))
        dt.Columns.Add(New DataColumn("nombre", GetType(String)))
        dt.Columns.Add(New DataColumn("factor", GetType(String)))
        dt.Columns.Add(New DataColumn("sueldo", GetType(String)))
        dt.Columns.Add(New DataColumn("plazas", GetType(String)))
        dt.Columns.Add(New DataColumn("cuenta", GetType(String)))
        dt.Columns.Add(New DataColumn("actividad1", GetType(String)))
        dt.Columns.Add(New DataColumn("actividad2", GetType(String)))
        dt.Columns.Add(New DataColumn("cuota", GetType(String)))
        dt.Columns.Add(New DataColumn("tope_sm", GetType(String)))

        ' Each MappingName must match a dt column name exactly, or the grid will not bind that
        ' column. Only id gets a narrower width of 25.
        TableStyle1.GridColumnStyles.Clear()
        myDataGridTextBoxColumn = New DataGridTextBoxColumn
        With myDataGridTextBoxColumn
            .HeaderText = "Id"
            .NullText = ""
            .Width = 25
            .MappingName = "id"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(myDataGridTextBoxColumn)

        myDataGridTextBoxColumn = New DataGridTextBoxColumn
        With myDataGridTextBoxColumn
            .HeaderText = "cve_empresa"
            .NullText = ""
            .Width = 50
            .MappingName = "cve_empresa"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(myDataGridTextBoxColumn)

        myDataGridTextBoxColumn = New DataGridTextBoxColumn
        With myDataGridTextBoxColumn
            .HeaderText = "cve_depto"
            .NullText = ""
            .Width = 50
            .MappingName = "cve_depto"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(myDataGridTextBoxColumn)

        myDataGridTextBoxColumn = New DataGridTextBoxColumn
        With myDataGridTextBoxColumn
            .HeaderText = "cve_puesto"
            .NullText = ""
            .Width = 50
            .MappingName = "cve_puesto"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(myDataGridTextBoxColumn)

        myDataGridTextBoxColumn = New DataGridTextBoxColumn
        With myDataGridTextBoxColumn
            .HeaderText = "nombre"
            .NullText = ""
            .Width = 50
            .MappingName = "nombre"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(myDataGridTextBoxColumn)

        myDataGridTextBoxColumn = New DataGridTextBoxColumn
        With myDataGridTextBoxColumn
            .HeaderText = "factor"
            .NullText = ""
            .Width = 50
            .MappingName = "factor"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(myDataGridTextBoxColumn)

        myDataGridTextBoxColumn = New DataGridTextBoxColumn
        With myDataGridTextBoxColumn
            .HeaderText = "sueldo"
            .NullText = ""
            .Width = 50
            .MappingName = "sueldo"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(myDataGridTextBoxColumn)

        myDataGridTextBoxColumn = New DataGridTextBoxColumn
        With myDataGridTextBoxColumn
            .HeaderText = "plazas"
            .NullText = ""
            .Width = 50
            .MappingName = "plazas"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(myDataGridTextBoxColumn)

        myDataGridTextBoxColumn = New DataGridTextBoxColumn
        With myDataGridTextBoxColumn
            .HeaderText = "cuenta"
            .NullText = ""
            .Width = 50
            .MappingName = "cuenta"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(myDataGridTextBoxColumn)

        myDataGridTextBoxColumn = New DataGridTextBoxColumn
        With myDataGridTextBoxColumn
            .HeaderText = "actividad1"
            .NullText = ""
            .Width = 50
            .MappingName = "actividad1"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(myDataGridTextBoxColumn)

        myDataGridTextBoxColumn = New DataGridTextBoxColumn
        With myDataGridTextBoxColumn
            .HeaderText = "actividad2"
            .NullText = ""
            .Width = 50
            .MappingName = "actividad2"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(myDataGridTextBoxColumn)

        myDataGridTextBoxColumn = New DataGridTextBoxColumn
        With myDataGridTextBoxColumn
            .HeaderText = "cuota"
            .NullText = ""
            .Width = 50
            .MappingName = "cuota"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(myDataGridTextBoxColumn)

        myDataGridTextBoxColumn = New DataGridTextBoxColumn
        With myDataGridTextBoxColumn
            .HeaderText = "tope_sm"
            .NullText = ""
            .Width = 50
            .MappingName = "tope_sm"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(myDataGridTextBoxColumn)

    End Sub

#End Region 'RUTINAS PARA DATAGRID----------------------------------------------------------------------------------------------------------------------------------------


    ''' <summary>
    ''' Reads the spreadsheet named in txtarchivo into dt. Column positions 0 to 11 are copied in
    ''' order into the CatPuestos columns, and each kept row gets a running id.
    ''' </summary>
    Private Sub Cargar_Puestos()
        Dim dr As DataRow, drt As DataRow
        Dim ds As DataSet

        ' With a blank path, nothing happens: dt is not cleared and no message appears.
        If txtarchivo.Text.Trim <> String.Empty Then
            Try
                lblcargando.Visible = True
                Application.DoEvents()

                ' Clears only the rows, so the schema built by CatPuestos stays in place.
                dt.Clear()


                Try
                    If txtarchivo.Text.Trim <> String.Empty Then
                        ' If reading the file fails, the error message reports the column as
                        ' "Archivo" because no cell has been read yet.
                        _cmp = "Archivo"
                        ds = PROCNASA.BusinessLayer.CLS_Excel.GetExcelData(txtarchivo.Text.Trim)
                        ' Only the first table returned is used.
                        dtExcel = ds.Tables(0)

                        pbar.Value = 0
                        ' The maximum counts every sheet row, including rows that are skipped
                        ' below.
                        pbar.Maximum = dtExcel.Rows.Count
                        _linea = 0

                        For Each dr In dtExcel.Rows
                            ' Rows whose first cell is blank are skipped and use no id, so the ids
                            ' stay consecutive over the kept rows only.
                            If dr(0).ToString.Trim <> "" Then
                                ' For example, if sheet rows 1 and 3 have data and row 2 is blank,
                                ' they get ids 1 and 2.
                                _linea += 1
                                drt = dt.NewRow
                                drt("id") = _linea

                                ' _cmp records the column being copied. If the third kept row has
                                ' only ten cells, dr(10) throws and the message reads "Linea: 3,
                                ' Col: 10".
                                _cmp = "0"
                                drt("cve_empresa") = dr(0)

                                _cmp = "1"
                                drt("cve_depto") = dr(1)


                                _cmp = "2"
                                drt("cve_puesto") = dr(2)


                                _cmp = "3"
                                drt("nombre") = dr(3)

                                _cmp = "4"
                                drt("factor") = dr(4)

                                _cmp = "5"
                                drt("sueldo") = dr(5)

                                _cmp = "6"
                                drt("plazas") = dr(6)

                                _cmp = "7"
                                drt("cuenta") = dr(7)

                                _cmp = "8"
                                drt("actividad1") = dr(8)

                                _cmp = "9"
                                drt("actividad2") = dr(9)

                                _cmp = "10"
                                drt("cuota") = dr(10)

                                _cmp = "11"
                                drt("tope_sm") = dr(11)

                                ' The row is added only after all twelve cells have been copied,
                                ' so a row that fails partway through never reaches dt.
                                dt.Rows.Add(drt)

                                pbar.PerformStep()
                            End If
                        Next
                        verleidos(dt)
                    End If
                Catch ex As Exception
                    ' Any failure while reading or copying ends the load here. Rows added before
                    ' the failure stay in dt.
                    MessageBox.Show("Error al Abrir Archivo " & txtarchivo.Text.Trim & " (Linea: " & _linea & ",  Col: " & _cmp & ")", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            Catch ex As Exception
                ' Catches errors outside the inner block, such as failures while showing
                ' lblcargando.
                MessageBox.Show("Cargar_Puestos: " & ex.Message)
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Sends every row of dt to ImportaCatPuestos, which returns True on failure. On the first
    ''' failure it stops and shows an error.
    ''' </summary>
    Private Sub Exportar_Puestos()
        Dim dr As DataRow
        Dim dc As CLS_CATALOGOS

        dc = New CLS_CATALOGOS
        Try
            ' This blank record is sent with linea 0 and operation "I". When any other option is
            ' selected, it is skipped and only "C" calls are made.
            If cmbOperacion.SelectedIndex = 0 Then ' Inicializa al primer registro valor vacío para no limpiar la tabla
                dc.linea = 0
                dc.CveEmpresa = ""
                dc.CveDepartamento = ""
                dc.CvePuesto = ""
                dc.Descripcion = ""
                dc.CveFactor = ""
                dc.SueldoBase = ""
                dc.Plazas = ""
                dc.Cuenta = ""
                dc.Actividad1 = ""
                dc.Actividad2 = ""
                dc.cuota = "0"
                dc.tope_sm = "0"

                dc.Operacion = "I" ' Primera Inserción
                ' A failure here ends the routine before any data row is sent.
                If dc.ImportaCatPuestos = True Then
                    MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If

            Me.Label3.Visible = True

            For Each dr In dt.Rows

                With dc
                    _linea = dr("id")
                    Me.Label3.Text = "Cargando Registro : " & Format(_linea, "#,##0")
                    Application.DoEvents()

                    ' linea is the row id plus one, so the row with id 1 goes out as linea 2. That
                    ' keeps data rows after the blank record at linea 0.
                    .linea = _linea + 1
                    .CveEmpresa = IIf(Not IsDBNull(dr("cve_empresa")), dr("cve_empresa"), "")
                    .CveDepartamento = IIf(Not IsDBNull(dr("cve_depto")), dr("cve_depto"), "")
                    .CvePuesto = IIf(Not IsDBNull(dr("cve_puesto")), dr("cve_puesto"), "")
                    .Descripcion = IIf(Not IsDBNull(dr("nombre")), dr("nombre"), "")
                    .CveFactor = IIf(Not IsDBNull(dr("factor")), dr("factor"), "")
                    ' Null sueldo, plazas and cuenta are sent as "0", while the text fields become
                    ' empty strings.
                    .SueldoBase = IIf(Not IsDBNull(dr("sueldo")), dr("sueldo"), "0")
                    .Plazas = IIf(Not IsDBNull(dr("plazas")), dr("plazas"), "0")
                    .Cuenta = IIf(Not IsDBNull(dr("cuenta")), dr("cuenta"), "0")
                    .Actividad1 = IIf(Not IsDBNull(dr("actividad1")), dr("actividad1"), "")
                    .Actividad2 = IIf(Not IsDBNull(dr("actividad2")), dr("actividad2"), "")
                    .cuota = IIf(Not IsDBNull(dr("cuota")), dr("cuota"), "0")
                    .tope_sm = IIf(Not IsDBNull(dr("tope_sm")), dr("tope_sm"), "0")

                    ' Every data row uses "C", whether or not the first "I" record was sent.
                    .Operacion = "C" ' Siguientes Inserciones
                    ' Stopping here leaves btnexportar enabled and Label3 showing the failing row.
                    ' Rows already passed to ImportaCatPuestos are not undone by this routine.
                    If .ImportaCatPuestos = True Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End With
            Next

            Me.Label3.Visible = False
            ' Disabled only after every row succeeds, which keeps the same data from being sent
            ' twice.
            btnexportar.Enabled = False

            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            Me.Label3.Visible = True
            Me.Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Validates each position row in dt with operation "CP". It fills the same CLS_CATALOGOS
    ''' fields as Revisar_Factores, but takes its values from the columns CatPuestos defines.
    ''' </summary>
    Private Sub Revisar_Puestos()
        Dim dr As DataRow
        Dim dc As CLS_CATALOGOS
        Dim _existeerror As Boolean = False

        dc = New CLS_CATALOGOS
        Try
            Label3.Visible = True

            InicializaRevisionCatalogos()

            For Each dr In dt.Rows
                With dc
                    _linea = dr("id")
                    Me.Label3.Text = "Revisando Registro : " & Format(_linea, "#,##0")
                    Application.DoEvents()

                    ' Operation code for the position check. It is sent together with company,
                    ' department, position and the factor column.
                    .Operacion = "CP"

                    .linea = _linea
                    .CveLogin = ""
                    .CveTrab = ""
                    .CveEmpresa = IIf(Not IsDBNull(dr("cve_empresa")), dr("cve_empresa"), "")
                    .CveSucursal = ""
                    .CveDepartamento = IIf(Not IsDBNull(dr("cve_depto")), dr("cve_depto"), "")
                    .CveCentroCosto = ""
                    .CvePuesto = IIf(Not IsDBNull(dr("cve_puesto")), dr("cve_puesto"), "")
                    .CveFactor = ""
                    ' The factor column goes into TipoFactor, while CveFactor is left empty, as in
                    ' Revisar_Factores.
                    .TipoFactor = IIf(Not IsDBNull(dr("factor")), dr("factor"), "")
                    .tipo_nomina = ""
                    .turno = ""
                    .alta_reingreso = Now.Date
                    .ImporteTotal = 0
                    .Clase = IIf((cmbOperacion.SelectedIndex = 0), "I", "C")
                    .descanso1 = ""
                    .descanso2 = ""

                    ' Position rows have no factor amounts, so all eight numeric fields are sent
                    ' as the fixed string "0".
                    .Aguinaldo = "0"
                    .Vacaciones = "0"
                    .Pvaca = "0"
                    .Extra1 = "0"
                    .Extra2 = "0"
                    .Factor = "0"
                    .variable = "0"
                    .importe = "0"

                    ' A failing row sets _existeerror but does not stop the loop.
                    _error = .ValidaIntegridadCatalogos
                    If _error Then _existeerror = True
                End With
            Next

            ' Called once with the combined result, and only if no exception broke the loop.
            ValidaErrores(_existeerror)

        Catch ex As Exception
            ' _linea identifies the row whose processing threw.
            Me.Label3.Visible = True
            Me.Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region '-------------------------------------------------------------------------------------------------------------------------------------------------

End Class
End Namespace
