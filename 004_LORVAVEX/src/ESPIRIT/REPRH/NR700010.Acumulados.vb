' Loads a spreadsheet in which each row holds a worker key, company, year, concept key and twelve
' monthly values, then checks those rows and sends them on through CLS_CATALOGOS.
' RegistroAcumulados builds the columns of the shared table dt and the matching grid styles in
' TableStyle1. Cargar_Acumulados fills dt from the first sheet of the file named in txtarchivo.
' Revisar_Acumulados and Exportar_Acumulados then walk dt row by row, using its "id" column as the
' line number. The loader writes cells by these column names, so the schema must be in place
' before a file is loaded; _linea and _cmp are shared fields that feed the error messages.
Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace ESPIRIT.REPRH
Partial Class NR700010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds dt from scratch: it drops any rows, then all columns, then redefines seventeen
    ''' columns. Only "id" is an Integer, and every other value, including the year and the month
    ''' amounts, is kept as text.
    ''' </summary>
    Private Sub RegistroAcumulados()
        dt.Clear()
        dt.Columns.Clear()
        dt.Columns.Add("id", GetType(Integer))
        dt.Columns.Add("clave_trabajador", GetType(String))
        dt.Columns.Add("empresa", GetType(String))
        dt.Columns.Add("anio", GetType(String))
        dt.Columns.Add("clave_concepto", GetType(String))
        dt.Columns.Add("enero", GetType(String))
        dt.Columns.Add("febrero", GetType(String))
        dt.Columns.Add("marzo", GetType(String))
        dt.Columns.Add("abril", GetType(String))
        dt.Columns.Add("mayo", GetType(String))
        dt.Columns.Add("junio", GetType(String))
        dt.Columns.Add("julio", GetType(String))
        dt.Columns.Add("agosto", GetType(String))
        dt.Columns.Add("septiembre", GetType(String))
        dt.Columns.Add("octubre", GetType(String))
        dt.Columns.Add("noviembre", GetType(String))
        dt.Columns.Add("diciembre", GetType(String))

        ' Each grid column is bound to dt through MappingName, so each one must match its dt
        ' column name exactly or the grid will not show it. NullText "" shows DBNull cells as
        ' blank; "id" gets width 20 and every other column gets 50.
        TableStyle1.GridColumnStyles.Clear()

        Dim colId As New DataGridTextBoxColumn
        colId.HeaderText = "id"
        colId.NullText = ""
        colId.Width = 20
        colId.MappingName = "id"
        colId.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(colId)

        Dim colTrabajador As New DataGridTextBoxColumn
        colTrabajador.HeaderText = "clave_trabajador"
        colTrabajador.NullText = ""
        colTrabajador.Width = 50
        colTrabajador.MappingName = "clave_trabajador"
        colTrabajador.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(colTrabajador)

        Dim colEmpresa As New DataGridTextBoxColumn
        colEmpresa.HeaderText = "empresa"
        colEmpresa.NullText = ""
        colEmpresa.Width = 50
        colEmpresa.MappingName = "empresa"
        colEmpresa.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(colEmpresa)

        Dim colAnio As New DataGridTextBoxColumn
        colAnio.HeaderText = "anio"
        colAnio.NullText = ""
        colAnio.Width = 50
        colAnio.MappingName = "anio"
        colAnio.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(colAnio)

        Dim colConcepto As New DataGridTextBoxColumn
        colConcepto.HeaderText = "clave_concepto"
        colConcepto.NullText = ""
        colConcepto.Width = 50
        colConcepto.MappingName = "clave_concepto"
        colConcepto.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(colConcepto)

        ' One style per month in calendar order, matching the sheet columns 4 to 15 that
        ' Cargar_Acumulados copies into these columns.
        Dim colEnero As New DataGridTextBoxColumn
        colEnero.HeaderText = "enero"
        colEnero.NullText = ""
        colEnero.Width = 50
        colEnero.MappingName = "enero"
        colEnero.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(colEnero)

        Dim colFebrero As New DataGridTextBoxColumn
        colFebrero.HeaderText = "febrero"
        colFebrero.NullText = ""
        colFebrero.Width = 50
        colFebrero.MappingName = "febrero"
        colFebrero.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(colFebrero)

        Dim colMarzo As New DataGridTextBoxColumn
        colMarzo.HeaderText = "marzo"
        colMarzo.NullText = ""
        colMarzo.Width = 50
        colMarzo.MappingName = "marzo"
        colMarzo.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(colMarzo)

        Dim colAbril As New DataGridTextBoxColumn
        colAbril.HeaderText = "abril"
        colAbril.NullText = ""
        colAbril.Width = 50
        colAbril.MappingName = "abril"
        colAbril.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(colAbril)

        Dim colMayo As New DataGridTextBoxColumn
        colMayo.HeaderText = "mayo"
        colMayo.NullText = ""
        colMayo.Width = 50
        colMayo.MappingName = "mayo"
        colMayo.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(colMayo)

        Dim colJunio As New DataGridTextBoxColumn
        colJunio.HeaderText = "junio"
        colJunio.NullText = ""
        colJunio.Width = 50
        colJunio.MappingName = "junio"
        colJunio.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(colJunio)

        Dim colJulio As New DataGridTextBoxColumn
        colJulio.HeaderText = "julio"
        colJulio.NullText = ""
        colJulio.Width = 50
        colJulio.MappingName = "julio"
        colJulio.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(colJulio)

        Dim colAgosto As New DataGridTextBoxColumn
        colAgosto.HeaderText = "agosto"
        colAgosto.NullText = ""
        colAgosto.Width = 50
        colAgosto.MappingName = "agosto"
        colAgosto.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(colAgosto)

        Dim colSeptiembre As New DataGridTextBoxColumn
        colSeptiembre.HeaderText = "septiembre"
        colSeptiembre.NullText = ""
        colSeptiembre.Width = 50
        colSeptiembre.MappingName = "septiembre"
        colSeptiembre.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(colSeptiembre)

        Dim colOctubre As New DataGridTextBoxColumn
        colOctubre.HeaderText = "octubre"
        colOctubre.NullText = ""
        colOctubre.Width = 50
        colOctubre.MappingName = "octubre"
        colOctubre.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(colOctubre)

        Dim colNoviembre As New DataGridTextBoxColumn
        colNoviembre.HeaderText = "noviembre"
        colNoviembre.NullText = ""
        colNoviembre.Width = 50
        colNoviembre.MappingName = "noviembre"
        colNoviembre.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(colNoviembre)

        Dim colDiciembre As New DataGridTextBoxColumn
        colDiciembre.HeaderText = "diciembre"
        colDiciembre.NullText = ""
        colDiciembre.Width = 50
        colDiciembre.MappingName = "diciembre"
        colDiciembre.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(colDiciembre)
    End Sub

    ''' <summary>
    ''' With an empty or blank path nothing happens and dt keeps its rows. The inner Try reports the
    ''' line and column reached when a read or copy fails. The outer Try only catches what escapes
    ''' the inner one.
    ''' </summary>
    Private Sub Cargar_Acumulados()
        Dim dr As DataRow
        Dim dsExcel As DataSet

        If txtarchivo.Text.Trim() <> String.Empty Then
            Try
                lblcargando.Visible = True
                ' Lets the form repaint so the loading label appears before the read blocks the UI
                ' thread.
                Application.DoEvents()
                ' Removes only the rows, so the columns from RegistroAcumulados stay in place for
                ' the copy below.
                dt.Clear()

                Try
                    If txtarchivo.Text.Trim() <> String.Empty Then
                        ' If the file cannot be read, the error message shows "Archivo" as the
                        ' column instead of an index.
                        _cmp = "Archivo"
                        dsExcel = CLS_Excel.GetExcelData(txtarchivo.Text.Trim)

                        ' Only the first table of the returned DataSet is used; any other sheets
                        ' are ignored.
                        dtExcel = dsExcel.Tables(0)
                        pbar.Value = 0
                        ' Maximum counts every sheet row, but PerformStep runs only for rows that
                        ' are kept, so skipped rows leave the bar short of the end.
                        pbar.Maximum = dtExcel.Rows.Count

                        ' _linea counts kept rows only, so it becomes the "id" and not the sheet
                        ' row number. If sheet rows 1 and 3 are filled and row 2 is blank, they
                        ' get ids 1 and 2.
                        _linea = 0

                        For Each PDR As DataRow In dtExcel.Rows
                            ' A row whose first cell is blank or null is skipped; a DBNull cell
                            ' turns into "" through ToString.
                            If PDR(0).ToString().Trim() <> "" Then
                                _linea += 1
                                dr = dt.NewRow()
                                dr("id") = _linea
                                ' _cmp is set before each copy so the catch can name the source
                                ' column that failed. On a sheet with only ten columns, PDR(10)
                                ' throws and the message reads "Col: 10".
                                _cmp = "0"
                                dr("clave_trabajador") = PDR(0)
                                _cmp = "1"
                                dr("empresa") = PDR(1)
                                _cmp = "2"
                                dr("anio") = PDR(2)
                                _cmp = "3"
                                dr("clave_concepto") = PDR(3)
                                _cmp = "4"
                                dr("enero") = PDR(4)
                                _cmp = "5"
                                dr("febrero") = PDR(5)
                                _cmp = "6"
                                dr("marzo") = PDR(6)
                                _cmp = "7"
                                dr("abril") = PDR(7)
                                _cmp = "8"
                                dr("mayo") = PDR(8)
                                _cmp = "9"
                                dr("junio") = PDR(9)
                                _cmp = "10"
                                dr("julio") = PDR(10)
                                _cmp = "11"
                                dr("agosto") = PDR(11)
                                _cmp = "12"
                                dr("septiembre") = PDR(12)
                                _cmp = "13"
                                dr("octubre") = PDR(13)
                                _cmp = "14"
                                dr("noviembre") = PDR(14)
                                _cmp = "15"
                                dr("diciembre") = PDR(15)
                                ' The row is added only after all sixteen cells are copied. A
                                ' failing row is left out, while the rows before it remain in dt.
                                dt.Rows.Add(dr)
                                pbar.PerformStep()
                            End If
                        Next

                        ' verleidos runs only when the whole sheet loaded without an exception.
                        verleidos(dt)
                    End If
                Catch ex As Exception
                    ' _linea has already been advanced for the failing row, so it holds the id
                    ' that row would have received.
                    MessageBox.Show("Error al Abrir Archivo " & txtarchivo.Text.Trim() & " (Linea: " & _linea & ",  Col: " & _cmp & ")", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Stop)

                End Try
            Catch ex As Exception
                MessageBox.Show("Cargar_Acumulados: " & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' When cmbOperacion is at index 0, a blank record with Operacion "I" is sent first. After
    ''' that, each dt row is sent with Operacion "C". ImportaAcumulados returning True counts as a
    ''' failure and ends the loop, so rows sent before the failing one are not revisited here.
    ''' </summary>
    Private Sub Exportar_Acumulados()
        Dim PDR As DataRow

        Dim _olHd As CLS_CATALOGOS

        _olHd = New CLS_CATALOGOS

        Try
            If cmbOperacion.SelectedIndex = 0 Then
                With _olHd
                    ' CveSucursal carries the chkAplicaRef flag as "SI" or "NO", both for this
                    ' first call and for each row below.
                    .CveSucursal = IIf(chkAplicaRef.Checked, "SI", "NO")

                    ' Every other field is set to empty or zero, so this first call carries no row
                    ' data.
                    .linea = 0
                    .CveTrab = ""
                    .CveEmpresa = ""
                    .Anio = 0
                    .CveConcepto = ""


                    .enero = "0"
                    .febrero = "0"
                    .marzo = "0"
                    .abril = "0"
                    .mayo = "0"
                    .junio = "0"
                    .julio = "0"
                    .agosto = "0"
                    .septiembre = "0"
                    .octubre = "0"
                    .noviembre = "0"
                    .diciembre = "0"


                    .Operacion = "I"
                    If .ImportaAcumulados() Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End With
            End If

            Label3.Visible = True
            For Each PDR In dt.Rows
                With _olHd
                    ' _linea follows the current row's id, so the catch below can report the row
                    ' being processed.
                    _linea = PDR("id")
                    Label3.Text = "Cargando Registro : " & Format(_linea, "#,##0")
                    Application.DoEvents()
                    ' The id is sent plus one, so id 1 goes out as linea 2, while
                    ' Revisar_Acumulados sends the id unchanged.
                    .linea = _linea + 1
                    .CveSucursal = IIf(chkAplicaRef.Checked, "SI", "NO")
                    ' Null cells become defaults: "" for the keys, and "0" for the year and each
                    ' month. Because the same _olHd instance is reused, each field is reassigned
                    ' on every row.
                    .CveTrab = IIf(Not IsDBNull(PDR("clave_trabajador")), PDR("clave_trabajador"), "")
                    .CveEmpresa = IIf(Not IsDBNull(PDR("empresa")), PDR("empresa"), "")
                    .Anio = IIf(Not IsDBNull(PDR("anio")), PDR("anio"), "0")
                    .CveConcepto = IIf(Not IsDBNull(PDR("clave_concepto")), PDR("clave_concepto"), "")
                    .enero = IIf(Not IsDBNull(PDR("enero")), PDR("enero"), "0")
                    .febrero = IIf(Not IsDBNull(PDR("febrero")), PDR("febrero"), "0")
                    .marzo = IIf(Not IsDBNull(PDR("marzo")), PDR("marzo"), "0")
                    .abril = IIf(Not IsDBNull(PDR("abril")), PDR("abril"), "0")
                    .mayo = IIf(Not IsDBNull(PDR("mayo")), PDR("mayo"), "0")
                    .junio = IIf(Not IsDBNull(PDR("junio")), PDR("junio"), "0")
                    .julio = IIf(Not IsDBNull(PDR("julio")), PDR("julio"), "0")
                    .agosto = IIf(Not IsDBNull(PDR("agosto")), PDR("agosto"), "0")
                    .septiembre = IIf(Not IsDBNull(PDR("septiembre")), PDR("septiembre"), "0")
                    .octubre = IIf(Not IsDBNull(PDR("octubre")), PDR("octubre"), "0")
                    .noviembre = IIf(Not IsDBNull(PDR("noviembre")), PDR("noviembre"), "0")
                    .diciembre = IIf(Not IsDBNull(PDR("diciembre")), PDR("diciembre"), "0")
                    ' Every row is sent as "C"; only the optional first call uses "I".
                    .Operacion = "C"
                    If .ImportaAcumulados() Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Stop)

                        Exit Sub
                    End If
                End With


            Next
            ' This point is reached only after every row has been accepted; the export button is
            ' then turned off.
            Label3.Visible = False
            btnexportar.Enabled = False
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ' _linea holds the id of the last row that was started, which is the one shown here.
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

    ''' <summary>
    ''' Checks every row with ValidaIntegridadCatalogos and does not stop at the first failure;
    ''' _exise records whether any row failed. The result goes to ValidaErrores, unless chkForzar is
    ''' checked, in which case ValidaErrores always receives False.
    ''' </summary>
    Private Sub Revisar_Acumulados()
        Dim PDR As DataRow
        Dim _olHd As CLS_CATALOGOS
        Dim _exise As Boolean = False

        _olHd = New CLS_CATALOGOS

        Try
            Label3.Visible = True
            ' Called once, before any row is checked.
            InicializaRevisionCatalogos()

            For Each PDR In dt.Rows

                With _olHd
                    _linea = PDR("id")
                    Label3.Text = "Revisando Registro : " & Format(_linea, "#,##0")
                    Application.DoEvents()

                    ' The check runs with Operacion "HACU" and linea equal to the row id, with no
                    ' offset.
                    .Operacion = "HACU"
                    .linea = _linea

                    ' The concept key travels in CveLogin and the year in turno. The fields that
                    ' do not apply are reset to "" or "0" on every row, so the shared _olHd
                    ' carries nothing over from the previous row.
                    .CveLogin = IIf(Not IsDBNull(PDR("clave_concepto")), PDR("clave_concepto"), "")
                    .CveTrab = IIf(Not IsDBNull(PDR("clave_trabajador")), PDR("clave_trabajador"), "")
                    .CveEmpresa = IIf(Not IsDBNull(PDR("empresa")), PDR("empresa"), "")
                    .CveSucursal = IIf(chkAplicaRef.Checked, "SI", "NO")
                    .CveDepartamento = ""
                    .CveCentroCosto = ""
                    .CvePuesto = ""
                    .CveFactor = ""
                    .TipoFactor = ""
                    .tipo_nomina = ""
                    .turno = IIf(Not IsDBNull(PDR("anio")), PDR("anio"), "")
                    ' alta_reingreso is given today's date with the time part dropped.
                    .alta_reingreso = Now.Date
                    .ImporteTotal = 0.0
                    ' Clase matches cmbOperacion the way Exportar_Acumulados does: "I" for index 0
                    ' and "C" otherwise.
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
                    ' _error is overwritten on each row, so only _exise keeps the fact that some
                    ' earlier row failed.
                    _error = .ValidaIntegridadCatalogos
                    If _error Then
                        _exise = True
                    End If
                End With

            Next

            ' With chkForzar checked, ValidaErrores receives False even when some rows failed.
            If chkForzar.Checked Then
                ValidaErrores(False)
            Else
                ValidaErrores(_exise)
            End If
        Catch ex As Exception
            ' Any exception in the loop ends the review, and the row id reached is shown in
            ' Label3.
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

End Class
End Namespace
