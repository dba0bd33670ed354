' Shows, for a chosen company group, a read-only grid of its companies and lets the user add,
' edit, delete, export to Excel or open a help video. Load styles the grid, fills the group combo
' and loads that group's companies, and only then sets bContinua, so later combo changes reload
' the grid. Before edit or delete, TomaValor copies the key and description of the grid's current
' row into CveEmpresa and _desEmpresa. Add and edit open NC560011 as a modal dialog. A delete is
' refused when employee rows still point at the company, and a successful one is written to the
' user log. After each dialog or delete, the grid is reloaded and the combo is set back to the
' group saved in _ValorSelec.
Imports System
Imports System.IO
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Globalization.CultureInfo
Imports LORVAVEX.EFORWARDII.ADN.Entidades
Imports LORVAVEX.EFORWARDII.ADN.Datos

Namespace ESPIRIT.CAPTURAS
Public Class NC560010

    ''' <summary>
    ''' Companies of the current group; it is bound as the grid's DataSource, which TomaValor and
    ''' the Excel export read back.
    ''' </summary>
    Private dtEMPRESAS As New DataTable
    Private dtGRUPOS As New DataTable
    ''' <summary>
    ''' Stays False until Load has finished, so the SelectedIndexChanged events raised while the
    ''' combo is being bound do not call TomaCatalogo.
    ''' </summary>
    Private bContinua As Boolean = False
    Private txtCurrent As System.Windows.Forms.TextBox
    Private bCambio As Boolean = False


    ''' <summary>
    ''' Set only by TomaValor from the current grid row; CveEmpresa stays Nothing until a row has
    ''' been read, which btnEditar_Click checks.
    ''' </summary>
    Dim CveEmpresa, _desEmpresa As String
    Dim CveGrupo As String
    ''' <summary>
    ''' Mode code sent to NC560011: "A" for new, "E" for edit; btnBorrar_Click sets "B".
    ''' </summary>
    Dim Operacion As String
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
    ''' Trimmed group key saved before a dialog or delete, so the combo can be reselected after the
    ''' grid has been reloaded.
    ''' </summary>
    Private _ValorSelec As String

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region

    Private Sub NC560010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Show()
            Call SetTableStyle_()
            Call Me.SetCatalogosGenerales()
            bContinua = True
        Catch ex As Exception
            MessageBox.Show("NC560010_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Dispose(True)
    End Sub

    ''' <summary>
    ''' Loads every group (empty filter). When there are none, the combo and the new, edit, delete
    ''' and export buttons are disabled and no company list is loaded.
    ''' </summary>
    Private Sub SetCatalogosGenerales()
        dtGRUPOS = CLS_GENERAL.GetCatGrupos("")
        If dtGRUPOS IsNot Nothing AndAlso dtGRUPOS.Rows.Count > 0 Then
            cmbGrupos.Enabled = True
            cmbGrupos.DataSource = dtGRUPOS
            cmbGrupos.DisplayMember = "NOMBRE"
            cmbGrupos.ValueMember = "CLAVE"
            ' This raises SelectedIndexChanged, but bContinua is still False during Load, so the
            ' grid is loaded by the explicit TomaCatalogo call below instead.
            cmbGrupos.SelectedIndex = 0
            CveGrupo = cmbGrupos.SelectedValue
            btnNuevo.Enabled = True
            btnEditar.Enabled = True
            btnBorrar.Enabled = True
            btnExcel.Enabled = True
            Call Me.TomaCatalogo()
        Else
            cmbGrupos.Enabled = False
            cmbGrupos.DataSource = Nothing
            btnNuevo.Enabled = False
            btnEditar.Enabled = False
            btnBorrar.Enabled = False
            btnExcel.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Reads the group from the combo each time instead of trusting CveGrupo. An empty result
    ''' disables edit, delete and export but leaves Nuevo enabled, so a first company can still be
    ''' added.
    ''' </summary>
    Private Sub TomaCatalogo()
        Try
            CveGrupo = cmbGrupos.SelectedValue
            dtEMPRESAS = CLS_GENERAL.GetCatEmpresasByGrupo("*", CveGrupo.Trim)
            If dtEMPRESAS IsNot Nothing AndAlso dtEMPRESAS.Rows.Count > 0 Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dtEMPRESAS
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
    ''' Adds three columns to the grid's existing first table style. Their MappingName values must
    ''' match the column names returned by GetCatEmpresasByGrupo, because TomaValor and
    ''' ExportaDataGridToExcel read the data by these names.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            'Se le indica que se van a manejar estilos al datagrid.
            dgDatos.AllowNavigation = True
            'Se declaran las propiedades: mappingname= consulta para recupear información a partir de un catalogo,  headertext= nombre de las columnas que aparecen en el grid;
            'alignment= alineamiento con respecto a su celda;width=  las dimensiones de cada columna
            Dim ts As System.Windows.Forms.DataGridTableStyle = dgDatos.TableStyles(0)
            Dim column1 As New System.Windows.Forms.DataGridTextBoxColumn
            column1.MappingName = "cve153"
            column1.HeaderText = "Clave"
            column1.Alignment = HorizontalAlignment.Left
            column1.Width = 60
            ts.GridColumnStyles.Add(column1)

            column1 = New System.Windows.Forms.DataGridTextBoxColumn
            column1.MappingName = "txt204"
            column1.HeaderText = "Descripcion"
            column1.Alignment = HorizontalAlignment.Left
            column1.Width = 400
            column1.NullText = ""
            ts.GridColumnStyles.Add(column1)

            column1 = New System.Windows.Forms.DataGridTextBoxColumn
            column1.MappingName = "txt205"
            column1.HeaderText = "R.F.C."
            column1.Alignment = HorizontalAlignment.Left
            column1.Width = 100
            column1.NullText = ""
            ts.GridColumnStyles.Add(column1)

            ts.ReadOnly = True
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Gets the row through the grid's BindingContext Current, so it follows the row the user is
    ''' on. With no rows, CveEmpresa and _desEmpresa keep their previous values.
    ''' </summary>
    Private Sub TomaValor()
        Try
            Dim dtAuxiliar As DataTable
            Dim row As DataRow

            dtAuxiliar = CType(dgDatos.DataSource, DataTable)
            If dtAuxiliar IsNot Nothing AndAlso dtAuxiliar.Rows.Count > 0 Then
                row = CType(Me.dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current, DataRowView).Row()
                CveEmpresa = row.Item("cve153")
                _desEmpresa = row.Item("txt204")
            End If
        Catch ex As Exception
            MessageBox.Show("TomaValor : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' New company: an empty key is passed with the current group. Once the dialog closes, the grid
    ''' is reloaded and the saved group is reselected.
    ''' </summary>
    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        Operacion = "A"
        _ValorSelec = CveGrupo.Trim
        Dim frm As New NC560011()
        frm.Operacion = Operacion.Trim
        frm.CveEmpresa = ""
        frm.usuario = gUSUARIO.Login
        frm.CveGrupo = CveGrupo
        frm.ShowDialog()
        frm.Dispose()
        Call Me.TomaCatalogo()
        ' If this value differs from the current one, SelectedIndexChanged fires and TomaCatalogo
        ' runs again.
        cmbGrupos.SelectedValue = _ValorSelec.Trim
    End Sub

    ''' <summary>
    ''' Handles both the grid's double-click and the edit button. It leaves when the grid has no
    ''' data or no company key has been read yet.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgDatos.DoubleClick, btnEditar.Click
        Call Me.TomaValor()
        If dgDatos.DataSource Is Nothing OrElse CveEmpresa Is Nothing Then Exit Sub
        Operacion = "E"
        _ValorSelec = CveGrupo.Trim
        Dim frm As New NC560011()
        frm.Operacion = Operacion.Trim
        frm.CveEmpresa = CveEmpresa.Trim
        frm.usuario = gUSUARIO.Login
        frm.CveGrupo = CveGrupo
        frm.ShowDialog()
        frm.Dispose()
        Call Me.TomaCatalogo()
        cmbGrupos.SelectedValue = _ValorSelec.Trim
    End Sub

    ''' <summary>
    ''' Deletes the current company in two steps, each on its own connection. It first looks for the
    ''' key in dbENC77.cve340, where GROUP BY returns at most one row. Only if nothing is found does
    ''' it delete from dbENC102 by cve153, then log the action and reload the grid.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Dim sSql As String
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Call Me.TomaValor()
        Operacion = "B"
        Dim dt As New DataTable
        _ValorSelec = CveGrupo.Trim
        Try
            sSql = "select cve340 from dbENC77 where (cve340 = @cve340)" & " group by cve340"
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = System.Data.CommandType.Text
            cmd.CommandText = sSql
            cmd.Parameters.AddWithValue("@cve340", CveEmpresa.Trim)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            ' Any returned row means employee records still reference the company, so the delete
            ' is refused and only the message is shown.
            If dt.Select("cve340 = '" & CveEmpresa.Trim & "'").Length > 0 Then
                MessageBox.Show("La empresa tiene referencias en empleados, no se puede borrar." & "", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                ' The lookup connection and objects are released before the delete opens a new
                ' connection; the Finally block releases them again.
                cn.Close() : cmd.Dispose() : dt.Dispose() : da.Dispose() : cn.Dispose()
                sSql = "delete from dbENC102 where (cve153 = @cve153)"
                cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()
                cmd = New SqlCommand
                cmd.Connection = cn
                cmd.CommandTimeout = 180
                cmd.CommandType = System.Data.CommandType.Text
                cmd.CommandText = sSql
                cmd.Parameters.AddWithValue("@cve153", CveEmpresa.Trim)
                da = New SqlDataAdapter(cmd)
                ' Fill is used here only to execute the DELETE statement; the statement returns no
                ' rows to the table.
                da.Fill(dt)

                'Libera recursos.
                cn.Close() : cmd.Dispose() : dt.Dispose() : da.Dispose() : cn.Dispose()

                'Crea la bitacora
                _descripcionBITA = "CATALOGO EMPRESAS, Operacion: BORRAR"
                ' Log text holds the company key and description read by TomaValor, for example
                ' "CATALOGO EMPRESAS, Operacion: BORRAR, Empresa: 01-NAME".
                _descripcionBITA &= ", Empresa: " & CveEmpresa.Trim & "-" & _desEmpresa.Trim
                Call Me.CreaBitacora()
                MessageBox.Show("Empresa Borrada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                dgDatos.UnSelect(dgDatos.CurrentRowIndex)
                Call Me.TomaCatalogo()
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click  : " & ex.Message)
        Finally
            cn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
        ' Runs whether the delete succeeded, was refused or failed, so the combo always returns to
        ' the saved group.
        cmbGrupos.SelectedValue = _ValorSelec.Trim
    End Sub

    ''' <summary>
    ''' Disables the other action buttons while Excel is being filled and enables them again
    ''' afterwards, whatever the grid holds then.
    ''' </summary>
    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        btnNuevo.Enabled = False
        btnEditar.Enabled = False
        btnBorrar.Enabled = False
        btnCerrar.Enabled = False

        Call Me.ExportaDataGridToExcel(dgDatos)

        btnNuevo.Enabled = True
        btnEditar.Enabled = True
        btnBorrar.Enabled = True
        btnCerrar.Enabled = True
    End Sub

    ''' <summary>
    ''' Uses late-bound COM to Excel. Row 1 receives the header text of each column style in the
    ''' grid's first table style. Each data row then goes to the next sheet row, looked up by the
    ''' style's MappingName. The caption and field arrays hold 201 entries, which caps the number of
    ''' styled columns.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As System.Windows.Forms.DataGrid)

        Dim Renglon As Integer = 1
        Dim Rw As DataRow
        Dim Excel, xlsheet As Object
        Dim Columna As Integer = 0

        Dim columnasCaption As String() = New String(200) {}
        Dim columnasDataField As String() = New String(200) {}
        Dim ColumnCaption As String

        Try
            'Si el datagrid no tiene datos, se le indica al usuario.
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            'Envio los títulos de las columnas
            Dim gridColumnas As Integer = 0
            If Datos.TableStyles.Item(0) IsNot Nothing Then
                With Datos.TableStyles.Item(0)
                    For Each Gridcol As DataGridColumnStyle In .GridColumnStyles
                        columnasCaption(gridColumnas) = Gridcol.HeaderText
                        columnasDataField(gridColumnas) = Gridcol.MappingName
                        gridColumnas = gridColumnas + 1
                    Next
                End With
            End If

            'Creando los componentes de Excel.
            Excel = CreateObject("Excel.Application")
            With Excel
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()

                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Sheet columns are 1-based: with the three styles from SetTableStyle_, "Clave",
                ' "Descripcion" and "R.F.C." go to A1, B1 and C1, and the first company goes to
                ' row 2.
                For Columna = 0 To gridColumnas - 1
                    ColumnCaption = columnasCaption(Columna)
                    .Cells(Renglon, Columna + 1).Value = ColumnCaption
                Next

                Renglon = Renglon + 1

                'Exporta a Excel, uno por uno los datos entregados por la consulta
                For Each Rw In CType(Datos.DataSource, DataTable).Rows
                    ' This value is overwritten straight away by the For loop on the next line.
                    Columna = 1 'Reset de la Fila
                    For Columna = 0 To gridColumnas - 1
                        .Cells(Renglon, Columna + 1).Value = Rw.Item(columnasDataField(Columna).Trim)
                    Next Columna
                    Renglon = Renglon + 1 ' Para cambiar de fila
                Next
            End With

            'Inico de la oportunidad para el usuario.
            Excel.Visible = True
            xlsheet = Nothing

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            If Excel IsNot Nothing Then
                If System.Runtime.InteropServices.Marshal.IsComObject(Excel) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(Excel)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Moves the current cell to column 0 of the same row and selects the whole row, so a click on
    ''' any cell highlights the full company row.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim oGridCell As DataGridCell
        oGridCell.RowNumber = dgDatos.CurrentRowIndex
        oGridCell.ColumnNumber = 0
        dgDatos.CurrentCell = oGridCell
        dgDatos.Select(oGridCell.RowNumber)
    End Sub

    ''' <summary>
    ''' Reloads the grid for the newly chosen group, but only after Load has set bContinua.
    ''' </summary>
    Private Sub cmbGrupos_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbGrupos.SelectedIndexChanged
        If bContinua = True Then
            Call TomaCatalogo()
        End If
    End Sub


    ''' <summary>
    ''' Builds one log record: the description cut to 2000 characters with Mid, today's date, a
    ''' 24-hour HH:mm:ss time, the user login, the executable path plus form name, and the
    ''' COMPUTERNAME environment value. Errors are only shown, so an earlier delete stays in place
    ''' even if logging fails.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim ocBit As New CLS_PARAMETROS
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            ocBit.Bita_Fecha = Now.Date
            ocBit.Bita_Hora = Format(DateAndTime.Now, "HH:mm:ss")
            ocBit.Bita_Usuario = gUSUARIO.Login.Trim
            ocBit.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            ocBit.Bita_Descripcion = _descripcionBITA
            ocBit.Bita_NombrePc = Environ("COMPUTERNAME")
            ocBit.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    Private Sub LinkLabel1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LinkLabel1.Click
        Call Ejecuta_Link_Video(0)
    End Sub

    ''' <summary>
    ''' Takes the executable's file name without its last four characters (e.g. "APP.exe" becomes
    ''' "APP"). Together with the form name and Secuencia, this looks up a help video URL, which
    ''' opens in Internet Explorer. An empty URL shows a warning; any exception shows a generic
    ''' error.
    ''' </summary>
    Private Sub Ejecuta_Link_Video(ByVal Secuencia As Integer)
        Try
            Dim link As String
            Dim frma As String = Me.Name.Trim
            Dim movie As String = Path.GetFileName(Application.ExecutablePath)
            movie = Mid(movie.Trim, 1, Len(movie.Trim) - 4)

            link = CLS_CATALOGOS.GetLinkURLVideo(movie.Trim, frma.Trim, Secuencia)
            If link.Trim <> String.Empty Then
                Process.Start("Iexplore.exe", link.Trim)
            Else
                MessageBox.Show("La Pantalla " & frma.Trim & " no Cuenta con Video de Ayuda.", "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

        Catch
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
End Namespace
