' Lists the departments of a company, picked from a combo box, in a read-only DataGrid and lets
' the user add, edit, delete, export the list to Excel or open a help video. On load the grid
' styles are built first, then TomaCatalogo loads the companies allowed to the logged-in user,
' selects the first one and calls FiltraDeptos to fill the grid. Add and edit open NC610011
' modally with an operation code and the company and department keys. Delete goes through
' CLS_GENERAL and writes a log entry. After each of these, the catalogue is reloaded and the saved
' company is selected again. CveEmpresa, CveDepto and the lcontinua flag are the state these
' handlers share.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic

Namespace ZALBENO.CAPTURAS
Public Class NC610010
    Inherits System.Windows.Forms.Form

    'Definicion de Objetos
    Dim dtDEPARTAMENTOS As New DataTable
    Dim dtEMPRESA As New DataTable
    Dim bContinua As Boolean = True
    Dim txtCurrent As TextBox
    ''' <summary>
    ''' Stays False until the Load handler finishes, so cmbEmpresa_SelectedIndexChanged ignores the
    ''' index changes raised while TomaCatalogo binds the combo during load.
    ''' </summary>
    Dim lcontinua As Boolean = False
    ''' <summary>
    ''' CveDepto and _desDepto hold the key and description of the grid's current row; TomaValor
    ''' fills them before an edit or a delete.
    ''' </summary>
    Dim CveDepto As String
    Dim _desDepto As String
    Dim CveEmpresa As String
    ''' <summary>
    ''' "A" for add or "E" for edit, passed on to NC610011.
    ''' </summary>
    Dim Operacion As String
    Dim Clave_Concepto As String
    Dim _usuario As String
    Dim _descripcionBITA As String
    ''' <summary>
    ''' Company key saved before a dialog or a delete; it is put back into the combo after
    ''' TomaCatalogo rebinds it, because rebinding selects the first company again.
    ''' </summary>
    Dim _ValorSelec As String
    Dim mDEPTOS As CLS_GENERAL

    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal value As String)
            _usuario = value
        End Set
    End Property

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#End Region

#Region " CARGA DE FORMA "
    Private Sub NC610010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            ' Makes the form visible before the catalogue queries run.
            Me.Show()

            ' The column styles must exist before FiltraDeptos binds data, so the columns show
            ' with their headers and widths.
            SetTableStyle_()
            SetCatalogosGenerales()
            lcontinua = True

        Catch excepcion As Exception
            MessageBox.Show("NC610010_Load : " & excepcion.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Dispose(True)
    End Sub
#End Region

#Region " Catálogos Estaticos "

    'Catalogos estaticos
    Private Sub SetCatalogosGenerales()

        TomaCatalogo()

    End Sub

    'Proceso para Poner los Datos en Pantalla
    Private Sub TomaCatalogo()
        Try
            ' Companies are filtered by the user's login; a Nothing result and a zero-row result
            ' both disable the controls.
            dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
            If dtEMPRESA IsNot Nothing Then
                If dtEMPRESA.Rows.Count > 0 Then
                    cmbEmpresa.DataSource = dtEMPRESA
                    cmbEmpresa.DisplayMember = "nombre_compania"
                    cmbEmpresa.ValueMember = "CLAVE_COMPANIA"

                    ' During load the SelectedIndexChanged event is ignored, so FiltraDeptos is
                    ' called explicitly below. On later reloads rebinding also raises the event,
                    ' so the departments can be filtered more than once.
                    cmbEmpresa.SelectedIndex = 0
                    HabilitaDesa(True)

                    ' Option Strict Off lets the Object SelectedValue convert implicitly to
                    ' String.
                    CveEmpresa = cmbEmpresa.SelectedValue
                    FiltraDeptos()
                Else
                    HabilitaDesa(False)
                End If
            Else
                HabilitaDesa(False)
            End If

        Catch excepcion As Exception
            MessageBox.Show("TomaCatalogo : " & excepcion.Message)
        End Try
    End Sub

    Private Sub FiltraDeptos()
        Try
            ' When the result is Nothing or has no rows, the grid is cleared and disabled together
            ' with edit, delete and export, so those handlers don't act on an empty grid; btnNuevo
            ' stays enabled.
            dtDEPARTAMENTOS = CLS_GENERAL.GetCatDepartamentos(CveEmpresa.Trim, "")

            If Not dtDEPARTAMENTOS Is Nothing AndAlso dtDEPARTAMENTOS.Rows.Count > 0 Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dtDEPARTAMENTOS
                ' Highlights the first row, so edit and delete have a row to work on without a
                ' click.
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


        Catch excepcion As Exception
            MessageBox.Show("TomaCatalogo : " & excepcion.Message)
        End Try
    End Sub

    'Funcion para Dar Presentaciòn a GRID
    Private Sub SetTableStyle_()

        ' Appends six column styles to the grid's first table style, which must already exist.
        ' Each MappingName must match a column name returned by GetCatDepartamentos.
        ' ExportaDataGridToExcel reads these same styles, so the order and headers set here also
        ' become the spreadsheet columns.
        Dim tsWindows As DataGridTableStyle
        Dim tbcReference As DataGridTextBoxColumn

        Try

            dgDatos.AllowNavigation = True
            tsWindows = dgDatos.TableStyles.Item(0)

            'Inicio de formato 
            tbcReference = New DataGridTextBoxColumn
            tbcReference.MappingName = "cve3"
            tbcReference.HeaderText = "Clave"
            tbcReference.Alignment = HorizontalAlignment.Left
            tbcReference.Width = 50
            tsWindows.GridColumnStyles.Add(tbcReference)

            'Concepto
            tbcReference = New DataGridTextBoxColumn
            tbcReference.MappingName = "txt2"
            tbcReference.HeaderText = "Descripcion"
            tbcReference.Alignment = HorizontalAlignment.Left
            tbcReference.Width = 190
            tbcReference.NullText = ""
            tsWindows.GridColumnStyles.Add(tbcReference)

            'Depto Cta
            tbcReference = New DataGridTextBoxColumn
            tbcReference.MappingName = "txt3"
            tbcReference.HeaderText = "Cuenta"
            tbcReference.Alignment = HorizontalAlignment.Left
            tbcReference.Width = 60
            tbcReference.NullText = ""
            tsWindows.GridColumnStyles.Add(tbcReference)

            'Centro de Costo
            tbcReference = New DataGridTextBoxColumn
            tbcReference.MappingName = "centro"
            tbcReference.HeaderText = "Centro de Costo"
            tbcReference.Alignment = HorizontalAlignment.Left
            tbcReference.Width = 150
            tbcReference.NullText = ""
            tsWindows.GridColumnStyles.Add(tbcReference)


            'Supervisor
            tbcReference = New DataGridTextBoxColumn
            tbcReference.MappingName = "supervisor"
            tbcReference.HeaderText = "Supervisor"
            tbcReference.Alignment = HorizontalAlignment.Left
            tbcReference.Width = 321
            tbcReference.NullText = ""
            tsWindows.GridColumnStyles.Add(tbcReference)

            'Division
            tbcReference = New DataGridTextBoxColumn
            tbcReference.MappingName = "division"
            tbcReference.HeaderText = "Division"
            tbcReference.Alignment = HorizontalAlignment.Left
            tbcReference.Width = 200
            tbcReference.NullText = ""
            tsWindows.GridColumnStyles.Add(tbcReference)

            'Terminan Formatos'
            tsWindows.ReadOnly = True

        Catch excepcion As Exception
            MessageBox.Show("SetTableStyle_ : " & excepcion.Message)
        End Try
    End Sub

    'Se Toman los Valores del Grid que se quieren Modificar 
    Private Sub TomaValor()

        Try
            Dim dtValores As DataTable
            ' Reads the current row through the grid's BindingContext, whose position follows the
            ' selected row. When there is no data, CveDepto keeps its previous value.
            dtValores = CType(dgDatos.DataSource, DataTable)
            If dtValores IsNot Nothing AndAlso dtValores.Rows.Count > 0 Then

                Dim dr As DataRow
                dr = CType(Me.dgDatos.BindingContext(Me.dgDatos.DataSource, Me.dgDatos.DataMember).Current, DataRowView).Row

                ' Late-bound conversion under Option Strict Off; a DBNull in these columns raises
                ' an exception, which the Catch below reports.
                CveDepto = dr("cve3")
                _desDepto = dr("txt2")

            End If

        Catch excepcion As Exception
            MessageBox.Show("TomaValor : " & excepcion.Message)
        End Try

    End Sub

#End Region

    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        ' An add passes an empty department key to the dialog.
        Operacion = "A" ' Agregar
        _ValorSelec = CveEmpresa.Trim

        Dim mCapcostos As NC610011
        mCapcostos = New NC610011
        With mCapcostos
            .Operacion = Operacion.Trim
            .CveEmpresa = CveEmpresa.Trim
            .cveDepto = ""
            .usuario = gUSUARIO.Login

            .ShowDialog()
            .Dispose()
        End With

        ' Reloads whether or not the dialog saved anything, so the grid reflects any change.
        TomaCatalogo()
        ' Restores the company the user was on; this raises SelectedIndexChanged, which filters
        ' the grid again.
        cmbEmpresa.SelectedValue = _ValorSelec.Trim
    End Sub

    ''' <summary>
    ''' Also handles a double click on the grid; the Enabled check makes a double click do nothing
    ''' while FiltraDeptos has edit disabled.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgDatos.DoubleClick, btnEditar.Click
        If Not btnEditar.Enabled Then Return
        TomaValor()

        Operacion = "E" ' Editar
        _ValorSelec = CveEmpresa.Trim

        Dim mCapcostos As NC610011
        mCapcostos = New NC610011
        With mCapcostos
            .Operacion = Operacion.Trim
            .CveEmpresa = CveEmpresa.Trim
            .cveDepto = CveDepto.Trim
            .usuario = gUSUARIO.Login

            .ShowDialog()
            .Dispose()
        End With

        TomaCatalogo()
        cmbEmpresa.SelectedValue = _ValorSelec.Trim
    End Sub

    ''' <summary>
    ''' BorraDepartamentos returning True means the department has references and is kept; False
    ''' means it was deleted, and only then is the log entry written.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        TomaValor()

        mDEPTOS = New CLS_GENERAL
        _ValorSelec = CveEmpresa.Trim
        Try

            'Borra si no tiene referencias en otras 
            If mDEPTOS.BorraDepartamentos(CveEmpresa.Trim, CveDepto.Trim) = True Then
                ' Las Validaciones de Datos
                MessageBox.Show("El Departamento tiene referencias en trabajadores, no se puede borrar.", _
                                "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Else

                ' Log text records the operation, the company and the department key with its
                ' description.
                _descripcionBITA = "CATALOGO DEPARTAMENTOS, Operacion: BORRAR"
                _descripcionBITA += ", Empresa: " & CveEmpresa.Trim
                _descripcionBITA += ", Departamento: " & CveDepto.Trim & "-" & _desDepto.Trim
                CreaBitacora()

                MessageBox.Show("Departamento Borrado", _
                                "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' Clears the row selection before the grid is rebound.
                dgDatos.UnSelect(dgDatos.CurrentRowIndex)
                TomaCatalogo()

            End If

        Catch excepcion As Exception
            MessageBox.Show("btnBorrar_Click  : " & excepcion.Message)
        End Try
        ' Outside the Try, so the company is restored even after an error.
        cmbEmpresa.SelectedValue = _ValorSelec.Trim
    End Sub


    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        ' The other actions and Close are disabled while Excel is being filled, then re-enabled
        ' once the export returns.
        btnNuevo.Enabled = False
        btnEditar.Enabled = False
        btnBorrar.Enabled = False
        btnCerrar.Enabled = False

        ExportaDataGridToExcel(Me.dgDatos)

        btnNuevo.Enabled = True
        btnEditar.Enabled = True
        btnBorrar.Enabled = True
        btnCerrar.Enabled = True

    End Sub

    ''' <summary>
    ''' Drives Excel by late-bound COM automation. Row 1 receives the headers from the grid's first
    ''' table style. Each DataTable row then fills one sheet row, with values looked up by
    ''' MappingName. Example: the six styles from SetTableStyle_ fill columns A to F, and 10
    ''' departments fill rows 2 to 11. The arrays allow at most 201 column styles.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim Fila As Integer
        Dim Registro As DataRow
        Dim xlApp As Object
        Dim Col As Integer
        Dim TipoTabla As DataGridTableStyle
        Dim TipoColumna As DataGridColumnStyle
        Dim arrEncColumnas(200) As String
        Dim arrMapColumnas(200) As String
        Dim intNumColumnas As Integer
        Dim NombreColumna As String

        Try

            ' DataSource is Nothing when FiltraDeptos has cleared the grid.
            If Datos.DataSource Is Nothing Then
                ' Las Validaciones de Datos
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            Fila = 1
            Col = 0
            intNumColumnas = 0

            If Not Datos.TableStyles.Item(0) Is Nothing Then
                TipoTabla = Datos.TableStyles.Item(0)
                For Each TipoColumna In TipoTabla.GridColumnStyles
                    arrEncColumnas(intNumColumnas) = TipoColumna.HeaderText
                    arrMapColumnas(intNumColumnas) = TipoColumna.MappingName
                    intNumColumnas = intNumColumnas + 1
                Next
            End If

            ' Needs Excel registered on the machine; if creation fails, the Catch below reports
            ' it.
            xlApp = CreateObject("Excel.Application")

            With xlApp
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()

                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

                For Col = 0 To intNumColumnas - 1

                    NombreColumna = arrEncColumnas(Col)
                    .Cells(Fila, Col + 1).Value = NombreColumna

                Next Col

                Fila = Fila + 1

                ' Rows come from the underlying DataTable in its stored order.
                For Each Registro In CType(Datos.DataSource, DataTable).Rows
                    ' The For loop below reassigns Col, starting from 0.
                    Col = 1
                    For Col = 0 To intNumColumnas - 1

                        .Cells(Fila, Col + 1).Value = Registro.Item(arrMapColumnas(Col).Trim)

                    Next Col

                    Fila = Fila + 1

                Next

                ' Hands the filled workbook to the user; Excel is left open.
                xlApp.Visible = True

            End With

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
            ' On failure, Excel is closed without prompting to save the partial workbook.
            If xlApp IsNot Nothing Then
                Try
                    xlApp.DisplayAlerts = False
                    xlApp.Quit()
                Catch
                End Try
            End If
        Finally

            ' Runs on success and on failure, releasing this process's COM reference; a visible
            ' Excel keeps running on its own.
            If xlApp IsNot Nothing Then
                If Runtime.InteropServices.Marshal.IsComObject(xlApp) Then Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Moves the current cell to column 0 and selects the whole row, so a click anywhere in a row
    ''' highlights that row.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim Celda As DataGridCell

        Celda.RowNumber = dgDatos.CurrentRowIndex
        Celda.ColumnNumber = 0
        dgDatos.CurrentCell = Celda
        dgDatos.Select(Celda.RowNumber)

    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged

        ' Skips the index changes raised while the combo is first bound during load.
        If lcontinua Then
            CveEmpresa = cmbEmpresa.SelectedValue
            FiltraDeptos()
        End If

    End Sub

#Region " Bitácoras "
    ''' <summary>
    ''' Trims the description to 2000 characters with Mid. Fills a CLS_PARAMETROS record with the
    ''' date, the time as HH:mm:ss, the login, the executable path with the form name, and the
    ''' machine name, then inserts it. An error here is only shown and does not undo the delete.
    ''' </summary>
    Private Sub CreaBitacora()

        Try
            Dim _bitacora As New CLS_PARAMETROS

            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            _bitacora.Bita_Fecha = Now.Date
            _bitacora.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            _bitacora.Bita_Usuario = gUSUARIO.Login.Trim
            _bitacora.Bita_Ejecuta = Application.ExecutablePath + "   forma : " + Me.Name
            _bitacora.Bita_Descripcion = _descripcionBITA

            ' Reads the COMPUTERNAME environment variable.
            _bitacora.Bita_NombrePc = Environ("COMPUTERNAME")

            'Actualiza en BD la Bitácora de eventos
            _bitacora.InsertBitacoraUsuarios()

        Catch excepcion As Exception
            MessageBox.Show("CreaBitacora : " & excepcion.Message)
        End Try

    End Sub
#End Region

    '#Habilitación del Form y Propiedades importantes#
    Private Sub HabilitaDesa(ByVal Valor As Boolean)

        cmbEmpresa.Enabled = Valor
        dgDatos.Enabled = Valor


        btnNuevo.Enabled = Valor
        btnEditar.Enabled = Valor
        btnBorrar.Enabled = Valor
        btnExcel.Enabled = Valor


    End Sub

#Region " Ayuda en Linea "

    Private Sub LinkLabel1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel1.Click
        Ejecuta_Link_Video(0)
    End Sub

    ''' <summary>
    ''' Takes the application name by cutting the last four characters from the executable's file
    ''' name, so "APP.exe" becomes "APP". It looks up a video link by application, form name and
    ''' sequence, then opens it in Internet Explorer or warns that the form has no video.
    ''' </summary>
    Private Sub Ejecuta_Link_Video(ByVal Secuencia As Integer)
        Try
            Dim strLink As String
            Dim strAplicacion As String
            Dim strMenu As String = Me.Name.Trim

            strAplicacion = IO.Path.GetFileName(Application.ExecutablePath)
            strAplicacion = Mid(strAplicacion.Trim, 1, Len(strAplicacion.Trim) - 4)

            strLink = CLS_CATALOGOS.GetLinkURLVideo(strAplicacion.Trim, strMenu.Trim, Secuencia)

            If strLink.Trim <> String.Empty Then
                Diagnostics.Process.Start("Iexplore.exe", strLink.Trim)
            Else
                MessageBox.Show("La Pantalla " & strMenu.Trim & " no Cuenta con Video de Ayuda.", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        Catch EX As Exception
            ' Any failure, including a failed browser launch, shows the same generic message.
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

#End Region


End Class
End Namespace
