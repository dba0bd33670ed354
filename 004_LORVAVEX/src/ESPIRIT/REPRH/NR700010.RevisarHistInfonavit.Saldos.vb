' Loads a loan-balance spreadsheet into the shared table dt, checks its rows against the catalogs
' and imports them, and checks housing-credit history rows the same way. RegistroSaldos builds the
' column layout and grid style, Cargar_Saldos fills dt from the sheet by position, Revisar_Saldos
' checks each row with one CLS_CATALOGOS object, and Exportar_Saldos sends the rows through
' ImportaSaldos. Revisar_HistInfonavit reads num_credito, tipo_credito and other columns that
' RegistroSaldos does not create, so it needs dt built with a different layout. All routines share
' dt, _linea, _cmp, _error, Label3 and cmbOperacion. The first item of cmbOperacion makes the
' checks use class "I" and makes the import send a blank "I" record first.
Imports System.Windows.Forms
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports ConsoftPresentation

Namespace ESPIRIT.REPRH
Partial Public Class NR700010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checks each housing-credit history row against the catalogs with operation "HINF". dt must
    ''' already have the columns read below; a missing column throws and aborts with the current
    ''' line.
    ''' </summary>
    Private Sub Revisar_HistInfonavit()
        Dim row As DataRow
        Dim oCatalogos As CLS_CATALOGOS
        ' Collects the result for the whole batch. It is local, so each run starts at False, while
        ' the field _error is overwritten on every row.
        Dim _error_tmp As Boolean = False

        ' One object serves every row. Each property the loop sets is rewritten on each pass, so
        ' nothing set for the previous row carries over.
        oCatalogos = New CLS_CATALOGOS
        Try
            ' The label stays visible after a successful run, because only the Catch touches it
            ' again.
            Label3.Visible = True

            ' Runs once before the loop, ahead of any ValidaIntegridadCatalogos call.
            InicializaRevisionCatalogos()
            For Each row In dt.Rows
                With oCatalogos
                    ' _linea is a form field, so when a row throws, the Catch can still read the
                    ' id of the row that was being checked.
                    _linea = row("id")
                    Label3.Text = "Revisando Registro : " & Format(_linea, "#,##0")
                    ' Also processes other pending window messages, so the user can click on the
                    ' form while the check runs.
                    Application.DoEvents()

                    ' Only this operation code and the fields filled below distinguish this check
                    ' from Revisar_Saldos, which uses the same object with "HSAL".
                    .Operacion = "HINF"

                    ' Llaves implementadas datos informativos
                    .linea = _linea
                    ' The generic catalog fields carry history data here: CveLogin holds
                    ' num_credito, CveSucursal tipo_credito, CveDepartamento tipo_movimiento,
                    ' alta_reingreso f_movimiento and ImporteTotal valor.
                    .CveLogin = IIf(Not IsDBNull(row("num_credito")), row("num_credito"), "")
                    .CveTrab = IIf(Not IsDBNull(row("clave_trabajador")), row("clave_trabajador"), "")
                    .CveEmpresa = IIf(Not IsDBNull(row("empresa")), row("empresa"), "")
                    ' Unlike the other keys, a missing tipo_credito or tipo_movimiento is sent as
                    ' "0" instead of "".
                    .CveSucursal = IIf(Not IsDBNull(row("tipo_credito")), row("tipo_credito"), "0")
                    .CveDepartamento = IIf(Not IsDBNull(row("tipo_movimiento")), row("tipo_movimiento"), "0")
                    .CveCentroCosto = ""
                    .CvePuesto = ""
                    .CveFactor = ""
                    .TipoFactor = ""
                    .tipo_nomina = ""
                    .turno = ""
                    ' IIf returns Object, so the date or the "" fallback is assigned to
                    ' alta_reingreso through a late conversion.
                    .alta_reingreso = IIf(Not IsDBNull(row("f_movimiento")), row("f_movimiento"), "")
                    ' A missing valor is sent as "0", the same default used for the unused amount
                    ' fields below.
                    .ImporteTotal = IIf(Not IsDBNull(row("valor")), row("valor"), "0")
                    ' The first operation in the combo checks with class "I"; any other selection
                    ' uses "C".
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


                    ' A True result means the row failed. It is stored in the shared _error field
                    ' before being folded into _error_tmp.
                    _error = .ValidaIntegridadCatalogos()
                    If _error Then
                        ' Errors are collected instead of stopping, so every row is checked before
                        ' ValidaErrores runs once.
                        _error_tmp = True
                    End If
                End With
            Next

            ' Runs only if the loop completes. An exception on any row skips it and goes to the
            ' Catch.
            ValidaErrores(_error_tmp)

        Catch ex As Exception
            ' Any exception lands here, including a missing column. The message shows only the
            ' line, not ex.Message.
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Resets dt to the loan-balance layout. Rows are cleared before columns, and the grid styles
    ''' are rebuilt to match the new columns.
    ''' </summary>
    Private Sub RegistroSaldos()
        ' dt keeps its identity, so anything bound to it sees the new layout. Rows go first so
        ' that no row is left over from the old schema.
        dt.Clear()
        dt.Columns.Clear()
        ' Only id and fecha are typed. Every other field is text, so type errors there surface
        ' later in the catalog check or the import, not on load.
        dt.Columns.Add("id", GetType(System.Int32))
        dt.Columns.Add("clave_trabajador", GetType(System.String))
        dt.Columns.Add("clave_concepto", GetType(System.String))
        ' A DateTime column makes Cargar_Saldos fail at column 2 when a sheet cell cannot be
        ' converted to a date.
        dt.Columns.Add("fecha", GetType(System.DateTime))
        dt.Columns.Add("estado", GetType(System.String))
        dt.Columns.Add("importe", GetType(System.String))
        dt.Columns.Add("intereses", GetType(System.String))
        dt.Columns.Add("descuento", GetType(System.String))
        dt.Columns.Add("saldo", GetType(System.String))
        dt.Columns.Add("descripcion", GetType(System.String))
        dt.Columns.Add("cheque", GetType(System.String))
        dt.Columns.Add("periodo", GetType(System.String))
        dt.Columns.Add("abono", GetType(System.String))
        dt.Columns.Add("empresa", GetType(System.String))

        ' Old styles are removed so the grid does not keep columns that map to names no longer in
        ' dt.
        TableStyle1.GridColumnStyles.Clear()

        ' The order of the Add calls sets the display order. The variable numbers do not.
        Dim TextCol5 As New DataGridTextBoxColumn()
        TextCol5.HeaderText = "id"
        TextCol5.NullText = ""
        ' The id column is narrower than the others, which all use width 50.
        TextCol5.Width = 20
        TextCol5.MappingName = "id"
        TextCol5.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol5)

        Dim TextCol21 As New DataGridTextBoxColumn()
        TextCol21.HeaderText = "clave_trabajador"
        TextCol21.NullText = ""
        TextCol21.Width = 50
        TextCol21.MappingName = "clave_trabajador"
        TextCol21.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol21)

        Dim TextCol8 As New DataGridTextBoxColumn()
        TextCol8.HeaderText = "clave_concepto"
        TextCol8.NullText = ""
        TextCol8.Width = 50
        TextCol8.MappingName = "clave_concepto"
        TextCol8.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol8)

        Dim TextCol22 As New DataGridTextBoxColumn()
        TextCol22.HeaderText = "fecha"
        TextCol22.NullText = ""
        TextCol22.Width = 50
        TextCol22.MappingName = "fecha"
        TextCol22.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol22)

        Dim TextCol9 As New DataGridTextBoxColumn()
        TextCol9.HeaderText = "estado"
        TextCol9.NullText = ""
        TextCol9.Width = 50
        TextCol9.MappingName = "estado"
        TextCol9.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol9)

        Dim TextCol10 As New DataGridTextBoxColumn()
        TextCol10.HeaderText = "importe"
        TextCol10.NullText = ""
        TextCol10.Width = 50
        TextCol10.MappingName = "importe"
        TextCol10.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol10)

        Dim TextCol11 As New DataGridTextBoxColumn()
        TextCol11.HeaderText = "intereses"
        TextCol11.NullText = ""
        TextCol11.Width = 50
        TextCol11.MappingName = "intereses"
        TextCol11.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol11)

        Dim TextCol12 As New DataGridTextBoxColumn()
        TextCol12.HeaderText = "descuento"
        TextCol12.NullText = ""
        TextCol12.Width = 50
        TextCol12.MappingName = "descuento"
        TextCol12.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol12)

        Dim TextCol13 As New DataGridTextBoxColumn()
        TextCol13.HeaderText = "saldo"
        TextCol13.NullText = ""
        TextCol13.Width = 50
        TextCol13.MappingName = "saldo"
        TextCol13.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol13)

        Dim TextCol14 As New DataGridTextBoxColumn()
        TextCol14.HeaderText = "descripcion"
        TextCol14.NullText = ""
        TextCol14.Width = 50
        TextCol14.MappingName = "descripcion"
        TextCol14.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol14)

        Dim TextCol18 As New DataGridTextBoxColumn()
        TextCol18.HeaderText = "cheque"
        TextCol18.NullText = ""
        TextCol18.Width = 50
        TextCol18.MappingName = "cheque"
        TextCol18.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol18)

        Dim TextCol15 As New DataGridTextBoxColumn()
        TextCol15.HeaderText = "periodo"
        TextCol15.NullText = ""
        TextCol15.Width = 50
        TextCol15.MappingName = "periodo"
        TextCol15.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol15)

        Dim TextCol16 As New DataGridTextBoxColumn()
        TextCol16.HeaderText = "abono"
        TextCol16.NullText = ""
        TextCol16.Width = 50
        TextCol16.MappingName = "abono"
        TextCol16.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol16)

        Dim TextCol17 As New DataGridTextBoxColumn()
        TextCol17.HeaderText = "empresa"
        TextCol17.NullText = ""
        TextCol17.Width = 50
        TextCol17.MappingName = "empresa"
        TextCol17.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol17)
    End Sub

    ''' <summary>
    ''' Loads the spreadsheet into dt by column position: columns 0 to 12 map to the fields below. A
    ''' sheet with fewer than 13 columns fails at the first missing index.
    ''' </summary>
    Private Sub Cargar_Saldos()
        Dim row As DataRow
        Dim r As DataRow
        Dim ds As DataSet

        ' An empty file name does nothing at all, with no message and no change to dt.
        If txtarchivo.Text.Trim <> String.Empty Then
            Try
                ' The loading label is shown here, and this method never hides it again.
                lblcargando.Visible = True
                Application.DoEvents()

                ' Only the rows are removed. The columns from RegistroSaldos must already exist,
                ' or the first copy fails and is reported as Col 0.
                dt.Clear()

                Try
                    ' This repeats the outer test, so with the same text it always passes.
                    If txtarchivo.Text.Trim <> String.Empty Then
                        _cmp = "Archivo"
                        ' Only the first table of the returned DataSet is read, so any other sheet
                        ' is ignored.
                        ds = CLS_Excel.GetExcelData(txtarchivo.Text.Trim)
                        dtExcel = ds.Tables(0)
                        ' The maximum counts every sheet row, but only non-blank rows step the
                        ' bar.
                        pbar.Value = 0
                        pbar.Maximum = dtExcel.Rows.Count
                        ' Resets the counter that numbers the kept rows and that the error message
                        ' reports.
                        _linea = 0
                        For Each row In dtExcel.Rows
                            ' Rows with a blank first cell are skipped and not numbered. For
                            ' example, with a blank sheet row 3, sheet row 4 gets id 3.
                            If row(0).ToString.Trim <> "" Then
                                _linea += 1
                                r = dt.NewRow
                                ' The id starts at 1 for the first kept row, because _linea is
                                ' incremented before use.
                                r("id") = _linea

                                ' _cmp is set before each copy so a failed conversion names its
                                ' column. A bad date in row 5 reports "Linea: 5, Col: 2", because
                                ' "fecha" is a DateTime column.
                                _cmp = "0"
                                r("clave_trabajador") = row(0)
                                _cmp = "1"
                                r("clave_concepto") = row(1)
                                _cmp = "2"
                                r("fecha") = row(2)
                                _cmp = "3"
                                r("estado") = row(3)
                                _cmp = "4"
                                r("importe") = row(4)
                                _cmp = "5"
                                r("intereses") = row(5)
                                _cmp = "6"
                                r("descuento") = row(6)
                                _cmp = "7"
                                r("saldo") = row(7)
                                _cmp = "8"
                                r("descripcion") = row(8)
                                _cmp = "9"
                                r("cheque") = row(9)
                                _cmp = "10"
                                r("periodo") = row(10)
                                _cmp = "11"
                                r("abono") = row(11)
                                _cmp = "12"
                                ' empresa is the thirteenth cell, index 12, and the last one read.
                                r("empresa") = row(12)

                                ' The row is added only after all thirteen copies succeed, so a
                                ' row that fails partway is never added to dt.
                                dt.Rows.Add(r)
                                pbar.PerformStep()
                            End If
                        Next
                        ' Runs only when the whole sheet loads without an error.
                        verleidos(dt)
                    End If
                Catch ex As Exception
                    ' The message names the step held in _cmp: "Archivo" when opening fails,
                    ' otherwise the index of the cell whose copy failed.
                    MessageBox.Show("Error al Abrir Archivo " & txtarchivo.Text.Trim & " (Linea: " & _linea & ",  Col: " & _cmp & ")", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' Stops without calling verleidos, so rows loaded before the failure stay in
                    ' dt but are not passed on.
                    Exit Sub
                End Try
            Catch ex As Exception
                ' Catches only failures outside the inner block, and shows the exception text
                ' instead of line and column.
                MessageBox.Show("Cargar_Saldos: " & ex.Message)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Imports the rows of dt through ImportaSaldos, which returns True on failure.
    ''' </summary>
    Private Sub Exportar_Saldos()
        Dim row As DataRow
        ' One object is reused for the blank record and for every data row. Each field is
        ' reassigned before each call.
        Dim oCatalogos As New CLS_CATALOGOS

        Try
            'Limpia tabla
            If cmbOperacion.SelectedIndex = 0 Then
                ' The blank record is sent with linea 0, an empty key, today's date and zero
                ' amounts. Only the first item of cmbOperacion sends it.
                With oCatalogos
                    .linea = 0
                    .CveTrab = ""
                    .CveConcepto = ""
                    .fecha_inicio = Now.Date
                    .Estado = ""
                    .importe = "0"
                    .intereses = "0"
                    .descuento = "0"
                    .saldo = "0"
                    .Descripcion = ""
                    .cheque = "0"
                    .periodo = ""
                    .abono = "0"
                    .CveEmpresa = ""
                    ' "I" marks this first insertion. Every data row below uses "C".
                    .Operacion = "I"
                    ' If this call fails, the method stops before any data row is sent.
                    If .ImportaSaldos Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End With
            End If

            ' The label shows progress during the import and is hidden again only after a full
            ' success.
            Label3.Visible = True
            For Each row In dt.Rows
                With oCatalogos
                    ' The id comes from dt, so the progress text and any error line match the
                    ' numbering from Cargar_Saldos.
                    _linea = row("id")

                    Label3.Text = "Cargando Registro : " & Format(_linea, "#,##0")
                    Application.DoEvents()

                    ' The import line is the id plus one: id 1 is sent as linea 2, while the
                    ' review routines send the id unchanged.
                    .linea = _linea + 1
                    ' Missing text fields are sent as "", and missing amounts, cheque and abono
                    ' are sent as "0".
                    .CveTrab = IIf(Not IsDBNull(row("clave_trabajador")), row("clave_trabajador"), "")
                    .CveConcepto = IIf(Not IsDBNull(row("clave_concepto")), row("clave_concepto"), "")
                    ' fecha is a DateTime column, so a non-null value stays a date, and a null one
                    ' becomes "".
                    .fecha_inicio = IIf(Not IsDBNull(row("fecha")), row("fecha"), "")
                    .Estado = IIf(Not IsDBNull(row("estado")), row("estado"), "")
                    .importe = IIf(Not IsDBNull(row("importe")), row("importe"), "0")
                    .intereses = IIf(Not IsDBNull(row("intereses")), row("intereses"), "0")
                    .descuento = IIf(Not IsDBNull(row("descuento")), row("descuento"), "0")
                    .saldo = IIf(Not IsDBNull(row("saldo")), row("saldo"), "0")
                    .Descripcion = IIf(Not IsDBNull(row("descripcion")), row("descripcion"), "")
                    .cheque = IIf(Not IsDBNull(row("cheque")), row("cheque"), "0")
                    .periodo = IIf(Not IsDBNull(row("periodo")), row("periodo"), "")
                    .abono = IIf(Not IsDBNull(row("abono")), row("abono"), "0")
                    .CveEmpresa = IIf(Not IsDBNull(row("empresa")), row("empresa"), "")
                    ' Data rows always use "C", whatever is selected in cmbOperacion.
                    .Operacion = "C"
                    If .ImportaSaldos Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ' Rows sent before the failing one are not undone, and the export button
                        ' stays enabled.
                        Exit Sub
                    End If
                End With
            Next

            Label3.Visible = False
            ' Disabled only after every row succeeds, so the same rows cannot be sent again from
            ' this screen.
            btnexportar.Enabled = False

            ' Shown only after every row is imported, the step after the button is disabled.
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ' The label shows the id of the row being sent when the exception occurred. Rows sent
            ' before it are not undone here.
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Checks loan-balance rows against the catalogs with operation "HSAL", using the layout built
    ''' by RegistroSaldos.
    ''' </summary>
    Private Sub Revisar_Saldos()
        Dim row As DataRow
        Dim oCatalogos As CLS_CATALOGOS
        ' Stays False unless at least one row fails. It is passed once to ValidaErrores after the
        ' loop.
        Dim _error_tmp As Boolean = False

        oCatalogos = New CLS_CATALOGOS
        Try
            Label3.Visible = True

            ' Called before the first row is checked, in the same order as the history check.
            InicializaRevisionCatalogos()
            For Each row In dt.Rows
                With oCatalogos
                    _linea = row("id")
                    Label3.Text = "Revisando Registro : " & Format(_linea, "#,##0")
                    Application.DoEvents()

                    ' "HSAL" is sent with the loan-balance fields. The history check uses "HINF"
                    ' with its own fields.
                    .Operacion = "HSAL"

                    ' Llaves implementadas datos informativos
                    .linea = _linea
                    ' Here CveLogin holds clave_concepto, turno holds periodo, alta_reingreso
                    ' holds fecha and ImporteTotal holds abono.
                    .CveLogin = IIf(Not IsDBNull(row("clave_concepto")), row("clave_concepto"), "")
                    .CveTrab = IIf(Not IsDBNull(row("clave_trabajador")), row("clave_trabajador"), "")
                    ' empresa is the only key that goes to the same property, CveEmpresa, in both
                    ' the history and the balance checks.
                    .CveEmpresa = IIf(Not IsDBNull(row("empresa")), row("empresa"), "")
                    .CveSucursal = ""
                    .CveDepartamento = ""
                    .CveCentroCosto = ""
                    .CvePuesto = ""
                    .CveFactor = ""
                    .TipoFactor = ""
                    .tipo_nomina = ""
                    .turno = IIf(Not IsDBNull(row("periodo")), row("periodo"), "")
                    .alta_reingreso = IIf(Not IsDBNull(row("fecha")), row("fecha"), "")
                    .ImporteTotal = IIf(Not IsDBNull(row("abono")), row("abono"), "0")
                    ' The class is read from cmbOperacion on every row, so changing the selection
                    ' while DoEvents runs affects the rows that follow.
                    .Clase = IIf(cmbOperacion.SelectedIndex = 0, "I", "C")
                    .descanso1 = ""
                    .descanso2 = ""
                    ' The pay factor fields do not belong to this layout and are always sent as
                    ' "0".
                    .Aguinaldo = "0"
                    .Vacaciones = "0"
                    .Pvaca = "0"
                    .Extra1 = "0"
                    .Extra2 = "0"
                    .Factor = "0"
                    .variable = "0"
                    .importe = "0"


                    ' A failing row does not stop the loop. Only an exception does.
                    _error = .ValidaIntegridadCatalogos()
                    If _error Then
                        ' Any failing row marks the whole batch, but checking continues to the
                        ' last row.
                        _error_tmp = True
                    End If
                End With
            Next

            ' ValidaErrores reports the whole batch once, and it is skipped if an exception
            ' aborted the loop.
            ValidaErrores(_error_tmp)

        Catch ex As Exception
            ' Reports the id of the row whose field mapping or check threw.
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
End Namespace
