' A Windows Forms screen that lists, per company, the branches that have a payroll parameter
' record, and lets the user add, edit or delete those records. On load the grid columns are
' styled, the companies the logged-in user may see fill the combo, and FiltraSucursal fills the
' grid for the chosen company. Add and edit hand the company and branch keys to the NC410012
' dialog, while delete runs its own SQL and writes an audit entry through CreaBitacora. After each
' of these actions TomaCatalogo reloads the combo, which jumps back to the first company, so the
' saved key in _ValorSelec is written back to restore the user's company.
Namespace ESPIRIT.CAPTURAS
Public Class NC590010
    ''' <summary>
    ''' Branches that already have parameter rows for the current company; this is what the grid
    ''' shows.
    ''' </summary>
    Private dtSUCURSALES As New DataTable
    ''' <summary>
    ''' Active branches of the current company; only its row count is used, to decide whether Nuevo
    ''' is enabled.
    ''' </summary>
    Private dtSUCURSALES2 As New DataTable
    Private dtEMPRESA As New DataTable
    Private bContinua As Boolean = True
    Private txtCurrent As TextBox
    ''' <summary>
    ''' Stays False until the load sequence ends, so cmbEmpresa_SelectedIndexChanged does not
    ''' refilter while TomaCatalogo binds the combo for the first time; after that every selection
    ''' change refilters.
    ''' </summary>
    Private lcontinua As Boolean = False
    Private CveSucursal As String
    Private _desSucursal As String
    Private CveEmpresa As String
    ''' <summary>
    ''' One-letter action code: "A" add, "E" edit, "B" delete; the first two are passed on to
    ''' NC410012.
    ''' </summary>
    Private Operacion As String
    Private Clave_Concepto As String
    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property
    Private _usuario As String
    Private _descripcionBITA As String
    ''' <summary>
    ''' Company key saved before an action, because TomaCatalogo resets the combo to index 0 and the
    ''' selection must be put back afterwards.
    ''' </summary>
    Private _ValorSelec As String
    Private Sub NC590010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Shown before the catalogs load, so the window is already visible while the data
            ' queries run.
            Me.Show()
            SetTableStyle_()
            SetCatalogosGenerales()
            lcontinua = True
        Catch ex As Exception
            MessageBox.Show("NC590010_Load : " & ex.Message)
        End Try

    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Dispose(True)
    End Sub
    Private Sub SetCatalogosGenerales()
        '
        '   se lee del catalogo 
        TomaCatalogo()
    End Sub
    Private Sub TomaCatalogo()
        Try
            ' Companies are filtered by the login of the current user; an empty or missing table
            ' disables the whole screen through HabilitaDesa.
            dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
            If (dtEMPRESA IsNot Nothing) AndAlso (dtEMPRESA.Rows.Count > 0) Then
                Me.cmbEmpresa.DataSource = dtEMPRESA
                Me.cmbEmpresa.DisplayMember = "nombre_compania"
                Me.cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                ' Always starts on the first company, which is why every caller that rebuilds the
                ' catalog restores SelectedValue afterwards.
                Me.cmbEmpresa.SelectedIndex = 0
                HabilitaDesa(True)
                CveEmpresa = CType(cmbEmpresa.SelectedValue, String)
                ' Called directly because lcontinua keeps the combo handler from filtering during
                ' the first load.
                FiltraSucursal()
            Else
                HabilitaDesa(False)
            End If
        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try
    End Sub
    Private Sub FiltraSucursal()
        Try
            dtSUCURSALES = CLS_GENERAL.GetCatParametrosSuc(CveEmpresa.Trim)
            If (dtSUCURSALES IsNot Nothing) AndAlso (dtSUCURSALES.Rows.Count > 0) Then
                Me.dgDatos.Enabled = True
                Me.dgDatos.DataSource = dtSUCURSALES
                ' Highlights the first row so that TomaValor has a current row to read when
                ' editing or deleting.
                Me.dgDatos.Select(0)
                Me.btnEditar.Enabled = True
                Me.btnBorrar.Enabled = True
            Else
                ' With no parameter rows the grid is unbound, which makes TomaValor skip reading
                ' and leaves edit and delete disabled.
                dgDatos.Enabled = False
                dgDatos.DataSource = Nothing
                Me.btnEditar.Enabled = False
                Me.btnBorrar.Enabled = False
            End If
            ' Nuevo depends on a different query than the grid: a company with no parameter rows
            ' can still get new ones if it has active branches.
            dtSUCURSALES2 = CLS_GENERAL.GetSucursalesPrm(CType(cmbEmpresa.SelectedValue, String), "A")
            If (dtSUCURSALES2 IsNot Nothing) AndAlso (dtSUCURSALES2.Rows.Count > 0) Then
                btnNuevo.Enabled = True
            Else
                btnNuevo.Enabled = False
            End If

        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try

    End Sub
    Private Sub SetTableStyle_()
        Try
            '   el estilo principal 
            dgDatos.AllowNavigation = True
            'Declara Variables
            Dim myGridTableStyle As DataGridTableStyle = dgDatos.TableStyles(0)
            '   columnas 
            Dim objColStyle As New DataGridTextBoxColumn
            objColStyle.MappingName = "cve16"
            objColStyle.HeaderText = "Clave"
            objColStyle.Alignment = HorizontalAlignment.Left
            objColStyle.Width = 60
            myGridTableStyle.GridColumnStyles.Add(objColStyle)
            objColStyle = New DataGridTextBoxColumn
            ' NullText below makes a null description show as blank instead of the default null
            ' marker.
            objColStyle.MappingName = "txt12"
            objColStyle.HeaderText = "Descripcion"
            objColStyle.Alignment = HorizontalAlignment.Left
            objColStyle.Width = 483
            objColStyle.NullText = ""
            myGridTableStyle.GridColumnStyles.Add(objColStyle)
            'Establece propiedades de estilos
            myGridTableStyle.ReadOnly = True
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try

    End Sub

    Private Sub TomaValor()
        Try
            Dim dt As DataTable = CType(dgDatos.DataSource, DataTable)
            If (dt IsNot Nothing) AndAlso (dt.Rows.Count > 0) Then
                ' Takes the row under the grid's currency manager, not the highlighted selection,
                ' so it follows the current cell that dgDatos_CurrentCellChanged keeps on column
                ' 0.
                Dim dr As DataRow = CType(Me.dgDatos.BindingContext(Me.dgDatos.DataSource, Me.dgDatos.DataMember).Current, DataRowView).Row
                CveSucursal = CType(dr("cve16"), String)
                ' ToString turns a DBNull description into an empty string, which keeps the later
                ' Trim calls on _desSucursal working.
                _desSucursal = dr("txt12").ToString()
            End If
        Catch ex As Exception
            MessageBox.Show("TomaValor : " & ex.Message)
        End Try
    End Sub

    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        '    se pasan valores
        Operacion = "A"
        _ValorSelec = CveEmpresa.Trim


        Dim cForm As New NC410012
        With cForm
            .Operacion = Operacion.Trim
            .CveEmpresa = CveEmpresa.Trim()
            ' A new record has no branch yet, so an empty branch key is passed and the dialog
            ' picks it.
            .CveSucursal = ""
            .usuario = gUSUARIO.Login
            .ShowDialog()
            .Dispose()
        End With
        '   establece filtro otra vez
        TomaCatalogo()
        ' Example: with the third company selected, TomaCatalogo jumps back to the first; this
        ' line selects the third again, and since lcontinua is True the combo handler reloads that
        ' company's grid.
        Me.cmbEmpresa.SelectedValue = _ValorSelec.Trim
    End Sub

    Private Sub btnEditar_Click(sender As System.Object, e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick
        ' Also wired to the grid's double click, so this check stops editing when there are no
        ' rows to pick.
        If Not Me.btnEditar.Enabled Then Exit Sub
        ' Must run before the dialog opens so CveSucursal holds the branch of the current row.
        TomaValor()
        Operacion = "E"
        _ValorSelec = CveEmpresa.Trim
        Dim cform As New NC410012
        With cform
            .Operacion = Operacion.Trim
            .CveEmpresa = CveEmpresa.Trim
            .CveSucursal = CveSucursal.Trim
            .usuario = gUSUARIO.Login
            .ShowDialog()
            .Dispose()
        End With
        '   establece filtro otra vez
        TomaCatalogo()
        Me.cmbEmpresa.SelectedValue = _ValorSelec.Trim
    End Sub

    Private Sub btnBorrar_Click(sender As System.Object, e As System.EventArgs) Handles btnBorrar.Click
        Dim vsql As String
        Dim cn As SqlClient.SqlConnection = Nothing
        Dim cmd As SqlClient.SqlCommand = Nothing
        Dim daConceptos As SqlClient.SqlDataAdapter = Nothing
        Dim dt As New DataTable

        TomaValor()
        Operacion = "B"
        _ValorSelec = CveEmpresa.Trim
        Try
            ' Nothing is deleted unless the user answers Yes; either way the company selection is
            ' restored at the end of the method.
            If (MessageBox.Show("Al borrar un registro de parametros, ya no podra realizar" & ControlChars.CrLf & _
                                "calculo de nomina" & ControlChars.CrLf & _
                                "Desea continuar ...", _
                               "Borrar Parametros", MessageBoxButtons.YesNo, _
                               MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes) Then
                vsql = "delete from dbPARAMS02 where " & _
                                "(CLAVE_COMPANIA = @CLAVE_COMPANIA) and " & _
                                "(CLAVE_SUCURSAL = @CLAVE_SUCURSAL)"

                cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()
                cmd = New SqlClient.SqlCommand
                cmd.Connection = cn
                cmd.CommandTimeout = 180
                cmd.CommandType = CommandType.Text
                cmd.CommandText = vsql
                cmd.Parameters.AddWithValue("@CLAVE_COMPANIA", CveEmpresa.Trim)
                cmd.Parameters.AddWithValue("@CLAVE_SUCURSAL", CveSucursal.Trim)
                daConceptos = New SqlClient.SqlDataAdapter(cmd)
                ' Fill executes the parameterized DELETE; the statement returns no rows, so dt
                ' stays empty and only serves to run the command.
                daConceptos.Fill(dt)
                cn.Close()
                cmd.Dispose()
                dt.Dispose()
                daConceptos.Dispose()
                cn.Dispose()
                ' The audit text records the company, the branch key and its description as read
                ' by TomaValor.
                Me._descripcionBITA = "PARAMETROS, Operacion: BORRAR"
                Me._descripcionBITA += ", Empresa: " & CveEmpresa.Trim
                Me._descripcionBITA += ", Sucursal: " & CveSucursal.Trim & "-" & _desSucursal.Trim
                Me.CreaBitacora()
                MessageBox.Show("Parametros Borrados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                dgDatos.UnSelect(dgDatos.CurrentRowIndex)
                TomaCatalogo()
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click  : " & ex.Message)
        Finally
            ' Handles the case where an exception fires before the explicit disposals above;
            ' disposing these ADO.NET objects a second time has no effect.
            If daConceptos IsNot Nothing Then daConceptos.Dispose()
            If cmd IsNot Nothing Then cmd.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Me.cmbEmpresa.SelectedValue = _ValorSelec.Trim
    End Sub

    Public Sub ExportaDataGridToExcel(ByVal Datos As System.Windows.Forms.DataGrid)
        Dim iActRowXls As Integer
        Dim rowActual As DataRow
        Dim rngActual As Object = Nothing
        Dim iActCellXls As Integer
        Dim myGridTableStyle As DataGridTableStyle
        Dim objColStyle As DataGridColumnStyle
        ' Fixed arrays of 201 slots (indexes 0 to 200) hold the header text and the column name of
        ' each grid column style.
        Dim _aHeaderText(200) As String
        Dim _aMappingName(200) As String
        Dim iCount As Integer
        Dim Texto As String
        Dim iTotColumns As Integer

        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            iActRowXls = 1
            iActCellXls = 0
            iCount = 0

            '   toma encabezados de columnas si existe el definidor de columnas
            If Not (Datos.TableStyles(0) Is Nothing) Then
                myGridTableStyle = Datos.TableStyles(0)
                ' The export keeps the order and set of columns of the table style, so columns not
                ' in the style are not exported.
                For Each objColStyle In myGridTableStyle.GridColumnStyles
                    _aHeaderText(iCount) = objColStyle.HeaderText
                    _aMappingName(iCount) = objColStyle.MappingName
                    iCount = iCount + 1
                Next
            End If

            '   apunta a libro excel
            rngActual = CreateObject("Excel.Application")
            '   un libro de trabajo
            With rngActual
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Last zero-based column index; Excel cells are 1-based, hence the +1 in the cell
                ' addresses.
                iTotColumns = iCount - 1
                '   llena encabezados
                For iActCellXls = 0 To iTotColumns
                    Texto = _aHeaderText(iActCellXls)
                    ' Example: with the two styled columns, "Clave" goes to cell (1,1) and
                    ' "Descripcion" to cell (1,2); data then starts on row 2.
                    .Cells(iActRowXls, iActCellXls + 1).Value = Texto
                Next

                '   datos
                iActRowXls = iActRowXls + 1

                '   visualiza recorriendo las columnas
                For Each rowActual In DirectCast(Datos.DataSource, DataTable).Rows
                    iActCellXls = 1
                    For iActCellXls = 0 To iCount - 1
                        .Cells(iActRowXls, iActCellXls + 1).Value = rowActual(_aMappingName(iActCellXls).Trim)
                    Next
                    iActRowXls = iActRowXls + 1
                Next
                ' Excel is made visible only after all cells are written; the COM reference is
                ' released afterwards but the workbook stays open for the user.
                rngActual.Visible = True
            End With

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            If rngActual IsNot Nothing Then
                If System.Runtime.InteropServices.Marshal.IsComObject(rngActual) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(rngActual)
            End If
        End Try
    End Sub

    Private Sub dgDatos_CurrentCellChanged(sender As System.Object, e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        'como cambió el current cell entonces forzamos a actualizar la grilla
        Dim CurrentCell As DataGridCell

        ' Moves the current cell to column 0 of the same row and selects that row, so clicking any
        ' cell highlights the whole row.
        CurrentCell.RowNumber = Me.dgDatos.CurrentRowIndex
        CurrentCell.ColumnNumber = 0

        Me.dgDatos.CurrentCell = CurrentCell
        ' forzamos el Select
        Me.dgDatos.Select(CurrentCell.RowNumber)
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lcontinua Then
            CveEmpresa = CType(cmbEmpresa.SelectedValue, String)
            FiltraSucursal()
        End If
    End Sub
    Private Sub CreaBitacora()
        Try
            Dim ncls As New CLS_PARAMETROS
            ' Mid is 1-based: this keeps at most the first 2000 characters of the description
            ' before it is saved.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            ncls.Bita_Fecha = Now.Date
            ' 24-hour time, for example 14:05:09, kept apart from the date field.
            ncls.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            ncls.Bita_Usuario = gUSUARIO.Login.Trim
            ncls.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            ncls.Bita_Descripcion = _descripcionBITA
            ncls.Bita_NombrePc = Environ("COMPUTERNAME")
            ' Errors are only shown and not thrown again, so a failed audit insert does not undo a
            ' delete that has already run.
            ncls.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Turns the combo, all three buttons and the grid on or off together; FiltraSucursal then sets
    ''' the buttons one by one from the data it finds.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        Me.cmbEmpresa.Enabled = Valor
        Me.btnNuevo.Enabled = Valor
        Me.btnEditar.Enabled = Valor
        Me.btnBorrar.Enabled = Valor
        Me.dgDatos.Enabled = Valor

    End Sub
End Class
End Namespace
