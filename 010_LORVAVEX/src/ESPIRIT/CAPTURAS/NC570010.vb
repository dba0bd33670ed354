' Shows the registro patronal catalog in a read-only DataGrid (columns Registro, Descripcion,
' Zona, % Riesgo) and lets the user add, edit, delete and export its rows. Load styles the grid
' first and then fills it through TomaCatalogo, which turns the edit, delete and export buttons on
' or off depending on whether rows came back. Add and edit pass an operation code and a key to a
' modal NC570011 dialog and reload the catalog when it closes. Delete runs its own SQL, refuses
' when dbENC7 still references the key, and writes an audit entry through CreaBitacora. TomaValor
' copies the current row's key and description into fields that the edit and delete paths then
' read.
Imports System.Data.SqlClient
Imports System.IO

Namespace ESPIRIT.CAPTURAS
Public Class NC570010

    ''' <summary>
    ''' Last table returned by the catalog query; the grid is bound straight to it, so export and
    ''' TomaValor read the same rows.
    ''' </summary>
    Private dtREGPATRONAL As New DataTable
    Private bContinua As Boolean = True
    Dim txtCurrent As TextBox
    Dim bCambio As Boolean = False

    ''' <summary>
    ''' Key of the current grid row, set only by TomaValor; it keeps its previous value when the
    ''' grid is empty.
    ''' </summary>
    Private CveRegPat As String
    Private _desRegPat As String
    ''' <summary>
    ''' Operation code set by each handler before acting: "A" for new, "E" for edit, "B" for delete.
    ''' </summary>
    Private Operacion As String
    Private Clave_Concepto As String

    Private _usuario As String
    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property

    ''' <summary>
    ''' Audit text built by the delete path and cut to 2000 characters in CreaBitacora before
    ''' insertion.
    ''' </summary>
    Private _descripcionBITA As String

    Private Sub NC570010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The form is made visible before the catalog query runs, so the window appears while
            ' data loads.
            MyBase.Show()

            ' Column styles are appended before the first bind; SetTableStyle_ expects a style to
            ' already exist at index 0.
            SetTableStyle_()
            SetCatalogosGenerales()

        Catch ex As Exception
            MessageBox.Show("NC570010_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Dispose(True)
    End Sub

    Private Sub SetCatalogosGenerales()

        TomaCatalogo()

    End Sub

    Private Sub TomaCatalogo()

        Try

            dtREGPATRONAL = CLS_GENERAL.GetCatRegPatronal("")

            ' A Nothing result and an empty table are handled the same way: the grid is unbound
            ' and disabled, and edit, delete and export are switched off. New stays enabled so a
            ' first row can still be added.
            If (dtREGPATRONAL IsNot Nothing) AndAlso (dtREGPATRONAL.Rows.Count() > 0) Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dtREGPATRONAL
                ' Highlights the first row so a row is visibly current after every reload.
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
            ' Appending order sets the grid's column order, and ExportaDataGridToExcel reuses this
            ' order and these headers for the Excel columns.
            Dim Table As DataGridTableStyle = dgDatos.TableStyles.Item(0)

            Dim ColumnTextBoxStyle As DataGridTextBoxColumn
            ColumnTextBoxStyle = New DataGridTextBoxColumn
            ColumnTextBoxStyle.MappingName = "cve13"
            ColumnTextBoxStyle.HeaderText = "Registro"
            ColumnTextBoxStyle.Alignment = HorizontalAlignment.Left
            ColumnTextBoxStyle.Width = 100
            Table.GridColumnStyles.Add(ColumnTextBoxStyle)

            ColumnTextBoxStyle = New DataGridTextBoxColumn
            ColumnTextBoxStyle.MappingName = "txt8"
            ColumnTextBoxStyle.HeaderText = "Descripcion"
            ColumnTextBoxStyle.Alignment = HorizontalAlignment.Left
            ColumnTextBoxStyle.Width = 360
            ' An empty NullText shows DBNull as a blank cell instead of the DataGrid default
            ' "(null)"; the Registro column keeps the default.
            ColumnTextBoxStyle.NullText = ""
            Table.GridColumnStyles.Add(ColumnTextBoxStyle)

            ColumnTextBoxStyle = New DataGridTextBoxColumn
            ColumnTextBoxStyle.MappingName = "cve14"
            ColumnTextBoxStyle.HeaderText = "Zona"
            ColumnTextBoxStyle.Alignment = HorizontalAlignment.Left
            ColumnTextBoxStyle.Width = 40
            ColumnTextBoxStyle.NullText = ""
            Table.GridColumnStyles.Add(ColumnTextBoxStyle)

            ColumnTextBoxStyle = New DataGridTextBoxColumn
            ColumnTextBoxStyle.MappingName = "num156"
            ColumnTextBoxStyle.HeaderText = "% Riesgo"
            ColumnTextBoxStyle.Alignment = HorizontalAlignment.Left
            ColumnTextBoxStyle.Width = 60
            ColumnTextBoxStyle.NullText = ""
            Table.GridColumnStyles.Add(ColumnTextBoxStyle)

            ' The grid itself is never edited; changes go through the NC570011 dialog or the
            ' delete button.
            Table.ReadOnly = True

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try

    End Sub

    Private Sub TomaValor()

        Try

            Dim dtTemp As DataTable = dgDatos.DataSource
            If (dtTemp IsNot Nothing) AndAlso (dtTemp.Rows.Count() > 0) Then

                Dim dr As DataRow
                ' The currency manager's Current is the grid's current row. Because the grid is
                ' bound directly to a DataTable, it arrives as a DataRowView whose Row is read.
                dr = CType(dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current, DataRowView).Row

                CveRegPat = dr("cve13")
                _desRegPat = dr("txt8").ToString()

            End If

        Catch ex As Exception
            MessageBox.Show("TomaValor : " & ex.Message)
        End Try

    End Sub

    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click

        ' A new entry starts with an empty key; the dialog also receives the logged-in user.
        Operacion = "A"

        Dim Value As New NC570011
        Value.Operacion = Operacion.Trim()
        Value.CveRegPat = ""
        Value.usuario = gUSUARIO.Login
        ' ShowDialog blocks until the dialog closes. The catalog is then reloaded whether or not
        ' anything was saved.
        Value.ShowDialog()
        Value.Dispose()

        TomaCatalogo()

    End Sub


    ''' <summary>
    ''' Double-clicking a row opens the same edit path. The guard stops it when the grid has no
    ''' rows, because TomaValor would then leave CveRegPat stale.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick

        Dim dtActual As DataTable = dgDatos.DataSource
        If (dtActual Is Nothing) OrElse (dtActual.Rows.Count() = 0) Then Exit Sub

        TomaValor()

        Operacion = "E"

        Dim Value As New NC570011
        Value.Operacion = Operacion.Trim()
        Value.CveRegPat = CveRegPat.Trim()
        Value.usuario = gUSUARIO.Login
        Value.ShowDialog()
        Value.Dispose()

        TomaCatalogo()

    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click

        ' There is no empty-grid guard here; this handler relies on TomaCatalogo disabling the
        ' button when there are no rows.
        TomaValor()

        Operacion = "B"

        Dim strSQL As String
        Dim objConn As SqlConnection
        Dim objCmd As SqlCommand
        Dim objDA As SqlDataAdapter
        Dim ds As New DataTable

        Try
            'VERIFICA DETALLES
            strSQL = "select txt163 from dbENC7 where (txt163 = @CveRegPat) group by txt163"

            ' Reference check: rows in dbENC7 whose txt163 equals the key. The GROUP BY collapses
            ' them, so at most one row comes back.
            objConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            objConn.Open()
            objCmd = New SqlCommand
            objCmd.Connection = objConn
            objCmd.CommandTimeout = 30000
            objCmd.CommandType = CommandType.Text
            objCmd.CommandText = strSQL
            objCmd.Parameters.AddWithValue("@CveRegPat", CveRegPat.Trim())

            objDA = New SqlDataAdapter(objCmd)
            objDA.Fill(ds)

            ' The in-memory Select filters the returned rows again. Doubling single quotes keeps a
            ' key such as O'X valid inside the filter expression. Exit Sub still runs the Finally
            ' block, which closes the connection.
            If ds.Select("txt163 = '" & CveRegPat.Trim().Replace("'", "''") & "'").Length > 0 Then
                MessageBox.Show("El Registro Patronal tiene referencias en Sucursales, no se puede borrar.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Exit Sub
            End If

            ' The first connection and adapter are released before a second connection is opened
            ' for the delete.
            objConn.Close()
            objCmd.Dispose()
            ds.Dispose()
            objDA.Dispose()
            objConn.Dispose()


            'BORRA REGISTRO PATRONAL
            strSQL = "delete from dbENC128 where (cve13 = @CveRegPat)"

            objConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            objConn.Open()
            objCmd = New SqlCommand
            objCmd.Connection = objConn
            objCmd.CommandTimeout = 180
            objCmd.CommandType = CommandType.Text
            objCmd.CommandText = strSQL
            objCmd.Parameters.AddWithValue("@CveRegPat", CveRegPat.Trim())

            objDA = New SqlDataAdapter(objCmd)
            ' The DELETE is executed through the adapter's Fill, which runs the command; no result
            ' set is returned.
            objDA.Fill(ds)

            objConn.Close()
            objCmd.Dispose()
            ds.Dispose()
            objDA.Dispose()
            objConn.Dispose()


            ' The audit text combines the key and description that TomaValor captured, for example
            ' "Registro: 01-NAME".
            _descripcionBITA = "CATALOGO REGISTRO PATRONAL, Operacion: BORRAR"
            _descripcionBITA &= ", Registro: " & CveRegPat.Trim() & "-" & _desRegPat.Trim()

            CreaBitacora()


            MessageBox.Show("Registro Patronal Borrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

            'SE ACTUALIZA CATALOGO
            dgDatos.UnSelect(dgDatos.CurrentRowIndex)
            ' Rebinding reselects row 0 and resets the button states for the table as it now
            ' stands.
            TomaCatalogo()


        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click  : " & ex.Message)
        Finally
            ' The Finally block also runs after the normal path's explicit cleanup, so Close and
            ' Dispose are called a second time on the same objects.
            If objConn IsNot Nothing Then objConn.Close()
            If objCmd IsNot Nothing Then objCmd.Dispose()
            ds.Dispose()
            If objDA IsNot Nothing Then objDA.Dispose()
            If objConn IsNot Nothing Then objConn.Dispose()
        End Try

    End Sub

    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click

        ' The form's buttons stay disabled while rows are written to Excel on the UI thread, and
        ' are enabled again afterwards.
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

    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim Renglon As Integer = 1
        Dim i As DataRow
        Dim App As Object
        Dim colcount As Integer
        Dim Tabla As DataGridTableStyle
        Dim ColumnaExportar As DataGridColumnStyle
        ' Header and field-name buffers hold 201 entries (indexes 0 to 200), one per grid column
        ' style.
        Dim _Encabezado(200) As String
        Dim _NomCampos(200) As String
        Dim _ColumnaAgregar As Integer = 0
        Dim _ValorCelda As String

        Try

            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            Renglon = 1
            colcount = 0
            _ColumnaAgregar = 0

            If Not Datos.TableStyles.Item(0) Is Nothing Then

                Tabla = Datos.TableStyles.Item(0)
                For Each ColumnaExportar In Tabla.GridColumnStyles

                    _Encabezado(_ColumnaAgregar) = ColumnaExportar.HeaderText
                    _NomCampos(_ColumnaAgregar) = ColumnaExportar.MappingName
                    _ColumnaAgregar += 1

                Next
            End If

            ' Excel is bound late through COM, so every member call on App is resolved at run
            ' time.
            App = CreateObject("Excel.Application") 'crear objeto de Microsoft Excel
            With App
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()

                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", _
                                "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' Row 1 holds the headers. Excel cells are 1-based, so grid column 0 goes to
                ' column A.
                For colcount = 0 To _ColumnaAgregar - 1
                    _ValorCelda = _Encabezado(colcount) ' encabezado del dataGrid
                    .Cells(Renglon, colcount + 1).Value = _ValorCelda
                Next

                Renglon += 1

                ' Rows come from the bound DataTable, not from the grid view, so every row is
                ' exported in table order. The first record lands on row 2, with its Registro
                ' value in A2 and its Descripcion value in B2.
                For Each i In CType(Datos.DataSource, DataTable).Rows 'recorre las filas con datos
                    colcount = 1
                    For colcount = 0 To _ColumnaAgregar - 1
                        .Cells(Renglon, colcount + 1).Value = i(_NomCampos(colcount).Trim())
                    Next
                    Renglon += 1
                Next
                ' Excel is shown only after every cell is written; Quit is not called on success, so
                ' releasing the COM reference leaves the workbook open for the user.
                App.Visible = True
            End With

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
            ' On failure Excel is quit with alerts turned off, so no save prompt appears. Any
            ' error raised by this cleanup is ignored.
            If App IsNot Nothing Then
                Try
                    App.DisplayAlerts = False
                    App.Quit()
                Catch
                End Try
            End If
        Finally
            If App IsNot Nothing Then
                ' The COM reference is released on both paths; on success the Excel window stays
                ' open for the user.
                If System.Runtime.InteropServices.Marshal.IsComObject(App) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(App)
            End If
        End Try
    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged

        Dim dgCelda As DataGridCell

        ' Whenever the current cell moves, it is reset to column 0 of the same row and the whole
        ' row is highlighted.
        dgCelda.RowNumber = dgDatos.CurrentRowIndex
        dgCelda.ColumnNumber = 0
        dgDatos.CurrentCell = dgCelda
        dgDatos.Select(dgCelda.RowNumber)

    End Sub

    Private Sub CreaBitacora()

        Try

            Dim SCP As New CLS_PARAMETROS

            ' Mid keeps characters 1 to 2000; shorter text passes through unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            ' Date and time are stored separately, with the time in 24-hour form such as 14:05:09.
            SCP.Bita_Fecha = Now.Date
            SCP.Bita_Hora = Format([Date].Now, "HH:mm:ss")
            SCP.Bita_Usuario = gUSUARIO.Login.Trim()
            ' The executable path plus the form's Name records where the action came from.
            SCP.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Name
            SCP.Bita_Descripcion = _descripcionBITA
            SCP.Bita_NombrePc = Environ("COMPUTERNAME")

            SCP.InsertBitacoraUsuarios()

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try

    End Sub


    Private Sub LinkLabel1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel1.Click
        ' Sequence 0 requests this form's first help video.
        Ejecuta_Link_Video(0)
    End Sub

    Private Sub Ejecuta_Link_Video(ByVal Secuencia As Integer)
        Try

            Dim Ventana As String
            Dim _Carpeta As String = Me.Name.Trim()
            Dim _NombreExe As String
            ' En la Variable _NombreExe se construye el Nombre del Ejecutable que se va a utilizar para
            ' complementar el Link que se tiene que ejecutar
            ' Al nombre del Ejecutable se le quita la extension .EXE


            _NombreExe = System.IO.Path.GetFileName(Application.ExecutablePath)
            ' Drops the last four characters, so "APP.exe" becomes "APP". This assumes a
            ' four-character extension such as ".exe".
            _NombreExe = Mid(_NombreExe.Trim(), 1, Len(_NombreExe.Trim) - 4)

            ' The lookup is keyed by executable name, form name and sequence; an empty result
            ' means no video is registered.
            Ventana = CLS_CATALOGOS.GetLinkURLVideo(_NombreExe.Trim(), _Carpeta.Trim(), Secuencia)

            If Ventana.Trim() <> String.Empty Then
                Process.Start("Iexplore.exe", Ventana.Trim())
            Else
                MessageBox.Show("La Pantalla " & _Carpeta.Trim() & " no Cuenta con Video de Ayuda.", _
                    "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        Catch ex As Exception
            ' Any failure, including the lookup or the launch, ends in this generic message, and
            ' the exception detail is not shown.
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
End Namespace
