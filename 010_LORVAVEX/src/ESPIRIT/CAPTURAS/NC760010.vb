' Windows Forms screen that lists business groups in a read-only DataGrid and lets the user add,
' edit, delete and export them. On load it adds CLAVE and NOMBRE columns to the grid's first table
' style, then fills the grid through TomaCatalogo, which also enables or disables the edit, delete
' and export buttons depending on whether any rows came back. Edit and delete first copy the
' current row into CveGrupo and _desGrupo through TomaValor. Add and edit open NC760011 as a modal
' dialog and reload the catalog afterwards. Delete is refused while dbENC102 still references the
' group; otherwise the group is deleted and an audit record is written.
Namespace ESPIRIT.CAPTURAS
Public Class NC760010
    ''' <summary>
    ''' Holds the last catalog loaded and is the grid's DataSource. It is replaced on every
    ''' TomaCatalogo call.
    ''' </summary>
    Private dtGRUPOS As DataTable = New DataTable
    ''' <summary>
    ''' Key and name of the selected group, filled by TomaValor. They keep their previous values
    ''' when the grid has no rows.
    ''' </summary>
    Private CveGrupo As String
    Private _desGrupo As String
    Private lcontinua As Boolean = False
    ''' <summary>
    ''' One-letter operation code: "A" for add, "E" for edit, "B" for delete. It is passed to
    ''' NC760011 for add and edit.
    ''' </summary>
    Private Operacion As String
    Private _usuario As String
    ''' <summary>
    ''' Audit text built by the delete path and cut to 2000 characters in CreaBitacora.
    ''' </summary>
    Private _descripcionBITA As String

#Region "Propiedades"

    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal value As String)
            _usuario = value
        End Set
    End Property


#End Region

    Private Sub NC760010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Esta pantalla muestra los Grupos empresariales a los que pertenecen las Empresas
        Try
            Show()
            ' Damos estilo a la Tabla que se muestra en pantalla

            SetTableStyle_()

            ' Obtenemos el catálogo
            SetCatalogosGenerales()

            ' SetTableStyle_ and TomaCatalogo catch their own exceptions, so this line is still
            ' reached when either of them fails.
            lcontinua = True

        Catch ex As Exception
            ' Mensaje
            MessageBox.Show("NC760010_Load : " + ex.Message)
        End Try


    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click

        Dispose(True)

    End Sub

    Private Sub SetCatalogosGenerales()

        ' Catálogo de Grupos
        TomaCatalogo()

    End Sub

    ''' <summary>
    ''' Reloads the catalog by calling GetCatGrupos with an empty string and keeps the buttons in
    ''' step with the result. It runs on load and after every add, edit or delete, so the grid
    ''' reflects the database.
    ''' </summary>
    Private Sub TomaCatalogo()

        Try


            ' tomamos el catalogo 
            dtGRUPOS = CLS_GENERAL.GetCatGrupos("")

            If Not dtGRUPOS Is Nothing AndAlso dtGRUPOS.Rows.Count > 0 Then

                dgDatos.Enabled = True
                dgDatos.DataSource = dtGRUPOS
                ' Selecting the first row gives TomaValor a current row to read.
                dgDatos.Select(0)
                btnEditar.Enabled = True
                btnBorrar.Enabled = True
                btnExcel.Enabled = True

            Else

                dgDatos.Enabled = False
                ' Clearing the DataSource makes TomaValor find no table and lets the export's
                ' Nothing check stop.
                dgDatos.DataSource = Nothing
                btnEditar.Enabled = False
                btnBorrar.Enabled = False
                btnExcel.Enabled = False
            End If

        Catch ex As Exception

            'Mensaje
            MessageBox.Show("TomaCatalogo : " + ex.Message)

        End Try

    End Sub


    Private Sub SetTableStyle_()

        Try

            'TABLA DE CONFIGURACION----------------------------------------------------------------------------

            ' Para formatear las columnas del DataGrid, hay que crear
            ' un objeto DataGridTableStyle al que, posteriormente, se
            ' le van añadiendo objetos DataGridTextBoxColumn para cada
            ' columna. El ancho de la columna se define en esta parte.
            ' MappingName debe contener el nombre de la columna del DataTable
            ' que contiene los datos, HeaderText el nombre que
            ' se ve en la cabecera y Width el ancho de la columna

            ' Permitimos la navegación
            dgDatos.AllowNavigation = True
            ' Columns are appended to the existing first table style. Calling this method a second
            ' time would add the columns again.
            Dim Style1 As DataGridTableStyle = Me.dgDatos.TableStyles(0)
            Dim ColStyle As DataGridTextBoxColumn


            ' Formamos las columnas
            ' *************************************************************************************************************************

            'Clave
            ColStyle = New DataGridTextBoxColumn
            ' Each MappingName must match a column name returned by GetCatGrupos. The export also
            ' reads cell values through these mappings.
            ColStyle.MappingName = "CLAVE"
            ColStyle.HeaderText = "Clave"
            ColStyle.Alignment = HorizontalAlignment.Left
            ColStyle.Width = 60
            Style1.GridColumnStyles.Add(ColStyle)

            'Descripcion
            ColStyle = New DataGridTextBoxColumn
            ColStyle.MappingName = "NOMBRE"
            ColStyle.HeaderText = "Descripcion"
            ColStyle.Alignment = HorizontalAlignment.Left
            ColStyle.Width = 383
            ColStyle.NullText = ""
            Style1.GridColumnStyles.Add(ColStyle)

            ' In-grid editing is blocked; changes go through the NC760011 dialog instead.
            Style1.ReadOnly = True


            '*************************************************************************************************************************
            '-------------------------------------------------------------------------------------------------------------------------

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reads the current row through the CurrencyManager bound to the grid's DataSource and
    ''' DataMember, which tracks the grid's position. The casts assume a DataTable source, which
    ''' yields DataRowView items.
    ''' </summary>
    Private Sub TomaValor()


        Try

            'Obtenemos el origen de datos, en este caso un DataTable
            Dim table As DataTable = DirectCast(dgDatos.DataSource, DataTable)

            ''Check for null
            If Not table Is Nothing AndAlso table.Rows.Count > 0 Then
                Dim row As DataRow = DirectCast(DirectCast(dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember), _
                                    CurrencyManager).Current, DataRowView).Row

                ' NOMBRE's NullText only affects display. A DBNull name is read as empty text, as
                ' the grid shows it.
                CveGrupo = CStr(row("CLAVE"))
                _desGrupo = If(IsDBNull(row("NOMBRE")), "", CStr(row("NOMBRE")))

            End If

        Catch ex As Exception
            MessageBox.Show("TomaValor : " + ex.Message)
        End Try

    End Sub


    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click

        Operacion = "A"   'Alta
        Dim catGrupos As NC760011 = New NC760011()

        catGrupos.Operacion = Operacion.Trim
        ' A new group starts with an empty key.
        catGrupos.CveGrupo = ""
        catGrupos.usuario = gUSUARIO.Login


        catGrupos.ShowDialog()
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
        ' before the catalog is reloaded.
        catGrupos.Dispose()
        TomaCatalogo()

    End Sub

    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick

        ' This handler also runs on a grid double-click. The guard stops it when the button is
        ' disabled, which TomaCatalogo does when there are no rows.
        If Not btnEditar.Enabled Then Exit Sub
        TomaValor()
        Operacion = "E"   'Edicion
        Dim catGrupos As NC760011 = New NC760011()

        catGrupos.Operacion = Operacion.Trim
        catGrupos.CveGrupo = CveGrupo.Trim
        catGrupos.usuario = gUSUARIO.Login


        catGrupos.ShowDialog()
        catGrupos.Dispose()
        TomaCatalogo()

    End Sub

    ''' <summary>
    ''' Deletes in two steps on separate connections: first a reference check against dbENC102, then
    ''' the delete from dbCAT_GRUPOS, followed by an audit entry and a reload.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click

        TomaValor()
        Operacion = "B"   'Borrar

        Dim sSQL As String
        Dim Conn As SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand
        Dim Da As SqlClient.SqlDataAdapter
        Dim Dt As DataTable = New DataTable

        Try

            ' Checamos si el grupo tiene empresas, si lo tiene, indicaremos que no se puede borrar
            sSQL = "select clave_grupo from dbENC102 where (clave_grupo = @clave) group by clave_grupo"

            Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            '------------------------------------
            Cmd = New SqlClient.SqlCommand
            Cmd.Connection = Conn
            Cmd.CommandTimeout = 30000
            Cmd.CommandType = CommandType.Text
            Cmd.CommandText = sSQL
            Cmd.Parameters.AddWithValue("@clave", CveGrupo.Trim)
            '------------------------------------
            Da = New SqlClient.SqlDataAdapter(Cmd)
            ' GROUP BY on the filtered key returns at most one row, and only when some company
            ' uses the group.
            Da.Fill(Dt)

            ' The key is filtered again in memory, with single quotes doubled to fit DataTable
            ' filter syntax. For example, key A'1 becomes 'A''1'.
            If Dt.Select("clave_grupo = '" & CveGrupo.Trim.Replace("'", "''") & "'").Length > 0 Then
                MessageBox.Show("El grupo empresarial tiene referencias en empresas, no se puede borrar.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else

                ' The first connection's objects are released before new ones are created. The
                ' Finally block repeats Close and Dispose on whichever objects are current.
                Conn.Close()
                Cmd.Dispose()
                Dt.Dispose()
                Da.Dispose()
                Conn.Dispose()

                sSQL = "delete from dbCAT_GRUPOS where (clave = @clave)"

                Conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                Conn.Open()
                '------------------------------------
                Cmd = New SqlClient.SqlCommand
                Cmd.Connection = Conn
                Cmd.CommandTimeout = 180
                Cmd.CommandType = CommandType.Text
                Cmd.CommandText = sSQL
                Cmd.Parameters.AddWithValue("@clave", CveGrupo.Trim)
                '------------------------------------
                Da = New SqlClient.SqlDataAdapter(Cmd)
                ' Fill executes the DELETE. The statement returns no result set, so Dt receives no
                ' rows.
                Da.Fill(Dt)

                Conn.Close()
                Cmd.Dispose()
                Dt.Dispose()
                Da.Dispose()
                Conn.Dispose()

                ' Produces, for example, "CATALOGO GRUPOS, Operacion: BORRAR, Grupo: 01-NORTE".
                _descripcionBITA = "CATALOGO GRUPOS, Operacion: BORRAR"
                _descripcionBITA += ", Grupo: " & CveGrupo.Trim & "-" & _desGrupo.Trim
                CreaBitacora()

                MessageBox.Show("Grupo Empresarial Borrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' The old row is unselected before the reload; TomaCatalogo then selects row 0.
                dgDatos.UnSelect(dgDatos.CurrentRowIndex)
                TomaCatalogo()

            End If

        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click  : " + ex.Message)
        Finally
            'Libera objetos
            If Not Conn Is Nothing Then Conn.Close()
            If Not Cmd Is Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Not Da Is Nothing Then Da.Dispose()
            If Not Conn Is Nothing Then Conn.Dispose()

        End Try

    End Sub

    ''' <summary>
    ''' The other buttons are disabled while the export runs on the UI thread and re-enabled once it
    ''' returns, whether or not it succeeded.
    ''' </summary>
    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        btnNuevo.Enabled = False
        btnEditar.Enabled = False
        btnBorrar.Enabled = False
        btnCerrar.Enabled = False
        ' Enviamos a Excel
        ExportaDataGridToExcel(dgDatos)
        btnNuevo.Enabled = True
        btnEditar.Enabled = True
        btnBorrar.Enabled = True
        btnCerrar.Enabled = True
    End Sub

    ''' <summary>
    ''' Starts Excel through late-bound COM with CreateObject, so Excel must be installed. Headers
    ''' and mapping names come from the grid's first table style; the header row goes in row 1 and
    ''' data starts in row 2, one cell at a time. The column arrays have room for 201 entries.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)

        Dim cols, RowActual, i As Integer
        Dim row As DataRow
        Dim misColumnHeaders(200), misColumnMapName(200) As String
        Dim xlExcel As Object
        Dim dtGridTable As DataGridTableStyle
        Dim dtGridCol As DataGridColumnStyle

        Try


            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)


            RowActual = 1
            i = 0
            cols = 0
            ' Obtenemos los nombres de las Columnas
            If Not Datos.TableStyles(0) Is Nothing Then
                ' Nombre de las columnas
                dtGridTable = Datos.TableStyles(0)
                For Each dtGridCol In dtGridTable.GridColumnStyles
                    misColumnHeaders(cols) = dtGridCol.HeaderText
                    misColumnMapName(cols) = dtGridCol.MappingName
                    cols += 1
                Next
            End If
            xlExcel = CreateObject("Excel.Application")
            With xlExcel
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()

                ' Copy the column headers to the EXCEL
                For i = 0 To cols - 1
                    ' Excel cells are 1-based, so grid column i goes into Excel column i + 1.
                    .Cells(RowActual, i + 1).Value = misColumnHeaders(i)
                Next
                RowActual += 1

                ' Copy the values to the EXCEL
                For Each row In DirectCast(Datos.DataSource, DataTable).Rows
                    i = 1
                    For i = 0 To cols - 1
                        ' Values are read by mapping name, so only the styled columns are
                        ' exported, in grid order.
                        .Cells(RowActual, i + 1).Value = row(misColumnMapName(i).Trim)
                    Next
                    RowActual += 1
                Next
                xlExcel.Visible = True
            End With

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " + ex.Message)
        Finally
            If xlExcel IsNot Nothing Then
                ' Releases only this process's COM reference. Excel was made visible, so it stays
                ' open for the user.
                If System.Runtime.InteropServices.Marshal.IsComObject(xlExcel) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(xlExcel)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Moves the current cell back to column 0 and selects the whole row, so the highlight follows
    ''' the current row instead of a single cell.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim MyCurrentCell As DataGridCell

        MyCurrentCell.RowNumber = dgDatos.CurrentRowIndex
        MyCurrentCell.ColumnNumber = 0

        dgDatos.CurrentCell = MyCurrentCell

        dgDatos.Select(MyCurrentCell.RowNumber)

    End Sub

    ''' <summary>
    ''' Writes an audit record with today's date, the time as HH:mm:ss, the login, the executable
    ''' path with the form name, the description and the machine name. Failures are only shown in a
    ''' message box.
    ''' </summary>
    Private Sub CreaBitacora()

        Try

            Dim clsBita As New CLS_PARAMETROS

            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            clsBita.Bita_Fecha = Now.Date
            clsBita.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            clsBita.Bita_Usuario = gUSUARIO.Login.Trim
            clsBita.Bita_Ejecuta = Application.ExecutablePath + "   forma : " + Me.Name
            clsBita.Bita_Descripcion = _descripcionBITA
            clsBita.Bita_NombrePc = Environ("COMPUTERNAME")

            clsBita.InsertBitacoraUsuarios()

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " + ex.Message)
        End Try

    End Sub

    Private Sub LinkLabel1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel1.Click
        Ejecuta_Link_Video(0)
    End Sub

    ''' <summary>
    ''' Looks up a help video by executable name, form name and sequence, then opens it with
    ''' Iexplore.exe. The name is the file name minus its last four characters, so "NOMINA.exe"
    ''' becomes "NOMINA". Any exception, including a Nothing return from the lookup reaching Trim,
    ''' shows the generic error message.
    ''' </summary>
    Private Sub Ejecuta_Link_Video(ByVal Secuencia As Integer)

        Dim FormActual As String
        Dim Empresa As String
        Dim LinkVideo As String

        Try

            FormActual = Me.Name.Trim
            Empresa = System.IO.Path.GetFileName(Application.ExecutablePath)
            Empresa = Mid(Empresa.Trim, 1, Len(Empresa.Trim) - 4)

            LinkVideo = CLS_CATALOGOS.GetLinkURLVideo(Empresa.Trim, FormActual.Trim, Secuencia)

            If LinkVideo.Trim <> String.Empty Then
                System.Diagnostics.Process.Start("Iexplore.exe", LinkVideo.Trim)
            Else
                MessageBox.Show("La Pantalla " + FormActual.Trim + " no Cuenta con Video de Ayuda.", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        Catch ex As Exception
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

End Class
End Namespace
