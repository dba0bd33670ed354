' Windows form that lists the concept catalog in a read-only DataGrid, narrows it by free text and
' two combo boxes, and opens NC510011 as a modal dialog to add or edit a concept. Load styles the
' grid columns, binds the table returned by CLS_CONCEPTO.GetCatalogoConceptosTodos, and only then
' sets the combos, so the first filter runs on loaded data. Edit and delete read the highlighted
' row into Clave_Concepto and _desConcepto through TomaValor. After each add, edit or delete,
' CLS_CONCEPTO.ActualizaReferenciaDEM_ runs and the grid is refiltered or rebound. A delete is
' refused when the key has rows in dbTRABACUM_A; a successful delete is logged through
' CreaBitacora, and the grid can be exported to Excel through late-bound COM.
Imports Procesos.ProcsArchivos
Namespace ESPIRIT.CAPTURAS
Public Class NC510010

    Dim mCONCEPTO As CLS_CONCEPTO
    ''' <summary>
    ''' Catalog table bound to dgDatos; TomaCatalogo replaces it with a fresh query result, and
    ''' FiltraConceptos works on whatever table is bound at the time.
    ''' </summary>
    Private dtCONCEPTOS As DataTable = New DataTable
    ''' <summary>
    ''' Guard read by the combo handler: while False, a SelectedIndexChanged does not refilter,
    ''' which lets Load change cmbTipo without filtering on a half-set pair of lists.
    ''' </summary>
    Private bContinua As Boolean = True
    Dim txtCurrent As TextBox
    Dim bCambio As Boolean = False
    ''' <summary>
    ''' Key and description of the grid's current row, filled by TomaValor; when the bound table has
    ''' no rows they keep their previous values.
    ''' </summary>
    Private Clave_Concepto As String
    Private _desConcepto As String
    ''' <summary>
    ''' "A" for new, "E" for edit, "B" for delete; only A and E are passed on to NC510011.
    ''' </summary>
    Dim Operacion As String
    ''' <summary>
    ''' Audit text built by the delete path and cut to 2000 characters in CreaBitacora.
    ''' </summary>
    Private _descripcionBITA As String


    Private Sub NC510010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load


        Try


            Dim sCopyright As String = Global.LORVAVEX.My.Application.Info.Copyright.ToString.Trim
            Dim sNota As String = "20.01.02.1249"
            sbpMensaje.Text = sNota.Trim
            ' Makes the window visible before the grid is styled and the catalog is queried.
            Me.Show()

            ' The column styles are added to the grid's table style before TomaCatalogo binds the
            ' data.
            SetTableStyle_()
            SetCatalogosGenerales()
            mCONCEPTO = New CLS_CONCEPTO
            ' Setting Clase raises SelectedIndexChanged, which runs FiltraConceptos on the grid's
            ' table once both lists are set. The catalog must therefore be loaded before these lines.
            bContinua = False
            cmbTipo.SelectedIndex = 0
            bContinua = True
            cmbClase.SelectedIndex = 0


        Catch ex As Exception

            MessageBox.Show("NC510010_Load : " & ex.Message)
        End Try


    End Sub



    ''' <summary>
    ''' Dispose(True) releases the form and its controls, which closes it.
    ''' </summary>
    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Dispose(True)
    End Sub

    Private Sub SetCatalogosGenerales()
        TomaCatalogo()
    End Sub

    ''' <summary>
    ''' The new table's DefaultView starts with no RowFilter, so callers that need the search and
    ''' combo criteria must call FiltraConceptos afterwards, as btnNuevo_Click does.
    ''' </summary>
    Private Sub TomaCatalogo()
        Try

            dtCONCEPTOS = CLS_CONCEPTO.GetCatalogoConceptosTodos()
            dgDatos.DataSource = dtCONCEPTOS
            ' Highlights the first row of the freshly bound table.
            dgDatos.Select(0)


        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Every MappingName must match a column of the catalog table: ExportaDataGridToExcel reads
    ''' each row by these names, so a name missing from the table makes the export fail. Column
    ''' order here is the grid order and the spreadsheet column order.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            dgDatos.AllowNavigation = True
            ' Reuses the grid's first existing table style instead of creating one; if the
            ' collection is empty this index throws and the catch below reports it.
            Dim tsConceptos As DataGridTableStyle = dgDatos.TableStyles(0)
            Dim csTextBox As DataGridTextBoxColumn = New DataGridTextBoxColumn

            ' This first column sets no NullText, so a null key would show the DataGrid's default
            ' null text, unlike the other columns, which show blank.
            csTextBox.MappingName = "CLAVE_CONCEPTO"
            csTextBox.HeaderText = "Clave"
            csTextBox.Alignment = HorizontalAlignment.Left
            csTextBox.Width = 55
            tsConceptos.GridColumnStyles.Add(csTextBox)

            csTextBox = New DataGridTextBoxColumn
            csTextBox.MappingName = "DESCRIPCION"
            csTextBox.HeaderText = "Descripcion"
            csTextBox.Alignment = HorizontalAlignment.Left
            csTextBox.Width = 177
            csTextBox.NullText = ""
            tsConceptos.GridColumnStyles.Add(csTextBox)


            csTextBox = New DataGridTextBoxColumn
            csTextBox.MappingName = "CATEGORIA"
            csTextBox.HeaderText = "Categoria"
            csTextBox.Alignment = HorizontalAlignment.Left
            csTextBox.Width = 90
            csTextBox.NullText = ""
            tsConceptos.GridColumnStyles.Add(csTextBox)

            csTextBox = New DataGridTextBoxColumn
            csTextBox.MappingName = "CONCEPTO_PDC"
            csTextBox.HeaderText = "Tipo"
            csTextBox.Alignment = HorizontalAlignment.Left
            csTextBox.Width = 36
            csTextBox.NullText = ""
            tsConceptos.GridColumnStyles.Add(csTextBox)

            csTextBox = New DataGridTextBoxColumn
            csTextBox.MappingName = "CTA_CARGO"
            csTextBox.HeaderText = "Cta. Cargo"
            csTextBox.Alignment = HorizontalAlignment.Left
            csTextBox.Width = 78
            csTextBox.NullText = ""
            tsConceptos.GridColumnStyles.Add(csTextBox)

            csTextBox = New DataGridTextBoxColumn
            csTextBox.MappingName = "CTA_CREDITO"
            csTextBox.HeaderText = "Cta. Credito"
            csTextBox.Alignment = HorizontalAlignment.Left
            csTextBox.Width = 78
            csTextBox.NullText = ""
            tsConceptos.GridColumnStyles.Add(csTextBox)

            csTextBox = New DataGridTextBoxColumn
            csTextBox.MappingName = "FRECUENCIA"
            csTextBox.HeaderText = "Frecuencia"
            csTextBox.Alignment = HorizontalAlignment.Left
            csTextBox.Width = 73
            csTextBox.NullText = ""
            tsConceptos.GridColumnStyles.Add(csTextBox)

            csTextBox = New DataGridTextBoxColumn
            csTextBox.MappingName = "reglamento"
            csTextBox.HeaderText = "ISPT"
            csTextBox.Alignment = HorizontalAlignment.Left
            csTextBox.Width = 37
            csTextBox.NullText = ""
            tsConceptos.GridColumnStyles.Add(csTextBox)

            csTextBox = New DataGridTextBoxColumn
            csTextBox.MappingName = "FINIQUITOS"
            csTextBox.HeaderText = "Finiquitos"
            csTextBox.Alignment = HorizontalAlignment.Left
            csTextBox.Width = 55
            csTextBox.NullText = ""
            tsConceptos.GridColumnStyles.Add(csTextBox)

            csTextBox = New DataGridTextBoxColumn
            csTextBox.MappingName = "VARIABILIDAD"
            csTextBox.HeaderText = "Variabilidad"
            csTextBox.Alignment = HorizontalAlignment.Left
            csTextBox.Width = 70
            csTextBox.NullText = ""
            tsConceptos.GridColumnStyles.Add(csTextBox)

            csTextBox = New DataGridTextBoxColumn
            csTextBox.MappingName = "maneja_saldo"
            csTextBox.HeaderText = "Saldo"
            csTextBox.Alignment = HorizontalAlignment.Left
            csTextBox.Width = 42
            csTextBox.NullText = ""
            tsConceptos.GridColumnStyles.Add(csTextBox)


            csTextBox = New DataGridTextBoxColumn
            csTextBox.MappingName = "resta_saldo"
            csTextBox.HeaderText = "Resta"
            csTextBox.Alignment = HorizontalAlignment.Left
            csTextBox.Width = 42
            csTextBox.NullText = ""
            tsConceptos.GridColumnStyles.Add(csTextBox)

            csTextBox = New DataGridTextBoxColumn
            csTextBox.MappingName = "impresion"
            csTextBox.HeaderText = "Imprime"
            csTextBox.Alignment = HorizontalAlignment.Left
            csTextBox.Width = 53
            csTextBox.NullText = ""
            tsConceptos.GridColumnStyles.Add(csTextBox)

            csTextBox = New DataGridTextBoxColumn
            csTextBox.MappingName = "totaliza"
            csTextBox.HeaderText = "Totaliza"
            csTextBox.Alignment = HorizontalAlignment.Left
            csTextBox.Width = 50
            csTextBox.NullText = ""
            tsConceptos.GridColumnStyles.Add(csTextBox)

            csTextBox = New DataGridTextBoxColumn
            csTextBox.MappingName = "ordeninsert"
            csTextBox.HeaderText = "Orden"
            csTextBox.Alignment = HorizontalAlignment.Left
            csTextBox.Width = 50
            csTextBox.NullText = ""
            tsConceptos.GridColumnStyles.Add(csTextBox)


            csTextBox = New DataGridTextBoxColumn
            csTextBox.MappingName = "dem"
            csTextBox.HeaderText = "DEM"
            csTextBox.Alignment = HorizontalAlignment.Left
            csTextBox.Width = 50
            csTextBox.NullText = ""
            tsConceptos.GridColumnStyles.Add(csTextBox)

            'NUEVO CAMPO QUE INDICA SI EL MOVIMIENTO ES DE GASTOS DE PRODUCTIVIDAD

            csTextBox = New DataGridTextBoxColumn
            csTextBox.MappingName = "gastosp"
            csTextBox.HeaderText = "Gastos P."
            csTextBox.Alignment = HorizontalAlignment.Left
            csTextBox.Width = 60
            csTextBox.NullText = ""
            tsConceptos.GridColumnStyles.Add(csTextBox)
            'NUEVO CAMPO QUE INDICA SI EL MOVIMIENTO ES DE GASTOS DE AUSENTISMO
            csTextBox = New DataGridTextBoxColumn
            csTextBox.MappingName = "gtoause"
            csTextBox.HeaderText = "G.Ausentismo"
            csTextBox.Alignment = HorizontalAlignment.Left
            csTextBox.Width = 86
            csTextBox.NullText = ""
            tsConceptos.GridColumnStyles.Add(csTextBox)

            '2.2.4.0
            csTextBox = New DataGridTextBoxColumn
            csTextBox.MappingName = "aplica_psn"
            csTextBox.HeaderText = "Aplica % S/N"
            csTextBox.Alignment = HorizontalAlignment.Left
            csTextBox.Width = 86
            csTextBox.NullText = ""
            tsConceptos.GridColumnStyles.Add(csTextBox)


            '2.2.4.1
            csTextBox = New DataGridTextBoxColumn
            csTextBox.MappingName = "aplica_ietu"
            csTextBox.HeaderText = "Aplica IETU"
            csTextBox.Alignment = HorizontalAlignment.Left
            csTextBox.Width = 86
            csTextBox.NullText = ""
            tsConceptos.GridColumnStyles.Add(csTextBox)

            '2.2.4.3
            csTextBox = New DataGridTextBoxColumn
            csTextBox.MappingName = "ref_cruzada"
            csTextBox.HeaderText = "Referencia Cruzada"
            csTextBox.Alignment = HorizontalAlignment.Left
            csTextBox.Width = 100
            csTextBox.NullText = ""
            tsConceptos.GridColumnStyles.Add(csTextBox)

            '2.2.4.4
            csTextBox = New DataGridTextBoxColumn
            csTextBox.MappingName = "CAPTURAS_CEROS"
            csTextBox.HeaderText = "Capturas en Ceros"
            csTextBox.Alignment = HorizontalAlignment.Left
            csTextBox.Width = 100
            csTextBox.NullText = ""
            tsConceptos.GridColumnStyles.Add(csTextBox)

            ''' Agregar columna para referenciar_sat
            csTextBox = New DataGridTextBoxColumn
            csTextBox.MappingName = "REFERENCIA_SAT"
            csTextBox.HeaderText = "Referencia SAT"
            csTextBox.Alignment = HorizontalAlignment.Left
            csTextBox.Width = 300
            csTextBox.NullText = ""
            tsConceptos.GridColumnStyles.Add(csTextBox)


            ''2.2.4.4
            ''aplica UMA
            csTextBox = New DataGridTextBoxColumn
            csTextBox.MappingName = "APLICA_UMA"
            csTextBox.HeaderText = "Pago UMA"
            csTextBox.Alignment = HorizontalAlignment.Left
            csTextBox.Width = 80
            csTextBox.NullText = ""
            tsConceptos.GridColumnStyles.Add(csTextBox)
            ' ReadOnly applies to the whole style, so no cell can be edited in place; changes go
            ' only through NC510011.
            tsConceptos.ReadOnly = True

            ''2.2.4.4
            ''Exento UMA
            csTextBox = New DataGridTextBoxColumn
            csTextBox.MappingName = "EXENTO_UMA"
            csTextBox.HeaderText = "Exento UMA"
            csTextBox.Alignment = HorizontalAlignment.Left
            csTextBox.Width = 80
            csTextBox.NullText = ""
            tsConceptos.GridColumnStyles.Add(csTextBox)
            tsConceptos.ReadOnly = True


        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' The row comes from the grid's CurrencyManager, whose position is within the filtered
    ''' DefaultView, so the key matches the highlighted row even while a filter hides rows.
    ''' </summary>
    Private Sub TomaValor()
        Try
            Dim dtTabla As DataTable
            dtTabla = dgDatos.DataSource
            If Not dtTabla Is Nothing Then
                If dtTabla.Rows.Count > 0 Then
                    Dim oRow As DataRow
                    oRow = CType(Me.dgDatos.BindingContext(Me.dgDatos.DataSource, Me.dgDatos.DataMember).Current, DataRowView).Row
                    Clave_Concepto = (oRow("CLAVE_CONCEPTO"))
                    _desConcepto = (oRow("DESCRIPCION"))

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("TomaValor : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the dialog with an empty key; after it closes, the catalog is reloaded from the
    ''' database and the current filter is reapplied, so a new concept shows only if it matches the
    ''' search text and both combos.
    ''' </summary>
    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        Operacion = "A"
        Dim nc510011 As New NC510011
        nc510011.cve_concepto = ""
        nc510011.Operacion = Operacion.Trim
        nc510011.ShowDialog()
        nc510011.Dispose()
        CLS_CONCEPTO.ActualizaReferenciaDEM_()
        TomaCatalogo()
        FiltraConceptos()

    End Sub

    ''' <summary>
    ''' Also runs on a grid double-click. Unlike btnNuevo_Click it does not reload the catalog; it
    ''' only refilters the table already bound.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick
        TomaValor()
        Operacion = "E"
        Dim nc510011 As New NC510011
        nc510011.cve_concepto = Clave_Concepto
        nc510011.Operacion = Operacion.Trim
        nc510011.ShowDialog()
        nc510011.Dispose()
        CLS_CONCEPTO.ActualizaReferenciaDEM_()
        FiltraConceptos()
        ' If the box held text, clearing it raises TextChanged, which runs FiltraConceptos again
        ' with an empty search.
        txtBuscar.Text = ""

    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click

        Dim n_year As New System.Data.DataTable
        Dim tcnn As System.Data.SqlClient.SqlConnection
        Dim tsql As String
        Dim tdad As System.Data.SqlClient.SqlDataAdapter
        Dim tsdtcommand As System.Data.SqlClient.SqlCommand
        Call TomaValor()
        Operacion = "B"
        Try

            ' Grouping returns at most one row for the key, enough to show whether any accumulated
            ' movement exists for it.
            tsql = "select clave_concepto from dbTRABACUM_A where (clave_concepto = @clave) group by clave_concepto"
            tcnn = New System.Data.SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            tcnn.Open()
            tsdtcommand = New System.Data.SqlClient.SqlCommand
            tsdtcommand.Connection = tcnn
            ' CommandTimeout is in seconds; the delete below uses its own, shorter value.
            tsdtcommand.CommandTimeout = 30000
            tsdtcommand.CommandType = System.Data.CommandType.Text
            tsdtcommand.CommandText = tsql
            tsdtcommand.Parameters.AddWithValue("@clave", Clave_Concepto.Trim)
            tdad = New System.Data.SqlClient.SqlDataAdapter(tsdtcommand)
            tdad.Fill(n_year)
            ' Repeats the key match on the fetched rows; quotes are doubled so the literal stays
            ' valid, e.g. key AB'C becomes 'AB''C'.
            If n_year.Select("CLAVE_CONCEPTO='" & Clave_Concepto.Trim.Replace("'", "''") & "'").Length > 0 Then
                MessageBox.Show("El concepto tiene movimientos, no se puede borrar.", _
                                "Presione el botón para continuar", _
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                ' The first connection, command, table and adapter are released here before the
                ' variables are reassigned for the delete; the Finally block disposes whichever
                ' set is current.
                tcnn.Close()
                tsdtcommand.Dispose()
                n_year.Dispose()
                tdad.Dispose()
                tcnn.Dispose()
                tsql = "delete from dbENC49 where (cve93 = @clave) "
                tcnn = New System.Data.SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                tcnn.Open()
                tsdtcommand = New System.Data.SqlClient.SqlCommand
                tsdtcommand.Connection = tcnn
                tsdtcommand.CommandTimeout = 180
                tsdtcommand.CommandType = System.Data.CommandType.Text
                tsdtcommand.CommandText = tsql
                tsdtcommand.Parameters.AddWithValue("@clave", Clave_Concepto.Trim)
                tdad = New System.Data.SqlClient.SqlDataAdapter(tsdtcommand)
                ' Fill runs the DELETE as the adapter's select command; no result set comes back.
                tdad.Fill(n_year)
                _descripcionBITA = "CATALOGO CONCEPTOS, Operacion: BORRAR"
                ' With key 101 and description BONO, the log text ends with ", Concepto:
                ' 101-BONO".
                _descripcionBITA += ", Concepto: " & Clave_Concepto.Trim & "-" & _desConcepto.Trim
                CreaBitacora()
                MessageBox.Show("El concepto sea borrado", _
                                "Presione el botón para continuar", _
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                CLS_CONCEPTO.ActualizaReferenciaDEM_()
                ' Clears the highlight of the old row before TomaCatalogo rebinds and selects row
                ' 0.
                dgDatos.UnSelect(dgDatos.CurrentRowIndex)
                TomaCatalogo()
                ' The reloaded table has no RowFilter; clearing the box refilters only when it
                ' held text.
                txtBuscar.Text = ""
            End If

        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click  : " & ex.Message)
        Finally
            ' Runs on both branches and after an exception, so the connection is also closed when
            ' the delete was refused.
            tcnn.Close()
            If Not tsdtcommand Is Nothing Then tsdtcommand.Dispose()
            n_year.Dispose()
            If Not tdad Is Nothing Then tdad.Dispose()
            tcnn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' ExportaDataGridToExcel catches its own exceptions, so control returns here and the buttons
    ''' are re-enabled after any export outcome.
    ''' </summary>
    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        btnNuevo.Enabled = False
        btnEditar.Enabled = False
        btnBorrar.Enabled = False
        btnCerrar.Enabled = False
        Call ExportaDataGridToExcel(dgDatos)
        btnNuevo.Enabled = True
        btnEditar.Enabled = True
        btnBorrar.Enabled = True
        btnCerrar.Enabled = True
    End Sub

    ''' <summary>
    ''' Takes header texts and mapping names from the grid's first table style and writes a header
    ''' row followed by one row per record into a new single-sheet workbook.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim i As Integer
        Dim j As Integer
        Dim RowActual As DataRow

        Dim appExcel As Object
        ' Each array holds up to 201 entries, one per column style in grid order; a grid with more
        ' styles would overflow them.
        Dim sCampos(200) As String
        Dim sColumnas(200) As String

        Dim Cantidad_Campos As Integer

        Dim NombreColumna As String

        Try

            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", _
                                "Presione el botón para continuar", _
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            i = 1
            j = 0
            Cantidad_Campos = 0

            If Datos.TableStyles(0) Is Nothing Then
            Else
                Dim oCurrentTable As DataGridTableStyle = Datos.TableStyles(0)
                Dim oColumnStyle As DataGridColumnStyle
                For Each oColumnStyle In oCurrentTable.GridColumnStyles
                    sCampos(Cantidad_Campos) = oColumnStyle.HeaderText
                    sColumnas(Cantidad_Campos) = oColumnStyle.MappingName
                    Cantidad_Campos = Cantidad_Campos + 1
                Next
            End If

            ' Late-bound COM automation needs Excel installed; otherwise CreateObject throws and
            ' the catch below reports the message.
            appExcel = CreateObject("Excel.Application")
            With appExcel
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
            End With
            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", _
                            "Cargando información a Excel", _
                             MessageBoxButtons.OK, MessageBoxIcon.Information)


            ' Row 1 holds the headers; Excel cells are 1-based, hence j + 1, so with 25 column
            ' styles the headers fill columns 1 to 25.
            For j = 0 To Cantidad_Campos - 1
                NombreColumna = sCampos(j)
                appExcel.Cells(i, j + 1).Value = NombreColumna
            Next

            i = i + 1
            ' Iterates DataTable.Rows, not DefaultView, so every catalog row is written, including
            ' rows the search or combos hide in the grid; each cell is a separate COM call, which
            ' is why the wait message appears first.
            For Each RowActual In CType(Datos.DataSource, DataTable).Rows
                j = 1
                For j = 0 To Cantidad_Campos - 1
                    appExcel.Cells(i, j + 1).Value = RowActual(sColumnas(j).Trim)
                Next
                i = i + 1
            Next
            ' Excel is shown only after all cells are filled and is left open for the user; the
            ' Finally block releases this process's COM reference without quitting Excel.
            appExcel.Visible = True

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            If appExcel IsNot Nothing Then
                If Runtime.InteropServices.Marshal.IsComObject(appExcel) Then Runtime.InteropServices.Marshal.ReleaseComObject(appExcel)
            End If
        End Try
    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
    End Sub

#Region "BITACORA"

    ''' <summary>
    ''' Copies the audit text and the context of the current session into a CLS_PARAMETROS object
    ''' and calls its InsertBitacoraUsuarios; errors are shown, not raised, so a failed log does not
    ''' undo the delete.
    ''' </summary>
    Private Sub CreaBitacora()
        Try

            Dim cls As New CLS_PARAMETROS
            ' Mid keeps at most the first 2000 characters; shorter text is unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            cls.Bita_Fecha = Now.Date
            ' 24-hour clock, e.g. two o'clock in the afternoon plus 5 minutes 9 seconds gives
            ' 14:05:09.
            cls.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            cls.Bita_Usuario = gUSUARIO.Login.Trim
            ' Records the executable's path together with the form's name.
            cls.Bita_Ejecuta = System.Windows.Forms.Application.ExecutablePath & "   forma : " & Me.Name
            cls.Bita_Descripcion = _descripcionBITA
            cls.Bita_NombrePc = Environ("COMPUTERNAME")
            cls.InsertBitacoraUsuarios()

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Each keystroke refilters the grid.
    ''' </summary>
    Private Sub txtBuscar_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBuscar.TextChanged
        FiltraConceptos()
    End Sub

    ''' <summary>
    ''' Shows only the rows whose description or key contains the search text and that match both
    ''' combos, then enables Edit and Delete only when a row remains. If no table is bound, setting
    ''' RowFilter throws, the catch reports it and the grid stays unbound.
    ''' </summary>
    Private Sub FiltraConceptos()


        Try
            Dim dtTabla As DataTable
            dtTabla = dgDatos.DataSource
            ' The grid is unbound while RowFilter changes and rebound afterwards with the same
            ' table, now showing the filtered view.
            dgDatos.DataSource = Nothing
            ' Search BO, type text starting with X and class Y give ((DESCRIPCION like '%BO%') or
            ' (CLAVE_CONCEPTO like '%BO%')) and (concepto_pdc = 'X') and (clase = 'Y'). Only the
            ' first character of cmbTipo is compared, and an empty search gives '%%', which
            ' matches any non-null value.
            dtTabla.DefaultView.RowFilter = _
                    "((DESCRIPCION like '%" & txtBuscar.Text.Trim.Replace("'", "''") & "%')" & _
                    " or (CLAVE_CONCEPTO like '%" & txtBuscar.Text.Trim.Replace("'", "''") & "%'))" & _
                    " and (concepto_pdc = '" & Mid(cmbTipo.Text.Trim, 1, 1) & "')" & _
                    " and (clase = '" & cmbClase.Text.Trim & "')"
            dgDatos.DataSource = dtTabla
            ' Edit and Delete act on the current row, so they are disabled when the filter leaves
            ' none.
            If dtTabla.DefaultView.Count > 0 Then
                dgDatos.Select(0)
                btnEditar.Enabled = True
                btnBorrar.Enabled = True
            Else
                btnEditar.Enabled = False
                btnBorrar.Enabled = False
            End If

        Catch ex As Exception
            MessageBox.Show("FiltraConceptos : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Shared by both combos; bContinua suppresses refiltering while Load sets them.
    ''' </summary>
    Private Sub cmbClase_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbClase.SelectedIndexChanged, _
        cmbTipo.SelectedIndexChanged
        If bContinua Then FiltraConceptos()
    End Sub
End Class
End Namespace
