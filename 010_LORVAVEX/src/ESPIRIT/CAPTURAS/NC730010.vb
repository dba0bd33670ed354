' Shows the academic-level catalog in a read-only grid and lets the user add, edit, delete and
' export its rows. On load, the grid's column styles are built first, then the catalog is fetched
' and bound. Add and edit open the NC730011 dialog modally, and the catalog is reloaded once it
' closes. Edit and delete both depend on TomaValor copying the current grid row into the key and
' description fields. Deletion first checks for referencing rows, then deletes and writes an audit
' entry.
Imports CORE_INVERT.Conexion
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC730010
    Inherits System.Windows.Forms.Form
    'Propiedades a pasar
    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal value As String)
            _usuario = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the catalog table last fetched by TomaCatalogo, which is also the grid's data source
    ''' whenever it has rows.
    ''' </summary>
    Dim dtNIVELES As New DataTable
    Dim bContinua As Boolean = True
    Dim txtCurrent As TextBox
    Dim bCambio As Boolean = False

    'Parametro local
    Dim CveNivelEsco As String
    ''' <summary>
    ''' Description of the selected level, filled by TomaValor and used only in the delete audit
    ''' text.
    ''' </summary>
    Private _desNivelEsco As String
    ''' <summary>
    ''' Mode code: "A" for a new level and "E" for editing, both passed to the dialog; delete sets
    ''' "B".
    ''' </summary>
    Dim Operacion As String
    Dim Clave_Concepto As String
    Dim _usuario As String
    ''' <summary>
    ''' Audit text built by the delete handler and sent by CreaBitacora.
    ''' </summary>
    Private _descripcionBITA As String

    Public Sub New()
        MyBase.New()
        'Llamada requerida por el diseñador de Windows Forms. No se puede quitar esta llamada de método.
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent()
    End Sub

    ''' <summary>
    ''' The column styles are added to TableStyles(0) before TomaCatalogo binds the table. Any
    ''' exception is shown with the method name prefixed.
    ''' </summary>
    Private Sub NC730010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Show()
            SetTableStyle_()
            SetCatalogosGenerales()
        Catch ex As Exception
            MessageBox.Show("NC730010_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Dispose(True) closes the form and frees its controls.
        Me.Dispose(True)
    End Sub
    Private Sub SetCatalogosGenerales()
        'Esta subrutina carga los catalogos que se van a Utilizar en el DataGrid
        ' toma el catalogo
        TomaCatalogo()
    End Sub
    Private Sub TomaCatalogo()
        'Esta rutina carga los datos en el DataGrid
        Try
            ' An empty or missing result disables the grid and the edit, delete and export
            ' buttons, so those actions can't start on an empty grid; Nuevo stays enabled.
            dtNIVELES = CLS_GENERAL.GetCatNivelAcademico("", "S")
            If Not dtNIVELES Is Nothing AndAlso dtNIVELES.Rows.Count > 0 Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dtNIVELES
                ' Highlights the first row so the grid opens with a row selected.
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
    ''' Appends two text columns to the grid's first table style, which must already exist at index
    ''' 0. Their MappingName values, "clave" and "descripcion", are the same column names that
    ''' TomaValor reads and that the Excel export looks up.
    ''' </summary>
    Private Sub SetTableStyle_()
        'Esta rutina asigna los nombres de las columnas 
        Dim Colstyle As DataGridTextBoxColumn
        Try
            dgDatos.AllowNavigation = True
            Dim GrdTraStyle As DataGridTableStyle = dgDatos.TableStyles(0)

            Colstyle = New DataGridTextBoxColumn
            Colstyle.MappingName = "clave"
            Colstyle.HeaderText = "Clave"
            Colstyle.Alignment = HorizontalAlignment.Left
            Colstyle.Width = 60
            GrdTraStyle.GridColumnStyles.Add(Colstyle)

            Colstyle = New DataGridTextBoxColumn
            Colstyle.MappingName = "descripcion"
            Colstyle.HeaderText = "Descripcion"
            Colstyle.Alignment = HorizontalAlignment.Left
            Colstyle.Width = 340
            Colstyle.NullText = ""
            GrdTraStyle.GridColumnStyles.Add(Colstyle)

            ' Edits never happen in the grid; they go through the NC730011 dialog.
            GrdTraStyle.ReadOnly = True

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Reads the row at the BindingContext's current position and copies its key and description
    ''' into the form fields. With no table or no rows, the fields keep whatever they held before.
    ''' </summary>
    Private Sub TomaValor()
        'Esta subrutina saca las parametros de las columnas  
        Dim dtTable As DataTable
        Dim drRow As DataRow
        Try
            dtTable = dgDatos.DataSource
            If Not dtTable Is Nothing Then
                If dtTable.Rows.Count > 0 Then
                    ' Current is a DataRowView over the bound table, and its Row gives the
                    ' underlying DataRow.
                    drRow = CType(Me.dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current, DataRowView).Row
                    CveNivelEsco = drRow.Item("clave")
                    _desNivelEsco = drRow.Item("descripcion").ToString()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("TomaValor : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Opens the dialog in add mode with an empty key. ShowDialog blocks until the dialog closes;
    ''' the dialog is then disposed and the catalog reloaded so the new level appears.
    ''' </summary>
    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        Operacion = "A"
        Dim objNC730011 As NC730011
        objNC730011 = New NC730011
        objNC730011.Operacion = Operacion.Trim()
        objNC730011.CveNivelEsco = ""
        objNC730011.usuario = gUSUARIO.Login
        objNC730011.ShowDialog()
        objNC730011.Dispose()
        TomaCatalogo()
    End Sub
    ''' <summary>
    ''' Also handles double-click on the grid. It returns without opening the dialog when no key has
    ''' been read yet, which happens only while the grid has had no rows since the form opened.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick
        Dim objNC730011 As NC730011
        TomaValor()
        If CveNivelEsco Is Nothing Then Return
        Operacion = "E"
        objNC730011 = New NC730011
        objNC730011.Operacion = Operacion.Trim()
        objNC730011.CveNivelEsco = CveNivelEsco.Trim()
        objNC730011.usuario = gUSUARIO.Login
        objNC730011.ShowDialog()
        objNC730011.Dispose()
        TomaCatalogo()
    End Sub
    ''' <summary>
    ''' Two-step delete. Any row in dbENC76 whose txt145 equals the key stops the delete with an
    ''' error. Otherwise the level is deleted from dtENC_ESCOLARIDAD, an audit entry is written and
    ''' the grid is reloaded.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        'Esta rutina borra un registro del Nivel Academico
        Dim sqlCmd As String
        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dtTable As New DataTable
        TomaValor()
        Operacion = "B"
        ' Se checa si el NIVEL ACADEMICO tiene dependencias asignadas
        Try
            sqlCmd = "select txt145 from dbENC76 where (txt145 = @clave)"
            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.Text
            cmd.CommandText = sqlCmd
            ' The key is trimmed before it is bound as the parameter, so the comparison uses the
            ' trimmed key.
            cmd.Parameters.AddWithValue("@clave", CveNivelEsco.Trim())
            da = New SqlDataAdapter(cmd)
            da.Fill(dtTable)
            If dtTable.Rows.Count > 0 Then
                'Si Existe la dependencia Regresa mensaje
                MessageBox.Show("El nivel academico tiene referencias en empleados, no se puede borrar.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                ' si No Existe informacion Borra el NIVEL ACADEMICO
                cnn.Close()
                ' The lookup's connection and objects are released before new ones are created for
                ' the delete.
                cmd.Dispose()
                dtTable.Dispose()
                da.Dispose()
                cnn.Dispose()
                sqlCmd = "delete from dtENC_ESCOLARIDAD where (CLAVE_ESCOLARIDAD = @clave)"
                cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cnn.Open()
                cmd = New SqlCommand
                cmd.Connection = cnn
                cmd.CommandTimeout = 180
                cmd.CommandType = CommandType.Text
                cmd.CommandText = sqlCmd
                cmd.Parameters.AddWithValue("@clave", CveNivelEsco.Trim())
                da = New SqlDataAdapter(cmd)
                ' Fill executes the DELETE statement; no rows come back into dtTable.
                da.Fill(dtTable)
                cnn.Close()
                cmd.Dispose()
                dtTable.Dispose()
                da.Dispose()
                cnn.Dispose()
                _descripcionBITA = "CATALOGO NIVEL ACADEMICO, Operacion: BORRAR"
                ' Example: key "03" with description "SECUNDARIA" gives "CATALOGO NIVEL ACADEMICO,
                ' Operacion: BORRAR, Nivel Academico: 03-SECUNDARIA".
                _descripcionBITA &= ", Nivel Academico: " & CveNivelEsco.Trim() & "-" & _desNivelEsco.Trim()
                CreaBitacora()
                ' Mensaje de Referencia
                MessageBox.Show("Nivel academico Borrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Clears the highlight on the deleted row before the reload rebinds the grid.
                dgDatos.UnSelect(dgDatos.CurrentRowIndex)
                TomaCatalogo()
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click  : " & ex.Message)
        Finally
            ' Runs on every path, including the branch where references exist, so the lookup
            ' connection is closed there too.
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dtTable.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The other buttons are disabled while the export runs on the UI thread and re-enabled
    ''' afterwards.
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
    ''' Drives Excel through late-bound COM. Headers come from the grid's first table style, and
    ''' values come from the bound DataTable, looked up by each style's MappingName, so only styled
    ''' columns are exported, in style order.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)

        Dim fila = 1          'fila del excel
        Dim GrdView As DataRow
        Dim xlApp As Object
        Dim Row As Integer = 0
        Dim TabEsti As DataGridTableStyle
        Dim Col As DataGridColumnStyle
        ' Upper bound 200 gives 201 slots, the most columns that can be collected.
        Dim arcolhead(200) As String
        Dim arcolmap(200) As String
        Dim numcol As Integer = 0
        Dim colhead As String

        ' Titulos de las columnas
        Try
            If (Datos.DataSource Is Nothing) Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Se toman las columnas 
            If (Not Datos.TableStyles.Item(0) Is Nothing) Then
                TabEsti = Datos.TableStyles.Item(0)
                For Each Col In TabEsti.GridColumnStyles
                    arcolhead(numcol) = Col.HeaderText
                    arcolmap(numcol) = Col.MappingName
                    numcol = numcol + 1
                Next
            End If
            xlApp = CreateObject("Excel.Application")
            With xlApp
                .SheetsInNewWorkbook = 1             'Número de hojas
                .Workbooks.Add()               'crea un libro
                .Worksheets(1).Select()            'selecciona la hoja
            End With
            ' Headers fill row 1, and style index i goes to Excel column i+1. With the two styles
            ' defined, "Clave" lands in A1 and "Descripcion" in B1.
            For Row = 0 To numcol - 1
                colhead = arcolhead(Row)
                xlApp.Cells(fila, Row + 1).Value = colhead
            Next
            ' Data starts at row 2 and each DataTable row moves down one Excel row, so the third
            ' data row lands in row 4.
            fila = fila + 1
            For Each GrdView In CType(Datos.DataSource, DataTable).Rows      'recorrido por filas
                Row = 1
                For Row = 0 To numcol - 1                       'numero de  las columnas
                    xlApp.Cells(fila, Row + 1).Value = GrdView.Item(arcolmap(Row).Trim)
                Next
                fila = fila + 1
            Next

            ' Excel is left open and visible for the user; only this process's COM reference is
            ' released in Finally.
            xlApp.Visible = True

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            If xlApp IsNot Nothing Then
                If System.Runtime.InteropServices.Marshal.IsComObject(xlApp) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Forces the current cell to column 0 of the current row and selects that row, so clicking any
    ''' cell highlights the whole row.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim xCell As DataGridCell

        xCell.RowNumber = dgDatos.CurrentRowIndex
        xCell.ColumnNumber = 0
        dgDatos.CurrentCell = xCell
        dgDatos.Select(xCell.RowNumber)

    End Sub

    ''' <summary>
    ''' Fills an audit record with the date, the time, the user, the executable path plus form name,
    ''' the text and the machine name, then inserts it. A failure is shown and not rethrown, so a
    ''' delete already done stays done.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim objParam As New CLS_PARAMETROS
            ' Keeps at most the first 2000 characters; shorter text passes unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            objParam.Bita_Fecha = Now.Date
            objParam.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            objParam.Bita_Usuario = gUSUARIO.Login.Trim()
            objParam.Bita_Ejecuta = System.Windows.Forms.Application.ExecutablePath & "   forma : " & Me.Name
            objParam.Bita_Descripcion = _descripcionBITA
            objParam.Bita_NombrePc = Environ("COMPUTERNAME")
            objParam.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    Private Sub LinkLabel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkLabel1.Click
        ' Asks for the video registered under sequence 0 for this form.
        Ejecuta_Link_Video(0)
    End Sub

    ''' <summary>
    ''' Looks up a video URL by executable name without extension, form name and sequence. An empty
    ''' result shows a warning instead.
    ''' </summary>
    Private Sub Ejecuta_Link_Video(ByVal Secuencia As Integer)
        Dim NombreForma As String
        Dim txnID As String
        Dim LinkVideo As String
        Try
            NombreForma = Me.Name.Trim()
            txnID = System.IO.Path.GetFileName(System.Windows.Forms.Application.ExecutablePath)
            ' Drops the last four characters, the extension: "APP.exe" becomes "APP".
            txnID = Mid(txnID.Trim, 1, Len(txnID.Trim) - 4)
            LinkVideo = CLS_CATALOGOS.GetLinkURLVideo(txnID.Trim, NombreForma.Trim, Secuencia)
            If LinkVideo.Trim <> String.Empty Then
                ' Opens the URL in Internet Explorer. Any error, including a failed lookup, shows
                ' one generic message.
                Call System.Diagnostics.Process.Start("Iexplore.exe", LinkVideo.Trim)
            Else
                MessageBox.Show("La Pantalla " & NombreForma.Trim & " no Cuenta con Video de Ayuda.", "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
End Namespace
