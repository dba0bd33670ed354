' Sets up the shared DataTable dt and the grid style TableStyle1 for the pay-frequency catalog,
' then fills dt from the first sheet of a spreadsheet. CatFrecuenciasPago builds the id column
' plus 29 data columns, and Cargar_FrecuenciaPago fills those columns by name while reading the
' sheet cells by index. While loading, the form fields _linea and _cmp hold the current row number
' and sheet column, so the error message can point at the cell that failed. The rows left in dt
' are the ones Exportar_FrecuenciaPago and Revisar_FrecuenciaPago walk. Both read the same column
' names and use id as the line number.
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports System.Data

Namespace ESPIRIT.REPRH
Partial Public Class NR700010
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Rebuilds dt's schema and the grid style from scratch. This must run before
    ''' Cargar_FrecuenciaPago, because that method writes to these columns by name. Clearing the
    ''' columns first keeps a second call from adding duplicate names, which Columns.Add rejects.
    ''' </summary>
    Private Sub CatFrecuenciasPago()
        ' dt is shared with CatRegPatronal, so any rows loaded under the employer-registration
        ' layout are dropped here before the pay-frequency columns replace that schema.
        dt.Clear()
        dt.Columns.Clear()

        ' The order of these columns matches the spreadsheet layout: cveempresa is sheet column 0,
        ' and so on up to aplica_subs at column 28. Cargar_FrecuenciaPago copies them by index, so
        ' a change here must be made there too.
        dt.Columns.Add("id", GetType(System.Int32))
        ' Exportar_FrecuenciaPago reads these names in lower case, while Revisar_FrecuenciaPago
        ' reads CVEEMPRESA, TIPO_NOMINA and PERIODO in upper case. Both work because a DataTable
        ' column lookup by name falls back to a case-insensitive match.
        dt.Columns.Add("cveempresa", GetType(System.String))
        dt.Columns.Add("tipo_nomina", GetType(String))
        dt.Columns.Add("categoria", GetType(String))
        dt.Columns.Add("descripcion", GetType(String))
        dt.Columns.Add("p_actual", GetType(String))
        dt.Columns.Add("periodo", GetType(String))
        ' fecha_inicio through corte_final are the only DateTime columns, and id is the only
        ' Int32. Every other data column is String.
        dt.Columns.Add("fecha_inicio", GetType(DateTime))
        dt.Columns.Add("fecha_final", GetType(DateTime))
        dt.Columns.Add("fecha_pago", GetType(DateTime))
        dt.Columns.Add("corte_inicio", GetType(DateTime))
        dt.Columns.Add("corte_final", GetType(DateTime))
        dt.Columns.Add("dias", GetType(String))
        dt.Columns.Add("secuencia", GetType(String))
        dt.Columns.Add("periodo_mes", GetType(String))
        dt.Columns.Add("estado", GetType(String))
        dt.Columns.Add("anio_inicio", GetType(String))
        dt.Columns.Add("anio_fin", GetType(String))
        dt.Columns.Add("bim_inicio", GetType(String))
        dt.Columns.Add("bim_fin", GetType(String))
        dt.Columns.Add("mes_inicio", GetType(String))
        dt.Columns.Add("mes_fin", GetType(String))
        dt.Columns.Add("tipo_periodo", GetType(String))
        dt.Columns.Add("mes_acumula", GetType(String))
        dt.Columns.Add("ejercicio", GetType(String))
        dt.Columns.Add("bisiesto", GetType(String))
        dt.Columns.Add("diasbim", GetType(String))
        dt.Columns.Add("incbajas", GetType(String))
        dt.Columns.Add("aplica_sepd", GetType(String))
        dt.Columns.Add("aplica_subs", GetType(String))

        ' The old styles are removed so that repeated calls do not add a second set of grid
        ' columns.
        TableStyle1.GridColumnStyles.Clear()

        ' One style is added for each dt column, 30 in all, in the same order as the schema above.
        Dim boolcol0 As New DataGridTextBoxColumn
        boolcol0.HeaderText = "Id"
        boolcol0.NullText = ""
        boolcol0.Width = 25
        ' MappingName must equal the DataTable column name, or the style does not bind to that
        ' column.
        boolcol0.MappingName = "id"
        boolcol0.Alignment = HorizontalAlignment.Left
        ' The grid shows columns in the order their styles are added to GridColumnStyles, so this
        ' sequence of Add calls sets the display order.
        TableStyle1.GridColumnStyles.Add(boolcol0)

        ' Each boolcolN style shows the column that Cargar_FrecuenciaPago fills from sheet index
        ' N. This unnumbered style covers index 0 (cveempresa), and boolcol28 covers index 28
        ' (aplica_subs).
        Dim boolcol As New DataGridTextBoxColumn
        boolcol.HeaderText = "cveempresa"
        boolcol.NullText = ""
        boolcol.Width = 50
        boolcol.MappingName = "cveempresa"
        boolcol.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol)

        Dim boolcol1 As New DataGridTextBoxColumn
        boolcol1.HeaderText = "tipo_nomina"
        boolcol1.NullText = ""
        ' Width is in pixels. id gets 25, cveempresa 50, tipo_nomina and categoria 180, and every
        ' later column 40.
        boolcol1.Width = 180
        boolcol1.MappingName = "tipo_nomina"
        boolcol1.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol1)

        Dim boolcol2 As New DataGridTextBoxColumn
        boolcol2.HeaderText = "categoria"
        boolcol2.NullText = ""
        boolcol2.Width = 180
        boolcol2.MappingName = "categoria"
        boolcol2.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol2)

        Dim boolcol3 As New DataGridTextBoxColumn
        boolcol3.HeaderText = "descripcion"
        boolcol3.NullText = ""
        boolcol3.Width = 40
        boolcol3.MappingName = "descripcion"
        boolcol3.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol3)

        Dim boolcol4 As New DataGridTextBoxColumn
        boolcol4.HeaderText = "p_actual"
        boolcol4.NullText = ""
        boolcol4.Width = 40
        boolcol4.MappingName = "p_actual"
        boolcol4.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol4)

        Dim boolcol5 As New DataGridTextBoxColumn
        boolcol5.HeaderText = "periodo"
        boolcol5.NullText = ""
        boolcol5.Width = 40
        boolcol5.MappingName = "periodo"
        boolcol5.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol5)

        ' The five date columns use the same text box style as the strings, and no display format
        ' is set for them here.
        Dim boolcol6 As New DataGridTextBoxColumn
        boolcol6.HeaderText = "fecha_inicio"
        boolcol6.NullText = ""
        boolcol6.Width = 40
        boolcol6.MappingName = "fecha_inicio"
        boolcol6.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol6)

        Dim boolcol7 As New DataGridTextBoxColumn
        boolcol7.HeaderText = "fecha_final"
        boolcol7.NullText = ""
        boolcol7.Width = 40
        boolcol7.MappingName = "fecha_final"
        boolcol7.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol7)

        Dim boolcol8 As New DataGridTextBoxColumn
        boolcol8.HeaderText = "fecha_pago"
        boolcol8.NullText = ""
        boolcol8.Width = 40
        boolcol8.MappingName = "fecha_pago"
        boolcol8.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol8)

        Dim boolcol9 As New DataGridTextBoxColumn
        boolcol9.HeaderText = "corte_inicio"
        boolcol9.NullText = ""
        boolcol9.Width = 40
        boolcol9.MappingName = "corte_inicio"
        boolcol9.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol9)

        Dim boolcol10 As New DataGridTextBoxColumn
        boolcol10.HeaderText = "corte_final"
        boolcol10.NullText = ""
        boolcol10.Width = 40
        boolcol10.MappingName = "corte_final"
        boolcol10.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol10)

        Dim boolcol11 As New DataGridTextBoxColumn
        boolcol11.HeaderText = "dias"
        boolcol11.NullText = ""
        boolcol11.Width = 40
        boolcol11.MappingName = "dias"
        boolcol11.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol11)

        Dim boolcol12 As New DataGridTextBoxColumn
        boolcol12.HeaderText = "secuencia"
        boolcol12.NullText = ""
        boolcol12.Width = 40
        boolcol12.MappingName = "secuencia"
        boolcol12.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol12)

        Dim boolcol13 As New DataGridTextBoxColumn
        boolcol13.HeaderText = "periodo_mes"
        boolcol13.NullText = ""
        boolcol13.Width = 40
        boolcol13.MappingName = "periodo_mes"
        boolcol13.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol13)

        Dim boolcol14 As New DataGridTextBoxColumn
        boolcol14.HeaderText = "estado"
        boolcol14.NullText = ""
        boolcol14.Width = 40
        boolcol14.MappingName = "estado"
        boolcol14.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol14)

        Dim boolcol15 As New DataGridTextBoxColumn
        boolcol15.HeaderText = "anio_inicio"
        boolcol15.NullText = ""
        boolcol15.Width = 40
        boolcol15.MappingName = "anio_inicio"
        boolcol15.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol15)

        Dim boolcol16 As New DataGridTextBoxColumn
        boolcol16.HeaderText = "anio_fin"
        boolcol16.NullText = ""
        boolcol16.Width = 40
        boolcol16.MappingName = "anio_fin"
        boolcol16.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol16)

        Dim boolcol17 As New DataGridTextBoxColumn
        boolcol17.HeaderText = "bim_inicio"
        boolcol17.NullText = ""
        boolcol17.Width = 40
        boolcol17.MappingName = "bim_inicio"
        boolcol17.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol17)

        Dim boolcol18 As New DataGridTextBoxColumn
        boolcol18.HeaderText = "bim_fin"
        boolcol18.NullText = ""
        boolcol18.Width = 40
        boolcol18.MappingName = "bim_fin"
        boolcol18.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol18)

        Dim boolcol19 As New DataGridTextBoxColumn
        boolcol19.HeaderText = "mes_inicio"
        boolcol19.NullText = ""
        boolcol19.Width = 40
        boolcol19.MappingName = "mes_inicio"
        boolcol19.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol19)

        Dim boolcol20 As New DataGridTextBoxColumn
        boolcol20.HeaderText = "mes_fin"
        boolcol20.NullText = ""
        boolcol20.Width = 40
        boolcol20.MappingName = "mes_fin"
        boolcol20.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol20)

        Dim boolcol21 As New DataGridTextBoxColumn
        boolcol21.HeaderText = "tipo_periodo"
        boolcol21.NullText = ""
        boolcol21.Width = 40
        boolcol21.MappingName = "tipo_periodo"
        boolcol21.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol21)

        Dim boolcol22 As New DataGridTextBoxColumn
        boolcol22.HeaderText = "mes_acumula"
        boolcol22.NullText = ""
        boolcol22.Width = 40
        boolcol22.MappingName = "mes_acumula"
        boolcol22.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol22)

        Dim boolcol23 As New DataGridTextBoxColumn
        boolcol23.HeaderText = "ejercicio"
        boolcol23.NullText = ""
        boolcol23.Width = 40
        boolcol23.MappingName = "ejercicio"
        boolcol23.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol23)

        Dim boolcol24 As New DataGridTextBoxColumn
        boolcol24.HeaderText = "bisiesto"
        boolcol24.NullText = ""
        boolcol24.Width = 40
        boolcol24.MappingName = "bisiesto"
        boolcol24.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol24)

        Dim boolcol25 As New DataGridTextBoxColumn
        boolcol25.HeaderText = "diasbim"
        boolcol25.NullText = ""
        boolcol25.Width = 40
        boolcol25.MappingName = "diasbim"
        boolcol25.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol25)

        Dim boolcol26 As New DataGridTextBoxColumn
        boolcol26.HeaderText = "incbajas"
        boolcol26.NullText = ""
        boolcol26.Width = 40
        boolcol26.MappingName = "incbajas"
        boolcol26.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol26)

        Dim boolcol27 As New DataGridTextBoxColumn
        boolcol27.HeaderText = "aplica_sepd"
        boolcol27.NullText = ""
        boolcol27.Width = 40
        boolcol27.MappingName = "aplica_sepd"
        boolcol27.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol27)

        Dim boolcol28 As New DataGridTextBoxColumn
        boolcol28.HeaderText = "aplica_subs"
        boolcol28.NullText = ""
        boolcol28.Width = 40
        boolcol28.MappingName = "aplica_subs"
        boolcol28.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol28)

    End Sub


    ''' <summary>
    ''' Copies the first sheet of the chosen file into dt, one row per non-blank row. An empty path
    ''' does nothing.
    ''' </summary>
    Private Sub Cargar_FrecuenciaPago()

        ' Trim makes a path made only of spaces count as empty, so in that case dt is not cleared
        ' and nothing is loaded.
        If txtarchivo.Text.Trim <> String.Empty Then
            Try

                lblcargando.Visible = True
                ' Lets the label repaint before the load blocks the UI thread.
                Application.DoEvents()

                ' Clearing before the file is read makes a reload replace the earlier rows instead
                ' of appending to them. If a row fails, the rows copied before it stay in dt and
                ' verleidos is not called.
                dt.Clear()

                ' This inner handler catches read and conversion errors and reports the file, the
                ' line and the column. The outer handler only catches failures outside it.
                Try

                    If txtarchivo.Text.Trim <> String.Empty Then

                        ' _cmp is set to Archivo so that a failure while reading the workbook
                        ' reports Col: Archivo rather than a column index.
                        _cmp = "Archivo"
                        ' If the returned DataSet holds no table, Tables(0) throws. The inner
                        ' handler then still reports Col: Archivo, because _cmp has not changed
                        ' yet.
                        Dim ds As DataSet = CLS_Excel.GetExcelData(txtarchivo.Text.Trim)
                        ' Only the first table of the returned DataSet is used.
                        dtExcel = ds.Tables(0)

                        pbar.Value = 0
                        ' Maximum counts every sheet row, including the ones that are skipped
                        ' below.
                        pbar.Maximum = dtExcel.Rows.Count
                        ' _linea counts copied rows, not sheet rows. For sheet rows A, blank, B, C
                        ' the ids are 1, 2 and 3. Exportar_FrecuenciaPago later sends them as
                        ' linea 2, 3 and 4, and Revisar_FrecuenciaPago sends them unchanged.
                        _linea = 0


                        ' Only rows whose first cell (cveempresa) is non-blank are copied. An
                        ' empty or DBNull cell gives "", so those rows are skipped without an
                        ' error.
                        For Each fila As DataRow In dtExcel.Rows
                            If fila.Item(0).ToString.Trim <> "" Then
                                ' _linea goes up before any cell is copied, so an error message
                                ' shows the id that the failing row would have received.
                                _linea += 1
                                ' The new row stays detached from dt until Rows.Add below. A row
                                ' that fails partway through its cells therefore never reaches dt.
                                Dim dr As DataRow = dt.NewRow
                                ' The export and review loops read this value back as the row's
                                ' line number, and the review shows it as "Revisando Registro".
                                dr("id") = _linea

                                ' _cmp is set before each read so the error message names the
                                ' spreadsheet column index that failed. A sheet with fewer than 29
                                ' columns fails at the first missing index, and a value that
                                ' cannot go into a DateTime column fails at index 6 to 10.
                                _cmp = "0"
                                ' This cell has already passed the blank check, so cveempresa is
                                ' never empty in a loaded row.
                                dr("cveempresa") = fila.Item(0)
                                _cmp = "1"
                                ' A DBNull cell is stored as DBNull. The grid shows it blank
                                ' through NullText, and Exportar_FrecuenciaPago replaces it with
                                ' an empty string.
                                dr("tipo_nomina") = fila.Item(1)
                                _cmp = "2"
                                dr("categoria") = fila.Item(2)
                                _cmp = "3"
                                dr("descripcion") = fila.Item(3)
                                _cmp = "4"
                                dr("p_actual") = fila.Item(4)
                                _cmp = "5"
                                dr("periodo") = fila.Item(5)
                                _cmp = "6"
                                dr("fecha_inicio") = fila.Item(6)
                                _cmp = "7"
                                dr("fecha_final") = fila.Item(7)
                                _cmp = "8"
                                dr("fecha_pago") = fila.Item(8)
                                _cmp = "9"
                                dr("corte_inicio") = fila.Item(9)
                                _cmp = "10"
                                dr("corte_final") = fila.Item(10)
                                _cmp = "11"
                                dr("dias") = fila.Item(11)
                                _cmp = "12"
                                dr("secuencia") = fila.Item(12)
                                _cmp = "13"
                                dr("periodo_mes") = fila.Item(13)
                                _cmp = "14"
                                dr("estado") = fila.Item(14)
                                _cmp = "15"
                                dr("anio_inicio") = fila.Item(15)
                                _cmp = "16"
                                dr("anio_fin") = fila.Item(16)
                                _cmp = "17"
                                dr("bim_inicio") = fila.Item(17)
                                _cmp = "18"
                                dr("bim_fin") = fila.Item(18)
                                _cmp = "19"
                                dr("mes_inicio") = fila.Item(19)
                                _cmp = "20"
                                dr("mes_fin") = fila.Item(20)
                                _cmp = "21"
                                dr("tipo_periodo") = fila.Item(21)
                                _cmp = "22"
                                dr("mes_acumula") = fila.Item(22)
                                _cmp = "23"
                                dr("ejercicio") = fila.Item(23)
                                _cmp = "24"
                                dr("bisiesto") = fila.Item(24)
                                _cmp = "25"
                                dr("diasbim") = fila.Item(25)
                                _cmp = "26"
                                dr("incbajas") = fila.Item(26)
                                _cmp = "27"
                                dr("aplica_sepd") = fila.Item(27)
                                _cmp = "28"
                                ' This is the highest index read, so the sheet needs at least 29
                                ' columns. With only 28, this read throws and the message shows
                                ' Col: 28.
                                dr("aplica_subs") = fila.Item(28)

                                ' Only at this point does the row join dt, where the grid and the
                                ' export and review loops can see it.
                                dt.Rows.Add(dr)
                                ' Blank sheet rows never call PerformStep, so the bar can stop
                                ' short of the Maximum that counted them.
                                pbar.PerformStep()
                            End If

                        Next
                        ' verleidos is reached only after every row has been copied.
                        verleidos(dt)

                    End If

                Catch ex As Exception
                    ' For example, "Linea: 4, Col: 6" points at the fecha_inicio cell of the
                    ' fourth non-blank sheet row. That row would have carried id 4.
                    MessageBox.Show("Error al Abrir Archivo " & txtarchivo.Text.Trim & " (Linea: " & _linea & ",  Col: " & _cmp & ")", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            Catch ex As Exception

                ' This message shows the exception text, unlike the inner handler's message, which
                ' gives the file, line and column instead.
                MessageBox.Show("Cargar_FrecuenciaPago: " & ex.Message)

            End Try

        End If

    End Sub

End Class

End Namespace
