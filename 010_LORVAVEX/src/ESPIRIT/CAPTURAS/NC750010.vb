' Maintains the institutes catalog in a read-only DataGrid. On load it builds the column styles,
' then binds the table returned by CLS_GENERAL.GetCatInstituciones. TomaValor copies the clave and
' nombre of the grid's current row into fields that editing and deleting depend on. Adding and
' editing open the NC750011 dialog modally and reload the grid afterwards. Deleting first checks
' dbENC76 for references, then removes the row and writes an audit record. The screen can also
' export the grid to Excel through late-bound COM and open a help video.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.PROCESO
Imports LORVAVEX.ESPIRIT.CAPTURAS.cls_CATALOGOS
Imports LORVAVEX.ESPIRIT.PROCESO.cls_CONVERSIONES

Namespace ESPIRIT.CAPTURAS
Public Class NC750010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Replaced on every TomaCatalogo call, and it is the DataTable bound to dgDatos, so the export
    ''' and TomaValor read this same table through the grid's DataSource.
    ''' </summary>
    Dim dtINSTITUTOS As New DataTable

    ''' <summary>
    ''' Filled only by TomaValor from the current grid row; edit and delete read it right after
    ''' calling TomaValor.
    ''' </summary>
    Private CveInstituto As String
    Private _desInstituto As String
    ''' <summary>
    ''' Set to "A" for new, "E" for edit or "B" for delete before the action runs; only the first
    ''' two are passed on to NC750011.
    ''' </summary>
    Private Operacion As String
    Private Clave_Concepto As String

    Dim bContinua As Boolean = True
    Dim txtCurrent As TextBox

    Dim bCambio As Boolean = False
    Private _usuario As String
    Dim _descripcionBITA As String

    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal value As String)
            _usuario = value
        End Set
    End Property

    ''' <summary>
    ''' Column styles are added before the data is bound, so the grid's first rendering already uses
    ''' them. Any error is shown in a message box and the form stays open.
    ''' </summary>
    Private Sub NC750010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Show()
            SetTableStyle_()
            SetCatalogosGenerales()
        Catch ex As Exception
            MessageBox.Show("NC750010_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Dispose(True)
    End Sub

    Private Sub SetCatalogosGenerales()
        TomaCatalogo()
    End Sub

    Sub TomaCatalogo()
        Try
            dtINSTITUTOS = CLS_GENERAL.GetCatInstituciones("", "S")
            ' Edit, delete and export are enabled only when there are rows; btnNuevo is left
            ' alone, so a first institute can still be added to an empty catalog.
            If dtINSTITUTOS IsNot Nothing AndAlso dtINSTITUTOS.Rows.Count > 0 Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dtINSTITUTOS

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

    Sub SetTableStyle_()
        Try
            dgDatos.AllowNavigation = True
            ' Relies on a table style already present at index 0; if there is none, the indexer
            ' throws and the catch shows the message.
            Dim ts As DataGridTableStyle = dgDatos.TableStyles(0)

            ' The three columns are 60, 403 and 80 pixels wide, 543 in total; their MappingName
            ' values must match the column names of the catalog table.
            Dim gbTextColumn As New DataGridTextBoxColumn
            gbTextColumn.MappingName = "clave"
            gbTextColumn.HeaderText = "Clave"
            gbTextColumn.Alignment = HorizontalAlignment.Left
            gbTextColumn.Width = 60
            ts.GridColumnStyles.Add(gbTextColumn)

            gbTextColumn = New DataGridTextBoxColumn
            gbTextColumn.MappingName = "nombre"
            gbTextColumn.HeaderText = "Nombre"
            gbTextColumn.Alignment = HorizontalAlignment.Left
            gbTextColumn.Width = 403
            ' Blank NullText makes DBNull values show as empty cells instead of the grid's default
            ' null text.
            gbTextColumn.NullText = ""
            ts.GridColumnStyles.Add(gbTextColumn)

            gbTextColumn = New DataGridTextBoxColumn
            gbTextColumn.MappingName = "TIPO"
            gbTextColumn.HeaderText = "Tipo"
            gbTextColumn.Alignment = HorizontalAlignment.Left
            gbTextColumn.Width = 80
            gbTextColumn.NullText = ""
            ts.GridColumnStyles.Add(gbTextColumn)

            ts.ReadOnly = True
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    Private Sub TomaValor()
        Try
            Dim DTS As DataTable = DirectCast(dgDatos.DataSource, DataTable)

            If DTS IsNot Nothing AndAlso DTS.Rows.Count > 0 Then
                Dim drDATO As System.Data.DataRow
                ' Reading the DataRowView from the currency manager gives the row the user
                ' actually sees, even after the grid has been sorted, which indexing
                ' dtINSTITUTOS.Rows would not.
                Dim objRowView As DataRowView = CType(Me.dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current, DataRowView)

                drDATO = objRowView.Row

                ' A DBNull clave or nombre makes this cast throw; the catch only shows a message,
                ' so the fields keep whatever value they held before.
                CveInstituto = CType(drDATO("clave"), String)
                _desInstituto = CType(drDATO("nombre"), String)
            End If

        Catch ex As Exception
            MessageBox.Show("TomaValor : " & ex.Message)
        End Try
    End Sub

    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        Dim frmESTADOS As NC750011

        Operacion = "A"

        ' A new record is opened with an empty key; the modal dialog blocks until it closes, and
        ' the catalog is then reloaded to show any insert.
        frmESTADOS = New NC750011 With {.Operacion = Operacion.Trim, .CveInstituto = "", .usuario = gUSUARIO.Login}
        frmESTADOS.ShowDialog()
        frmESTADOS.Dispose()

        TomaCatalogo()
    End Sub

    ''' <summary>
    ''' Also wired to the grid's DoubleClick; the Enabled check stops a double-click on an empty
    ''' grid from opening the editor.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick
        Dim frmESTADOS As NC750011

        If Not btnEditar.Enabled Then Exit Sub

        TomaValor()

        Operacion = "E"

        frmESTADOS = New NC750011 With {.Operacion = Operacion.Trim, .CveInstituto = CveInstituto.Trim, .usuario = gUSUARIO.Login}
        frmESTADOS.ShowDialog()
        frmESTADOS.Dispose()

        TomaCatalogo()
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Dim SqlStmt As String
        Dim dbCon As SqlConnection
        Dim dbCmd As SqlCommand
        Dim dbDat As SqlDataAdapter
        Dim dtDATOS_catalogo As New DataTable

        TomaValor()

        Operacion = "B"

        Try
            ' The GROUP BY collapses any number of matching employee rows into at most one, so one
            ' row is enough to block the delete.
            SqlStmt = "select cve_instituto from dbENC76 where (cve_instituto = @cve_instituto) group by cve_instituto"

            dbCon = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            dbCon.Open()
            dbCmd = New SqlCommand
            dbCmd.Connection = dbCon
            ' CommandTimeout is in seconds.
            dbCmd.CommandTimeout = 30000
            dbCmd.CommandType = CommandType.Text
            dbCmd.CommandText = SqlStmt
            dbCmd.Parameters.AddWithValue("@cve_instituto", CveInstituto.Trim)
            dbDat = New SqlDataAdapter(dbCmd)
            dbDat.Fill(dtDATOS_catalogo)

            If dtDATOS_catalogo.Rows.Count > 0 Then
                MessageBox.Show("El instituto tiene referencias en empleados, no se puede borrar.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                ' The first query's objects are released before a second connection is opened for
                ' the DELETE; the Finally block closes and disposes them again.
                dbCon.Close()
                dbCmd.Dispose()
                dtDATOS_catalogo.Dispose()
                dbDat.Dispose()
                dbCon.Dispose()

                SqlStmt = "delete from dbINSTITUCIONES where (clave = @clave)"

                dbCon = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                dbCon.Open()
                dbCmd = New SqlCommand
                dbCmd.Connection = dbCon
                dbCmd.CommandTimeout = 180
                dbCmd.CommandType = CommandType.Text
                dbCmd.CommandText = SqlStmt
                dbCmd.Parameters.AddWithValue("@clave", CveInstituto.Trim)
                dbDat = New SqlDataAdapter(dbCmd)
                ' Fill runs the DELETE; the statement returns no result set, so the table stays
                ' empty, but the row is removed when the command executes.
                dbDat.Fill(dtDATOS_catalogo)
                dbCon.Close()
                dbCmd.Dispose()
                dtDATOS_catalogo.Dispose()
                dbDat.Dispose()
                dbCon.Dispose()

                ' For clave 12 and nombre ALFA the log text is "CATALOGO INSTITUCIONES, Operacion:
                ' BORRAR, Instituto: 12-ALFA".
                _descripcionBITA = "CATALOGO INSTITUCIONES, Operacion: BORRAR"
                _descripcionBITA &= ", Instituto: " & CveInstituto.Trim & "-" & _desInstituto.Trim
                CreaBitacora()

                MessageBox.Show("Instituto Borrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' The highlight on the deleted row is cleared before the grid is rebound to the
                ' reloaded table.
                dgDatos.UnSelect(dgDatos.CurrentRowIndex)
                TomaCatalogo()
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click  : " & ex.Message)
        Finally
            If dbCon IsNot Nothing Then dbCon.Close()
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            dtDATOS_catalogo.Dispose()
            If dbDat IsNot Nothing Then dbDat.Dispose()
            If dbCon IsNot Nothing Then dbCon.Dispose()
        End Try
    End Sub

    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        ' The export runs on the UI thread; the buttons are disabled during it and re-enabled
        ' afterwards even if the export fails.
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
    ''' Row 1 gets the column headers and data starts on row 2. Values are read through each style's
    ''' MappingName, so only the columns defined in SetTableStyle_ are exported, in that order.
    ''' Option Strict Off is needed for the late-bound Excel calls.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim i As Integer = 1
        Dim rowRenglon As DataRow
        Dim libro As Object
        Dim z As Integer
        ' Indexes 0 to 200 hold up to 201 columns.
        Dim DataGridColumns(200) As String
        Dim DataGridLabels(200) As String
        Dim totCols As Integer = 0

        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Dim objApp As Object

            'Vaciamos las columnas del DataGrid en un par de arreglos
            z = 0
            totCols = 0
            If Datos.TableStyles(0) IsNot Nothing Then
                With Datos.TableStyles(0)
                    For Each h As DataGridColumnStyle In .GridColumnStyles
                        ' DataGridColumns receives the header text and DataGridLabels the
                        ' MappingName that is used later to read each value.
                        DataGridColumns(totCols) = h.HeaderText()
                        DataGridLabels(totCols) = h.MappingName()
                        totCols += 1
                    Next
                End With
            End If

            'Creamos la aplicacion en excel
            libro = CreateObject("Excel.Application")
            objApp = libro
            objApp.SheetsInNewWorkbook = 1
            objApp.Workbooks.Add()
            objApp.Worksheets(1).Select()

            'CREAMOS LOS TITULOS en Excel
            z = 0
            For z = 0 To totCols - 1
                Dim dato As String
                dato = DataGridColumns(z)
                ' Excel's Cells are 1-based, so grid column z goes to sheet column z + 1.
                objApp.Cells(i, z + 1).Value = dato
            Next

            i = i + 1

            'CREAMOS LOS CAMPOS
            For Each rowRenglon In CType(Datos.DataSource, DataTable).Rows
                z = 1
                z = 0
                For z = 0 To totCols - 1
                    objApp.Cells(i, z + 1).Value = rowRenglon(DataGridLabels(z).Trim)
                Next
                i = i + 1 ' iniciar con la informacion si los titulos estan en el rengon 1
            Next

            ' Excel is made visible and left open for the user; the Finally block only releases
            ' this process's COM reference.
            libro.Visible = True
            objApp = Nothing
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            If libro IsNot Nothing Then
                If Marshal.IsComObject(libro) Then Marshal.ReleaseComObject(libro)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Whatever cell is clicked, the current cell is moved to column 0 and the whole row is
    ''' highlighted.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim Celda As DataGridCell

        Celda.RowNumber = dgDatos.CurrentRowIndex
        Celda.ColumnNumber = 0

        dgDatos.CurrentCell = Celda
        dgDatos.Select(Celda.RowNumber)
    End Sub

    Private Sub CreaBitacora()
        Dim objPARAMETROS As CLS_PARAMETROS

        Try
            objPARAMETROS = New CLS_PARAMETROS

            ' Cuts the text to its first 2000 characters before it is stored.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            objPARAMETROS.Bita_Fecha = Now.Date
            objPARAMETROS.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            objPARAMETROS.Bita_Usuario = gUSUARIO.Login.Trim
            objPARAMETROS.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            objPARAMETROS.Bita_Descripcion = _descripcionBITA
            ' Environ reads the machine name from the COMPUTERNAME environment variable.
            objPARAMETROS.Bita_NombrePc = Environ("COMPUTERNAME")

            objPARAMETROS.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    Private Sub LinkLabel1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel1.Click
        Ejecuta_Link_Video(0)
    End Sub

    Private Sub Ejecuta_Link_Video(ByVal Secuencia As Integer)
        Dim frmCAPTU As String
        Dim CadenaLink As String

        Try
            frmCAPTU = Me.Name.Trim

            Dim NOMBRE_EJECUTABLE = IO.Path.GetFileName(Application.ExecutablePath)

            ' Drops the last four characters to remove ".exe", so "APP.exe" becomes "APP", which
            ' is used together with the form name to look up the link.
            NOMBRE_EJECUTABLE = Mid(NOMBRE_EJECUTABLE.Trim, 1, Len(NOMBRE_EJECUTABLE.Trim) - 4)

            CadenaLink = cls_CATALOGOS.GetLinkURLVideo(NOMBRE_EJECUTABLE.Trim, frmCAPTU.Trim, Secuencia)

            If CadenaLink.Trim <> String.Empty Then
                ' A non-empty link is opened in Internet Explorer; an empty one means the screen
                ' has no help video.
                System.Diagnostics.Process.Start("Iexplore.exe", CadenaLink.Trim)
            Else
                MessageBox.Show("La Pantalla " & frmCAPTU.Trim & " no Cuenta con Video de Ayuda.", "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

        Catch ex As Exception
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
End Namespace
