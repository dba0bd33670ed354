' Maintains a company's material catalog. On load the form styles the grid, fills the company
' combo with the companies in the logged user's profile, and lists the first company's materials.
' Add and edit open the NC710011 dialog with the current company key, material key and an
' operation letter. Delete first checks for worker references, then removes the row and writes an
' audit entry. After every add, edit or delete, TomaCatalogo rebinds everything, so the combo goes
' back to the first company. The fields CveEmpresa, CveMaterial and _desMaterial carry the current
' selection between the combo, the grid and the button handlers.
Imports System.Data.SqlClient
Imports System.Data.SqlTypes

Imports System.Windows.Forms

Imports LORVAVEX.ACCESODATOS
Imports LORVAVEX.FUNCIONES
Imports LORVAVEX.ESPIRIT.CAPTURAS.MOD_GLOBAL

Namespace ESPIRIT.CAPTURAS
Public Class NC710010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Materials of the current company, bound to the grid; FiltraMateriales replaces it each time
    ''' the company changes.
    ''' </summary>
    Private dtMATERIALES As New DataTable
    Private dtEMPRESA As New DataTable
    Private bContinua As Boolean = True
    Private txtCurrent As TextBox
    ''' <summary>
    ''' False during load, so any SelectedIndexChanged raised while TomaCatalogo binds the combo is
    ''' ignored; once it is True, combo changes reload the materials.
    ''' </summary>
    Private lcontinua As Boolean = False
    ''' <summary>
    ''' CveEmpresa comes from the combo's SelectedValue; CveMaterial and _desMaterial come from
    ''' TomaValor; Operacion is "A" (add), "E" (edit) or "B" (delete).
    ''' </summary>
    Private CveMaterial, _desMaterial, CveEmpresa, Operacion, Clave_Concepto As String, _usuario As String
    ''' <summary>
    ''' Audit text built by the delete handler and consumed by CreaBitacora.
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
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent
    End Sub

#Region "MANEJO DE LA FORMA"

    ''' <summary>
    ''' The grid's column styles must exist before any data is bound. lcontinua is set last so that
    ''' binding the combo does not trigger a second material load.
    ''' </summary>
    Private Sub NC710010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Show()
            SetTableStyle_()
            SetCatalogosGenerales()
            lcontinua = True
        Catch ex As Exception
            MessageBox.Show("NC710010_Load : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Disposing the form also closes it.
    ''' </summary>
    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Dispose(True)
    End Sub

#End Region

#Region "FUNCIONES GENERALES"

    Private Sub SetCatalogosGenerales()
        'Se llenan los catalogos
        TomaCatalogo()
    End Sub

    ''' <summary>
    ''' Loads the companies allowed for the logged user. If there are none, every control is
    ''' disabled. Otherwise the first company is selected and its key is read back from
    ''' SelectedValue before its materials are loaded. The add, edit and delete handlers also call
    ''' this method, which resets the selection to the first company.
    ''' </summary>
    Private Sub TomaCatalogo()
        Try
            dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
            If Not dtEMPRESA Is Nothing AndAlso dtEMPRESA.Rows.Count > 0 Then
                cmbEmpresa.DataSource = dtEMPRESA
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                cmbEmpresa.SelectedIndex = 0
                HabilitaDesa(True)
                CveEmpresa = cmbEmpresa.SelectedValue
                FiltraMateriales()
            Else
                HabilitaDesa(False)
            End If
        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' An empty or missing result unbinds the grid and disables edit, delete and export, so
    ''' TomaValor and the export never run against stale data. The new button is left as it is.
    ''' </summary>
    Private Sub FiltraMateriales()
        Try
            dtMATERIALES = CLS_GENERAL.GetCatMateriales(CveEmpresa.Trim, "")
            If Not dtMATERIALES Is Nothing AndAlso dtMATERIALES.Rows.Count > 0 Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dtMATERIALES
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
    ''' Adds column styles to the first table style, which must already exist, or the error is
    ''' shown. The id column has width 0, so it is hidden in the grid, but the export still writes
    ''' it because the export walks every column style.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            dgDatos.AllowNavigation = True
            With dgDatos.TableStyles(0)
                Dim Col1 As New DataGridTextBoxColumn
                'ID
                With Col1
                    .MappingName = "id"
                    .HeaderText = "id"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 0
                End With
                .GridColumnStyles.Add(Col1)
                'CLAVE
                Col1 = New DataGridTextBoxColumn
                With Col1
                    .MappingName = "clave"
                    .HeaderText = "Clave"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 50
                    .NullText = ""
                End With
                .GridColumnStyles.Add(Col1)
                'NOMBRE
                Col1 = New DataGridTextBoxColumn
                With Col1
                    .MappingName = "nombre"
                    .HeaderText = "Nombre"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 300
                    .NullText = ""
                End With
                .GridColumnStyles.Add(Col1)
                'COSTO
                Col1 = New DataGridTextBoxColumn
                With Col1
                    .MappingName = "costo"
                    .HeaderText = "Costo  "
                    .Alignment = HorizontalAlignment.Right
                    .Width = 60
                    .NullText = ""
                    ' A cost of 1234.5 is shown as "1,234.50".
                    .Format = "###,##0.00"
                End With
                .GridColumnStyles.Add(Col1)

                '0 = id
                '1 = Clave
                '2 = Nombre
                '3 = Costo
                .ReadOnly = True
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the current row through the grid's BindingContext currency manager. When the bound
    ''' table is empty, CveMaterial and _desMaterial keep the values from the previous call.
    ''' </summary>
    Private Sub TomaValor()
        Try
            Dim dt As DataTable = CType(dgDatos.DataSource, DataTable)
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                Dim row As DataRow = CType(dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current(), DataRowView).Row
                CveMaterial = row.Item("clave")
                _desMaterial = row.Item("nombre")
            End If
        Catch ex As Exception
            MessageBox.Show("TomaValor : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Add mode sends an empty material key. The dialog is modal, so the catalog reload runs only
    ''' after it closes.
    ''' </summary>
    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        Dim frmMaterial As NC710011
        Operacion = "A"
        frmMaterial = New NC710011
        frmMaterial.Operacion = Operacion.Trim
        frmMaterial.CveEmpresa = CveEmpresa.Trim
        frmMaterial.CveMaterial = ""
        frmMaterial.usuario = gUSUARIO.Login
        frmMaterial.ShowDialog()
        frmMaterial.Dispose()
        TomaCatalogo()
    End Sub

    ''' <summary>
    ''' Also handles double-click on the grid. The current row must be read before the dialog is
    ''' built so that its key is passed in.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick
        Dim frmMaterial As NC710011
        If dgDatos.DataSource Is Nothing Then Exit Sub
        TomaValor()
        Operacion = "E"
        frmMaterial = New NC710011
        frmMaterial.Operacion = Operacion.Trim
        frmMaterial.CveEmpresa = CveEmpresa.Trim
        frmMaterial.CveMaterial = CveMaterial.Trim
        frmMaterial.usuario = gUSUARIO.Login
        frmMaterial.ShowDialog()
        frmMaterial.Dispose()
        TomaCatalogo()
    End Sub

    ''' <summary>
    ''' Delete runs in two phases on separate connections: a reference check against
    ''' dbTRABMATERIALES, then the DELETE against dbMATERIALES, both filtered by material and
    ''' company.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        TomaValor()
        Operacion = "B"
        '-- Verificamos que no tenga asignado el material a un trabajador
        Dim Sql As String
        Dim MyCnn As SqlConnection
        Dim MyCmd As SqlCommand
        Dim MyDtr As SqlDataAdapter
        Dim table1 As DataTable = New DataTable()
        Try
            ' GROUP BY collapses the matches, so the query returns at most one row per material.
            Sql = "select clave_material from dbTRABMATERIALES where (clave_material = @clave_material) and (clave_empresa = @clave_empresa) " & _
                  "group by clave_material"
            MyCnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            MyCnn.Open()
            MyCmd = New SqlCommand
            MyCmd.Connection = MyCnn
            MyCmd.CommandTimeout = 30000
            MyCmd.CommandType = System.Data.CommandType.Text
            MyCmd.CommandText = Sql
            MyCmd.Parameters.AddWithValue("@clave_material", CveMaterial.Trim)
            MyCmd.Parameters.AddWithValue("@clave_empresa", CveEmpresa.Trim)
            MyDtr = New SqlClient.SqlDataAdapter(MyCmd)
            MyDtr.Fill(table1)
            ' Filters the result again on the same key. Single quotes are doubled so that a key
            ' such as O'1 does not break the filter expression.
            If table1.Select("clave_material = '" + CveMaterial.Trim().Replace("'", "''") + "'").Length > 0 Then
                MessageBox.Show("El material seleccionado tiene referencias en trabajadores, no se puede borrar.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Else
                ' The check connection is released before the delete opens its own connection.
                MyCnn.Close() : MyCmd.Dispose() : table1.Dispose() : MyDtr.Dispose() : MyCnn.Dispose()
                '-----------------------------------------------------
                Sql = "delete from dbMATERIALES " & _
                      "where (clave = @clave) and (clave_empresa = @clave_empresa)"
                MyCnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                MyCnn.Open()
                MyCmd = New SqlCommand
                MyCmd.Connection = MyCnn
                MyCmd.CommandTimeout = 180
                MyCmd.CommandType = System.Data.CommandType.Text
                MyCmd.CommandText = Sql
                MyCmd.Parameters.AddWithValue("@clave", CveMaterial.Trim)
                MyCmd.Parameters.AddWithValue("@clave_empresa", CveEmpresa.Trim)
                MyDtr = New SqlClient.SqlDataAdapter(MyCmd)
                ' Fill is what executes the DELETE; it returns no rows.
                MyDtr.Fill(table1)
                MyCnn.Close() : MyCmd.Dispose() : table1.Dispose() : MyDtr.Dispose() : MyCnn.Dispose()
                ' The audit entry reads, for example, "CATALOGO MATERIALES, Operacion: BORRAR,
                ' Empresa: 01, Material: M5-TORNILLO".
                _descripcionBITA = "CATALOGO MATERIALES, Operacion: BORRAR"
                _descripcionBITA += ", Empresa: " + CveEmpresa.Trim()
                _descripcionBITA += ", Material: " & CveMaterial.Trim & "-" & _desMaterial.Trim
                CreaBitacora()
                MessageBox.Show("Material Borrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                '-- Actualizamos los datos
                dgDatos.UnSelect(dgDatos.CurrentRowIndex)
                TomaCatalogo()
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click  : " & ex.Message)
        Finally
            ' Runs on every path. Calling Close and Dispose again on an already closed
            ' SqlConnection has no effect.
            If MyCnn IsNot Nothing Then MyCnn.Close()
            If MyCmd IsNot Nothing Then MyCmd.Dispose()
            table1.Dispose()
            If MyDtr IsNot Nothing Then MyDtr.Dispose()
            If MyCnn IsNot Nothing Then MyCnn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Blocks the other actions while Excel is filled. The buttons are re-enabled unconditionally,
    ''' because ExportaDataGridToExcel handles its own errors.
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
    ''' Drives Excel through late-bound COM. Headers and column mappings come from the grid's first
    ''' table style, and the arrays hold 201 entries. Values are read from the bound DataTable's
    ''' rows, not from the grid's display, so costs are written unformatted.
    ''' </summary>
    Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        'Declaración de variables
        Dim i As Integer
        Dim row As DataRow
        Dim misDatos As Object
        Dim col As Integer
        Dim tst As DataGridTableStyle
        Dim tcs As DataGridColumnStyle
        Dim titCol(200) As String
        Dim mapCol(200) As String
        Dim cTemp As String
        Dim nCtd As Integer
        Try
            'Definición de los datos a exportar
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            Else
                i = 1
                col = 0
                nCtd = 0
                '-- Identificamos encabezados
                If Not Datos.TableStyles.Item(0) Is Nothing Then
                    tst = Datos.TableStyles.Item(0)
                    ' With the four styles from SetTableStyle_, nCtd ends at 4, and headers go to
                    ' cells A1 through D1.
                    For Each tcs In tst.GridColumnStyles
                        titCol(nCtd) = tcs.HeaderText
                        mapCol(nCtd) = tcs.MappingName
                        nCtd = nCtd + 1
                    Next
                End If

                'Exportación del DataGrid a Excel (DataTable)
                misDatos = CreateObject("Excel.Application")
                With misDatos
                    .SheetsInNewWorkbook = 1
                    .Workbooks.Add()
                    .Worksheets(1).Select()
                    ' The message is shown before any cell is written, so the user is warned that
                    ' the workbook will take time to fill.
                    MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    '-- Lenar los encabezados
                    For col = 0 To nCtd - 1
                        cTemp = titCol(col)
                        ' Excel cells are 1-based, hence col + 1. Data starts on row 2, below the
                        ' headers.
                        .Cells(i, col + 1).Value = cTemp
                    Next
                    i = i + 1
                    For Each row In CType(Datos.DataSource, DataTable).Rows
                        col = 1
                        For col = 0 To nCtd - 1
                            .Cells(i, col + 1).Value = row(mapCol(col).Trim)
                        Next
                        i = i + 1
                    Next
                    ' Excel is left visible with its workbook open for the user. The finally block
                    ' releases only this process's COM reference.
                    .Visible = True
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            If misDatos IsNot Nothing Then
                If System.Runtime.InteropServices.Marshal.IsComObject(misDatos) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(misDatos)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Always moves the current cell to column 0 and selects the whole row, so the highlighted row
    ''' is the one TomaValor reads.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim celda As DataGridCell
        celda.RowNumber = dgDatos.CurrentRowIndex
        celda.ColumnNumber = 0
        dgDatos.CurrentCell = celda
        dgDatos.Select(celda.RowNumber)
    End Sub

    ''' <summary>
    ''' Guarded by lcontinua so that binding during load does not trigger a second load.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lcontinua Then
            CveEmpresa = cmbEmpresa.SelectedValue
            FiltraMateriales()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Writes an audit row with the user, the executable path plus the form name, the machine name,
    ''' and the date and time stored separately, for example 14:05:09 in 24-hour form. A failure
    ''' only shows a message; the delete already done is kept.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim myCLS As New CLS_PARAMETROS
            ' Mid keeps at most the first 2000 characters of the description.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            myCLS.Bita_Fecha = Now.Date
            myCLS.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            myCLS.Bita_Usuario = gUSUARIO.Login.Trim
            myCLS.Bita_Ejecuta = Application.ExecutablePath + "   forma : " + Me.Name
            myCLS.Bita_Descripcion = _descripcionBITA
            myCLS.Bita_NombrePc = (Environ("COMPUTERNAME"))
            myCLS.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Enables or disables the combo, every action button except close, and the grid together.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        btnNuevo.Enabled = Valor
        btnEditar.Enabled = Valor
        btnBorrar.Enabled = Valor
        btnExcel.Enabled = Valor
        dgDatos.Enabled = Valor
    End Sub

    Private Sub LinkLabel1_Click(sender As Object, e As EventArgs) Handles LinkLabel1.Click
        Ejecuta_Link_Video(0)
    End Sub

    ''' <summary>
    ''' Looks up a help video by executable name, form name and sequence number. The executable name
    ''' loses its last four characters, so "APP.exe" becomes "APP". An empty URL shows a warning,
    ''' and any exception shows a generic error.
    ''' </summary>
    Private Sub Ejecuta_Link_Video(ByVal Secuencia As Integer)
        Try
            Dim cNombreFORMA As String
            Dim cNombreEJECUTABLE As String
            Dim cURLVideo As String

            cNombreFORMA = Me.Name.Trim
            cNombreEJECUTABLE = System.IO.Path.GetFileName(Application.ExecutablePath)
            cNombreEJECUTABLE = Microsoft.VisualBasic.Mid(cNombreEJECUTABLE.Trim, 1, Len(cNombreEJECUTABLE.Trim) - 4)
            cURLVideo = CLS_CATALOGOS.GetLinkURLVideo(cNombreEJECUTABLE.Trim, cNombreFORMA.Trim, Secuencia)

            If Not cURLVideo.Trim = String.Empty Then
                Process.Start("Iexplore.exe", cURLVideo.Trim)
            Else
                MessageBox.Show("La Pantalla " + cNombreFORMA.Trim + " no Cuenta con Video de Ayuda.", "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
End Namespace
