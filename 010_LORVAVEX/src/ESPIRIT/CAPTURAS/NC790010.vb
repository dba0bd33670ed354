' Windows Forms screen that lists the fideicomiso catalog of the company chosen in a combo box and
' lets the user add, edit, delete and export those entries to Excel. On load, the grid columns are
' built first, then the company combo is filled, which in turn loads the fideicomiso grid through
' FiltraFideicomisos. Add and edit open NC790011 as a modal dialog and reload the grid when it
' closes. Delete first looks for references in dbENC1, then deletes from dbCATFIDEICOMISOS and
' writes an audit entry. CveEmpresa holds the current company key that every operation reads.
Imports System.Data.SqlClient
Namespace ESPIRIT.CAPTURAS
Public Class NC790010
    Private dtFIDEICOMISOS As New DataTable
    Private dtEMPRESA As New DataTable
    Private bContinua As Boolean = True
    Private txtCurrent As TextBox
    ''' <summary>
    ''' Stays False until load finishes, so combo selection changes raised while the combo is first
    ''' being bound do not trigger a reload.
    ''' </summary>
    Private lcontinua As Boolean = False
    ''' <summary>
    ''' Key and description of the grid's current row, copied by TomaValor before edit or delete.
    ''' </summary>
    Private CveFideicomiso As String
    Private _desFideicomiso As String
    Private CveEmpresa As String
    ''' <summary>
    ''' Operation code handed to NC790011 or used locally: "A" for add, "E" for edit, "B" for
    ''' delete.
    ''' </summary>
    Private Operacion As String
    Private Clave_Concepto As String
    Private _usuario As String
    ''' <summary>
    ''' Audit text built by the delete path and cut to 2000 characters in CreaBitacora.
    ''' </summary>
    Private _descripcionBITA As String
    ''' <summary>
    ''' Company key saved before an operation, so the combo can be set back to the same company
    ''' afterwards.
    ''' </summary>
    Private _ValorSelec As String
    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property

    ''' <summary>
    ''' Order matters: the table style must exist before any data is bound, and lcontinua is set
    ''' only after the catalogs are loaded.
    ''' </summary>
    Private Sub NC790010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Show()
            SetTableStyle_()
            SetCatalogosGenerales()
            lcontinua = True
        Catch ex As Exception
            MessageBox.Show("NC790010_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Disposing the form also closes it.
        Dispose(True)
    End Sub
    Private Sub SetCatalogosGenerales()
        TomaCatalogo()
    End Sub
    ''' <summary>
    ''' Fills the company combo from the catalog filtered by the logged-in user. With no companies,
    ''' every control is disabled. The explicit FiltraFideicomisos call loads the grid even while
    ''' lcontinua is still False.
    ''' </summary>
    Private Sub TomaCatalogo()
        Try
            dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim())
            If Not dtEMPRESA Is Nothing AndAlso dtEMPRESA.Rows.Count > 0 Then
                cmbEmpresa.DataSource = dtEMPRESA
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                cmbEmpresa.SelectedIndex = 0
                HabilitaDesa(True)
                ' SelectedIndex 0 makes this the CLAVE_COMPANIA of the first company row.
                CveEmpresa = cmbEmpresa.SelectedValue
                FiltraFideicomisos()
            Else
                HabilitaDesa(False)
            End If

        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try

    End Sub
    Private Sub FiltraFideicomisos()
        Try
            ' If CveEmpresa is Nothing, Trim throws and the message box below reports it.
            dtFIDEICOMISOS = CLS_GENERAL.GetCatFideicomisos(CveEmpresa.Trim, "*", "C")

            If Not dtFIDEICOMISOS Is Nothing AndAlso dtFIDEICOMISOS.Rows.Count > 0 Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dtFIDEICOMISOS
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
    ''' Adds two columns to the grid's first table style, which must already exist. Their
    ''' MappingName values CLAVE and DESCRIPCION must match the bound table's columns, because
    ''' TomaValor and the Excel export read rows through the same names.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            dgDatos.AllowNavigation = True
            Dim TableStyle_ As DataGridTableStyle
            TableStyle_ = dgDatos.TableStyles(0)
            'CREAR COLUMNAS

            Dim column As DataGridTextBoxColumn
            column = New DataGridTextBoxColumn
            column.MappingName = "CLAVE"
            column.HeaderText = "Clave"
            column.Alignment = HorizontalAlignment.Left
            column.Width = 108
            TableStyle_.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            column.MappingName = "DESCRIPCION"
            column.HeaderText = "Descripcion"
            column.Alignment = HorizontalAlignment.Left
            column.Width = 400
            column.NullText = ""
            TableStyle_.GridColumnStyles.Add(column)


        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' When the grid has no table or no rows, CveFideicomiso and _desFideicomiso keep whatever
    ''' values they held before.
    ''' </summary>
    Private Sub TomaValor()
        Try
            Dim dtPrueba As New DataTable
            Dim dr As DataRow

            dtPrueba = dgDatos.DataSource
            If Not dtPrueba Is Nothing Then
                If dtPrueba.Rows.Count > 0 Then
                    ' DataGrid has no current-row property, so the row is taken from the
                    ' CurrencyManager's Current item, which is a DataRowView.
                    dr = CType(CType(dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember), CurrencyManager).Current, DataRowView).Row
                    CveFideicomiso = dr.Item("CLAVE")
                    _desFideicomiso = dr.Item("DESCRIPCION")
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("TomaValor : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Opens the detail dialog in add mode with an empty fideicomiso key, then restores the company
    ''' and reloads the grid so a new entry appears.
    ''' </summary>
    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        Dim TipoSupuestos As NC790011

        Operacion = "A"
        _ValorSelec = CveEmpresa.Trim()
        TipoSupuestos = New NC790011

        TipoSupuestos.Operacion = Operacion.Trim
        TipoSupuestos.CveEmpresa = CveEmpresa.Trim
        TipoSupuestos.cveFideicomiso = ""
        TipoSupuestos.usuario = gUSUARIO.Login
        TipoSupuestos.ShowDialog()
        TipoSupuestos.Dispose()

        cmbEmpresa.SelectedValue = _ValorSelec.Trim
        FiltraFideicomisos()


    End Sub

    ''' <summary>
    ''' Also runs on a grid double-click. The guard stops edit when nothing is bound.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick
        Dim TipoSupuestos As NC790011
        If dgDatos.DataSource Is Nothing Then Exit Sub
        TomaValor()
        Operacion = "E"
        _ValorSelec = CveEmpresa.Trim()
        TipoSupuestos = New NC790011


        TipoSupuestos.Operacion = Operacion.Trim
        TipoSupuestos.CveEmpresa = CveEmpresa.Trim
        TipoSupuestos.cveFideicomiso = CveFideicomiso.Trim
        TipoSupuestos.usuario = gUSUARIO.Login
        TipoSupuestos.ShowDialog()
        TipoSupuestos.Dispose()

        cmbEmpresa.SelectedValue = _ValorSelec.Trim
        FiltraFideicomisos()
    End Sub

    ''' <summary>
    ''' Delete works in two phases on separate connections. First it checks dbENC1 for rows with
    ''' this company and fideicomiso. If any exist, it only shows an error. Otherwise it deletes the
    ''' catalog row, logs the action and reloads everything.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim dat As SqlDataAdapter
        TomaValor()

        Dim Sentencia As String

        Dim dtCuentasBalance As New DataTable
        Operacion = "B"
        _ValorSelec = CveEmpresa.Trim()
        Try

            ' GROUP BY reduces any number of matching rows to at most one row per key.
            Sentencia = "SELECT CVE_FIDEICOMISO FROM dbENC1 WHERE (CLAVE_EMPRESA = @CLAVE_EMPRESA) AND (CVE_FIDEICOMISO = @CVE_FIDEICOMISO) GROUP BY CVE_FIDEICOMISO"
            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.Text
            cmd.CommandText = Sentencia
            cmd.Parameters.AddWithValue("@CLAVE_EMPRESA", CveEmpresa.Trim)
            cmd.Parameters.AddWithValue("@CVE_FIDEICOMISO", CveFideicomiso.Trim)
            dat = New SqlDataAdapter(cmd)
            dat.Fill(dtCuentasBalance)

            Dim dr() As DataRow
            ' Single quotes are doubled for the DataTable filter syntax, so a key O'X becomes
            ' 'O''X'.
            dr = dtCuentasBalance.Select("CVE_FIDEICOMISO = '" & CveFideicomiso.Trim.Replace("'", "''") & "'")
            If dr.Length > 0 Then
                MessageBox.Show("El Fideicomiso seleccionado tiene referencias en Centros de Costos, no se puede borrar.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                ' The lookup objects are released here because the delete path reuses the same
                ' variables for a new connection.
                cnn.Close()
                cmd.Dispose()
                dtCuentasBalance.Dispose()
                dat.Dispose()
                cnn.Dispose()

                Sentencia = "DELETE FROM dbCATFIDEICOMISOS WHERE (CLAVE = @CLAVE) and (CLAVE_EMPRESA = @CLAVE_EMPRESA)"
                cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cnn.Open()
                cmd = New SqlCommand
                cmd.Connection = cnn
                cmd.CommandTimeout = 180
                cmd.CommandType = CommandType.Text
                cmd.CommandText = Sentencia
                cmd.Parameters.AddWithValue("@CLAVE", CveFideicomiso.Trim)
                cmd.Parameters.AddWithValue("@CLAVE_EMPRESA", CveEmpresa.Trim)
                dat = New SqlDataAdapter(cmd)
                ' Fill is used only to execute the DELETE. No result set comes back, so the table
                ' stays empty.
                dat.Fill(dtCuentasBalance)
                cnn.Close()
                cmd.Dispose()
                dtCuentasBalance.Dispose()
                dat.Dispose()
                cnn.Dispose()

                ' Example: company 01 and entry F1 "Norte" give "CATALOGO FIDEICOMISOS, Operacion:
                ' BORRAR, Empresa: 01, Fideicomiso : F1-Norte".
                _descripcionBITA = "CATALOGO FIDEICOMISOS, Operacion: BORRAR"
                _descripcionBITA &= ", Empresa: " & CveEmpresa.Trim
                _descripcionBITA &= ", Fideicomiso : " & CveFideicomiso.Trim & "-" & _desFideicomiso.Trim
                CreaBitacora()
                MessageBox.Show("Fideicomiso Borrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                dgDatos.UnSelect(dgDatos.CurrentRowIndex)
                ' TomaCatalogo rebinds the combo to its first company, which is why the saved key
                ' is applied again after the Try block.
                TomaCatalogo()
            End If

        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click  : " & ex.Message)
        Finally
            ' This cleanup runs on every path, including the branch where references were found
            ' and the first connection is still open.
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dtCuentasBalance.Dispose()
            If dat IsNot Nothing Then dat.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try

        ' Returns the combo to the company that was active before the delete.
        cmbEmpresa.SelectedValue = _ValorSelec.Trim
    End Sub

    ''' <summary>
    ''' The other buttons are disabled only while the export runs. Afterwards they are all turned on
    ''' again.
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
    ''' <summary>
    ''' Reads header texts and mapping names from the grid's first table style. It writes the
    ''' headers to row 1 and one sheet row per DataTable row below them, through late-bound COM. The
    ''' culture is set back and the COM reference is released in Finally. The Excel window is left
    ''' visible to the user.
    ''' </summary>
    Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim oExcel As Object = Nothing
        Dim CulturaOriginal As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub
            Else
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            Dim FRow As Integer = 1
            Dim lCol As Integer = 0
            ' Arrays with indices 0 to 200, so they hold up to 201 column styles.
            Dim sNomColumna(200) As String
            Dim sNomMapping(200) As String
            Dim nEncontrados As Integer = 0
            If Not (Datos.TableStyles(0) Is Nothing) Then
                Dim dtsTilo As DataGridTableStyle = Datos.TableStyles(0)
                Dim dgCol As DataGridColumnStyle
                For Each dgCol In dtsTilo.GridColumnStyles
                    sNomColumna(nEncontrados) = dgCol.HeaderText
                    sNomMapping(nEncontrados) = dgCol.MappingName
                    nEncontrados = nEncontrados + 1
                Next
            End If
            oExcel = CreateObject("Excel.Application")
            ' Excel calls run under en-US culture while the export runs.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
            With oExcel
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                For lCol = 0 To nEncontrados - 1
                    Dim text As String = sNomColumna(lCol)
                    ' Excel cells are 1-based, so grid column 0 goes to sheet column 1, on header
                    ' row 1.
                    .Cells(FRow, lCol + 1).Value = text
                Next
                FRow = FRow + 1
                For Each fila As DataRow In CType(Datos.DataSource, DataTable).Rows
                    lCol = 1
                    For lCol = 0 To nEncontrados - 1
                        ' Only columns that have a style are exported, in style order, with each
                        ' value read from the row by its trimmed mapping name.
                        .Cells(FRow, lCol + 1).Value = fila.Item(sNomMapping(lCol).Trim)
                    Next
                    FRow = FRow + 1
                Next
                oExcel.Visible = True
            End With

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            System.Threading.Thread.CurrentThread.CurrentCulture = CulturaOriginal
            If oExcel IsNot Nothing Then
                If System.Runtime.InteropServices.Marshal.IsComObject(oExcel) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oExcel)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Moves the current cell back to column 0 and selects the whole row, so the highlight follows
    ''' the row the user moves to.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim dgLoc As DataGridCell
        dgLoc.RowNumber = dgDatos.CurrentRowIndex
        dgLoc.ColumnNumber = 0
        dgDatos.CurrentCell = dgLoc
        dgDatos.Select(dgLoc.RowNumber)
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Ignored during load. After that, each company change reloads the grid for the new key.
        If lcontinua = True Then
            CveEmpresa = cmbEmpresa.SelectedValue
            FiltraFideicomisos()
        End If

    End Sub
    ''' <summary>
    ''' Builds an audit record from the date, the 24-hour time, the user login, the executable path
    ''' plus form name, the machine name and the description, then inserts it through
    ''' CLS_PARAMETROS.
    ''' </summary>
    Private Sub CreaBitacora()
        Try

            Dim clsparam As New CLS_PARAMETROS

            ' Mid keeps characters 1 to 2000. Shorter text passes through unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            clsparam.Bita_Fecha = Now.Date
            clsparam.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            clsparam.Bita_Usuario = gUSUARIO.Login.Trim
            clsparam.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            clsparam.Bita_Descripcion = _descripcionBITA
            clsparam.Bita_NombrePc = Environ("COMPUTERNAME")

            clsparam.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Turns the company combo, the grid and all four action buttons on or off together.
    ''' TomaCatalogo calls it with False when the user has no companies.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        dgDatos.Enabled = Valor
        btnNuevo.Enabled = Valor
        btnEditar.Enabled = Valor
        btnBorrar.Enabled = Valor
        btnExcel.Enabled = Valor


    End Sub

End Class
End Namespace
