' Reads worker vacation records and worker credit-history records from a spreadsheet into the
' form's shared table dt, then checks them and sends them row by row to CLS_CATALOGOS. Each
' Cargar_ method fills dt from the first table that CLS_Excel.GetExcelData returns, numbering
' non-blank rows in the id column. Each Exportar_ method walks dt and calls the matching
' CLS_CATALOGOS import once per row. RegistroHistInfonavit must run before Cargar_HistInfonavit,
' because it rebuilds dt's columns and the grid styles for the credit layout; the vacation loader
' and checker read columns that dt must already have. The fields _linea and _cmp are shared by
' loading and export so that error messages can point at the row and column in progress, and
' cmbOperacion decides whether an initial "I" call goes ahead of the per-row "C" calls.
#Region "Imports"

Imports LORVAVEX.PROCNASA.BusinessLayer
Imports ConsoftPresentation.v5_2_5_2
#End Region

Namespace ESPIRIT.REPRH
Partial Public Class NR700010
    Inherits System.Windows.Forms.Form

    'Tablas Memoria
    'Estilos 


    Private Sub Cargar_RegistroVacaciones()

        'Si el Archivo Esta Vacio no Cargar
        If txtarchivo.Text.Trim = String.Empty Then
            ' A blank path leaves dt untouched, with any rows from an earlier load still in place.
            Exit Sub
        End If

        ' The outer handler only sees failures outside the file read, such as the label update;
        ' errors while reading or copying cells go to the inner handler, which names the row and
        ' column.
        Try

            Dim dr, drEx As DataRow
            lblcargando.Visible = True
            Application.DoEvents()

            'Limpia Tablas 
            dt.Clear()

            Try ' Lee Importa Archivo Excel 

                If txtarchivo.Text.Trim <> String.Empty Then
                    _cmp = "Archivo"

                    Dim ds As DataSet = Nothing

                    ' Only the first table of the returned DataSet is used; any other tables in it
                    ' are ignored.
                    ds = CLS_Excel.GetExcelData(txtarchivo.Text.Trim)

                    dtExcel = ds.Tables(0)

                    pbar.Value = 0
                    ' The maximum counts every spreadsheet row, blank ones included, while the bar
                    ' only steps for non-blank rows.
                    pbar.Maximum = dtExcel.Rows.Count


                    _linea = 0

                    For Each drEx In dtExcel.Rows

                        ' Rows whose first cell is blank are skipped and do not advance _linea, so
                        ' ids stay consecutive; e.g. with rows 1, 2 and 4 filled, row 4 gets id 3,
                        ' and an error there is reported as Linea 3.
                        If drEx(0).ToString.Trim <> "" Then


                            'Incrementa Linea
                            _linea += 1

                            'creamos una nueva fila
                            dr = dt.NewRow
                            dr("id") = _linea
                            ' _cmp is set to the source column index before each copy, so if a
                            ' cell cannot be converted to the dt column type the message shows
                            ' that index; e.g. a bad value in column 4 reports Col: 4.
                            _cmp = "0"
                            dr("clave_trabajador") = drEx(0)
                            _cmp = "1"
                            dr("anio") = drEx(1)
                            _cmp = "2"
                            dr("periodo_ini") = drEx(2)
                            _cmp = "3"
                            dr("periodo_fin") = drEx(3)
                            _cmp = "4"
                            dr("fecha_ini") = drEx(4)
                            _cmp = "5"
                            dr("duracion") = drEx(5)
                            _cmp = "6"
                            dr("fecha_fin") = drEx(6)
                            _cmp = "7"
                            dr("saldo") = drEx(7)
                            _cmp = "8"
                            dr("antiguedad") = drEx(8)
                            _cmp = "9"
                            dr("dias_vacaciones") = drEx(9)
                            _cmp = "10"
                            dr("empresa") = drEx(10)
                            'añadimos fila
                            dt.Rows.Add(dr)

                            pbar.PerformStep()



                        End If

                    Next

                    ' Reached only after every row is copied; a failure part-way leaves dt holding
                    ' the rows added so far and skips this call.
                    verleidos(dt)

                End If

            Catch ex As Exception

                MessageBox.Show("Error al Abrir Archivo " & txtarchivo.Text.Trim & " (Linea: " & _linea & ",  Col: " & _cmp & ")", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End Try

        Catch ex As Exception
            MessageBox.Show("Cargar_RegistroVacaciones: " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Sends every row of dt through CLS_CATALOGOS.ImportaRegistroVacaciones, reusing one object
    ''' whose properties are overwritten for each row.
    ''' </summary>
    Private Sub Exportar_RegistroVacaciones()

        Try
            Dim catalogos As New CLS_CATALOGOS
            Dim dr As DataRow

            ' With the first operation selected, one call with Operacion "I" and empty or zero
            ' values goes ahead of the rows, each of which is sent with Operacion "C"; any other
            ' selection sends only the "C" calls.
            If cmbOperacion.SelectedIndex = 0 Then
                catalogos.linea = 0
                catalogos.CveTrab = ""
                catalogos.Anio = ""
                catalogos.anio_inicio = ""
                catalogos.anio_fin = ""
                catalogos.fecha_inicio = Now.Date
                catalogos.dias = ""
                catalogos.fecha_final = Now.Date
                catalogos.Numero = "0"
                catalogos.diasbim = "0"
                catalogos.CveEmpresa = ""
                catalogos.dias = "0"
                catalogos.Operacion = "I"


                ' A True result counts as failure here and in the row loop. At this point it ends
                ' the export without sending any row, with the abort message.
                If catalogos.ImportaRegistroVacaciones() Then
                    MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

            End If

            Label3.Visible = True
            For Each dr In dt.Rows
                With catalogos
                    ' _linea is set first so the catch block can report which row failed.
                    _linea = dr("id")
                    Label3.Text = "Cargando Registro : " & Format(_linea, "#,##0")

                    ' Lets the label repaint while the loop runs on the UI thread.
                    Application.DoEvents()

                    ' Each row goes out with linea one above its id, e.g. id 1 as 2, while the
                    ' initial "I" call used linea 0.
                    .linea = _linea + 1
                    ' Null cells become "" for keys and dates and "0" for the numeric-looking
                    ' fields; IIf evaluates both branches, which only reads the row here.
                    .CveTrab = IIf(Not IsDBNull(dr("clave_trabajador")), dr("clave_trabajador"), "")
                    .Anio = IIf(Not IsDBNull(dr("anio")), dr("anio"), "")
                    .anio_inicio = IIf(Not IsDBNull(dr("periodo_ini")), dr("periodo_ini"), "")
                    .anio_fin = IIf(Not IsDBNull(dr("periodo_fin")), dr("periodo_fin"), "")
                    .fecha_inicio = IIf(Not IsDBNull(dr("fecha_ini")), dr("fecha_ini"), "")
                    .duracion = IIf(Not IsDBNull(dr("duracion")), dr("duracion"), "0")
                    .fecha_final = IIf(Not IsDBNull(dr("fecha_fin")), dr("fecha_fin"), "")
                    .Numero = IIf(Not IsDBNull(dr("saldo")), dr("saldo"), "0")
                    .diasbim = IIf(Not IsDBNull(dr("antiguedad")), dr("antiguedad"), "0")
                    .CveEmpresa = IIf(Not IsDBNull(dr("empresa")), dr("empresa"), "")
                    .dias = IIf(Not IsDBNull(dr("dias_vacaciones")), dr("dias_vacaciones"), "0")
                    .Operacion = "C"

                    'Cambia 23-12-2009
                    If .ImportaRegistroVacaciones() Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ' Leaving here stops the loop at the failing row, so later rows are not
                        ' sent, Label3 stays visible and btnexportar stays enabled.
                        Exit Sub
                    End If


                End With
            Next

            Label3.Visible = False
            ' Disabling the button after a full run keeps the same table from being exported again
            ' from it until something else enables it.
            btnexportar.Enabled = False
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception

            ' _linea holds the id of the row in progress, or the last value left by loading if the
            ' failure came before the loop.
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

    ''' <summary>
    ''' Checks every row of dt with ValidaIntegridadCatalogos without stopping at the first failure,
    ''' then hands ValidaErrores whether any row failed.
    ''' </summary>
    Private Sub Revisar_RegistroVacaciones()

        Dim dr As DataRow
        Dim error1 As Boolean, catalogos As New CLS_CATALOGOS
        error1 = False

        Try
            Label3.Visible = True
            InicializaRevisionCatalogos()

            For Each dr In dt.Rows
                With catalogos
                    _linea = dr("id")
                    Label3.Text = "Revisando Registro : " & Format(_linea, "#,##0")

                    Application.DoEvents()

                    .Operacion = "HVAC"
                    ' Unlike the export, linea here equals the row id with no offset.
                    .linea = _linea
                    ' Only the worker key, company and start date come from the row; every other
                    ' catalog field is a fixed blank or zero.
                    .CveLogin = ""
                    .CveTrab = IIf(Not IsDBNull(dr("clave_trabajador")), dr("clave_trabajador"), "")
                    .CveEmpresa = IIf(Not IsDBNull(dr("empresa")), dr("empresa"), "")
                    .CveSucursal = ""
                    .CveDepartamento = ""
                    .CveCentroCosto = ""
                    .CvePuesto = ""
                    .CveFactor = ""
                    .TipoFactor = ""
                    .tipo_nomina = ""
                    .turno = ""
                    .alta_reingreso = IIf(Not IsDBNull(dr("fecha_ini")), dr("fecha_ini"), "")
                    .ImporteTotal = 0
                    ' Clase mirrors the export mode: "I" when the first operation is selected, "C"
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

                    ' _error keeps only the latest row's result, while error1 turns True at the
                    ' first failing row and stays True for the rest of the loop.
                    _error = .ValidaIntegridadCatalogos()

                    If _error Then
                        error1 = True
                    End If

                End With
            Next
            ValidaErrores(error1)
        Catch ex As Exception
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Replaces dt's rows and columns with the credit-history layout and rebuilds TableStyle1 to
    ''' match; Cargar_HistInfonavit relies on these columns existing.
    ''' </summary>
    Private Sub RegistroHistInfonavit()


        'Limpia Tablas 
        dt.Clear()
        dt.Columns.Clear()

        dt.Columns.Add("id", GetType(Integer))
        dt.Columns.Add("clave_trabajador", GetType(String))
        dt.Columns.Add("num_credito", GetType(String))
        ' Date-typed columns make the loader convert spreadsheet cells on assignment, so a cell
        ' that is not a date fails at that copy.
        dt.Columns.Add("f_otorgado", GetType(Date))
        dt.Columns.Add("inicio_retencion", GetType(Date))
        dt.Columns.Add("tipo_credito", GetType(String))
        dt.Columns.Add("f_movimiento", GetType(Date))
        dt.Columns.Add("tipo_movimiento", GetType(String))
        dt.Columns.Add("valor", GetType(String))
        dt.Columns.Add("empresa", GetType(String))


        ' Old column styles are cleared so styles from a previous layout do not stay in the grid.
        TableStyle1.GridColumnStyles.Clear()

        Dim Col1 As New DataGridTextBoxColumn
        Col1.HeaderText = "Id"
        Col1.NullText = ""
        Col1.Width = 25
        ' Each MappingName must match a dt column name exactly for the style to bind to it;
        ' NullText "" shows null values as blank cells.
        Col1.MappingName = "id"
        Col1.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col1)

        Dim Col2 As New DataGridTextBoxColumn
        Col2.HeaderText = "clave_trabajador"
        Col2.NullText = ""
        Col2.Width = 50
        Col2.MappingName = "clave_trabajador"
        Col2.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col2)

        Dim Col3 As New DataGridTextBoxColumn
        Col3.HeaderText = "num_credito"
        Col3.NullText = ""
        Col3.Width = 50
        Col3.MappingName = "num_credito"
        Col3.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col3)

        Dim Col4 As New DataGridTextBoxColumn
        Col4.HeaderText = "f_otorgado"
        Col4.NullText = ""
        Col4.Width = 50
        Col4.MappingName = "f_otorgado"
        Col4.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col4)

        Dim Col5 As New DataGridTextBoxColumn
        Col5.HeaderText = "inicio_retencion"
        Col5.NullText = ""
        Col5.Width = 50
        Col5.MappingName = "inicio_retencion"
        Col5.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col5)

        Dim Col6 As New DataGridTextBoxColumn
        Col6.HeaderText = "tipo_credito"
        Col6.NullText = ""
        Col6.Width = 50
        Col6.MappingName = "tipo_credito"
        Col6.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col6)

        Dim Col7 As New DataGridTextBoxColumn
        Col7.HeaderText = "f_movimiento"
        Col7.NullText = ""
        Col7.Width = 50
        Col7.MappingName = "f_movimiento"
        Col7.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col7)

        Dim Col8 As New DataGridTextBoxColumn
        Col8.HeaderText = "tipo_movimiento"
        Col8.NullText = ""
        Col8.Width = 50
        Col8.MappingName = "tipo_movimiento"
        Col8.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col8)

        Dim Col9 As New DataGridTextBoxColumn
        Col9.HeaderText = "valor"
        Col9.NullText = ""
        Col9.Width = 50
        Col9.MappingName = "valor"
        Col9.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col9)

        Dim Col10 As New DataGridTextBoxColumn
        Col10.HeaderText = "empresa"
        Col10.NullText = ""
        Col10.Width = 50
        Col10.MappingName = "empresa"
        Col10.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col10)

    End Sub

    ''' <summary>
    ''' Same flow as the vacation loader, but copies nine spreadsheet columns into the
    ''' credit-history layout built by RegistroHistInfonavit.
    ''' </summary>
    Private Sub Cargar_HistInfonavit()

        'Si el Archivo Esta Vacio no Cargar
        If txtarchivo.Text.Trim = String.Empty Then
            Exit Sub
        End If

        Try

            Dim dr, drEx As DataRow
            lblcargando.Visible = True
            Application.DoEvents()

            'Limpia Tablas 
            dt.Clear()

            Try ' Lee Importa Archivo Excel 

                If txtarchivo.Text.Trim <> String.Empty Then
                    _cmp = "Archivo"

                    Dim ds As DataSet = Nothing

                    ds = CLS_Excel.GetExcelData(txtarchivo.Text.Trim)

                    dtExcel = ds.Tables(0)

                    pbar.Value = 0
                    pbar.Maximum = dtExcel.Rows.Count


                    _linea = 0

                    For Each drEx In dtExcel.Rows

                        ' Blank first cells are skipped without advancing _linea, so ids count
                        ' only loaded rows.
                        If drEx(0).ToString.Trim <> "" Then


                            'Incrementa Linea
                            _linea += 1

                            'creamos una nueva fila
                            dr = dt.NewRow

                            dr("id") = _linea

                            ' Column indexes 2, 3 and 5 land in Date columns, so a non-date cell
                            ' there is reported as Col: 2, 3 or 5.
                            _cmp = "0"
                            dr("clave_trabajador") = drEx(0)
                            _cmp = "1"
                            dr("num_credito") = drEx(1)
                            _cmp = "2"
                            dr("f_otorgado") = drEx(2)
                            _cmp = "3"
                            dr("inicio_retencion") = drEx(3)
                            _cmp = "4"
                            dr("tipo_credito") = drEx(4)
                            _cmp = "5"
                            dr("f_movimiento") = drEx(5)
                            _cmp = "6"
                            dr("tipo_movimiento") = drEx(6)
                            _cmp = "7"
                            dr("valor") = drEx(7)
                            _cmp = "8"
                            dr("empresa") = drEx(8)

                            'añadimos fila
                            dt.Rows.Add(dr)

                            pbar.PerformStep()



                        End If

                    Next

                    ' Reached only when the whole sheet was copied without error.
                    verleidos(dt)

                End If

            Catch ex As Exception

                MessageBox.Show("Error al Abrir Archivo " & txtarchivo.Text.Trim & " (Linea: " & _linea & ",  Col: " & _cmp & ")", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)


            End Try


        Catch ex As Exception
            MessageBox.Show("Cargar_HistInfonavit: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Sends each credit-history row through ImportaHistInfonavit, with the same "I"-then-"C"
    ''' order, linea offset and abort handling as the vacation export.
    ''' </summary>
    Private Sub Exportar_HistInfonavit()

        Try
            Dim catalogos As New CLS_CATALOGOS
            Dim dr As DataRow

            If cmbOperacion.SelectedIndex = 0 Then
                catalogos.linea = 0
                catalogos.CveTrab = ""
                catalogos.num_credito = ""
                ' The initial "I" call carries today's date in its date fields and empty or zero
                ' values elsewhere.
                catalogos.fec_otorgamiento = Now.Date
                catalogos.fec_inicio_credito = Now.Date
                catalogos.tipo_credito = "0"
                catalogos.fecha_inicio = Now.Date
                catalogos.tipo_mov_infonavit = "0"
                catalogos.descuento = "0"
                catalogos.CveEmpresa = ""
                catalogos.Operacion = "I"

                ' A True result ends the export before any row is sent, with the abort message.
                If catalogos.ImportaHistInfonavit() Then
                    MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

            End If

            Label3.Visible = True
            For Each dr In dt.Rows
                With catalogos
                    _linea = dr("id")
                    Label3.Text = "Cargando Registro : " & Format(_linea, "#,##0")

                    Application.DoEvents()

                    ' linea is id plus one, e.g. id 5 goes as 6.
                    .linea = _linea + 1
                    .CveTrab = IIf(Not IsDBNull(dr("clave_trabajador")), dr("clave_trabajador"), "")
                    .num_credito = IIf(Not IsDBNull(dr("num_credito")), dr("num_credito"), "")
                    .fec_otorgamiento = IIf(Not IsDBNull(dr("f_otorgado")), dr("f_otorgado"), "")
                    .fec_inicio_credito = IIf(Not IsDBNull(dr("inicio_retencion")), dr("inicio_retencion"), "")
                    ' Null type codes and the value fall back to "0", null keys and dates to "".
                    .tipo_credito = IIf(Not IsDBNull(dr("tipo_credito")), dr("tipo_credito"), "0")
                    .fecha_inicio = IIf(Not IsDBNull(dr("f_movimiento")), dr("f_movimiento"), "")
                    .tipo_mov_infonavit = IIf(Not IsDBNull(dr("tipo_movimiento")), dr("tipo_movimiento"), "0")
                    .descuento = IIf(Not IsDBNull(dr("valor")), dr("valor"), "0")
                    .CveEmpresa = IIf(Not IsDBNull(dr("empresa")), dr("empresa"), "")
                    .Operacion = "C"

                    'Cambia 23-12-2009
                    If .ImportaHistInfonavit() Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If


                End With
            Next

            Label3.Visible = False
            ' After a complete run the button is disabled, so this table cannot be sent twice from
            ' it.
            btnexportar.Enabled = False
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception

            ' Label3 is made visible here, so a failure before the loop still shows the line
            ' number.
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

End Class
End Namespace
