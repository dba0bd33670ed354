' A Windows Forms catalog screen that lists baja types per company and lets the user add, edit,
' delete and export them. On load it builds the grid columns, loads the companies for the
' logged-in user and fills the grid for the first company. Changing the company combo refills the
' grid only after loading has finished. Add and edit open NC680011 modally, and delete checks for
' references before removing rows from two tables and writing an audit entry. After each of these
' three actions the whole catalog is reloaded, and export copies the styled grid columns into a
' new Excel workbook through late-bound COM.
Imports ESPIRIT.FRAMEWORK
Imports LORVAVEX.ESPIRIT.COMUN
Imports LORVAVEX.ESPIRIT.FRAMEWORK
Imports LORVAVEX.ESPIRIT.PARAMETROS
Imports System.Data.SqlClient

Namespace ESPIRIT.CAPTURAS
Public Class NC680010

    ''' <summary>
    ''' Holds the last result of FiltraTiposBaja and is the table the grid is bound to.
    ''' </summary>
    Dim dtTIPOSDEBAJA As New DataTable
    Dim dtEMPRESA As New DataTable
    Dim bContinua As Boolean = True
    Dim txtCurrent As TextBox

    ''' <summary>
    ''' Stays False until Load completes, so SelectedIndexChanged events raised while TomaCatalogo
    ''' binds the combo during load do not run a second FiltraTiposBaja.
    ''' </summary>
    Dim lcontinua As Boolean = False

    ' informacion que se regresa del catalogo
    Dim CveTipoBaja As String

    ''' <summary>
    ''' Set by TomaValor and used only to build the audit text when a type is deleted.
    ''' </summary>
    Dim _desTipoBaja As String
    ''' <summary>
    ''' Key of the selected company, taken from the combo's CLAVE_COMPANIA value; it is passed to
    ''' NC680011 and to the delete queries.
    ''' </summary>
    Dim CveEmpresa As String

    ' determina que operacion hara el catalogo
    Dim Operacion As String
    ' usuario que se conecto
    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(value As String)
            _usuario = value
        End Set
    End Property
    Dim _usuario As String
    ''' <summary>
    ''' Audit text built in btnBorrar_Click and cut to 2000 characters in CreaBitacora.
    ''' </summary>
    Dim _descripcionBITA As String

    ''' <summary>
    ''' Columns are added to the table style before any data is bound, so the first binding already
    ''' shows them. If anything throws, lcontinua stays False and later combo changes will not
    ''' refilter the grid.
    ''' </summary>
    Private Sub NC680010_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Me.Show()
            SetTableStyle_()

            '' CARGA CATALOGOS GENERALES
            SetCatalogosGenerales()

            lcontinua = True

        Catch ex As Exception
            MessageBox.Show("NC680010_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
        Me.Dispose(True)
    End Sub
    Private Sub SetCatalogosGenerales()
        TomaCatalogo()
    End Sub


    ''' <summary>
    ''' Reloads the companies and always reselects the first one, so after add, edit or delete the
    ''' screen returns to the first company. With no companies every control, including the combo,
    ''' is disabled.
    ''' </summary>
    Private Sub TomaCatalogo()
        Try

            dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

            If dtEMPRESA IsNot Nothing AndAlso dtEMPRESA.Rows.Count > 0 Then
                Me.cmbEmpresa.DataSource = dtEMPRESA
                Me.cmbEmpresa.DisplayMember = "nombre_compania"
                Me.cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                Me.cmbEmpresa.SelectedIndex = 0
                HabilitaDesa(True)
                ' Read after SelectedIndex = 0, so this is the key of the first company row.
                CveEmpresa = cmbEmpresa.SelectedValue
                FiltraTiposBaja()
            Else
                HabilitaDesa(False)
            End If

        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only the grid, edit, delete and export are switched here; btnNuevo keeps its state, so a
    ''' company with no types can still receive its first one. This runs after HabilitaDesa(True)
    ''' and can disable those buttons again.
    ''' </summary>
    Private Sub FiltraTiposBaja()
        Try
            dtTIPOSDEBAJA = CLS_GENERAL.GetCatTiposBaja(CveEmpresa.Trim, "")

            If dtTIPOSDEBAJA IsNot Nothing AndAlso dtTIPOSDEBAJA.Rows.Count > 0 Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dtTIPOSDEBAJA
                ' Highlights the first row so the visible selection matches the current position
                ' that TomaValor reads.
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
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds three columns to the grid's existing first table style; only these mapped fields are
    ''' shown and exported. ReadOnly stops in-grid editing, so changes only go through NC680011.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            dgDatos.AllowNavigation = True

            Dim ts As DataGridTableStyle = dgDatos.TableStyles(0)
            Dim col As DataGridTextBoxColumn

            col = New DataGridTextBoxColumn
            col.MappingName = "clave"
            col.HeaderText = "Clave"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 60
            ts.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "descripcion"
            col.HeaderText = "Descripcion"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 227
            col.NullText = ""
            ts.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "DES_CAUSA"
            col.HeaderText = "Causa IMSS"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 150
            col.NullText = ""
            ts.GridColumnStyles.Add(col)

            ts.ReadOnly = True

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Reads the current row through the grid's CurrencyManager for the same DataSource and
    ''' DataMember pair, so it matches the highlighted row. When the grid is empty the previous key
    ''' and description are kept.
    ''' </summary>
    Private Sub TomaValor()
        Try
            Dim MyDataTable As DataTable
            MyDataTable = dgDatos.DataSource
            If Not MyDataTable Is Nothing AndAlso MyDataTable.Rows.Count > 0 Then

                Dim drv As DataRowView = dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current
                Dim f As DataRow = drv.Row
                CveTipoBaja = f.Item("clave")
                _desTipoBaja = f.Item("descripcion")
            End If
        Catch ex As Exception
            MessageBox.Show("TomaValor : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the dialog with operation "A" and an empty type key, then reloads the catalog after it
    ''' closes, whether or not anything was saved.
    ''' </summary>
    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        Operacion = "A"

        Dim frm As New NC680011 With {
            .Operacion = Operacion.Trim,
            .CveEmpresa = CveEmpresa.Trim,
            .CveTipoBaja = "",
            .usuario = gUSUARIO.Login
            }
        frm.ShowDialog()
        frm.Dispose()
        TomaCatalogo()
    End Sub

    ''' <summary>
    ''' Also wired to the grid's double click. It exits when nothing is bound, otherwise passes the
    ''' selected key with operation "E".
    ''' </summary>
    Private Sub btnEditar_Click(sender As Object, e As EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick
        If dgDatos.DataSource Is Nothing Then Exit Sub
        TomaValor()
        Operacion = "E"

        Dim frm As New NC680011 With {
            .Operacion = Operacion.Trim,
            .CveEmpresa = CveEmpresa.Trim,
            .CveTipoBaja = CveTipoBaja.Trim,
            .usuario = gUSUARIO.Login
            }
        frm.ShowDialog()
        frm.Dispose()
        TomaCatalogo()
    End Sub

    ''' <summary>
    ''' Deletes the highlighted type only when no document detail row refers to it for the selected
    ''' company.
    ''' </summary>
    Private Sub btnBorrar_Click(sender As Object, e As EventArgs) Handles btnBorrar.Click

        TomaValor()
        Operacion = "B"

        Dim sqlstr As String
        Dim cnn As SqlConnection
        Dim cmm As SqlCommand
        Dim dta As SqlDataAdapter
        Dim dtsDatos As New DataTable

        Try
            ' Joins document headers and details for the company and groups by the key, so at most
            ' one row comes back when the type is in use.
            sqlstr = "select d.cve145 from dbENC89 e inner join dbDET89 d on e.num_doc = d.num_doc "
            sqlstr = sqlstr & "where (e.clave_empresa = @cve_empresa) and (cve145 = @cve_baja) group by cve145"
            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmm = New SqlCommand
            cmm.Connection = cnn
            ' CommandTimeout is in seconds.
            cmm.CommandTimeout = 30000
            cmm.CommandType = CommandType.Text
            cmm.CommandText = sqlstr
            cmm.Parameters.AddWithValue("@cve_empresa", CveEmpresa.Trim)
            cmm.Parameters.AddWithValue("@cve_baja", CveTipoBaja.Trim)
            dta = New SqlDataAdapter(cmm)
            dta.Fill(dtsDatos)
            ' The query already filters by key, so any returned row means the type is referenced.
            ' Quotes are doubled for DataTable expression syntax, for example O'X becomes 'O''X'.
            If dtsDatos.Select("cve145 = '" & CveTipoBaja.Trim.Replace("'", "''") & "'").Length > 0 Then
                MessageBox.Show("El Tipo de Baja ya tiene referencias en trabajadores, no se puede borrar.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                ' Each statement below runs on its own newly opened connection, so the first
                ' delete is already committed when the second one runs.
                Call cnn.Close()
                cmm.Dispose()
                dtsDatos.Dispose()
                dta.Dispose()
                cnn.Dispose()

                ' Fill is used only to execute the DELETE, and no rows are expected back.
                sqlstr = "delete from dbENC10 where (cve23 = @cve_baja) and (cve_empresa = @cve_empresa)"
                cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cnn.Open()
                cmm = New SqlCommand
                cmm.Connection = cnn
                cmm.CommandTimeout = 180
                cmm.CommandType = CommandType.Text
                cmm.CommandText = sqlstr
                cmm.Parameters.AddWithValue("@cve_baja", CveTipoBaja.Trim)
                cmm.Parameters.AddWithValue("@cve_empresa", CveEmpresa.Trim)
                dta = New SqlDataAdapter(cmm)
                dta.Fill(dtsDatos)
                Call cnn.Close()
                cmm.Dispose()
                dtsDatos.Dispose()
                dta.Dispose()
                cnn.Dispose()

                sqlstr = "delete from dbENC84 where (cve351 = @cve_baja) and (cve_empresa = @cve_empresa)"
                cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cnn.Open()
                cmm = New SqlCommand
                cmm.Connection = cnn
                cmm.CommandTimeout = 180
                cmm.CommandType = CommandType.Text
                cmm.CommandText = sqlstr
                cmm.Parameters.AddWithValue("@cve_baja", CveTipoBaja.Trim)
                cmm.Parameters.AddWithValue("@cve_empresa", CveEmpresa.Trim)
                dta = New SqlDataAdapter(cmm)
                dta.Fill(dtsDatos)
                Call cnn.Close()
                cmm.Dispose()
                dtsDatos.Dispose()
                dta.Dispose()
                cnn.Dispose()

                ' Example result: "CATALOGO TIPOS DE BAJA, Operacion: BORRAR, Empresa: 01, Tipo de
                ' Baja: 5-X".
                _descripcionBITA = "CATALOGO TIPOS DE BAJA, Operacion: BORRAR"
                _descripcionBITA &= ", Empresa: " & CveEmpresa.Trim
                _descripcionBITA &= ", Tipo de Baja: " & CveTipoBaja.Trim & "-" & _desTipoBaja.Trim
                CreaBitacora()
                MessageBox.Show("Tipo de Baja borrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Clears the highlight on the deleted row before the grid is rebound.
                dgDatos.UnSelect(dgDatos.CurrentRowIndex)
                Call TomaCatalogo()
            End If

        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click  : " & ex.Message)
        Finally
            ' Runs on every path. On the delete path these objects were already closed and
            ' disposed, and closing a SqlConnection twice does not throw.
            If cnn IsNot Nothing Then Call cnn.Close()
            If cmm IsNot Nothing Then cmm.Dispose()
            dtsDatos.Dispose()
            If dta IsNot Nothing Then dta.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try

    End Sub


    ''' <summary>
    ''' The export runs on the UI thread, and these buttons are disabled meanwhile. Afterwards all
    ''' four are re-enabled, including edit and delete, whatever their earlier state.
    ''' </summary>
    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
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
    ''' Exports only the columns defined in the first table style, in style order, using header
    ''' texts for row 1 and mapping names to read values. The arrays hold up to 201 columns.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim hoja As Integer = 1
        Dim renglon As Integer = 0
        Dim rowData As DataRow
        Dim exApp
        Dim colNombre(200) As String
        Dim colMapping(200) As String
        Dim cuantasColumnas As Integer = 0
        Dim cRow As String
        Dim dgTableStyle As DataGridTableStyle
        Dim dgColumnStyle As DataGridColumnStyle

        Try

            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            Else
                dgTableStyle = Datos.TableStyles(0)
                If Not dgTableStyle Is Nothing Then
                    For Each dgColumnStyle In dgTableStyle.GridColumnStyles
                        colNombre(cuantasColumnas) = dgColumnStyle.HeaderText
                        colMapping(cuantasColumnas) = dgColumnStyle.MappingName
                        cuantasColumnas += 1
                    Next
                End If
            End If

            ' Late-bound COM, so Excel must be installed and members are resolved at run time.
            exApp = CreateObject("Excel.Application")
            With exApp
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' hoja is the worksheet row and renglon the column. With three columns, headers
                ' fill A1:C1 and data starts on row 2.
                For renglon = 0 To cuantasColumnas - 1
                    cRow = colNombre(renglon)
                    .Cells(hoja, renglon + 1).Value = cRow
                Next renglon

                hoja += 1

                ' Walks the DataTable's rows directly, so rows come out in table order, not any
                ' sort applied in the grid.
                For Each rowData In CType(Datos.DataSource, DataTable).Rows
                    renglon = 1
                    For renglon = 0 To cuantasColumnas - 1
                        .Cells(hoja, renglon + 1).Value = rowData(colMapping(renglon).Trim)
                    Next renglon
                    hoja += 1
                Next
                ' Excel is shown only once every cell has been written.
                exApp.Visible = True
            End With

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
            ' Quits Excel without save prompts only if it was never shown; a visible workbook is
            ' left to the user.
            If exApp IsNot Nothing AndAlso Not exApp.Visible Then
                exApp.DisplayAlerts = False
                exApp.Quit()
            End If
        Finally
            If exApp IsNot Nothing Then
                ' Releases this process's COM reference; a visible Excel instance stays open.
                If System.Runtime.InteropServices.Marshal.IsComObject(exApp) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(exApp)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Forces the current cell into column 0 and selects the whole row, so the grid behaves like
    ''' row selection.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(sender As Object, e As EventArgs) Handles dgDatos.CurrentCellChanged
        Dim mCell As DataGridCell
        mCell.RowNumber = Me.dgDatos.CurrentRowIndex
        mCell.ColumnNumber = 0
        Me.dgDatos.CurrentCell = mCell
        dgDatos.Select(mCell.RowNumber)
    End Sub

    ''' <summary>
    ''' Ignored until Load has finished, as described for lcontinua.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lcontinua = True Then
            CveEmpresa = cmbEmpresa.SelectedValue
            FiltraTiposBaja()
        End If
    End Sub
    ''' <summary>
    ''' Mid keeps at most the first 2000 characters. Date and 24-hour time are stored separately,
    ''' with the executable path, form name, login and machine name. A failure here is only shown
    ''' and does not undo the delete.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim Bitacora As New CLS_PARAMETROS
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            Bitacora.Bita_Fecha = Now.Date
            Bitacora.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            Bitacora.Bita_Usuario = gUSUARIO.Login.Trim
            Bitacora.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            Bitacora.Bita_Descripcion = _descripcionBITA
            Bitacora.Bita_NombrePc = Environ("COMPUTERNAME")
            Bitacora.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Enables or disables the combo, every action button except Cerrar, and the grid together.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        Me.cmbEmpresa.Enabled = Valor
        Me.btnNuevo.Enabled = Valor
        Me.btnEditar.Enabled = Valor
        Me.btnBorrar.Enabled = Valor
        Me.btnExcel.Enabled = Valor
        Me.dgDatos.Enabled = Valor
    End Sub


    Private Sub LinkLabel1_Click(sender As Object, e As EventArgs) Handles LinkLabel1.Click
        Call Ejecuta_Link_Video(Secuencia:=0)
    End Sub
    ''' <summary>
    ''' Drops the last four characters of the executable's file name, for example "APP.exe" becomes
    ''' "APP", then looks up a video URL by application, form name and sequence. An empty URL shows
    ''' a notice, and any exception shows a generic error.
    ''' </summary>
    Private Sub Ejecuta_Link_Video(ByVal Secuencia As Integer)
        Try
            Dim sPantalla As String
            Dim sUrl, sAplicativo As String
            sPantalla = Me.Name.Trim
            sAplicativo = System.IO.Path.GetFileName(Application.ExecutablePath)
            sAplicativo = Mid(sAplicativo.Trim, 1, Len(sAplicativo.Trim) - 4)
            sUrl = CLS_CATALOGOS.GetLinkURLVideo(sAplicativo.Trim, sPantalla.Trim, Secuencia)
            If sUrl.Trim <> String.Empty Then
                Process.Start("Iexplore.exe", sUrl.Trim)
            Else
                MessageBox.Show("La Pantalla " & sPantalla.Trim & " no Cuenta con Video de Ayuda.",
                                "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
End Namespace
