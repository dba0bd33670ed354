' Lists the category catalog in a read-only DataGrid and lets the user add, edit, delete, export
' it to Excel or open a help video. On load, the column styles are added first and then the data
' is bound. TomaCatalogo rebinds the grid after every add, edit or delete. TomaValor copies the
' current row's key and description into CveGrupo and _desGrupo, which the edit and delete
' handlers read. A delete first checks dbENC2 for rows that use the key, deletes only if there are
' none, then writes an audit entry through CreaBitacora.
Imports System.Data
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Windows.Forms


Namespace ESPIRIT.CAPTURAS
Public Class NC880010

    ''' <summary>
    ''' Table bound to the grid; TomaCatalogo replaces it on every reload.
    ''' </summary>
    Dim dtCATDEPTOS As New DataTable
    ''' <summary>
    ''' Key of the grid's current row, set by TomaValor; edit and delete both use it, trimmed.
    ''' </summary>
    Dim CveGrupo As String
    Dim _desGrupo As String
    Dim lcontinua As Boolean = False
    ''' <summary>
    ''' Operation code: "A" for new, "E" for edit, "B" for delete; the dialog gets it trimmed.
    ''' </summary>
    Dim Operacion As String
    Dim _usuario As String
    ''' <summary>
    ''' Audit text built by the delete handler; CreaBitacora cuts it to 2000 characters.
    ''' </summary>
    Dim _descripcionBITA As String

    Public Property usuario() As String
        Get
            Return Me._usuario
        End Get
        Set(ByVal Value As String)
            Me._usuario = Value
        End Set
    End Property

    ''' <summary>
    ''' Styles must be added before TomaCatalogo binds data, so the grid shows only the two mapped
    ''' columns. lcontinua becomes True only if both steps run without an exception.
    ''' </summary>
    Private Sub NC880010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Show()

            SetTableStyle_()
            SetCatalogosGenerales()
            lcontinua = True

        Catch ex As Exception
            MessageBox.Show("NC880010_Load : " + ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Dispose(True)
    End Sub

    ''' <summary>
    ''' Loads the data the form needs; at present that is only the category catalog.
    ''' </summary>
    Private Sub SetCatalogosGenerales()

        TomaCatalogo()

    End Sub

    ''' <summary>
    ''' With a null or empty result, the grid, edit, delete and export are disabled and only new
    ''' stays usable. This keeps the edit, delete and export handlers from running on an empty grid.
    ''' </summary>
    Private Sub TomaCatalogo()

        Try

            dtCATDEPTOS = CLS_GENERAL.GetCatCategoriaDepto("", 1)
            If Not dtCATDEPTOS Is Nothing AndAlso dtCATDEPTOS.Rows.Count > 0 Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dtCATDEPTOS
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

    Private Sub SetTableStyle_()
        Try
            dgDatos.AllowNavigation = True
            ' Takes the first existing table style, so the grid must already have one; if it has
            ' none, the exception is caught and shown. The mapping names must match the columns of
            ' the returned table, because TomaValor and the export read the same names.
            Dim gridTableStylex As DataGridTableStyle = dgDatos.TableStyles.Item(0)

            Dim mTextColumna As DataGridTextBoxColumn
            mTextColumna = New DataGridTextBoxColumn
            mTextColumna.MappingName = "CLAVE_CAT"
            mTextColumna.HeaderText = "Clave"
            mTextColumna.Alignment = HorizontalAlignment.Left
            mTextColumna.Width = 60
            gridTableStylex.GridColumnStyles.Add(mTextColumna)

            mTextColumna = New DataGridTextBoxColumn
            mTextColumna.MappingName = "DESCRIPCION"
            mTextColumna.HeaderText = "Descripcion"
            mTextColumna.Alignment = HorizontalAlignment.Left
            mTextColumna.Width = 383
            mTextColumna.NullText = ""
            gridTableStylex.GridColumnStyles.Add(mTextColumna)


            ' The grid is view-only; all changes go through the NC880011 dialog or the delete
            ' button.
            gridTableStylex.ReadOnly = True

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Reads the row at the grid's BindingContext position, that is, the current row rather than
    ''' any highlighted set. With no rows it leaves CveGrupo and _desGrupo unchanged; if CStr fails
    ''' on a DBNull value, the error is shown and the previous values stay.
    ''' </summary>
    Private Sub TomaValor()
        Try


            Dim x As DataTable = dgDatos.DataSource

            If Not x Is Nothing AndAlso x.Rows.Count > 0 Then
                Dim row As DataRow
                row = CType(Me.dgDatos.BindingContext(Me.dgDatos.DataSource, Me.dgDatos.DataMember).Current, DataRowView).Row
                CveGrupo = CStr(row.Item("CLAVE_CAT"))
                _desGrupo = CStr(row.Item("DESCRIPCION"))
            End If
        Catch ex As Exception
            MessageBox.Show("TomaValor : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the dialog with an empty key for a new entry. The catalog is reloaded after the dialog
    ''' closes, whether or not anything was saved.
    ''' </summary>
    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        Operacion = "A"
        Dim oForm = New NC880011
        With oForm
            .Operacion = Operacion.Trim
            .CveCategoria = ""
            .usuario = gUSUARIO.Login
            .ShowDialog()
            .Dispose()
        End With
        TomaCatalogo()

    End Sub

    ''' <summary>
    ''' Double-clicking the grid also runs this handler; the guard stops it when nothing is bound.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick
        Dim dtActual As DataTable = TryCast(dgDatos.DataSource, DataTable)
        If dtActual Is Nothing OrElse dtActual.Rows.Count = 0 Then Exit Sub
        TomaValor()
        Operacion = "E"
        Dim oForm = New NC880011

        With oForm
            .Operacion = Operacion.Trim
            .CveCategoria = CveGrupo.Trim
            .usuario = gUSUARIO.Login
            .ShowDialog()
            .Dispose()
        End With

        TomaCatalogo()
    End Sub

    ''' <summary>
    ''' Deletes only when dbENC2 has no row with this category key; either way, the current row is
    ''' read first by TomaValor.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click

        TomaValor()
        Operacion = "B"

        Dim mConn As SqlClient.SqlConnection
        Dim mCmd As SqlClient.SqlCommand
        Dim mAdapter As SqlClient.SqlDataAdapter
        Dim dtEXISTE As New DataTable
        Dim mComm As String

        Try
            ' The WHERE clause already filters by the key and GROUP BY collapses matches, so the
            ' result holds at most one row.
            mComm = "select CVE_CATEGORIA from dbENC2 where (CVE_CATEGORIA = @clave)" & " group by CVE_CATEGORIA"
            mConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            mConn.Open()
            mCmd = New SqlClient.SqlCommand()
            mCmd.Connection = mConn
            mCmd.CommandTimeout = 30000
            mCmd.CommandType = CommandType.Text
            mCmd.CommandText = mComm
            mCmd.Parameters.AddWithValue("@clave", CveGrupo.Trim)
            mAdapter = New SqlClient.SqlDataAdapter(mCmd)
            mAdapter.Fill(dtEXISTE)

            ' Any match means the key is in use. Single quotes are doubled for the DataTable
            ' filter syntax, so key O'B becomes 'O''B'.
            If dtEXISTE.Select("CVE_CATEGORIA = '" & (CveGrupo.Trim.Replace("'", "''")) & "'").Length > 0 Then
                MessageBox.Show("La Categoria tiene referencias en departamentos, no se puede borrar.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                ' Releases the first query's objects before a new connection is opened for the
                ' delete.
                mConn.Close()
                mCmd.Dispose()
                dtEXISTE.Dispose()
                mAdapter.Dispose()
                mConn.Dispose()

                mComm = "delete from dbCATCATEGORIADEP where (clave_cat = @clave)"
                mConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                mConn.Open()
                mCmd = New SqlClient.SqlCommand()
                mCmd.Connection = mConn
                mCmd.CommandTimeout = 180
                mCmd.CommandType = CommandType.Text
                mCmd.CommandText = mComm
                mCmd.Parameters.AddWithValue("@clave", CveGrupo.Trim)
                mAdapter = New SqlClient.SqlDataAdapter(mCmd)
                ' Fill runs the DELETE statement; it returns no rows, so the table is only a
                ' carrier here.
                mAdapter.Fill(dtEXISTE)
                mConn.Close()
                mCmd.Dispose()
                dtEXISTE.Dispose()
                mAdapter.Dispose()
                mConn.Dispose()

                'BITACORA
                _descripcionBITA = "CATALOGO CATEGORIA DEPARTAMENTO, " + "Operacion: " + "BORRAR"
                ' Produces text such as "CATALOGO CATEGORIA DEPARTAMENTO, Operacion: BORRAR,
                ' Clave: 05-VENTAS".
                _descripcionBITA += ", Clave: " + CveGrupo.Trim + "-" + _desGrupo.Trim
                CreaBitacora()
                'BITACORA
                MessageBox.Show("Categoria Departamento Borrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Clears the old selection before the rebind, which may leave fewer rows.
                dgDatos.UnSelect(dgDatos.CurrentRowIndex)
                TomaCatalogo()

            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click  : " + ex.Message)

        Finally
            ' Each object is checked for Nothing, since an exception can occur before it is
            ' assigned; closing a connection that is already closed has no effect.
            If mConn IsNot Nothing Then mConn.Close()
            If mCmd IsNot Nothing Then mCmd.Dispose()
            dtEXISTE.Dispose()
            If mAdapter IsNot Nothing Then mAdapter.Dispose()
            If mConn IsNot Nothing Then mConn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The other buttons are disabled while Excel is being filled, then re-enabled. Export is only
    ''' enabled when rows exist, so re-enabling edit and delete matches the grid's state.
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
    ''' Uses late binding through CreateObject, so Excel must be installed. Headers and mapping
    ''' names come from the first table style, which allows up to 201 columns. Row 1 of the sheet
    ''' gets the headers and data starts at row 2, with column index c going to sheet column c+1.
    ''' For example, 2 columns and 3 rows fill A1:B1 with headers and A2:B4 with data.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim Reng As Integer
        Dim Col As Integer
        Dim DtFila As DataRow
        Dim aplicacion As Object
        Dim Headers(200) As String
        Dim Columns(200) As String
        Dim x As Integer
        Dim buscatexto As String

        Dim gridTableStylex As DataGridTableStyle
        Dim textColumn As DataGridColumnStyle

        Try

            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Reng = 1
            Col = 0

            '-----Obtiene los nombres de las columnas del DataGrid-----
            x = 0
            If Not Datos.TableStyles(0) Is Nothing Then
                gridTableStylex = Datos.TableStyles(0)
                For Each textColumn In gridTableStylex.GridColumnStyles
                    Headers(x) = textColumn.HeaderText
                    Columns(x) = textColumn.MappingName
                    x = x + 1
                Next
            End If

            aplicacion = CreateObject("Excel.Application")
            With aplicacion

                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()

                For Col = 0 To x - 1
                    buscatexto = Headers(Col)
                    .Cells(Reng, Col + 1).Value = buscatexto
                Next
                Reng = Reng + 1

                ' Walks the DataTable's Rows in table order, not the grid's display order, writing
                ' one cell per mapped column.
                For Each DtFila In CType(Datos.DataSource, DataTable).Rows
                    Col = 1
                    For Col = 0 To x - 1
                        '-----Obtiene los datos del DataTable------
                        .Cells(Reng, Col + 1).Value = DtFila.Item(Columns(Col).Trim)
                    Next
                    Reng = Reng + 1
                Next
                ' Leaves the workbook open for the user; the Finally block releases the COM
                ' reference but does not quit Excel.
                aplicacion.Visible = True

            End With

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " + ex.Message)
        Finally
            If aplicacion IsNot Nothing Then
                If System.Runtime.InteropServices.Marshal.IsComObject(aplicacion) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(aplicacion)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Forces the current cell to column 0 of the current row and selects that whole row, so any
    ''' click highlights the full record.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim myCell As DataGridCell
        myCell.RowNumber = dgDatos.CurrentRowIndex
        myCell.ColumnNumber = 0
        Me.dgDatos.CurrentCell = myCell
        dgDatos.Select(myCell.RowNumber)
    End Sub

    ''' <summary>
    ''' Writes one audit record: date, 24-hour time, login, executable path plus form name, machine
    ''' name and the description. A failure here is only shown in a message; it does not undo the
    ''' delete that has already run.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim oBitacora As New CLS_PARAMETROS
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            oBitacora.Bita_Fecha = Now.Date
            oBitacora.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            oBitacora.Bita_Usuario = gUSUARIO.Login.Trim
            oBitacora.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            oBitacora.Bita_Descripcion = _descripcionBITA
            oBitacora.Bita_NombrePc = Environ("COMPUTERNAME")
            oBitacora.InsertBitacoraUsuarios()

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " + ex.Message)
        End Try
    End Sub

    Private Sub LinkLabel1_Click(sender As Object, e As EventArgs) Handles LinkLabel1.Click
        Ejecuta_Link_Video(0)
    End Sub

    ''' <summary>
    ''' Looks up a help video URL by executable name, form name and sequence. If one is found it
    ''' opens it in Iexplore.exe, otherwise it tells the user there is none. Any exception gives the
    ''' same generic error message.
    ''' </summary>
    Private Sub Ejecuta_Link_Video(Secuencia As Integer)
        Try
            Dim URL_VIDEO As String
            Dim Nom_Pantalla As String
            Dim Nom_Ejecutable As String

            Nom_Pantalla = Me.Name.Trim
            Nom_Ejecutable = System.IO.Path.GetFileName(Application.ExecutablePath)
            ' Drops the last four characters, the extension, so "NOMINA.exe" becomes "NOMINA".
            Nom_Ejecutable = Mid(Nom_Ejecutable.Trim, 1, Len(Nom_Ejecutable.Trim) - 4)
            URL_VIDEO = CLS_CATALOGOS.GetLinkURLVideo(Nom_Ejecutable.Trim, Nom_Pantalla.Trim, Secuencia)
            If URL_VIDEO.Trim <> String.Empty Then
                Call Process.Start("Iexplore.exe", URL_VIDEO.Trim)
            Else
                MessageBox.Show("La Pantalla " + Nom_Pantalla.Trim + " no Cuenta con Video de Ayuda.", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
End Namespace
