' Maintenance screen for the "clasificacion de baja" catalog. On load it fills the company combo
' from the user's profile, then the leave-type combo for that company, then the grid of
' classifications for that company and type. The shared fields CveEmpresa, CveTipoBaja and
' CveClasiBaja carry the current selection between handlers. Add and edit open NC690011 as a modal
' dialog. Delete checks for references before removing a row and writes an audit entry through
' CreaBitacora. Every change reloads the whole chain through TomaCatalogo, and the grid can also
' be exported to a new Excel workbook.
Imports System.Data.SqlClient

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC690010
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Dim dtTIPOSDEBAJA As New DataTable
    Dim dtEMPRESA As New DataTable
    Dim dtCLASIFICACIONBAJA As New DataTable
    Dim bContinua As Boolean = True
    Dim txtCurrent As TextBox
    ''' <summary>
    ''' Stays False until NC690010_Load finishes without an exception, so both combo
    ''' SelectedIndexChanged handlers ignore changes made while the combos are first bound; if
    ''' loading fails it never becomes True.
    ''' </summary>
    Dim lcontinua As Boolean = False
    Dim CveTipoBaja As String
    Dim CveClasiBaja As String
    Dim _desClasiBaja As String
    Dim CveEmpresa As String
    ''' <summary>
    ''' Holds "A" for add, "E" for edit or "B" for delete; the first two are passed on to NC690011.
    ''' </summary>
    Dim Operacion As String
    Dim _usuario As String
    ''' <summary>
    ''' Audit text built in btnBorrar_Click and cut to 2000 characters by CreaBitacora before it is
    ''' stored.
    ''' </summary>
    Dim _descripcionBITA As String
    Public Property usuario As String
        Set(value As String)
            _usuario = value
        End Set
        Get
            Return _usuario
        End Get
    End Property

    Private Sub NC690010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Showing the form before the catalogs load lets the user see it while the queries
            ' run.
            Me.Show()
            ' The grid column styles must exist before data is bound, because
            ' ExportaDataGridToExcel reads its headers and column names from them.
            SetTableStyle_()
            SetCatalogosGenerales()
            lcontinua = True
        Catch ex As Exception
            MessageBox.Show("NC690010_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click

        ' Disposing the form closes it.
        Dispose(True)

    End Sub

    Private Sub SetCatalogosGenerales()

        TomaCatalogo()

    End Sub

    Private Sub TomaCatalogo()

        Try
            ' Only companies returned for the logged-in user's login are offered; with none, the
            ' else branch disables the whole screen.
            dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

            If Not dtEMPRESA Is Nothing AndAlso dtEMPRESA.Rows.Count > 0 Then
                cmbEmpresa.DataSource = dtEMPRESA
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                ' Always resets to the first company, so reloading after add, edit or delete
                ' returns the screen to that company.
                cmbEmpresa.SelectedIndex = 0
                CveEmpresa = cmbEmpresa.SelectedValue
                ' Fills the leave-type combo; its first item becomes selected, and that item's key
                ' is then used to load the grid.
                FiltraTiposBaja()
                If Not dtTIPOSDEBAJA Is Nothing AndAlso dtTIPOSDEBAJA.Rows.Count > 0 Then
                    CveTipoBaja = cmbTiposBajas.SelectedValue
                    FiltraClasificacionBaja()
                End If
            Else
                cmbTiposBajas.Enabled = False
                cmbEmpresa.Enabled = False
                btnNuevo.Enabled = False
                btnEditar.Enabled = False
                btnBorrar.Enabled = False
                btnExcel.Enabled = False
                dgDatos.Enabled = False
            End If

        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try

    End Sub

    Private Sub FiltraTiposBaja()

        Try
            ' The empty second argument is passed as is to the catalog query.
            dtTIPOSDEBAJA = CLS_GENERAL.GetCatTiposBaja(CveEmpresa.Trim, "")
            If Not dtTIPOSDEBAJA Is Nothing AndAlso dtTIPOSDEBAJA.Rows.Count > 0 Then
                cmbTiposBajas.Enabled = True
                cmbTiposBajas.DataSource = dtTIPOSDEBAJA
                cmbTiposBajas.DisplayMember = "descripcion"
                cmbTiposBajas.ValueMember = "clave"
                cmbTiposBajas.SelectedIndex = 0
                dgDatos.Enabled = True
                btnNuevo.Enabled = True
                btnEditar.Enabled = True
                btnBorrar.Enabled = True
                btnExcel.Enabled = True
            Else
                ' With no leave types, the grid and every action button are cleared and disabled,
                ' but CveTipoBaja keeps its earlier value.
                cmbTiposBajas.DataSource = Nothing
                cmbTiposBajas.Enabled = False
                dgDatos.DataSource = Nothing
                dgDatos.Enabled = False
                btnNuevo.Enabled = False
                btnEditar.Enabled = False
                btnBorrar.Enabled = False
                btnExcel.Enabled = False
            End If

        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try

    End Sub

    Private Sub SetTableStyle_()

        Try

            dgDatos.AllowNavigation = True

            ' Adds columns to the first existing table style; if the grid has none, the indexer
            ' fails and the message box below reports it.
            Dim ts As DataGridTableStyle = dgDatos.TableStyles(0)

            Dim txtBoxEstilo As New DataGridTextBoxColumn

            ' The mapping names "clave" and "descripcion" must match the columns returned by
            ' GetCatClasificacionBaja, because TomaValor and the Excel export read the same names.
            txtBoxEstilo.MappingName = "clave"
            txtBoxEstilo.HeaderText = "Clave"
            txtBoxEstilo.Alignment = HorizontalAlignment.Left
            txtBoxEstilo.Width = 60
            ts.GridColumnStyles.Add(txtBoxEstilo)

            txtBoxEstilo = New DataGridTextBoxColumn

            txtBoxEstilo.MappingName = "descripcion"
            txtBoxEstilo.HeaderText = "Descripcion"
            txtBoxEstilo.Alignment = HorizontalAlignment.Left
            txtBoxEstilo.Width = 227
            txtBoxEstilo.NullText = ""
            ts.GridColumnStyles.Add(txtBoxEstilo)

            ' The grid is read-only; all changes go through the NC690011 dialog or the delete
            ' button.
            ts.ReadOnly = True
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try

    End Sub

    Private Sub TomaValor()

        Try
            Dim dt As DataTable = dgDatos.DataSource
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                ' Reads the row under the grid's current position through its CurrencyManager.
                ' With the DataSource as the key this is the same row the user has highlighted.
                Dim dr As DataRow = CType(dgDatos.BindingContext.Item(dgDatos.DataSource, dgDatos.DataMember).Current, DataRowView).Row
                ' With an empty grid nothing is assigned, so CveClasiBaja and _desClasiBaja keep
                ' whatever they held before.
                CveClasiBaja = dr("clave")
                _desClasiBaja = dr("descripcion")
            End If

        Catch ex As Exception
            MessageBox.Show("TomaValor : " & ex.Message)
        End Try

    End Sub

    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click

        Operacion = "A"

        ' A new record starts with an empty classification key and inherits the current company
        ' and leave type.
        Dim myForma As New NC690011 With {.Operacion = Operacion.Trim, .CveClasiBaja = "", .CveTipoBaja = CveTipoBaja.Trim, .usuario = gUSUARIO.Login, .CveEmpresa = CveEmpresa.Trim}
        myForma.ShowDialog()
        myForma.Dispose()
        ' Reloads companies, types and grid after the dialog closes so any change made in it shows
        ' up.
        TomaCatalogo()
    End Sub

    ''' <summary>
    ''' Also handles a double-click on the grid, so double-clicking a row opens it for editing.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick

        ' Must run first so CveClasiBaja refers to the highlighted row before it is sent to the
        ' dialog.
        TomaValor()
        Operacion = "E"
        Dim myForma As New NC690011 With {.Operacion = Operacion.Trim, .CveClasiBaja = CveClasiBaja.Trim, .CveTipoBaja = CveTipoBaja.Trim, .usuario = gUSUARIO.Login, .CveEmpresa = CveEmpresa.Trim}
        myForma.ShowDialog()
        myForma.Dispose()
        TomaCatalogo()

    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click

        ' Takes the key and description of the highlighted row that will be checked and deleted
        ' below.
        TomaValor()
        Operacion = "B"

        Dim strSQL_ As String
        Dim sqlConn_ As SqlConnection = Nothing
        Dim sqlCmd_ As SqlCommand = Nothing
        Dim sqlDt_ As SqlDataAdapter = Nothing
        Dim dtExisteRef_ As New DataTable

        Try
            ' Looks for detail rows of the same company that use this classification key; grouping
            ' returns at most one row per key.
            strSQL_ = "select d.cve352 from dbENC89 e inner join dbDET89 d on e.num_doc = d.num_doc "
            strSQL_ = strSQL_ + "where (e.clave_empresa = @clave_empresa) and (cve352 = @cve352) group by cve352"
            sqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn_.Open()
            sqlCmd_ = New SqlCommand
            sqlCmd_.Connection = sqlConn_
            sqlCmd_.CommandTimeout = 30000
            sqlCmd_.CommandType = CommandType.Text
            sqlCmd_.CommandText = strSQL_
            sqlCmd_.Parameters.AddWithValue("@clave_empresa", CveEmpresa.Trim)
            sqlCmd_.Parameters.AddWithValue("@cve352", CveClasiBaja.Trim)
            sqlDt_ = New SqlDataAdapter(sqlCmd_)
            sqlDt_.Fill(dtExisteRef_)
            ' Quotes are doubled because the key is inlined into a DataTable filter expression;
            ' for example the key O'X becomes 'O''X'.
            If dtExisteRef_.Select("cve352 = '" + CveClasiBaja.Trim.Replace("'", "''") + "'").Length > 0 Then
                MessageBox.Show("La Clasificacion de Baja ya tiene referencias en trabajadores, no se puede borrar.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                ' The lookup objects are released before a second connection is opened for the
                ' delete.
                sqlConn_.Close()
                sqlCmd_.Dispose()
                dtExisteRef_.Dispose()
                sqlDt_.Dispose()
                sqlConn_.Dispose()

                ' The delete is keyed on this classification and the current company; it is run
                ' through the adapter's Fill, and since it returns no rows the table stays empty.
                strSQL_ = "delete from dbENC84 where (cve133 = @cve133) and (cve_empresa = @cve_empresa) and (cve_empresa = @cve_empresa)"
                sqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                sqlConn_.Open()
                sqlCmd_ = New SqlCommand
                sqlCmd_.Connection = sqlConn_
                sqlCmd_.CommandTimeout = 180
                sqlCmd_.CommandType = CommandType.Text
                sqlCmd_.CommandText = strSQL_
                sqlCmd_.Parameters.AddWithValue("@cve133", CveClasiBaja.Trim)
                sqlCmd_.Parameters.AddWithValue("@cve_empresa", CveEmpresa.Trim)
                sqlDt_ = New SqlDataAdapter(sqlCmd_)
                sqlDt_.Fill(dtExisteRef_)
                sqlConn_.Close()
                sqlCmd_.Dispose()
                dtExisteRef_.Dispose()
                sqlDt_.Dispose()
                sqlConn_.Dispose()

                _descripcionBITA = "CATALOGO CLASIFICACION DE BAJAS, Operacion: BORRAR"
                _descripcionBITA += ", Empresa: " + CveEmpresa.Trim
                ' The log records both key and text of the selected leave type and of the deleted
                ' classification.
                _descripcionBITA &= ", Tipo de Baja: " & cmbTiposBajas.SelectedValue.Trim & "-" & cmbTiposBajas.Text.Trim
                _descripcionBITA += ", Clasificacion de Baja: " + CveClasiBaja.Trim + "-" + _desClasiBaja.Trim
                CreaBitacora()
                MessageBox.Show("Clasificacion Baja borrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' Clears the highlight of the deleted row before the grid is rebound.
                dgDatos.UnSelect(dgDatos.CurrentRowIndex)
                TomaCatalogo()
            End If

        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click  : " & ex.Message)
            ' The Finally block still runs after Exit Sub.
            Exit Sub
        Finally
            ' Close and Dispose may be called again here on objects already closed in the delete
            ' branch.
            If Not sqlConn_ Is Nothing Then sqlConn_.Close()
            If Not sqlCmd_ Is Nothing Then sqlCmd_.Dispose()
            dtExisteRef_.Dispose()
            If Not sqlDt_ Is Nothing Then sqlDt_.Dispose()
            If Not sqlConn_ Is Nothing Then sqlConn_.Dispose()
        End Try

    End Sub

    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click

        ' Buttons are disabled while Excel is being filled and then re-enabled unconditionally,
        ' whatever state they had before.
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

    ''' <summary>
    ''' Writes a header row from the grid's first table style, then one worksheet row per DataTable
    ''' row using each style's MappingName. With the two styles from SetTableStyle_, m is 2: row 1
    ''' holds "Clave" and "Descripcion", and the data starts in row 2, columns A and B. Excel is
    ''' late-bound through CreateObject and left visible and open for the user.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim linea As Integer
        Dim renglon As DataRow
        Dim oExcel As Object = Nothing
        Dim i As Integer
        Dim myTableStyle As DataGridTableStyle
        Dim myColumnStyle As DataGridColumnStyle
        ' The arrays have room for 201 column styles.
        Dim Headers(200) As String
        Dim Columns(200) As String
        Dim m As Integer

        Try

            ' When the grid has no DataSource, nothing is exported and Excel is not started.
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            linea = 1
            i = 0
            m = 0

            'Obtiene las cabeceras de las columnas y las guarda en el arreglo.
            If Not Datos.TableStyles(0) Is Nothing Then
                myTableStyle = Datos.TableStyles(0)
                For Each myColumnStyle In myTableStyle.GridColumnStyles
                    Headers(m) = myColumnStyle.HeaderText
                    Columns(m) = myColumnStyle.MappingName
                    m = m + 1
                Next myColumnStyle
            End If

            ' Inicia Excel y abre un nuevo Workbook.
            oExcel = CreateObject("Excel.Application")

            With oExcel
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Worksheet cells are 1-based, hence i + 1 for the column.
                For i = 0 To m - 1 Step 1
                    Dim sCellName As String = Headers(i)
                    .Cells(linea, i + 1).Value = sCellName
                Next
                linea += 1

                ' Rellena el WorkSheet.
                For Each renglon In CType(Datos.DataSource, DataTable).Rows
                    'Recorre el arreglo Headers para extraer los nombres de las columnas.
                    i = 1
                    For i = 0 To m - 1 Step 1
                        ' Values are looked up by column name in the bound DataTable, not by their
                        ' position in the grid.
                        .Cells(linea, i + 1).Value = renglon.Item(Columns(i).Trim)
                    Next i
                    linea += 1
                Next renglon

                oExcel.Visible = True
            End With

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            If Not oExcel Is Nothing Then
                ' Releases only this process's reference to Excel; the workbook window stays open.
                If System.Runtime.InteropServices.Marshal.IsComObject(oExcel) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oExcel)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Whatever cell is clicked, the current cell moves to column 0 of that row and the whole row
    ''' is highlighted.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim myDataGridCell As DataGridCell
        With myDataGridCell
            .RowNumber = dgDatos.CurrentRowIndex
            .ColumnNumber = 0
        End With
        dgDatos.CurrentCell = myDataGridCell
        dgDatos.Select(myDataGridCell.RowNumber)
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' CveTipoBaja is not refreshed here; the leave-type combo handler updates it when its
        ' selection changes.
        If lcontinua Then
            CveEmpresa = cmbEmpresa.SelectedValue
            FiltraTiposBaja()
        End If
    End Sub

    Private Sub FiltraClasificacionBaja()

        Try
            ' The empty third argument is passed as is; the result rows feed the grid columns
            ' clave and descripcion.
            dtCLASIFICACIONBAJA = CLS_GENERAL.GetCatClasificacionBaja(CveEmpresa.Trim, CveTipoBaja.Trim, "")
            If Not dtCLASIFICACIONBAJA Is Nothing AndAlso dtCLASIFICACIONBAJA.Rows.Count > 0 Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dtCLASIFICACIONBAJA
                ' Highlights the first row so an immediate edit or delete has a row to act on.
                dgDatos.Select(0)
                btnEditar.Enabled = True
                btnBorrar.Enabled = True
                btnExcel.Enabled = True
            Else
                ' An empty result disables the grid and the edit, delete and export buttons but
                ' leaves Nuevo as it was, so a first record can still be added.
                dgDatos.Enabled = False
                dgDatos.DataSource = Nothing
                btnEditar.Enabled = False
                btnBorrar.Enabled = False
                btnExcel.Enabled = False
            End If

        Catch ex As Exception
            MessageBox.Show("FiltraClasificacionBaja : " & ex.Message)
        End Try

    End Sub

    Private Sub cmbTiposBajas_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTiposBajas.SelectedIndexChanged
        ' The row check keeps the handler from reading SelectedValue while the combo has nothing
        ' bound.
        If lcontinua AndAlso Not dtTIPOSDEBAJA Is Nothing AndAlso dtTIPOSDEBAJA.Rows.Count > 0 Then
            CveTipoBaja = cmbTiposBajas.SelectedValue
            FiltraClasificacionBaja()
        End If
    End Sub

    ''' <summary>
    ''' Fills a CLS_PARAMETROS audit record with date, time, user, executable and form name,
    ''' description and machine name, then inserts it. A failure only shows a message, so the delete
    ''' that triggered it is not undone.
    ''' </summary>
    Private Sub CreaBitacora()

        Try
            Dim myPar_ As New CLS_PARAMETROS

            ' Mid is 1-based; a 2100-character description keeps its first 2000 characters.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            myPar_.Bita_Fecha = Now.Date
            ' The time is stored as text in 24-hour format, for example 14:05:09.
            myPar_.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            myPar_.Bita_Usuario = gUSUARIO.Login.Trim
            myPar_.Bita_Ejecuta = Application.ExecutablePath + "   forma : " + Me.Name
            myPar_.Bita_Descripcion = _descripcionBITA
            myPar_.Bita_NombrePc = Environ("COMPUTERNAME")

            myPar_.InsertBitacoraUsuarios()

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try

    End Sub

    Private Sub LinkLabel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkLabel1.Click
        ' Sequence 0 asks for this screen's first help video.
        Ejecuta_Link_Video(0)
    End Sub

    Private Sub Ejecuta_Link_Video(ByVal Secuencia As Integer)

        Try
            Dim _Url As String                                                                 'Variable de Direccion de la Pantalla 
            Dim _Modulo As String
            Dim _Forma As String = Me.Name.Trim()

            _Modulo = System.IO.Path.GetFileName(Application.ExecutablePath)
            ' Drops the last four characters of the executable's file name, for example "ABC.exe"
            ' becomes "ABC". The result is the module key for the video lookup.
            _Modulo = Mid(_Modulo.Trim, 1, Len(_Modulo.Trim) - 4)


            _Url = CLS_CATALOGOS.GetLinkURLVideo(_Modulo.Trim, _Forma.Trim, Secuencia)

            ' An empty URL means no video is registered for this module and form, so a notice is
            ' shown instead.
            If _Url.Trim <> String.Empty Then
                System.Diagnostics.Process.Start("Iexplore.exe", _Url.Trim)
            Else
                MessageBox.Show("La Pantalla " + _Forma.Trim() + " no Cuenta con Video de Ayuda.", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If


        Catch ex As Exception

            ' Any failure, whether in the lookup or in starting the browser, shows the same
            ' generic message.
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub


End Class
End Namespace
