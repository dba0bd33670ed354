' Lists the profile catalog in a read-only grid and lets the user add, edit, delete, search and
' export profiles. On load the column styles are set first, and then the catalog is fetched and
' bound. The add and edit actions open NC630011 as a modal dialog with an operation code and a
' key, then re-fetch the catalog. Edit, delete and the search filter all act on the grid's current
' row, which TomaValor reads into the shared key and description fields. A delete is refused while
' any user still references the profile, and a successful delete is recorded in the user log.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms

Imports System.Runtime.InteropServices

Imports System
Imports System.Runtime.InteropServices.ComTypes
Namespace ZALBENO.CAPTURAS
Partial Public Class NC630010
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' The latest catalog table; the grid is bound to this same table, and the filter works on its
    ''' default view.
    ''' </summary>
    Dim dtPERFILES As New DataTable
    Dim bContinua As Boolean = True
    Private txtCurrent As TextBox
    Dim lcontinua As Boolean = False
    ''' <summary>
    ''' Key of the selected row; Nothing means no row is selected, and the edit and delete handlers
    ''' stop on that.
    ''' </summary>
    Dim _cveperfil As String
    Dim _desperfil As String
    ''' <summary>
    ''' Set to "A" by the new button, "E" by the edit button and "B" before a delete. The value is
    ''' passed trimmed to NC630011.
    ''' </summary>
    Dim Operacion As String
    Private _usuario As String
    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal value As String)
            _usuario = value
        End Set
    End Property


    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The form is shown before the styles and data are loaded. The styles are applied before the
    ''' first binding, so the grid uses them when the table arrives.
    ''' </summary>
    Private Sub NC630010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try



            Me.Show()
            ' The button that runs the default-profile procedure stays visible only for two fixed
            ' login initials.
            If gUSUARIO.Iniciales <> "LORVAVEX" And gUSUARIO.Iniciales <> "JPEREZ" Then
                Button1.Visible = False
            End If
            SetTableStyle_()
            SetCatalogosGenerales()
            lcontinua = True



        Catch ex As Exception
            MessageBox.Show("NC630010_Load : " + ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Disposes the form directly instead of calling Close.
        Me.Dispose(True)
    End Sub

#Region "Catalogos Generales"

    Private Sub SetCatalogosGenerales()
        TomaCatalogo()
    End Sub
    Private Sub TomaCatalogo()
        Try

            ' An empty or missing result disables the grid and the edit, delete and export
            ' buttons, so those handlers never run against an empty catalog.
            dtPERFILES = CLS_GENERAL.GetCatPerfiles("")
            If dtPERFILES IsNot Nothing AndAlso dtPERFILES.Rows.Count > 0 Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dtPERFILES
                ' Highlights the first row so that a row is current right after binding.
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
    ''' Adds columns to the table style already defined at index 0. Each MappingName must match a
    ''' column of the catalog table for its values to appear.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            dgDatos.AllowNavigation = True
            Dim oData As DataGridTableStyle = dgDatos.TableStyles.Item(0)
            Dim TextColumn As DataGridTextBoxColumn
            TextColumn = New DataGridTextBoxColumn
            TextColumn.MappingName = "id"
            TextColumn.HeaderText = "id"
            TextColumn.Alignment = HorizontalAlignment.Left
            ' A width of zero hides the id column but keeps it in the style, so the export still
            ' writes an "id" column.
            TextColumn.Width = 0
            oData.GridColumnStyles.Add(TextColumn)

            TextColumn = New DataGridTextBoxColumn
            TextColumn.MappingName = "clave"
            TextColumn.HeaderText = "Clave"
            TextColumn.Alignment = HorizontalAlignment.Left
            TextColumn.Width = 100
            TextColumn.NullText = ""
            oData.GridColumnStyles.Add(TextColumn)

            TextColumn = New DataGridTextBoxColumn
            TextColumn.MappingName = "descripcion"
            TextColumn.HeaderText = "Descripcion"
            TextColumn.Alignment = HorizontalAlignment.Left
            TextColumn.Width = 460
            TextColumn.NullText = ""
            oData.GridColumnStyles.Add(TextColumn)
            ' The whole table style is read-only, so cells cannot be edited in place.
            oData.ReadOnly = True
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " + ex.Message)
        End Try
    End Sub
    Private Sub TomaValor()
        Try
            Dim dt As DataTable = dgDatos.DataSource
            Dim row As DataRow
            _cveperfil = Nothing

            ' On an empty table the key stays unset and the description keeps whatever it held before.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

                ' The currency manager's Current is a DataRowView of the default view, so the row
                ' follows the filtered position, not the table index.
                row = CType(dgDatos.BindingContext(dgDatos.DataSource, _
                dgDatos.DataMember).Current, DataRowView).Row

                ' A DBNull key fails the String conversion and lands in the catch, which leaves
                ' the key unset.
                _cveperfil = row("clave")
                _desperfil = row("descripcion")

            End If
        Catch ex As Exception
            _cveperfil = Nothing
            MessageBox.Show("TomaValor : " + ex.Message)
        End Try
    End Sub

#End Region

    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click

        Operacion = "A"

        Dim frm__ As New NC630011
        frm__.Operacion = Operacion.Trim
        frm__.usuario = gUSUARIO.Login
        ' An empty key together with operation "A" asks the dialog for a new profile.
        frm__.cvePerfil = ""
        frm__.ShowDialog()
        frm__.Dispose()

        ' Re-fetches so that the grid shows whatever the dialog saved.
        TomaCatalogo()
    End Sub

    ''' <summary>
    ''' A double click on the grid is handled like the edit button.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click, _
                                       dgDatos.DoubleClick

        TomaValor()
        If _cveperfil Is Nothing Then Exit Sub
        Operacion = "E"

        Dim frm__ As New NC630011
        frm__.Operacion = Operacion.Trim
        frm__.usuario = gUSUARIO.Login
        frm__.cvePerfil = _cveperfil.Trim
        frm__.ShowDialog()
        frm__.Dispose()


        TomaCatalogo()

    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click

        TomaValor()
        If _cveperfil Is Nothing Then Exit Sub
        Operacion = "B"
        Dim strsql__ As String
        Dim cnConn__ As SqlConnection
        Dim cmComand__ As SqlCommand
        Dim adsql__ As SqlDataAdapter
        Dim trBorra__ As SqlTransaction
        Dim dtSql__ As New DataTable

        Try
            ' Grouping returns at most one row per key, so any row at all means that users still
            ' hold this profile.
            strsql__ = "select CLAVE_PERFIL from dbPERFILES_USUARIO where (CLAVE_PERFIL = @CLAVE) group by CLAVE_PERFIL"

            cnConn__ = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnConn__.Open()
            cmComand__ = New SqlCommand
            cmComand__.Connection = cnConn__
            ' CommandTimeout is in seconds, so this check may wait up to 30000 seconds. The
            ' deletes below allow 180.
            cmComand__.CommandTimeout = 30000
            cmComand__.CommandType = CommandType.Text
            cmComand__.CommandText = strsql__
            cmComand__.Parameters.AddWithValue("@CLAVE", _cveperfil.Trim)
            adsql__ = New SqlDataAdapter(cmComand__)
            adsql__.Fill(dtSql__)

            ' Re-checks the key against the fetched rows, with quotes doubled for the filter
            ' expression.
            If dtSql__.Select("CLAVE_PERFIL = '" & _cveperfil.Trim.Replace("'", "''") & "'").Length > 0 Then
                MessageBox.Show("El perfil tiene referencias en usuarios, no se puede borrar.", "Presione el botón para continuar", _
                   MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else

                ' The read-only connection is closed before a new one opens for the transaction.
                cnConn__.Close()
                cmComand__.Dispose()
                dtSql__.Dispose()
                adsql__.Dispose()
                cnConn__.Dispose()
                ' The header row and its detail rows are deleted in one transaction on one
                ' connection, so a failure rolls back both when the connection closes.
                strsql__ = "delete from dbPERFILES where (CLAVE = @CLAVE)"

                cnConn__ = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cnConn__.Open()
                trBorra__ = cnConn__.BeginTransaction()
                cmComand__ = New SqlCommand
                cmComand__.Connection = cnConn__
                cmComand__.Transaction = trBorra__
                cmComand__.CommandTimeout = 180
                cmComand__.CommandType = CommandType.Text
                cmComand__.CommandText = strsql__
                cmComand__.Parameters.AddWithValue("@CLAVE", _cveperfil.Trim)
                adsql__ = New SqlDataAdapter(cmComand__)
                ' Fill is used only to run the delete. No rows come back, so the table stays
                ' empty.
                adsql__.Fill(dtSql__)
                cmComand__.Dispose()
                dtSql__.Dispose()
                adsql__.Dispose()

                strsql__ = "delete from dbPERFILES_DET where (CLAVE_PERFIL = @CLAVE)"

                cmComand__ = New SqlCommand
                cmComand__.Connection = cnConn__
                cmComand__.Transaction = trBorra__
                cmComand__.CommandTimeout = 180
                cmComand__.CommandType = CommandType.Text
                cmComand__.CommandText = strsql__
                cmComand__.Parameters.AddWithValue("@CLAVE", _cveperfil.Trim)
                adsql__ = New SqlDataAdapter(cmComand__)
                adsql__.Fill(dtSql__)
                ' Both deletes become permanent only here. An exception before this point skips
                ' the commit, and the Finally block closes the connection.
                trBorra__.Commit()

                ' The log text uses the description captured by TomaValor, so the log keeps the
                ' name of the profile that was removed.
                _descripcionBITA = "CATALOGO PERFILES, Operacion: BORRAR"
                _descripcionBITA += ", Perfil: " & _cveperfil.Trim & "-" + _desperfil.Trim
                CreaBitacora()

                MessageBox.Show("Perfil Borrado", "Presione el botón para continuar", _
                   MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Clears the highlight of the removed row before the grid is rebound.
                dgDatos.UnSelect(dgDatos.CurrentRowIndex)
                TomaCatalogo()
            End If

        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click  : " + ex.Message)
        Finally
            ' Runs on every path, including the refused-delete branch, where the first connection
            ' is still open.
            If cnConn__ IsNot Nothing Then cnConn__.Close()
            If cmComand__ IsNot Nothing Then cmComand__.Dispose()
            dtSql__.Dispose()
            If adsql__ IsNot Nothing Then adsql__.Dispose()
            If cnConn__ IsNot Nothing Then cnConn__.Dispose()
        End Try

    End Sub

    Private Sub btnExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        ' The edit and delete buttons are restored afterwards to the state the search filter
        ' had left them in.
        Dim bEditar As Boolean = btnEditar.Enabled
        Dim bBorrar As Boolean = btnBorrar.Enabled
        ' The close and new buttons are always re-enabled afterwards, whatever they were before.
        btnNuevo.Enabled = False
        btnEditar.Enabled = False
        btnBorrar.Enabled = False
        btnCerrar.Enabled = False

        ExportaDataGridToExcel(dgDatos)

        btnNuevo.Enabled = True
        btnEditar.Enabled = bEditar
        btnBorrar.Enabled = bBorrar
        btnCerrar.Enabled = True
    End Sub


    Public Sub ExportaDataGridToExcel(ByVal Datos As System.Windows.Forms.DataGrid)

        Dim Row As DataRow
        Dim ExApp As Object


        Dim intCol As Integer
        Dim intRow As Integer
        ' Both arrays take indexes 0 to 200, matched by position: header text in one, mapping name
        ' in the other.
        Dim strColumnas(200) As String
        Dim strTabla(200) As String

        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", _
                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            intRow = 1
            intCol = 0

            Dim iRow As Integer = 0
            Dim TableStyle As DataGridTableStyle
            Dim ColumnStyle As DataGridColumnStyle
            Dim strNombre As String
            If Datos.TableStyles(0) IsNot Nothing Then
                TableStyle = Datos.TableStyles(0)
                ' iRow ends as the number of column styles. With the three styles set here it is
                ' 3, so columns A to C are filled.
                For Each ColumnStyle In TableStyle.GridColumnStyles
                    strColumnas(iRow) = ColumnStyle.HeaderText
                    strTabla(iRow) = ColumnStyle.MappingName
                    iRow += 1
                Next
            End If


            ' Starts the spreadsheet application through late-bound COM. Every call inside the
            ' With block is resolved at run time.
            ExApp = CreateObject("Excel.Application")
            With ExApp
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()

                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", _
                MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' Row 1 gets the header texts, for example id, Clave and Descripcion in A1 to C1.
                ' The data starts at row 2.
                For intCol = 0 To iRow - 1
                    strNombre = strColumnas(intCol)
                    .Cells(intRow, intCol + 1).Value = strNombre
                Next
                intRow += 1
                ' Walks every row of the underlying table rather than its filtered view, so rows
                ' hidden by the search are written too.
                For Each Row In CType(Datos.DataSource, DataTable).Rows

                    intCol = 1
                    For intCol = 0 To iRow - 1
                        ' The value is looked up by mapping name, so a style whose name is missing
                        ' from the table throws and ends the export.
                        .Cells(intRow, intCol + 1).Value = Row.Item(strTabla(intCol).Trim)
                    Next
                    intRow += 1

                Next
                ' The workbook is shown only after it is filled, and it stays open for the user.
                ExApp.Visible = True
            End With
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " + ex.Message)
        Finally
            If ExApp IsNot Nothing Then
                ' Releases only this process's COM reference, so the visible application keeps
                ' running.
                If Marshal.IsComObject(ExApp) Then Marshal.ReleaseComObject(ExApp)
            End If
        End Try

    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim cCell As DataGridCell
        ' Whatever cell is clicked, the current cell moves to column 0 (the zero-width id column)
        ' of the same row, and the whole row is highlighted.
        cCell.RowNumber = dgDatos.CurrentRowIndex
        cCell.ColumnNumber = 0
        dgDatos.CurrentCell = cCell
        dgDatos.Select(cCell.RowNumber)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim cnConn As SqlConnection
        Dim cmComand As SqlCommand
        Dim adsql As SqlDataAdapter
        Dim dtSql As New DataTable
        Try
            cnConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnConn.Open()
            cmComand = New SqlCommand
            cmComand.Connection = cnConn
            ' Runs a stored procedure and passes a configured value as @dbPASS. Any result rows
            ' are filled into a table that is then thrown away.
            cmComand.CommandTimeout = 30000
            cmComand.CommandType = CommandType.StoredProcedure

            cmComand.CommandText = "sp_CreaPerfilDefault_"
            cmComand.Parameters.Add("@dbPASS", gCONFIG.DbPass)

            adsql = New SqlDataAdapter(cmComand)
            adsql.Fill(dtSql)
        Catch ex As Exception
            MessageBox.Show("Button1_Click : " + ex.Message)
        Finally
            If cnConn IsNot Nothing Then cnConn.Close()
            If cmComand IsNot Nothing Then cmComand.Dispose()
            dtSql.Dispose()
            If adsql IsNot Nothing Then adsql.Dispose()
            If cnConn IsNot Nothing Then cnConn.Dispose()
            ' This notice is in Finally, so it appears even after an error message.
            MessageBox.Show("Termino")
        End Try
    End Sub
    Private Sub CreaBitacora()
        Try


            Dim claseBase As New CLS_PARAMETROS
            ' Mid keeps at most the first 2000 characters of the log text.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            ' Date and time are stored separately: the date part of now, and the time as a 24-hour
            ' text such as 14:05:09.
            claseBase.Bita_Fecha = Now.Date
            claseBase.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            claseBase.Bita_Usuario = gUSUARIO.Login.Trim
            ' Records the executable path followed by the form name, so the entry shows which
            ' screen did the change.
            claseBase.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            claseBase.Bita_Descripcion = _descripcionBITA
            ' The machine name comes from the COMPUTERNAME environment variable.
            claseBase.Bita_NombrePc = Environ("COMPUTERNAME")
            claseBase.InsertBitacoraUsuarios()

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " + ex.Message)
        End Try
    End Sub

    Dim _descripcionBITA As String

    Private Sub txtBuscar_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBuscar.TextChanged
        ' Each keystroke re-applies the filter to the whole catalog rather than narrowing the
        ' previous result.
        FiltraPerfiles()
    End Sub
    Private Sub FiltraPerfiles()
        Try
            Dim dt As DataTable = dgDatos.DataSource
            Dim strBuscar As String = txtBuscar.Text.Trim.Replace("'", "''")

            ' Matches the text anywhere in either the description or the key; an empty search
            ' gives '%%'. Quotes are doubled for the filter expression.
            ' Mono's grid throws when a filter that left no row lists rows again: unbound while it is filtered, so that it
            ' takes the rows anew.
            dgDatos.DataSource = Nothing
            Try
                ' Typing "ad" gives ((DESCRIPCION like '%ad%') or (CLAVE like '%ad%')), which
                ' keeps the rows that have "ad" in either column.
                dt.DefaultView.RowFilter = "((DESCRIPCION like '%" & strBuscar & "%') or (CLAVE like '%" & strBuscar & "%'))"
            Finally
                ' Rebinding in Finally keeps the grid bound to the table even when the filter
                ' expression throws.
                dgDatos.DataSource = dt
            End Try
            ' Count is taken from the filtered view, so the buttons follow the visible rows. The
            ' export button is left as TomaCatalogo set it.
            If dt.DefaultView.Count > 0 Then
                dgDatos.Select(0)
                btnEditar.Enabled = True
                btnBorrar.Enabled = True

            Else

                btnEditar.Enabled = False
                btnBorrar.Enabled = False
            End If


        Catch ex As Exception
            MessageBox.Show("FiltraPerfiles : " + ex.Message)
        End Try
    End Sub
End Class
End Namespace
