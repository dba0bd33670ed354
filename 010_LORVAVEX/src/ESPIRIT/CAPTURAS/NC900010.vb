' Lists satellite configuration records from a catalog table in a read-only grid and lets the user
' add, edit, delete and export them. On load, the grid's column styles are added first, then the
' catalog is fetched and bound. Every add, edit or delete ends by reloading the catalog so the
' grid matches the database. Edit and delete first copy the selected row's ID and reference into
' private fields through TomaValor; those fields then feed the NC900011 dialog, or the DELETE
' statement and the audit entry. Export copies the bound table into a new Excel workbook through
' late-bound COM, using the grid's column styles for the headers and the field order.
Imports System.IO
Imports LORVAVEX.ESPIRIT.CAPTURAS.MOD_GLOBAL
Imports System.Data.SqlClient

Namespace ESPIRIT.CAPTURAS
Public Class NC900010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the table from the last TomaCatalogo call, and is bound to the grid only when it has
    ''' rows.
    ''' </summary>
    Private dtSATELITES As New DataTable
    Private lcontinua As Boolean = False
    ''' <summary>
    ''' Operation code set by the handlers: "A" for add, "E" for edit, "B" for delete; add and edit
    ''' pass it trimmed to NC900011.
    ''' </summary>
    Private Operacion As String
    Private _usuario As String
    ''' <summary>
    ''' Audit text built by the delete handler, then cut to length and stored by CreaBitacora.
    ''' </summary>
    Private _descripcionBITA As String
    ''' <summary>
    ''' Set by TomaValor from the current grid row; if the grid has no rows, this and _Referencia
    ''' keep their previous values.
    ''' </summary>
    Private _Id As Integer

    Private _Referencia As String

    ''' <summary>
    ''' Stored in _usuario; the handlers shown pass gUSUARIO.Login to the child dialog, not this
    ''' value.
    ''' </summary>
    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    ''' <summary>
    ''' The form is shown before the grid is styled and filled, and the column styles are added
    ''' before TomaCatalogo binds the data; lcontinua becomes True only if every step succeeds.
    ''' </summary>
    Private Sub NC900010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim laño As String = Global.LORVAVEX.My.Application.Info.Copyright.ToString.Trim
            Dim lsoft As String = "19.12.9.1334"
            sbpMensaje.Text = lsoft.Trim
            Me.Show()

            SetTableStyle_()
            SetCatalogosGenerales()

            lcontinua = True
        Catch exc As Exception
            MessageBox.Show("NC900010_Load : " & exc.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Disposing the form also closes it.
        Me.Dispose(True)
    End Sub

    Private Sub SetCatalogosGenerales()
        TomaCatalogo()

    End Sub

    ''' <summary>
    ''' Reloads the catalog and binds it; a null or empty result disables the grid and the edit,
    ''' delete and export buttons, while the new button stays usable.
    ''' </summary>
    Private Sub TomaCatalogo()
        Try


            dtSATELITES = CLS_CATALOGOS.GetCatalogoSatelites(0)

            If Not dtSATELITES Is Nothing AndAlso dtSATELITES.Rows.Count > 0 Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dtSATELITES
                ' Highlights the first row so that a later TomaValor has a current row to read.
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

        Catch exc As Exception
            MessageBox.Show("TomaCatalogo : " & exc.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Appends five column styles to the first table style already on the grid, so that only these
    ''' fields are shown, in this order.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            Dim tdg As DataGridTableStyle
            Dim tcolum As DataGridColumnStyle

            Dim dgdetalle As DataGrid = dgDatos
            dgdetalle.AllowNavigation = True
            tdg = dgdetalle.TableStyles(0)

            tcolum = New DataGridTextBoxColumn()
            tcolum.MappingName = "ID"
            tcolum.HeaderText = ""
            tcolum.Alignment = HorizontalAlignment.Left
            ' Width 0 hides the ID from view, but it stays a column style, so the export writes it
            ' as the first column under an empty header.
            tcolum.Width = 0
            tdg.GridColumnStyles.Add(tcolum)

            tcolum = New DataGridTextBoxColumn()
            tcolum.MappingName = "PRODUCTO"
            tcolum.HeaderText = "Producto"
            tcolum.Alignment = HorizontalAlignment.Left
            tcolum.Width = 70
            tdg.GridColumnStyles.Add(tcolum)


            tcolum = New DataGridTextBoxColumn()
            tcolum.MappingName = "REFERENCIA"
            tcolum.HeaderText = "Referencia"
            tcolum.Alignment = HorizontalAlignment.Left
            tcolum.Width = 200
            tcolum.NullText = ""
            tdg.GridColumnStyles.Add(tcolum)

            tcolum = New DataGridTextBoxColumn()
            tcolum.MappingName = "DB_SQLSERVER"
            tcolum.HeaderText = "SQL Server"
            tcolum.Alignment = HorizontalAlignment.Left

            tcolum.Width = 200
            tcolum.NullText = ""
            tdg.GridColumnStyles.Add(tcolum)

            tcolum = New DataGridTextBoxColumn()
            tcolum.MappingName = "DB_SISTEMA"
            tcolum.HeaderText = "Sistema"
            tcolum.Alignment = HorizontalAlignment.Left
            tcolum.Width = 200
            tcolum.NullText = ""
            tdg.GridColumnStyles.Add(tcolum)

            ' In-grid editing is off; changes are made only through NC900011 or the delete button.
            tdg.ReadOnly = True

        Catch exc As Exception
            MessageBox.Show("SetTableStyle_ : " & exc.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the current row through the grid's BindingContext, so the values come from the row the
    ''' user has selected as the grid shows it, not from a fixed table index.
    ''' </summary>
    Private Sub TomaValor()
        Try
            Dim mDT As DataTable
            Dim mRowView As DataRowView
            Dim mDr As DataRow


            mDT = dgDatos.DataSource
            If Not mDT Is Nothing Then
                If mDT.Rows.Count > 0 Then
                    mRowView = dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current
                    mDr = mRowView.Row
                    _Id = mDr("ID")
                    _Referencia = mDr("REFERENCIA")
                End If
            End If

        Catch exc As Exception
            MessageBox.Show("TomaValor : " & exc.Message)
        End Try
    End Sub

    ''' <summary>
    ''' An ID of 0 with operation "A" asks NC900011 for a new record; the modal dialog is disposed
    ''' and the catalog reloaded whatever the user did in it.
    ''' </summary>
    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        Operacion = "A"

        Dim Forma As New NC900011
        Forma.Operacion = Operacion.Trim
        Forma.ID = 0
        Forma.usuario = gUSUARIO.Login
        Forma.ShowDialog()
        Forma.Dispose()

        TomaCatalogo()



    End Sub

    ''' <summary>
    ''' Also handles a double-click on the grid; TomaValor runs first so the ID passed is the
    ''' selected row's.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick
        TomaValor()
        Operacion = "E"

        Dim Forma As New NC900011
        Forma.Operacion = Operacion.Trim
        Forma.ID = _Id
        Forma.usuario = gUSUARIO.Login
        Forma.ShowDialog()
        Forma.Dispose()

        TomaCatalogo()


    End Sub

    ''' <summary>
    ''' The selected row is read before the confirmation, and the default button is the second one
    ''' (No), so pressing Enter does not delete.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        TomaValor()
        Operacion = "B"
        Dim Consulta As String
        Dim mConnection As SqlConnection
        Dim mCommand As SqlCommand
        Dim Dt As New DataTable
        Dim Da As SqlDataAdapter
        Dim Resp As DialogResult
        Try

            Resp = MessageBox.Show("Desea Borrar la Referencia de Satelite", "Seleccione una opción", MessageBoxButtons.YesNo, _
                 MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

            If Resp = Windows.Forms.DialogResult.Yes Then

                ' The ID is passed as a parameter, not joined into the SQL text.
                Consulta = "DELETE FROM dbCONFIG_SATELITES WHERE (ID = @ID)"

                mConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                mConnection.Open()
                mCommand = New SqlCommand
                With mCommand
                    .Connection = mConnection
                    .CommandTimeout = 180
                    .CommandType = CommandType.Text
                    .CommandText = Consulta
                    .Parameters.AddWithValue("@ID", _Id)

                    Da = New SqlDataAdapter(mCommand)

                    ' Fill runs the DELETE; no rows come back, so the table stays empty.
                    Da.Fill(Dt)
                    mConnection.Close()

                    mCommand.Dispose()
                    Dt.Dispose()
                    Da.Dispose()

                    mConnection.Dispose()
                End With

                ' The audit entry is written only after the delete has run without an exception.
                _descripcionBITA = "CATALOGO SATELITES, Operacion: BORRAR"
                _descripcionBITA &= "Referencia: " & _Referencia.Trim

                CreaBitacora()

                MessageBox.Show("Satelite Borrado", "Presione el botón para continuar", MessageBoxButtons.OK, _
                MessageBoxIcon.Information)
            End If
            ' Runs whether the user answered Yes or No, then reloads the grid from the database.
            dgDatos.UnSelect(dgDatos.CurrentRowIndex)
            TomaCatalogo()

        Catch exc As Exception
            MessageBox.Show("btnBorrar_Click  : " & exc.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The other buttons are disabled during the export so that no other action starts meanwhile;
    ''' all four are turned back on afterward.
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
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim RowIndex As Integer = 1
        Dim dr As DataRow
        Dim objApp_Late As Object
        Dim ColumnIndex As Integer = 0
        Dim oNFilas As Integer
        Dim oTs As DataGridTableStyle
        Dim oColumnas As DataGridColumnStyle
        ' Each array has room for 201 entries, indexes 0 to 200, one per column style.
        Dim sNomcol(200) As String
        Dim sNomAtr(200) As String
        Dim oNColumns As Integer
        Dim oNomcol As String
        Try

            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)


            oNColumns = 0
            ColumnIndex = 0
            ' Only the first table style's columns are exported, in style order; with the five
            ' styles above, row 1 gets "", "Producto", "Referencia", "SQL Server" and "Sistema" in
            ' columns 1 to 5.
            If Not Datos.TableStyles(0) Is Nothing Then
                oTs = Datos.TableStyles(0)

                For Each oColumnas In oTs.GridColumnStyles
                    sNomcol(oNColumns) = oColumnas.HeaderText
                    sNomAtr(oNColumns) = oColumnas.MappingName
                    oNColumns = oNColumns + 1
                Next

            End If

            'Creamos la hoja de calculo
            objApp_Late = CreateObject("Excel.Application")
            With objApp_Late
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()

                ' Holds the last column index, not a row count; for 5 columns it is 4, so the
                ' header loop writes Excel columns 1 to 5.
                oNFilas = oNColumns - 1

                'llenamos los nombres
                ColumnIndex = 0
                While (ColumnIndex <= oNFilas)
                    oNomcol = sNomcol(ColumnIndex)
                    .Cells(RowIndex, ColumnIndex + 1).Value = oNomcol
                    ColumnIndex = ColumnIndex + 1
                End While

                'incrementamos la var.
                'que indica la columna del libro
                'de excel donde escribir la
                'siguiente fila
                RowIndex = RowIndex + 1

                ' Rows come straight from the bound DataTable in table order, starting at sheet
                ' row 2; the third table row lands on sheet row 4.
                For Each dr In CType(Datos.DataSource, DataTable).Rows
                    'hacemos que el índice en las columnas
                    'lo ponga a 1, pues las anteriores colum- 
                    'nas ya las hemos utilizado para los nombres
                    ColumnIndex = 1

                    'iteramos las columnas
                    ColumnIndex = 0
                    While (ColumnIndex <= oNColumns - 1)
                        ' Each cell is looked up by the column style's mapping name, so a style
                        ' whose name is missing from the table raises an error and stops the
                        ' export.
                        .Cells(RowIndex, ColumnIndex + 1).Value = dr(sNomAtr(ColumnIndex).Trim)
                        ColumnIndex = ColumnIndex + 1
                    End While
                    'incrementamos la variable de las filas
                    RowIndex = RowIndex + 1

                Next
                ' Excel is made visible only after all cells are written, and it is left open for
                ' the user.
                objApp_Late.Visible = True

            End With
        Catch exc As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & exc.Message)
        Finally
            ' The COM reference is released whether or not the export failed; the visible Excel
            ' instance keeps running.
            If objApp_Late IsNot Nothing Then
                If System.Runtime.InteropServices.Marshal.IsComObject(objApp_Late) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objApp_Late)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Moves the current cell to column 0 of the current row and selects that whole row, so a click
    ''' anywhere selects the full row.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim myDataGridCell As DataGridCell
        myDataGridCell.RowNumber = dgDatos.CurrentRowIndex
        myDataGridCell.ColumnNumber = 0
        dgDatos.CurrentCell = myDataGridCell
        dgDatos.Select(myDataGridCell.RowNumber)

    End Sub

    ''' <summary>
    ''' Cuts the description to 2000 characters with Mid, records the date, a 24-hour time, the
    ''' login, the executable path with the form name and the machine name, then inserts the log
    ''' entry.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim miParametro As New CLS_PARAMETROS

            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            miParametro.Bita_Fecha = Now.Date
            miParametro.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            miParametro.Bita_Usuario = gUSUARIO.Login.Trim
            miParametro.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name

            miParametro.Bita_Descripcion = _descripcionBITA
            miParametro.Bita_NombrePc = Environ("COMPUTERNAME")
            miParametro.InsertBitacoraUsuarios()


        Catch exc As Exception
            MessageBox.Show("CreaBitacora : " & exc.Message)
        End Try
    End Sub

    Private Sub LinkLabel1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel1.Click
        Ejecuta_Link_Video(0)
    End Sub
    ''' <summary>
    ''' Drops the last four characters of the executable's file name ("APP.exe" becomes "APP") and
    ''' looks up a help video URL by that name, this form's name and the sequence number; an empty
    ''' URL shows a warning instead of opening a browser.
    ''' </summary>
    Private Sub Ejecuta_Link_Video(ByVal Secuencia As Integer)
        Dim Ds_VideoURL As String
        Dim lpantalla As String
        Dim lejecutable As String
        Try
            lpantalla = Me.Name.Trim
            lejecutable = Path.GetFileName(Application.ExecutablePath)
            lejecutable = Mid(lejecutable.Trim, 1, Len(lejecutable.Trim) - 4)
            'Hay que buscar el vínculo de la pantalla
            Ds_VideoURL = CLS_CATALOGOS.GetLinkURLVideo(lejecutable.Trim, lpantalla.Trim, Secuencia)
            If Not Ds_VideoURL.Trim = String.Empty Then
                Process.Start("Iexplore.exe", Ds_VideoURL.Trim)
            Else
                MessageBox.Show("La Pantalla " & lpantalla.Trim & " no Cuenta con Video de Ayuda.", "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch exc As Exception
            ' Any failure in the lookup or the launch shows this one generic message, without the
            ' exception's details.
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
End Namespace
