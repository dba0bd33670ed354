' A Windows Forms screen that lists the change reasons of one company in a grid and lets the user
' add, edit and delete them, export the grid to Excel and open a help video. On load it styles the
' grid, fills the company combo from a per-user catalog, selects the first company and loads its
' reasons. Adding and editing open NC670011 modally, and deleting runs SQL directly. Each of these
' reloads the whole catalog afterwards. The company key, reason key and description are kept in
' fields between calls, so TomaValor must run before any action that uses the current row.
Imports System.Data.SqlClient
Imports System.Linq
Namespace ESPIRIT.CAPTURAS
Public Class NC670010

#Region "Declaraciones"

    ''' <summary>
    ''' Reasons of the current company; it becomes the grid's DataSource, so TomaValor and the Excel
    ''' export read from it.
    ''' </summary>
    Private dtMOTIVOSCAMBIOS As New DataTable
    ''' <summary>
    ''' Companies allowed for the logged-in user, bound to cmbEmpresa with nombre_compania shown and
    ''' CLAVE_COMPANIA as the value.
    ''' </summary>
    Private dtEMPRESA As New DataTable
    Private bContinua As Boolean = True
    Private txtCurrent As TextBox
    ''' <summary>
    ''' Stays False until the Load handler finishes, so cmbEmpresa_SelectedIndexChanged ignores the
    ''' combo events raised while TomaCatalogo binds it during load.
    ''' </summary>
    Private lcontinua As Boolean = False
    ''' <summary>
    ''' Key of the reason in the current grid row, set only by TomaValor; it stays Nothing until a
    ''' row has been read, and btnEditar_Click relies on that to do nothing.
    ''' </summary>
    Private CveMotivo As String
    Private _desMotivo As String
    ''' <summary>
    ''' Selected company key, passed to the reason query, to NC670011 and to both delete statements.
    ''' </summary>
    Private CveEmpresa As String
    ''' <summary>
    ''' Set to "A" by the new handler, "E" by the edit handler and "B" by the delete handler; only
    ''' the first two pass it on to NC670011.
    ''' </summary>
    Private Operacion As String
    Private Clave_Concepto As String
    Property usuario As String
    ''' <summary>
    ''' Audit text built in btnBorrar_Click and cut to 2000 characters by CreaBitacora.
    ''' </summary>
    Private _descripcionBITA As String
#End Region

#Region "Eventos"

    Private Sub NC670010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' The form is shown before the catalog queries run; column styles are added before any
            ' data is bound, and lcontinua is set only after both steps succeed.
            Me.Show()
            SetTableStyle_()
            SetCatalogosGenerales()
            lcontinua = True
        Catch ex As Exception
            MessageBox.Show("NC670010_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
        Me.Dispose(True)

    End Sub

#End Region

#Region "Inicialización"

    Private Sub SetCatalogosGenerales()
        Call TomaCatalogo()
    End Sub

    Private Sub TomaCatalogo()
        Try
            ' If the user has no companies, HabilitaDesa(False) disables the combo, the grid and
            ' all action buttons, leaving only close and the video link.
            dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
            If dtEMPRESA IsNot Nothing AndAlso dtEMPRESA.Rows.Count > 0 Then
                cmbEmpresa.DataSource = dtEMPRESA
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                ' Every call, including the reloads after add, edit and delete, returns the combo
                ' to the first company rather than the one the user had chosen.
                cmbEmpresa.SelectedIndex = 0
                Call HabilitaDesa(True)
                ' Read right after SelectedIndex is set, so CveEmpresa holds CLAVE_COMPANIA of the
                ' first company row.
                CveEmpresa = cmbEmpresa.SelectedValue
                Call FiltraMotivos()
            Else
                Call HabilitaDesa(False)
            End If
        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try
    End Sub

    Private Sub FiltraMotivos()
        Try
            dtMOTIVOSCAMBIOS = CLS_GENERAL.GetCatMotivosCambio(CveEmpresa.Trim, "")
            ' With no reasons, the grid is unbound and edit, delete and export are disabled, but
            ' new stays enabled so a first reason can still be added.
            If dtMOTIVOSCAMBIOS IsNot Nothing AndAlso dtMOTIVOSCAMBIOS.Rows.Count > 0 Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dtMOTIVOSCAMBIOS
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

    Private Sub SetTableStyle_()
        Try
            dgDatos.AllowNavigation = True

            Dim tsConceptos As DataGridTableStyle
            ' Assumes a table style already exists at index 0; otherwise the exception is caught
            ' and shown, and no columns are styled.
            tsConceptos = dgDatos.TableStyles(0)

            Dim cs As DataGridTextBoxColumn
            cs = New DataGridTextBoxColumn()
            cs.MappingName = "clave"
            cs.HeaderText = "Clave"
            cs.Alignment = HorizontalAlignment.Left
            cs.Width = 60
            tsConceptos.GridColumnStyles.Add(cs)

            cs = New DataGridTextBoxColumn()
            cs.MappingName = "descripcion"
            cs.HeaderText = "Descripcion"
            cs.Alignment = HorizontalAlignment.Left
            cs.Width = 227
            ' Null descriptions display as blank instead of the grid's default null text.
            cs.NullText = ""
            tsConceptos.GridColumnStyles.Add(cs)

            ' The grid is read-only; reasons change only through NC670011 or the delete button.
            tsConceptos.ReadOnly = True

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "Captura Datos"

    Private Sub TomaValor()
        Try
            Dim datosValidos As DataTable
            datosValidos = dgDatos.DataSource
            If datosValidos IsNot Nothing AndAlso datosValidos.Rows.Count > 0 Then
                ' The row comes from the grid's CurrencyManager, so it follows the grid's current
                ' position. With an empty or unbound grid, CveMotivo and _desMotivo keep their
                ' previous values.
                Dim c As DataRow = CType(CType(Me.dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember), CurrencyManager).Current, DataRowView).Row
                CveMotivo = c.Item("clave")
                _desMotivo = c.Item("descripcion")
            End If
        Catch ex As Exception
            MessageBox.Show("TomaValor : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "Agregar/Modificar/Borrar"

    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        Dim fMotivoCambio As NC670011
        Operacion = "A"
        fMotivoCambio = New NC670011
        With fMotivoCambio
            .Operacion = Operacion.Trim
            .CveEmpresa = CveEmpresa.Trim
            ' A new reason starts with an empty key; once the modal dialog closes, the form is
            ' disposed and TomaCatalogo reloads the list.
            .CveMotivo = ""
            .usuario = gUSUARIO.Login
            .ShowDialog()
            .Dispose()
        End With
        Call TomaCatalogo()
    End Sub

    ''' <summary>
    ''' Also runs on a double-click in the grid.
    ''' </summary>
    Private Sub btnEditar_Click(sender As Object, e As EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick
        Call TomaValor()
        If CveMotivo Is Nothing Then Exit Sub
        Dim fMotive As NC670011
        Operacion = "E"
        fMotive = New NC670011
        With fMotive
            .Operacion = Operacion.Trim
            .CveEmpresa = CveEmpresa.Trim
            .CveMotivo = CveMotivo.Trim
            .usuario = gUSUARIO.Login
            .ShowDialog()
            .Dispose()
        End With
        Call TomaCatalogo()
    End Sub

    Private Sub btnBorrar_Click(sender As Object, e As EventArgs) Handles btnBorrar.Click
        Call TomaValor()
        Operacion = "B"
        Dim str_Sql As String
        Dim sqlCnn As SqlConnection
        Dim sqlCmd As SqlCommand
        Dim sqlDat As SqlDataAdapter
        Dim dtConcepto As New DataTable
        Try

            ' Looks for rows in dbDET89, joined to dbENC89 by num_doc, that belong to this company
            ' and carry this reason key in cve355. GROUP BY returns at most one row for the key.
            str_Sql = "select d.cve355 from dbENC89 e inner join dbDET89 d on e.num_doc = d.num_doc "
            str_Sql = str_Sql + "where (e.clave_empresa = @clave_empresa) and (cve355 = @cve355) group by cve355"
            sqlCnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlCnn.Open()
            sqlCmd = New SqlCommand
            sqlCmd.Connection = sqlCnn
            sqlCmd.CommandTimeout = 30000
            sqlCmd.CommandType = CommandType.Text
            sqlCmd.CommandText = str_Sql
            sqlCmd.Parameters.AddWithValue("@clave_empresa", CveEmpresa.Trim)
            sqlCmd.Parameters.AddWithValue("@cve355", CveMotivo.Trim)
            sqlDat = New SqlDataAdapter(sqlCmd)
            sqlDat.Fill(dtConcepto)

            ' The key is escaped for DataTable.Select by doubling quotes, so O'B becomes 'O''B'.
            ' Because the query already filters on the key, any row found blocks the delete.
            If dtConcepto.Select("cve355 = '" + CveMotivo.Trim.Replace("'", "''") + "'").Length > 0 Then
                MessageBox.Show("El Motivo de Cambio ya tiene referencias en trabajadores, no se puede borrar.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Else
                ' The lookup's connection and objects are released before a new connection is
                ' opened for the delete.
                sqlCnn.Close()
                sqlCmd.Dispose()
                dtConcepto.Dispose()
                sqlDat.Dispose()
                sqlCnn.Dispose()


                str_Sql = "delete from dbENC105 where (cve154 = @cve154) and (cve_empresa = @cve_empresa)"
                sqlCnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                sqlCnn.Open()
                sqlCmd = New SqlCommand
                sqlCmd.Connection = sqlCnn
                sqlCmd.CommandTimeout = 180
                sqlCmd.CommandType = CommandType.Text
                sqlCmd.CommandText = str_Sql
                sqlCmd.Parameters.AddWithValue("@cve154", CveMotivo.Trim)
                sqlCmd.Parameters.AddWithValue("@cve_empresa", CveEmpresa.Trim)
                sqlDat = New SqlDataAdapter(sqlCmd)
                ' Fill is used here to execute the DELETE; no rows come back into dtConcepto.
                sqlDat.Fill(dtConcepto)

                sqlCnn.Close()
                sqlCmd.Dispose()
                dtConcepto.Dispose()
                sqlDat.Dispose()
                sqlCnn.Dispose()

                ' Example audit text: "CATALOGO TIPOS DE CAMBIO, Operacion: BORRAR, Empresa: 01,
                ' Tipo de Cambio: 05-<description>".
                _descripcionBITA = "CATALOGO TIPOS DE CAMBIO, Operacion: BORRAR"
                _descripcionBITA += ", Empresa: " + CveEmpresa.Trim
                _descripcionBITA += ", Tipo de Cambio: " + CveMotivo.Trim + "-" + _desMotivo.Trim

                CreaBitacora()
                MessageBox.Show("Motivo de Cambio borrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' The deleted row is unselected before TomaCatalogo rebinds the grid.
                dgDatos.UnSelect(dgDatos.CurrentRowIndex)
                Call TomaCatalogo()
            End If

        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click  : " & ex.Message)
        Finally
            ' Runs on every path, including the blocked-delete branch, where the lookup connection
            ' was never closed earlier.
            If sqlCnn IsNot Nothing Then sqlCnn.Close()
            If sqlCmd IsNot Nothing Then sqlCmd.Dispose()
            dtConcepto.Dispose()
            If sqlDat IsNot Nothing Then sqlDat.Dispose()
            If sqlCnn IsNot Nothing Then sqlCnn.Dispose()
        End Try
    End Sub

#End Region

#Region "Excel"

    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        ' New, edit, delete and close are locked while Excel is filled. Afterwards all four are
        ' re-enabled, whatever their state was before.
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
    ''' Drives Excel through late binding. Row 1 gets each column style's HeaderText, and each
    ''' DataTable row then fills one sheet row by the style's MappingName. With the two styles set
    ''' in SetTableStyle_, A1 is "Clave", B1 is "Descripcion" and data starts at row 2. The arrays
    ''' hold up to 201 columns.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim nRow As Integer
        Dim cellBase As Integer
        Dim aEncab(200) As String
        Dim aNomCol(200) As String
        Dim Table As DataTable
        Dim rowdatos As DataRow
        Dim oXLApp As Object
        Dim nameCol As String
        Dim t0 As DataGridTableStyle
        Dim t1 As DataGridColumnStyle
        Dim totalRows As Integer
        Dim totalCols As Int32
        Dim x As Integer
        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            nRow = 1
            cellBase = 0
            totalCols = 0
            '-- Tomamos los encabezados y nombres de las columnas
            If Not Datos.TableStyles(0) Is Nothing Then
                t0 = Datos.TableStyles(0)
                For Each t1 In t0.GridColumnStyles
                    aEncab(totalCols) = t1.HeaderText
                    aNomCol(totalCols) = t1.MappingName
                    totalCols += 1
                Next
            End If

            '-- Definimos el libro y nos vamos a establecer la primera hoja
            oXLApp = CreateObject("Excel.Application")
            With oXLApp
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                ' The prompt appears after the workbook exists but before any cell is written.
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
                For i As Int32 = 0 To totalCols - 1
                    nameCol = aEncab(i)
                    .Cells(nRow, i + 1).Value = nameCol
                Next
                nRow = nRow + 1

                ' Rows are read from the DataTable in table order, not in the grid's display
                ' order.
                For Each rowdatos In CType(Datos.DataSource, DataTable).Rows
                    x = 1
                    For j As Int32 = 0 To totalCols - 1
                        .Cells(nRow, j + 1).Value = rowdatos.Item(aNomCol(j).Trim)
                    Next
                    nRow = nRow + 1
                Next
                ' Excel becomes visible only after every cell is written; the finally block
                ' releases the COM reference without closing Excel, so the workbook stays open for
                ' the user.
                oXLApp.Visible = True
            End With
        Catch oExcep As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & oExcep.Message)
        Finally
            If oXLApp IsNot Nothing Then
                If System.Runtime.InteropServices.Marshal.IsComObject(oXLApp) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oXLApp)
            End If
        End Try
    End Sub

    Private Sub dgDatos_CurrentCellChanged(sender As Object, e As EventArgs) Handles dgDatos.CurrentCellChanged
        Dim oCell As DataGridCell
        ' Whatever cell the user clicks, the current cell moves to column 0 of that row and the
        ' whole row is highlighted.
        oCell.RowNumber = dgDatos.CurrentRowIndex
        oCell.ColumnNumber = 0
        dgDatos.CurrentCell = oCell
        dgDatos.Select(oCell.RowNumber)
    End Sub

#End Region

#Region "Cambio empresa"

    Private Sub cmbEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Skipped during load, since TomaCatalogo already sets CveEmpresa and calls FiltraMotivos
        ' itself.
        If lcontinua Then
            CveEmpresa = cmbEmpresa.SelectedValue
            Call FiltraMotivos()
        End If
    End Sub

#End Region

#Region "Bitacora"

    Private Sub CreaBitacora()
        Try
            Dim bitaadd As New CLS_PARAMETROS
            ' Mid keeps the first 2000 characters; shorter text is unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            bitaadd.Bita_Fecha = Now.Date
            ' The date and a 24-hour time string are stored separately, for example 14:05:09.
            bitaadd.Bita_Hora = Format(System.DateTime.Now, "HH:mm:ss")
            bitaadd.Bita_Usuario = gUSUARIO.Login.Trim
            bitaadd.Bita_Ejecuta = Application.ExecutablePath + "   forma : " + Me.Name
            bitaadd.Bita_Descripcion = _descripcionBITA
            bitaadd.Bita_NombrePc = Environ("COMPUTERNAME")
            bitaadd.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
#End Region

#Region "Manejo Botones"

    Private Sub HabilitaDesa(Valor As Boolean)
        ' Turns the combo, grid and all action buttons on or off together; close and the video
        ' link are left alone.
        cmbEmpresa.Enabled = Valor
        btnNuevo.Enabled = Valor
        btnEditar.Enabled = Valor
        btnBorrar.Enabled = Valor
        btnExcel.Enabled = Valor
        dgDatos.Enabled = Valor
    End Sub

#End Region

#Region "Link Video"

    Private Sub LinkLabel1_Click(sender As Object, e As EventArgs) Handles LinkLabel1.Click
        Call Ejecuta_Link_Video(0)
    End Sub

    ''' <summary>
    ''' Looks up the help URL by executable name, form name and sequence number, then opens it in
    ''' Iexplore.exe. An empty result shows a notice that the form has no video, and any exception
    ''' shows a generic error.
    ''' </summary>
    Private Sub Ejecuta_Link_Video(Secuencia As Integer)
        Dim xSql As String
        Dim xPantalla As String
        Dim xModulo As String
        Try
            xPantalla = Me.Name.Trim
            xModulo = System.IO.Path.GetFileName(System.Windows.Forms.Application.ExecutablePath)
            ' Removes the last four characters of the file name, so "App.exe" becomes "App".
            xModulo = Mid(xModulo.Trim, 1, Len(xModulo.Trim) - 4)
            xSql = CLS_CATALOGOS.GetLinkURLVideo(xModulo.Trim, xPantalla.Trim, Secuencia)

            If Not xSql.Trim = String.Empty Then

                Call System.Diagnostics.Process.Start("Iexplore.exe", xSql.Trim)

            Else
                MessageBox.Show("La Pantalla " & xPantalla.Trim & " no Cuenta con Video de Ayuda.", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch abc As Exception
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

End Class
End Namespace
