' Shows a catalogue of entities in a read-only DataGrid and lets the user add, edit, delete and
' export its rows, or open a help video. On load, the column styles are attached first and then
' TomaCatalogo binds the data and turns the row-dependent buttons on or off. Edit and delete call
' TomaValor first, which copies the current row's key, abbreviation and description into form
' fields. Those fields feed either the modal NC720011 dialog or the delete queries. Every add,
' edit or successful delete ends by calling TomaCatalogo again, so the grid and button states
' always reflect the database.
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports VB = Microsoft.VisualBasic
Namespace ESPIRIT.CAPTURAS
Partial Public Class NC720010
    Inherits System.Windows.Forms.Form

    Dim dtENTIDADES As New DataTable
    Dim bContinua As Boolean = True    'Para validacion de los datos en captura
    Dim txtCurrent As TextBox
    Dim bCambio As Boolean = False
    Dim CveEntidad As String
    Dim _desEntidad As String
    Dim CveAbreviacion As String
    Dim Operacion As String
    Dim Clave_Concepto As String
    Dim _usuario As String
    ''' <summary>
    ''' Log text built by the delete handler and read by CreaBitacora, which cuts it to 2000
    ''' characters.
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

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub NC720010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The form is made visible before the column setup and the catalogue query run.
            Show()
            SetTableStyle_()
            SetCatalogosGenerales()
        Catch ex As Exception
            MessageBox.Show("NC720010_Load : " & ex.Message)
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
            ' Rebinds from scratch on every call, so rows added, edited or deleted elsewhere show
            ' up after each operation.
            dtENTIDADES = CLS_GENERAL.GetCatEntidades("")
            If Not dtENTIDADES Is Nothing AndAlso dtENTIDADES.Rows.Count > 0 Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dtENTIDADES
                ' Selects the first row so that TomaValor has a current row to read even if the
                ' user never clicks the grid.
                dgDatos.Select(0)
                btnEditar.Enabled = True
                btnBorrar.Enabled = True
                btnExcel.Enabled = True
            Else
                ' With no rows, edit, delete and export are disabled; the edit handler checks
                ' btnEditar.Enabled, so a double-click on the empty grid does nothing.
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
            Me.dgDatos.AllowNavigation = True
            ' Relies on a table style already present at index 0; the four column styles are added
            ' to it, and their mapping names must match the DataTable columns clave, descripcion,
            ' abreviacion and porcentaje.
            Dim dgTableStyle As DataGridTableStyle = dgDatos.TableStyles(0)

            Dim dgColumnStyle As New DataGridTextBoxColumn()
            dgColumnStyle.MappingName = "clave"
            dgColumnStyle.HeaderText = "Clave"
            dgColumnStyle.Alignment = HorizontalAlignment.Left
            dgColumnStyle.Width = 60
            dgTableStyle.GridColumnStyles.Add(dgColumnStyle)

            dgColumnStyle = New DataGridTextBoxColumn()
            dgColumnStyle.MappingName = "descripcion"
            dgColumnStyle.HeaderText = "Descripcion"
            dgColumnStyle.Alignment = HorizontalAlignment.Left
            dgColumnStyle.Width = 340
            dgColumnStyle.NullText = ""
            dgTableStyle.GridColumnStyles.Add(dgColumnStyle)

            dgColumnStyle = New DataGridTextBoxColumn()
            dgColumnStyle.MappingName = "abreviacion"
            dgColumnStyle.HeaderText = "Abreviacion"
            dgColumnStyle.Alignment = HorizontalAlignment.Left
            dgColumnStyle.Width = 72
            dgColumnStyle.NullText = ""
            dgTableStyle.GridColumnStyles.Add(dgColumnStyle)

            dgColumnStyle = New DataGridTextBoxColumn()
            dgColumnStyle.MappingName = "porcentaje"
            dgColumnStyle.HeaderText = "Porcentaje"
            dgColumnStyle.Alignment = HorizontalAlignment.Left
            dgColumnStyle.Width = 72
            dgColumnStyle.NullText = ""
            dgTableStyle.GridColumnStyles.Add(dgColumnStyle)

            ' Read-only, so changes can only be made through the NC720011 dialog.
            dgTableStyle.ReadOnly = True

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub
    Private Sub TomaValor()
        Try
            Dim dt As DataTable = CType(dgDatos.DataSource, DataTable)
            ' On an empty or unbound grid the fields keep whatever values they held before.
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                Dim row As DataRow
                ' The current row is taken from the grid's CurrencyManager, not from its visual
                ' selection.
                row = CType(dgDatos.BindingContext.Item(dgDatos.DataSource, dgDatos.DataMember).Current, DataRowView).Row
                ' A DBNull in any of these columns is read as an empty string.
                CveEntidad = row("clave").ToString()
                CveAbreviacion = row("abreviacion").ToString()
                _desEntidad = row("descripcion").ToString()
            End If
        Catch ex As Exception
            MessageBox.Show("TomaValor : " & ex.Message)
        End Try
    End Sub

    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        ' "A" with an empty key opens the dialog for a new entity; the edit handler uses "E" with
        ' the selected key instead.
        Operacion = "A"

        Dim NC720011F As New NC720011
        NC720011F.Operacion = Operacion.Trim
        NC720011F.CveEntidad = ""
        ' The dialog receives the global login, not this form's usuario property.
        NC720011F.usuario = gUSUARIO.Login
        ' ShowDialog blocks until the dialog closes, so the reload below runs only after any save
        ' it made.
        NC720011F.ShowDialog()
        NC720011F.Dispose()

        TomaCatalogo()
    End Sub

    ''' <summary>
    ''' Also bound to DoubleClick on the grid, which is why the Enabled check comes first.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick
        If Not btnEditar.Enabled Then Exit Sub
        TomaValor()
        Operacion = "E"
        Dim NC720011F As New NC720011
        NC720011F.Operacion = Operacion.Trim
        NC720011F.CveEntidad = CveEntidad.Trim
        NC720011F.usuario = gUSUARIO.Login
        NC720011F.ShowDialog()
        NC720011F.Dispose()

        TomaCatalogo()
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        '******************************************************************
        Dim sqlQuery As String
        Dim sqlCnn As SqlClient.SqlConnection
        Dim sqlCmd As SqlClient.SqlCommand
        Dim sqlDta As SqlClient.SqlDataAdapter

        Dim dt As New DataTable
        '******************************************************************
        TomaValor()
        Operacion = "B"

        Try

            ' Deletion is refused when any row in dbENC76 has the entity's abbreviation in either
            ' txt138 or txt147; the match is on the abbreviation, while the delete below matches
            ' on the key.
            sqlQuery = "select txt138, txt147 from dbENC76 where (txt138 = @abreviacion) or (txt147 = @abreviacion)"

            sqlCnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlCnn.Open()
            sqlCmd = New SqlClient.SqlCommand
            sqlCmd.Connection = sqlCnn
            sqlCmd.CommandTimeout = 30000
            sqlCmd.CommandType = CommandType.Text
            sqlCmd.CommandText = sqlQuery
            sqlCmd.Parameters.AddWithValue("@abreviacion", CveAbreviacion.Trim)

            sqlDta = New SqlClient.SqlDataAdapter(sqlCmd)
            ' Fill is used only to learn whether any matching rows exist.
            sqlDta.Fill(dt)

            If dt.Rows.Count > 0 Then
                MessageBox.Show("La entidad tiene referencias en empleados, no se puede borrar.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                ' The lookup connection is closed and disposed, and a fresh one is opened for the
                ' delete.
                sqlCnn.Close()
                sqlCmd.Dispose()
                dt.Dispose()
                sqlDta.Dispose()
                sqlCnn.Dispose()

                sqlQuery = "delete from dbENC194 where (cve269 = @clave)"

                sqlCnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                sqlCnn.Open()
                sqlCmd = New SqlClient.SqlCommand
                sqlCmd.Connection = sqlCnn
                sqlCmd.CommandTimeout = 180
                sqlCmd.CommandType = CommandType.Text
                sqlCmd.CommandText = sqlQuery
                sqlCmd.Parameters.AddWithValue("@clave", CveEntidad.Trim)

                sqlDta = New SqlClient.SqlDataAdapter(sqlCmd)
                ' Fill executes the DELETE statement; no rows come back, so the table stays empty.
                sqlDta.Fill(dt)

                sqlCnn.Close()
                sqlCmd.Dispose()
                dt.Dispose()
                sqlDta.Dispose()
                sqlCnn.Dispose()

                MessageBox.Show("Entidad Federativa Borrada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                _descripcionBITA = "CATALOGO ENTIDADES, Operacion: BORRAR"
                ' Example: key "07" with description "NORTE" gives "CATALOGO ENTIDADES, Operacion:
                ' BORRAR, Entidad : 07-NORTE".
                _descripcionBITA &= ", Entidad : " & CveEntidad.Trim & "-" & _desEntidad.Trim
                CreaBitacora()
                ' The deleted row is unselected before the grid is rebound, so the old row index
                ' is not left highlighted.
                dgDatos.UnSelect(dgDatos.CurrentRowIndex)
                TomaCatalogo()
            End If
            ' Exit Sub inside Try still passes through Finally.
            Exit Sub
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click  : " & ex.Message)
            Exit Sub
        Finally
            If sqlCnn IsNot Nothing Then sqlCnn.Close()
            If sqlCmd IsNot Nothing Then sqlCmd.Dispose()
            dt.Dispose()
            If sqlDta IsNot Nothing Then sqlDta.Dispose()
            If sqlCnn IsNot Nothing Then sqlCnn.Dispose()

        End Try

    End Sub

    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        ' All the action buttons stay disabled while Excel is filled, so the user cannot start
        ' another operation in the meantime.
        btnNuevo.Enabled = False
        btnEditar.Enabled = False
        btnBorrar.Enabled = False
        btnCerrar.Enabled = False

        ExportaDataGridToExcel(dgDatos)
        ' Afterwards all four buttons are enabled again, whatever their state was before the
        ' export.
        btnNuevo.Enabled = True
        btnEditar.Enabled = True
        btnBorrar.Enabled = True
        btnCerrar.Enabled = True
    End Sub


    ''' <summary>
    ''' Writes a header row from the grid's first table style and then one worksheet row per
    ''' DataTable row, through late-bound Excel automation.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As System.Windows.Forms.DataGrid)
        '*************************************************
        Dim Renglon As Integer
        Dim newRow As DataRow
        Dim oExcel As Object = Nothing
        '*************************************************
        Dim Col As Integer
        ' Holds up to 201 column titles and mapping names (indexes 0 to 200).
        Dim ColTitulos(200) As String
        Dim ColNames(200) As String
        Dim NumberOfCols As Integer
        Dim CellValue As String
        '******************************************************
        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            Renglon = 1
            Col = 0
            NumberOfCols = 0
            If Datos.TableStyles(0) IsNot Nothing Then
                Dim DataGridTableStyle As DataGridTableStyle = Datos.TableStyles(0)
                ' Column order and titles come from the column styles, so only styled columns are
                ' exported, and in the grid's order.
                For Each DataGridColumn As DataGridColumnStyle In DataGridTableStyle.GridColumnStyles
                    ColTitulos(NumberOfCols) = DataGridColumn.HeaderText
                    ColNames(NumberOfCols) = DataGridColumn.MappingName
                    NumberOfCols += 1
                Next
            End If

            oExcel = CreateObject("Excel.Application")
            With oExcel
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' Excel cells are 1-based, hence Col + 1; with the four styles here, titles go to
                ' cells A1 through D1.
                For Col = 0 To NumberOfCols - 1
                    CellValue = ColTitulos(Col)
                    .Cells(Renglon, Col + 1).Value = CellValue
                Next

                Renglon = Renglon + 1

                ' Rows are read from the underlying DataTable in its own order, so any sorting
                ' shown in the grid is not carried over; the first record lands on worksheet row
                ' 2.
                For Each newRow In CType(Datos.DataSource, DataTable).Rows
                    Col = 1
                    For Col = 0 To NumberOfCols - 1
                        ' Each value is looked up by the column's mapping name, so a style whose
                        ' name is missing from the table raises an error and the catch shows it.
                        .Cells(Renglon, Col + 1).Value = newRow(ColNames(Col).Trim)
                    Next
                    Renglon = Renglon + 1
                Next
                ' Excel is made visible only after all cells are written.
                oExcel.Visible = True
            End With
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            ' Only this program's COM reference is released; the Excel window stays open for the
            ' user.
            If oExcel IsNot Nothing AndAlso Marshal.IsComObject(oExcel) Then Marshal.ReleaseComObject(oExcel)
        End Try
    End Sub


    ''' <summary>
    ''' Moves the current cell to column 0 and selects the whole row, so a click on any cell
    ''' highlights the full record.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim dgRowCol As DataGridCell
        dgRowCol.RowNumber = dgDatos.CurrentRowIndex
        dgRowCol.ColumnNumber = 0
        dgDatos.CurrentCell = dgRowCol
        dgDatos.Select(dgRowCol.RowNumber)
    End Sub

    Private Sub CreaBitacora()
        Try
            Dim GuardaBitacora As New CLS_PARAMETROS
            ' Mid keeps the first 2000 characters; for example, a 2500-character text is cut to
            ' 2000, and shorter text is unchanged.
            _descripcionBITA = VB.Mid(_descripcionBITA, 1, 2000)
            GuardaBitacora.Bita_Fecha = VB.Now.Date
            ' The time uses a 24-hour format, for example "14:05:09", while Bita_Fecha stores the
            ' date part of the same moment.
            GuardaBitacora.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            GuardaBitacora.Bita_Usuario = gUSUARIO.Login.Trim
            ' Records the executable's full path followed by "   forma : " and this form's name.
            GuardaBitacora.Bita_Ejecuta = System.Windows.Forms.Application.ExecutablePath & "   forma : " & Me.Name
            GuardaBitacora.Bita_Descripcion = _descripcionBITA
            ' The machine name comes from the COMPUTERNAME environment variable.
            GuardaBitacora.Bita_NombrePc = VB.Environ("COMPUTERNAME")
            GuardaBitacora.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    Private Sub LinkLabel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkLabel1.Click
        ' Sequence 0 asks for this screen's main video.
        Ejecuta_Link_Video(0)
    End Sub
    Private Sub Ejecuta_Link_Video(ByVal Secuencia As Integer)
        Try
            Dim Link_Video, Pantalla_ As String
            Pantalla_ = Me.Name.Trim
            Dim Forma As String = System.IO.Path.GetFileName(System.Windows.Forms.Application.ExecutablePath)
            ' Removes the last four characters of the file name; for example, "Sistema.exe"
            ' becomes "Sistema".
            Forma = VB.Mid(Forma.Trim, 1, Len(Forma.Trim) - 4)
            ' The lookup is keyed by executable name, form name and sequence, and an empty result
            ' means no video is registered.
            Link_Video = CLS_CATALOGOS.GetLinkURLVideo(Forma.Trim, Pantalla_.Trim, Secuencia)  ' 0 cuando hay Hipelink de la Foto Principal
            If Link_Video.Trim <> String.Empty Then
                ' The link is opened through Iexplore.exe rather than through the default browser.
                Process.Start("Iexplore.exe", Link_Video.Trim)
            Else
                MessageBox.Show("La Pantalla " & Pantalla_.Trim & " no Cuenta con Video de Ayuda.", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            ' Any failure, including a failed lookup or launch, shows the same generic message
            ' without details.
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
End Namespace
