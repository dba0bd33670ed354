' Maintains the catalog of absence types (tipos de ausentismo) for one company at a time, shown in
' a read-only DataGrid, with add, edit, delete, Excel export and a help-video link. On load, the
' grid columns are styled and the companies for the logged-in login are bound to the combo; the
' first company's absence types are then loaded into the grid. The fields CveEmpresa, CveAusen and
' _desAusen carry the current company and row between handlers. New and Edit open NC660011 modally
' with Operacion "A" or "E"; Delete checks for references, deletes and writes a user log entry.
' Each of these operations reloads the whole catalog afterwards.
Imports ConsoftPresentation.v5.Consoft
Imports ConsoftPresentation.v5

Namespace ESPIRIT.CAPTURAS
    Public Class NC660010

#Region "Propiedades"
        ''' <summary>
        ''' Latest result of GetCatTiposAusen; it is bound to the grid only when it has rows.
        ''' </summary>
        Dim dtTIPOSAUSENTISMOS As New DataTable()
        ''' <summary>
        ''' Companies returned for the current login, used as the combo's DataSource with
        ''' CLAVE_COMPANIA as the value.
        ''' </summary>
        Dim dtEMPRESA As New DataTable()
        Private bContinua As Boolean = True
        Private txtCurrent As System.Windows.Forms.TextBox
        ''' <summary>
        ''' Stays False until NC660010_Load finishes, so combo changes raised while TomaCatalogo
        ''' first binds the combo do not trigger a second FiltraTipAusen.
        ''' </summary>
        Private lcontinua As Boolean = False
        ''' <summary>
        ''' Key of the grid's current row, set by TomaValor and passed to the edit dialog and to
        ''' both delete queries.
        ''' </summary>
        Private CveAusen As String
        ''' <summary>
        ''' Description of the current row, used only in the delete log text.
        ''' </summary>
        Private _desAusen As String
        ''' <summary>
        ''' Company key taken from the combo's SelectedValue; every query and dialog in this form is
        ''' scoped by it.
        ''' </summary>
        Private CveEmpresa As String
        ''' <summary>
        ''' Operation code set by the buttons: "A" for new, "E" for edit, "B" for delete.
        ''' </summary>
        Private Operacion As String
        Private Clave_Concepto As String

        Dim _usuario As String
        ''' <summary>
        ''' Log text built by btnBorrar_Click and written by CreaBitacora.
        ''' </summary>
        Private _descripcionBITA As String

        Public Property usuario() As String
            Get
                Return _usuario
            End Get
            Set(ByVal Value As String)
                _usuario = Value
            End Set
        End Property
#End Region

        Public Sub New()
            MyBase.New()

            'El Diseñador de Windows Forms requiere esta llamada.
            InitializeComponent()

            'Agregar cualquier inicialización después de la llamada a InitializeComponent()

        End Sub

        ''' <summary>
        ''' Column styles are added before any data is bound, and lcontinua is set last, so combo
        ''' events only react once the form is fully loaded.
        ''' </summary>
        Private Sub NC660010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Try
                Me.Show()
                SetTableStyle_()
                SetCatalogosGenerales()
                lcontinua = True
            Catch ex As Exception
                MessageBox.Show("NC660010_Load : " & ex.Message)
            End Try
        End Sub

#Region "BOTONES"
        ''' <summary>
        ''' Disposing the form closes it.
        ''' </summary>
        Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
            Me.Dispose(True)
        End Sub
#End Region

#Region "METODOS"

        Private Sub SetCatalogosGenerales()
            TomaCatalogo()
        End Sub

        ''' <summary>
        ''' Reloads companies and then absence types. If the login has no companies, every control
        ''' is disabled, including Nuevo. Otherwise the combo is reset to its first company, so
        ''' after any add, edit or delete the view returns to the first company.
        ''' </summary>
        Private Sub TomaCatalogo()
            Try
                dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
                If Not dtEMPRESA Is Nothing AndAlso dtEMPRESA.Rows.Count > 0 Then
                    'Se configura el combo de las empresas
                    cmbEmpresa.DataSource = dtEMPRESA
                    cmbEmpresa.DisplayMember = "nombre_compania"
                    cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                    cmbEmpresa.SelectedIndex = 0
                    HabilitaDesa(True)
                    ' SelectedValue is the CLAVE_COMPANIA value of the selected row, because
                    ' ValueMember was set just above.
                    CveEmpresa = cmbEmpresa.SelectedValue
                    FiltraTipAusen()

                Else
                    HabilitaDesa(False)
                End If
            Catch ex As Exception
                MessageBox.Show("TomaCatalogo : " + ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Rebinds the grid for CveEmpresa. With rows, the grid and the Edit, Delete and Excel
        ''' buttons are enabled. With none, they are disabled and the grid is unbound, while Nuevo
        ''' keeps its state so a first type can still be added.
        ''' </summary>
        Private Sub FiltraTipAusen()
            Try
                ' The second argument is passed empty; the lookup is keyed only by the trimmed
                ' company key.
                dtTIPOSAUSENTISMOS = CLS_GENERAL.GetCatTiposAusen(CveEmpresa.Trim, "")
                If Not dtTIPOSAUSENTISMOS Is Nothing AndAlso dtTIPOSAUSENTISMOS.Rows.Count > 0 Then
                    dgDatos.Enabled = True
                    dgDatos.DataSource = dtTIPOSAUSENTISMOS
                    ' Highlights the first row so a current row exists for TomaValor.
                    dgDatos.Select(0)
                    btnEditar.Enabled = True
                    btnBorrar.Enabled = True
                    btnExcel.Enabled = True
                Else
                    dgDatos.Enabled = False
                    dgDatos.DataSource = Nothing
                    btnEditar.Enabled = False
                    btnBorrar.Enabled = False
                    btnExcel.Enabled = False
                End If
            Catch ex As Exception
                MessageBox.Show("TomaCatalogo : " + ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Adds six columns to the grid's first existing table style, in this order: clave,
        ''' descripcion, goce, modificasup, rubrodesc, APLICA_VARIABLE. Each MappingName must match
        ''' a column returned by GetCatTiposAusen. The same order sets the column order of the Excel
        ''' export.
        ''' </summary>
        Private Sub SetTableStyle_()
            Try
                dgDatos.AllowNavigation = True
                ' Assumes a table style is already defined on the grid; any error here is only
                ' shown in a message box and loading continues.
                Dim ts As DataGridTableStyle = dgDatos.TableStyles(0)
                Dim tc As New DataGridTextBoxColumn
                tc.MappingName = "clave"
                tc.HeaderText = "Clave"
                tc.Alignment = HorizontalAlignment.Left
                tc.Width = 45
                ts.GridColumnStyles.Add(tc)

                tc = New DataGridTextBoxColumn
                tc.MappingName = "descripcion"
                tc.HeaderText = "Descripcion"
                tc.Alignment = HorizontalAlignment.Left
                tc.Width = 200
                ' An empty NullText shows DBNull cells as blank instead of the default "(null)".
                tc.NullText = ""
                ts.GridColumnStyles.Add(tc)

                tc = New DataGridTextBoxColumn
                tc.MappingName = "goce"
                tc.HeaderText = "Goce de Sueldo"
                tc.Alignment = HorizontalAlignment.Left
                tc.Width = 110
                tc.NullText = ""
                ts.GridColumnStyles.Add(tc)

                tc = New DataGridTextBoxColumn
                tc.MappingName = "modificasup"
                tc.HeaderText = "Modifica Supervisor"
                tc.Alignment = HorizontalAlignment.Left
                tc.Width = 120
                tc.NullText = ""
                ts.GridColumnStyles.Add(tc)

                tc = New DataGridTextBoxColumn
                tc.MappingName = "rubrodesc"
                tc.HeaderText = "Rubro"
                tc.Alignment = HorizontalAlignment.Left
                tc.Width = 95
                tc.NullText = ""
                ts.GridColumnStyles.Add(tc)

                tc = New DataGridTextBoxColumn
                tc.MappingName = "APLICA_VARIABLE"
                tc.HeaderText = "Variable"
                tc.Alignment = HorizontalAlignment.Left
                tc.Width = 77
                tc.NullText = ""
                ts.GridColumnStyles.Add(tc)
                ' Read-only, so changes are only made through the NC660011 dialog.
                ts.ReadOnly = True
            Catch ex As Exception
                MessageBox.Show("SetTableStyle_ : " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Reads the row at the grid's binding position. If the grid is unbound or empty, CveAusen
        ''' and _desAusen keep whatever values they had before.
        ''' </summary>
        Private Sub TomaValor()
            Try
                Dim dtDatos As DataTable = CType(dgDatos.DataSource, System.Data.DataTable)
                If Not dtDatos Is Nothing Then
                    If dtDatos.Rows.Count > 0 Then
                        ' The current row comes from the grid's binding position. If descripcion
                        ' is DBNull, _desAusen becomes an empty string.
                        Dim dRow As DataRow = CType(dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current, DataRowView).Row
                        CveAusen = dRow("clave")
                        _desAusen = dRow("descripcion").ToString()
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("TomaValor : " & ex.Message)
            End Try
        End Sub

#End Region

#Region "BOTONES"

        ''' <summary>
        ''' Opens the dialog in add mode with an empty absence key, waits for it to close, disposes
        ''' it and reloads the catalog.
        ''' </summary>
        Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
            Operacion = "A"
            Dim oForm As New NC660011
            With oForm
                .Operacion = Operacion.Trim
                .CveEmpresa = CveEmpresa.Trim
                .CveAusen = ""
                .usuario = gUSUARIO.Login
                .ShowDialog()
                .Dispose()
            End With
            TomaCatalogo()
        End Sub

        ''' <summary>
        ''' Also handles a double-click on the grid. The Enabled check keeps a double-click from
        ''' editing while the button is disabled, as with an empty catalog.
        ''' </summary>
        Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick
            If Not btnEditar.Enabled Then Exit Sub
            TomaValor()
            Operacion = "E"
            Dim oForm As New NC660011
            With oForm
                .Operacion = Operacion.Trim
                .CveEmpresa = CveEmpresa.Trim
                ' CveAusen comes from TomaValor just above, so the dialog receives the row that is
                ' current at the moment of the click.
                .CveAusen = CveAusen.Trim
                .usuario = gUSUARIO.Login
                .ShowDialog()
                .Dispose()
            End With
            TomaCatalogo()
        End Sub

        ''' <summary>
        ''' Works in two phases on separate connections. It first looks for references to the key;
        ''' if there are none, it deletes the row, writes the log entry, shows a message and
        ''' reloads.
        ''' </summary>
        Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
            Dim strSQL As String
            Dim sqlConn As SqlClient.SqlConnection = Nothing
            Dim sqlCmd As SqlClient.SqlCommand = Nothing
            Dim sqlDat As SqlClient.SqlDataAdapter = Nothing
            Dim dtW As New DataTable
            TomaValor()
            Operacion = "B"
            Try
                ' Joins document headers to details for this company and groups by cve147, so at
                ' most one row comes back, and only if the key is in use.
                strSQL = "select d.cve147 from dbENC97 e inner join dbDET97 d on e.NUM_DOC = d.NUM_DOC "
                strSQL = strSQL & "where (e.clave_empresa = @clave_empresa) and (cve147 = @cve147) group by cve147"
                sqlConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                sqlConn.Open()
                sqlCmd = New SqlClient.SqlCommand
                sqlCmd.Connection = sqlConn
                sqlCmd.CommandTimeout = 30000
                sqlCmd.CommandType = CommandType.Text
                sqlCmd.CommandText = strSQL
                sqlCmd.Parameters.AddWithValue("@clave_empresa", CveEmpresa.Trim)
                sqlCmd.Parameters.AddWithValue("@cve147", CveAusen.Trim)
                sqlDat = New SqlClient.SqlDataAdapter(sqlCmd)
                sqlDat.Fill(dtW)
                ' Filters the result again by the same key. For example, if type 03 appears in any
                ' detail of a company document, one row "03" is returned and the delete is
                ' refused.
                If dtW.Select("cve147 = '" & CveAusen.Trim & "'").Length > 0 Then
                    MessageBox.Show("El tipo de ausentismo tiene referencias en trabajadores, no se puede borrar.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    'Cierre de conexiones
                    sqlConn.Close()
                    ' Releases the first phase's objects before the delete opens its own
                    ' connection.
                    sqlCmd.Dispose()
                    dtW.Dispose()
                    sqlDat.Dispose()
                    sqlConn.Dispose()

                    ' The delete matches on cve18 and cve_empresa, using the same two keys as the
                    ' reference check.
                    strSQL = "delete from dbENC129 where (cve18 = @cve18) and (cve_empresa = @cve_empresa)"
                    sqlConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                    sqlConn.Open()
                    sqlCmd = New SqlClient.SqlCommand
                    sqlCmd.Connection = sqlConn
                    sqlCmd.CommandTimeout = 180
                    sqlCmd.CommandType = CommandType.Text
                    sqlCmd.CommandText = strSQL
                    sqlCmd.Parameters.AddWithValue("@cve18", CveAusen.Trim)
                    sqlCmd.Parameters.AddWithValue("@cve_empresa", CveEmpresa.Trim)
                    sqlDat = New SqlClient.SqlDataAdapter(sqlCmd)
                    ' Fill executes the DELETE statement; it returns no result set, so no rows are
                    ' added.
                    sqlDat.Fill(dtW)

                    'Cierre de conexiones
                    sqlConn.Close()
                    sqlCmd.Dispose()
                    dtW.Dispose()
                    sqlDat.Dispose()
                    sqlConn.Dispose()

                    'BITÁCORA DE USUARIO
                    _descripcionBITA = "CATALOGO TIPO DE AUSENTISMOS, Operacion: BORRAR"
                    _descripcionBITA += ", Empresa: " & CveEmpresa.Trim
                    _descripcionBITA += ", Tipo Ausentismo: " & CveAusen.Trim & "-" & _desAusen.Trim
                    CreaBitacora()

                    MessageBox.Show("Tipo de Ausentismo Borrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' Clears the highlight on the deleted row before TomaCatalogo rebinds the
                    ' grid.
                    dgDatos.UnSelect(dgDatos.CurrentRowIndex)
                    TomaCatalogo()
                End If
            Catch ex As Exception
                MessageBox.Show("btnBorrar_Click  : " + ex.Message)
            Finally
                'Cierre de conexiones
                If Not sqlConn Is Nothing Then sqlConn.Close()
                If Not sqlCmd Is Nothing Then sqlCmd.Dispose()
                dtW.Dispose()
                If Not sqlDat Is Nothing Then sqlDat.Dispose()
                If Not sqlConn Is Nothing Then sqlConn.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Disables the other buttons while the export runs on the UI thread, and re-enables them
        ''' all when it returns, even if it failed.
        ''' </summary>
        Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
            btnNuevo.Enabled = False
            btnEditar.Enabled = False
            btnBorrar.Enabled = False
            btnCerrar.Enabled = False
            ExportaDataGridToExcel(dgDatos)
            btnNuevo.Enabled = True
            btnEditar.Enabled = True
            btnBorrar.Enabled = True
            btnCerrar.Enabled = True
        End Sub

#End Region

#Region "DGRID"
        ''' <summary>
        ''' Copies the grid to a new late-bound Excel workbook. Headers come from TableStyles(0) and
        ''' go into row 1, and data rows start at row 2 in column-style order. For example, six
        ''' styled columns and ten rows fill A1:F1 with headers and A2:F11 with values.
        ''' </summary>
        Public Sub ExportaDataGridToExcel(ByVal Datos As Windows.Forms.DataGrid)
            Dim row As Integer
            Dim rowA As DataRow
            Dim xlBk As Object = Nothing
            Dim i As Integer
            Dim colDG As DataGridColumnStyle
            Dim tsDG As DataGridTableStyle
            ' Arrays sized 0 to 200, so at most 201 styled columns can be exported.
            Dim Catalogo(200) As String
            Dim MappingName(200) As String
            Dim cols As Integer
            Dim cadValor As String
            'Validamos que tenga datos el DataGrid espeficicado
            Try
                If Datos.DataSource Is Nothing Then
                    'si no tiene datos el DataGrid se cancela el proceso y se muestra un mensaje
                    MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                'Definimos la fila que inicionara el llenado del datagrid
                row = 1
                'Obtenemos el nombre de las columnas que tiene el DataGrid
                i = 0
                cols = 0
                If Not Datos.TableStyles(0) Is Nothing Then
                    tsDG = Datos.TableStyles(0)
                    ' The header text and mapping name for each column share the same index, so
                    ' headers and values stay aligned.
                    For Each colDG In tsDG.GridColumnStyles
                        Catalogo(cols) = colDG.HeaderText
                        MappingName(cols) = colDG.MappingName
                        cols = cols + 1
                    Next
                End If


                ' ABRIMOS LA APLICACION EXCLE
                xlBk = CreateObject("Excel.Application")

                ' LE DECIMOS QUE VAMOS A INSERTAR UNA HOJA EN EL LIBRO
                With xlBk
                    .SheetsInNewWorkbook = 1
                    ' AÑADIMOS EL LIBRO
                    .Workbooks.Add()
                    ' ACTIVAMOS LA HOJA
                    .Worksheets(1).Select()

                    ' Modal, so filling starts only after the user closes this message.
                    MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    'Llenado de los encabezados del datagrid
                    For i = 0 To cols - 1
                        cadValor = Catalogo(i)
                        .Cells(row, i + 1).Value = cadValor
                    Next
                    row = row + 1
                    'Llenado de los detalles del datagrid
                    For Each rowA In CType(Datos.DataSource, DataTable).Rows()
                        i = 1
                        For i = 0 To cols - 1
                            ' Looks each value up by column name, so a style whose MappingName is
                            ' missing from the table raises an error and stops the export.
                            .Cells(row, i + 1).Value = rowA(MappingName(i).Trim())
                        Next
                        row = row + 1
                    Next
                    ' Excel is shown only after all cells are written, and the workbook is left
                    ' open for the user.
                    xlBk.Visible = True
                End With
            Catch ex As Exception
                MessageBox.Show("ExportaDataGridToExcel : " + ex.Message)
            Finally
                If Not xlBk Is Nothing Then
                    ' Releases this form's COM reference; the visible Excel instance stays open.
                    If System.Runtime.InteropServices.Marshal.IsComObject(xlBk) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(xlBk)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Moves the current cell to column 0 of the clicked row and selects that whole row. For
        ''' example, clicking row 2, column 4 leaves cell (2,0) current and row 2 highlighted.
        ''' </summary>
        Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
            Dim objCelda As DataGridCell
            objCelda.RowNumber = dgDatos.CurrentRowIndex
            objCelda.ColumnNumber = 0
            dgDatos.CurrentCell = objCelda
            dgDatos.Select(objCelda.RowNumber)
        End Sub

#End Region

        ''' <summary>
        ''' Ignored until loading finishes; after that, each company change reloads that company's
        ''' absence types.
        ''' </summary>
        Private Sub cmbEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEmpresa.SelectedIndexChanged
            If lcontinua Then
                CveEmpresa = cmbEmpresa.SelectedValue
                FiltraTipAusen()
            End If
        End Sub
        ''' <summary>
        ''' Writes one user log record. It holds today's date, the time as HH:mm:ss, the login, the
        ''' executable path plus the form name, the text cut to its first 2000 characters, and the
        ''' COMPUTERNAME environment value. A failure here is only shown and does not undo the
        ''' delete.
        ''' </summary>
        Private Sub CreaBitacora()
            Try
                Dim gBaseBitacora As New CLS_PARAMETROS
                _descripcionBITA = Microsoft.VisualBasic.Mid(_descripcionBITA, 1, 2000)
                gBaseBitacora.Bita_Fecha = Now.Date
                gBaseBitacora.Bita_Hora = Format(Date.Now, "HH:mm:ss")
                gBaseBitacora.Bita_Usuario = gUSUARIO.Login.Trim
                gBaseBitacora.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
                gBaseBitacora.Bita_Descripcion = _descripcionBITA
                gBaseBitacora.Bita_NombrePc = Environ("COMPUTERNAME")
                gBaseBitacora.InsertBitacoraUsuarios()
            Catch ex As Exception
                MessageBox.Show("CreaBitacora : " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Switches the combo, all action buttons except Cerrar, and the grid together.
        ''' </summary>
        Private Sub HabilitaDesa(ByVal Valor As Boolean)
            cmbEmpresa.Enabled = Valor
            btnNuevo.Enabled = Valor
            btnEditar.Enabled = Valor
            btnBorrar.Enabled = Valor
            btnExcel.Enabled = Valor
            dgDatos.Enabled = Valor
        End Sub
        '========================================================================================
        Private Sub LinkLabel1_Click(sender As Object, e As EventArgs) Handles LinkLabel1.Click
            '-----------------------------------------------------------------------------
            '   NOMBRE DE FUNCIÓN:      LinkLabel1_Click                          
            '   TIPO DE FUNCIÓN:       SUB                                     //FUNCTION
            '   DESCRIPCIÓN DEL PROCESO: EJECUTA VIDEO DE AYUDA PARA FORMA.
            '------------------------------------------------------------------------------        
            Ejecuta_Link_Video(0)
        End Sub
        '========================================================================================
        Private Sub Ejecuta_Link_Video(ByVal Secuencia As Integer)
            '-----------------------------------------------------------------------------
            '   NOMBRE DE FUNCIÓN:      Ejecuta_Link_Video                          
            '   TIPO DE FUNCIÓN:       SUB                                     //FUNCTION
            '   PARÁMETROS DE ENTRADA: Secuencia (Numero de Video a Mostrar)
            '   PARÁMETROS DE SALIDA:                               
            '   DESCRIPCIÓN DEL PROCESO: EJECUTA VIDEO DE AYUDA PARA FORMA.
            '------------------------------------------------------------------------------        
            Try
                Dim _URL_Link As String
                Dim _NombreForma As String
                Dim _nombre_ejecuta As String

                _NombreForma = Me.Name.Trim
                _nombre_ejecuta = System.IO.Path.GetFileName(Application.ExecutablePath)
                ' Drops the last four characters, so "Nomina.exe" becomes "Nomina".
                _nombre_ejecuta = Microsoft.VisualBasic.Mid(_nombre_ejecuta.Trim, 1, Len(_nombre_ejecuta.Trim) - 4)
                ' The video URL is looked up by executable name, form name and sequence number; an
                ' empty result means the form has no video.
                _URL_Link = CLS_CATALOGOS.GetLinkURLVideo(_nombre_ejecuta.Trim, _NombreForma.Trim, Secuencia)
                If _URL_Link.Trim <> String.Empty Then
                    ' Opens the URL with Internet Explorer.
                    Process.Start("Iexplore.exe", _URL_Link.Trim)
                Else
                    MessageBox.Show("La Pantalla " & _NombreForma.Trim & " no Cuenta con Video de Ayuda.", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Catch ex As Exception
                ' Any error, including a failed lookup or launch, shows only this generic message.
                MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

    End Class
End Namespace
