' Windows Forms screen for maintaining a company's integration factors. On load it styles the
' grid, fills the company combo with the companies for the current login, and loads the factor
' rows of the first company into the grid. New and Edit open NC530011 with an operation code.
' Delete calls CLS_GENERAL and writes an audit entry. The calendar button opens NC530013 for the
' selected factor. After each dialog or delete the catalog is reloaded and the remembered company
' is selected again. Handlers share CveEmpresa and the row fields that TomaValor fills, so
' TomaValor must run before any action that uses the current factor.
Option Strict Off
Option Explicit On 

Imports System.Data
Imports System.IO.Path
Imports System.Data.SqlClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine


Namespace ESPIRIT.CAPTURAS
Public Class NC530010
    Inherits System.Windows.Forms.Form

#Region " Código generado por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' dtFACTORES is bound to the grid and holds the factors of CveEmpresa; dtEMPRESA is the
    ''' combo's data source.
    ''' </summary>
    Dim dtFACTORES As New DataTable
    Dim dtEMPRESA As New DataTable
    ''' <summary>
    ''' Stays False until Load finishes, so SelectedIndexChanged events raised while the combo is
    ''' first bound do not reload factors; TomaCatalogo does that load itself.
    ''' </summary>
    Dim lcontinua As Boolean = False
    ''' <summary>
    ''' FacInt, DesInt and IntInt hold the current grid row as set by TomaValor; Operacion is "A"
    ''' for a new factor and "E" for an edit, and is passed to NC530011.
    ''' </summary>
    Dim FacInt, DesInt, IntInt, Operacion As String
    Dim _usuario As String
    Public Property usuario() As String
        Get
            Return (_usuario)
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property

    Dim CveEmpresa As String
    Dim _descripcionBITA As String
    ''' <summary>
    ''' Keeps the company key across a dialog or delete, because TomaCatalogo rebinds the combo and
    ''' moves it back to the first company.
    ''' </summary>
    Dim _ValorSelec As String
    Private mFACTOR As CLS_GENERAL

    Private Sub NC530010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The form is shown first so it is visible while the catalogs load; the styles must
            ' exist before any data is bound to the grid.
            Me.Show()
            SetTableStyle_()
            SetCatalogosGenerales()
            lcontinua = True
        Catch ex As Exception
            MessageBox.Show("NC530010_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Dispose(True)
    End Sub


    Private Sub SetCatalogosGenerales()
        ' Catalogos Generales
        TomaCatalogo()

    End Sub

    Private Sub TomaCatalogo()
        Try

            ' The companies are filtered by the logged-in user's login.
            dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
            If Not dtEMPRESA Is Nothing AndAlso dtEMPRESA.Rows.Count > 0 Then
                ' Seleccionar los Datos para el combo
                cmbEmpresa.DataSource = dtEMPRESA
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                ' Seleccionar primer Opcion
                cmbEmpresa.SelectedIndex = 0
                HabilitaDesa(True)

                ' The key is read here because, during load, the change handler does not run while
                ' lcontinua is False.
                CveEmpresa = cmbEmpresa.SelectedValue

                FiltraFactores()
            Else
                ' With no companies every control is disabled, and the grid and CveEmpresa keep
                ' whatever they held before.
                HabilitaDesa(False)
            End If

        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds four column styles to the table style that already exists at index 0; each MappingName
    ''' must match a column of the factor query, and the same order sets the columns in the Excel
    ''' export.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try

            Dim column As DataGridTextBoxColumn
            dgDatos.AllowNavigation = True
            'Table Style MAin
            Dim tsOrdenes As DataGridTableStyle = dgDatos.TableStyles(0)

            column = New DataGridTextBoxColumn
            column.MappingName = "CLAVE_FACTOR"
            column.HeaderText = "Clave"
            column.Alignment = HorizontalAlignment.Left
            column.Width = 100
            tsOrdenes.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            column.MappingName = "Descripcion"
            column.HeaderText = "Descripcion"
            column.Alignment = HorizontalAlignment.Left
            column.Width = 200
            column.NullText = ""
            tsOrdenes.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            column.MappingName = "tipo_trabajador"
            column.HeaderText = "Categoria"
            column.Alignment = HorizontalAlignment.Left
            column.Width = 100
            column.NullText = ""
            tsOrdenes.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            column.MappingName = "INTEGRA"
            column.HeaderText = "Integra"
            column.Alignment = HorizontalAlignment.Left
            column.Width = 90
            column.NullText = ""
            tsOrdenes.GridColumnStyles.Add(column)

            ' The grid is display only; changes are made through the NC530011 dialog.
            tsOrdenes.ReadOnly = True
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the current row through the grid's BindingContext; if the grid is unbound or empty,
    ''' FacInt, DesInt and IntInt keep their earlier values.
    ''' </summary>
    Private Sub TomaValor()
        Try
            Dim tabla As DataTable
            Dim drFilaSelec As DataRow
            tabla = dgDatos.DataSource
            If Not tabla Is Nothing Then

                If tabla.Rows.Count > 0 Then

                    drFilaSelec = CType(dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current, DataRowView).Row

                    FacInt = drFilaSelec("CLAVE_FACTOR")
                    DesInt = drFilaSelec("Descripcion").ToString()
                    IntInt = drFilaSelec("INTEGRA").ToString()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("TomaValor : " & ex.Message)
        End Try
    End Sub

    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        ' A new factor is opened with an empty factor key; the list is reloaded afterwards so rows
        ' added in the dialog appear.
        Operacion = "A"
        _ValorSelec = CveEmpresa.Trim()
        Dim fmPF As New NC530011
        fmPF.Operacion = Operacion.Trim()
        fmPF.ClaveEmpresa = CveEmpresa.Trim()
        fmPF.ClaveFactor = ""
        fmPF.usuario = gUSUARIO.Login
        fmPF.ShowDialog()
        fmPF.Dispose()

        TomaCatalogo()
        ' Setting SelectedValue raises SelectedIndexChanged, which, once lcontinua is True,
        ' reloads the factors of the restored company.
        cmbEmpresa.SelectedValue = _ValorSelec.Trim()
    End Sub

    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick

        ' A grid double-click is routed here too, so this guard stops an edit when FiltraFactores
        ' has disabled the button because there are no rows.
        If Not btnEditar.Enabled Then Exit Sub

        ' Cargar Los Datos para ser Actualizados
        TomaValor()

        Operacion = "E"
        _ValorSelec = CveEmpresa.Trim()
        Dim fmPF As New NC530011
        fmPF.Operacion = Operacion.Trim()
        fmPF.ClaveFactor = FacInt.Trim()
        fmPF.ClaveEmpresa = CveEmpresa.Trim()
        fmPF.usuario = gUSUARIO.Login
        fmPF.ShowDialog()
        fmPF.Dispose()

        TomaCatalogo()
        cmbEmpresa.SelectedValue = _ValorSelec.Trim()
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        TomaValor()
        mFACTOR = New CLS_GENERAL

        _ValorSelec = CveEmpresa.Trim()

        Try
            ' A True result is reported as the factor being referenced by positions, and nothing
            ' is logged; a False result is treated as a completed delete.
            If mFACTOR.BorraFactorIntegracion(CveEmpresa.Trim(), FacInt.Trim()) Then
                MessageBox.Show("El Factor de Integracion Tiene Referencia en Puestos, no se puede borrar.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                ' The audit text records the operation, the company, and the factor key with its
                ' description.
                _descripcionBITA = "CATALOGO FACTORES DE INTEGRACION, Operacion: BORRAR"
                _descripcionBITA += ", Empresa: " & CveEmpresa.Trim()
                _descripcionBITA += ", Factor: " & FacInt.Trim() & "-" & DesInt.Trim()
                CreaBitacora() ' Crear Bitacora de Movimientos del Sistema

                MessageBox.Show("Factor de Integracion sea borrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' The highlighted row is cleared before the reload so the selection does not point
                ' at the removed row.
                dgDatos.UnSelect(dgDatos.CurrentRowIndex)
                TomaCatalogo()

            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click  : " & ex.Message)
        End Try

        cmbEmpresa.SelectedValue = _ValorSelec.Trim()
    End Sub


    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        ' The buttons stay disabled while Excel is filled so no other action can run at the same
        ' time; they are enabled again afterwards because the export catches its own errors.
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
    ''' Drives Excel through late-bound COM, which Option Strict Off allows. Headers and column
    ''' names come from the first table style, up to 201 entries. The variable col is the sheet row:
    ''' headers go in row 1, so with three factors the data fills rows 2 to 4 across columns 1 to 4.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)

        Dim col As Integer = 1
        Dim row As Integer = 0
        Dim fila As DataRow
        Dim oExcel As Object
        Dim oHoja As Object
        Dim i, totColumnas As Integer
        Dim oColumn As DataGridColumnStyle
        Dim tsOrdenes As DataGridTableStyle
        Dim aCabecera(200) As String
        Dim aColumns(200) As String
        Dim ValorColStr As String
        Try

            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            ' CARGA EL TOTAL DE COLUMNAS EN LA MATRIZ
            i = 0
            totColumnas = 0

            If Not Datos.TableStyles(0) Is Nothing Then
                tsOrdenes = Datos.TableStyles(0)
                For Each oColumn In tsOrdenes.GridColumnStyles
                    aCabecera(totColumnas) = oColumn.HeaderText
                    aColumns(totColumnas) = oColumn.MappingName
                    totColumnas += 1
                Next

            End If

            'COMIENZA LA IMPORTACION A EXCEL
            ' CREAR EL OBJETO DE APLICACION DE EXCEL
            oExcel = CreateObject("Excel.Application")
            With oExcel
                ' AGREGAR UNA HOJA DE CALCULOS
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
            End With

            'TITULOS Y ENcabezados a Importar
            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' oHoja refers to the Excel application itself, so Cells writes to the active sheet of
            ' the new workbook.
            oHoja = oExcel

            For i = 0 To totColumnas - 1
                ValorColStr = aCabecera(i)
                oHoja.Cells(col, i + 1).Value = ValorColStr
            Next

            col += 1

            ' Rows are read straight from the bound DataTable, so they come out in table order and
            ' not in any order shown on screen.
            For Each fila In CType(Datos.DataSource, DataTable).Rows

                row = 1
                For i = 0 To totColumnas - 1
                    oHoja.Cells(col, i + 1).Value = fila(aColumns(i).Trim())
                Next
                col += 1
            Next

            ' The workbook is left open and visible for the user, and Finally releases only this
            ' process's COM reference.
            oExcel.Visible = True
            oHoja = Nothing


        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            If Not oExcel Is Nothing Then
                If System.Runtime.InteropServices.Marshal.IsComObject(oExcel) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oExcel)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Moves the current cell back to the first column and selects the whole row, so the highlight
    ''' follows the current row.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim myCell As DataGridCell
        myCell.RowNumber = dgDatos.CurrentRowIndex
        myCell.ColumnNumber = 0
        dgDatos.CurrentCell = myCell
        dgDatos.Select(myCell.RowNumber)

    End Sub


    ''' <summary>
    ''' The calendar dialog gets the current factor's key, description and integration value, along
    ''' with the company key and name.
    ''' </summary>
    Private Sub btnCalendario_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalendario.Click
        TomaValor()
        _ValorSelec = CveEmpresa.Trim()

        Dim C56 As New NC530013
        C56.clave = FacInt.Trim()
        C56.usuario = gUSUARIO.Login
        C56.txtDesEmpresa.Text = cmbEmpresa.Text.Trim()
        C56.ClaveEmpresa = CveEmpresa.Trim()
        C56.Descripcion = DesInt
        C56.integra = IntInt.Trim()

        C56.ShowDialog()
        C56.Dispose()

        cmbEmpresa.SelectedValue = _ValorSelec.Trim()
    End Sub

    ''' <summary>
    ''' If the company has no factors, the grid and row actions are disabled while New stays
    ''' enabled, so the first factor can still be added.
    ''' </summary>
    Private Sub FiltraFactores()
        Try
            dtFACTORES = CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login.Trim, CveEmpresa.Trim)
            If Not dtFACTORES Is Nothing AndAlso dtFACTORES.Rows.Count > 0 Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dtFACTORES
                ' Selecting row 0 highlights the same row that TomaValor will read if no other row
                ' is chosen.
                dgDatos.Select(0)
                btnEditar.Enabled = True
                btnBorrar.Enabled = True
                btnExcel.Enabled = True
                btnCalendario.Enabled = True
            Else
                dgDatos.Enabled = False
                dgDatos.DataSource = Nothing
                btnEditar.Enabled = False
                btnBorrar.Enabled = False
                btnExcel.Enabled = False
                btnCalendario.Enabled = False
            End If

        Catch ex As Exception
            MessageBox.Show("FiltraDeptos : " & ex.Message)
        End Try

    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lcontinua Then
            CveEmpresa = cmbEmpresa.SelectedValue
            FiltraFactores()
        End If

    End Sub

    Private Sub CreaBitacora()
        Try
            Dim oDatos As New CLS_PARAMETROS

            ' The description is cut to its first 2000 characters before it is stored.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            oDatos.Bita_Fecha = Now.Date
            oDatos.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            oDatos.Bita_Usuario = gUSUARIO.Login.Trim()
            ' The log records the executable path and form name, the current date and time, the
            ' login and the machine name.
            oDatos.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            oDatos.Bita_Descripcion = _descripcionBITA
            oDatos.Bita_NombrePc = Environ("COMPUTERNAME")

            oDatos.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Turns the combo, the grid and all action buttons on or off together; FiltraFactores later
    ''' narrows this by factor count.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)

        cmbEmpresa.Enabled = Valor
        dgDatos.Enabled = Valor
        btnNuevo.Enabled = Valor
        btnEditar.Enabled = Valor
        btnBorrar.Enabled = Valor
        btnExcel.Enabled = Valor
        btnCalendario.Enabled = Valor

    End Sub

#Region "Video"

    Private Sub LinkLabel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkLabel1.Click
        Ejecuta_Link_Video()
    End Sub

    Private Sub Ejecuta_Link_Video(Optional ByVal Secuencia As Integer = 0)
        Try
            Dim lForma As String
            Dim lPath As String
            Dim lLink As String
            ' Obtener Datos del executable
            lForma = Me.Name.Trim()
            lPath = System.IO.Path.GetFileName(System.Windows.Forms.Application.ExecutablePath)
            ' Drops the last four characters of the file name to remove the extension, so
            ' "APP.exe" becomes "APP".
            lPath = Mid$(lPath.Trim(), 1, Len(lPath.Trim()) - 4)

            'Busca Video de Ayuda si existe
            lLink = CLS_CATALOGOS.GetLinkURLVideo(lPath.Trim(), lForma.Trim(), Secuencia)
            If Not lLink.Trim() = String.Empty Then
                ' Opens the link in Internet Explorer; an empty result shows a warning instead.
                System.Diagnostics.Process.Start("Iexplore.exe", lLink.Trim())
            Else
                MessageBox.Show("La Pantalla " + lForma.Trim() + " no Cuenta con Video de Ayuda.", "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

        Catch ex As Exception
            ' Any failure in the lookup or the launch gives only a generic message.
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

End Class
End Namespace
