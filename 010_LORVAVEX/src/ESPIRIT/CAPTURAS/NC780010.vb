' Windows Forms screen for the division catalog of a company. It loads the companies in the
' logged-in user's profile into a combo box, then fills a read-only grid with the divisions of the
' chosen company. Add and edit open the NC780011 dialog with an operation code, company and
' division. Afterwards they reload the catalog and reselect the company that was active. Delete
' goes through CLS_GENERAL and writes an audit record. TomaValor must run before edit or delete so
' that CveDivision and _desDivision describe the grid's current row.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Globalization
Imports LORVAVEX.ESPIRIT.CAPTURAS.CONEXIONES
Imports LORVAVEX.ESPIRIT.CAPTURAS.CLS_NOMINA
Imports LORVAVEX.ESPIRIT.CAPTURAS.CLS_NUEVANOMINA
Imports LORVAVEX.ESPIRIT.CAPTURAS.CLS_CAJACHICA
Imports LORVAVEX.ESPIRIT.CAPTURAS.CLS_MANTENIMIENTO
Namespace ESPIRIT.CAPTURAS
Public Class NC780010

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Divisions of the current company, as returned by CLS_GENERAL.GetCatDivisiones and bound to
    ''' dgDatos.
    ''' </summary>
    Dim dtDIVISIONES As New DataTable
    ''' <summary>
    ''' Companies from the user's profile, bound to cmbEmpresa with CLAVE_COMPANIA as the value.
    ''' </summary>
    Dim dtEMPRESA As New DataTable
    Dim bContinua As Boolean = True
    Dim txtCurrent As TextBox

    ''' <summary>
    ''' Stays False until the first load finishes, so the combo's change event does not refilter
    ''' while TomaCatalogo is still binding the combo.
    ''' </summary>
    Dim lcontinua As Boolean = False

    ''' <summary>
    ''' Filled by TomaValor from the CLAVE column of the current grid row; it keeps its old value
    ''' when the grid is empty.
    ''' </summary>
    Private CveDivision As String
    Private _desDivision As String
    ''' <summary>
    ''' Key of the selected company, used in every division query, dialog call and audit text.
    ''' </summary>
    Private CveEmpresa As String

    ''' <summary>
    ''' Operation code passed to NC780011: "A" when adding, "E" when editing.
    ''' </summary>
    Private Operacion As String
    Private Clave_Concepto As String

    Private _usuario As String
    ''' <summary>
    ''' Audit text built by the delete handler and cut to 2000 characters in CreaBitacora.
    ''' </summary>
    Private _descripcionBITA As String

    Public Property usuario() As String
        Get
            usuario = _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property


    ''' <summary>
    ''' Company key saved before a reload, because TomaCatalogo resets the combo to its first
    ''' company.
    ''' </summary>
    Private _ValorSelec As String

    Dim mDIVISION As CLS_GENERAL

    Private Sub NC780010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            ' Makes the form visible before the catalogs are queried.
            Me.Show()

            ' The grid columns are styled before any data is bound, so the column mappings are in
            ' place when the divisions arrive.
            Call SetTableStyle_()

            Call SetCatalogosGenerales()

            ' From here on, a change of company in the combo refilters the grid.
            lcontinua = True

        Catch ex As Exception

            MessageBox.Show("NC780010_Load : " + ex.Message)

        End Try

    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click

        ' Disposing the form closes the screen.
        Me.Dispose(True)

    End Sub

    Private Sub SetCatalogosGenerales()

        TomaCatalogo()

    End Sub

    Private Sub TomaCatalogo()

        Try

            ' Only the companies allowed for the logged-in user's login are listed.
            dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim())

            If (dtEMPRESA IsNot Nothing AndAlso dtEMPRESA.Rows.Count > 0) Then

                Me.cmbEmpresa.DataSource = dtEMPRESA
                Me.cmbEmpresa.DisplayMember = "nombre_compania"
                Me.cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                ' Once lcontinua is True, this also raises cmbEmpresa_SelectedIndexChanged, so the
                ' divisions can be filtered again by that handler.
                Me.cmbEmpresa.SelectedIndex = 0

                Call HabilitaDesa(True)

                ' SelectedValue is an Object and is converted to String on assignment.
                CveEmpresa = Me.cmbEmpresa.SelectedValue

                Call FiltraDivisiones()

            Else

                ' With no companies, the combo, grid and all action buttons are disabled.
                Call HabilitaDesa(False)

            End If

        Catch ex As Exception

            MessageBox.Show("TomaCatalogo : " + ex.Message)

        End Try

    End Sub

    Private Sub FiltraDivisiones()

        Try

            ' If CveEmpresa is Nothing, Trim throws and the Catch below shows the message.
            dtDIVISIONES = CLS_GENERAL.GetCatDivisiones(CveEmpresa.Trim, "")

            If (dtDIVISIONES IsNot Nothing AndAlso dtDIVISIONES.Rows.Count > 0) Then

                dgDatos.Enabled = True
                dgDatos.DataSource = dtDIVISIONES
                ' Selects the first row, so edit and delete have a current row to read.
                dgDatos.Select(0)

                btnEditar.Enabled = True
                btnBorrar.Enabled = True
                btnExcel.Enabled = True

            Else

                ' With no divisions, the grid is cleared and edit, delete and export are disabled,
                ' while adding stays possible.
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

            ' Relies on the grid already having a table style at index 0. Without it an exception
            ' is raised and shown.
            Dim TablaEstilo As DataGridTableStyle = dgDatos.TableStyles(0)

            Dim colVEstilo As DataGridTextBoxColumn

            colVEstilo = New DataGridTextBoxColumn
            ' These MappingName values must match the column names of the division table, or the
            ' columns show nothing and the export cannot find its fields.
            colVEstilo.MappingName = "CLAVE"
            colVEstilo.HeaderText = "Clave"
            colVEstilo.Alignment = HorizontalAlignment.Left
            colVEstilo.Width = 80
            TablaEstilo.GridColumnStyles.Add(colVEstilo)

            colVEstilo = New DataGridTextBoxColumn
            colVEstilo.MappingName = "DESCRIPCION"
            colVEstilo.HeaderText = "Descripcion"
            colVEstilo.Alignment = HorizontalAlignment.Left
            colVEstilo.Width = 320
            colVEstilo.NullText = ""
            TablaEstilo.GridColumnStyles.Add(colVEstilo)

            colVEstilo = New DataGridTextBoxColumn
            colVEstilo.MappingName = "CUENTA"
            colVEstilo.HeaderText = "Cuenta"
            colVEstilo.Alignment = HorizontalAlignment.Left
            colVEstilo.Width = 100
            colVEstilo.NullText = ""
            TablaEstilo.GridColumnStyles.Add(colVEstilo)

            ' Editing is done only through the NC780011 dialog, never in the grid itself.
            TablaEstilo.ReadOnly = True

        Catch ex As Exception

            MessageBox.Show("SetTableStyle_ : " + ex.Message)

        End Try

    End Sub

    Private Sub TomaValor()

        Try

            ' DataSource is Nothing when the company has no divisions, in which case the fields
            ' keep their previous values.
            Dim dtVALOR As DataTable = dgDatos.DataSource

            If (dtVALOR IsNot Nothing AndAlso dtVALOR.Rows.Count > 0) Then

                ' The currency manager of the grid's binding gives the row the user has positioned
                ' on.
                Dim drVALOR As DataRow = CType(dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current, DataRowView).Row

                ' A DBNull in CLAVE or DESCRIPCION fails the String conversion and is reported by
                ' the Catch.
                CveDivision = drVALOR.Item("CLAVE")
                _desDivision = drVALOR.Item("DESCRIPCION")

            End If

        Catch ex As Exception

            MessageBox.Show("TomaValor : " + ex.Message)

        End Try

    End Sub

    Private Sub btnNuevo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNuevo.Click

        Operacion = "A"

        ' Remembered so that the same company can be reselected after the reload.
        _ValorSelec = CveEmpresa.Trim

        'DISPLAY-FORMA
        Dim dlg As New NC780011

        dlg.Operacion = Operacion.Trim
        dlg.CveEmpresa = CveEmpresa.Trim
        ' An empty division key tells the dialog there is no existing row to load.
        dlg.cveDivision = ""
        dlg.usuario = gUSUARIO.Login
        ' The dialog is modal, and the catalog is reloaded after it closes whatever the user did.
        dlg.ShowDialog()
        dlg.Dispose()

        Call TomaCatalogo()

        ' Restores the company the user was working on. The SelectedIndexChanged event then
        ' refilters its divisions.
        cmbEmpresa.SelectedValue = _ValorSelec.Trim

    End Sub

    ''' <summary>
    ''' A double-click on the grid takes the same path as the Edit button.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick

        If dgDatos.DataSource Is Nothing Then Exit Sub

        Call TomaValor()

        Operacion = "E"

        _ValorSelec = CveEmpresa.Trim

        'DISPLAY-FORMA
        Dim dlg As New NC780011

        dlg.Operacion = Operacion.Trim
        dlg.CveEmpresa = CveEmpresa.Trim
        dlg.cveDivision = CveDivision.Trim
        dlg.usuario = gUSUARIO.Login
        dlg.ShowDialog()
        dlg.Dispose()

        Call TomaCatalogo()

        cmbEmpresa.SelectedValue = _ValorSelec.Trim

    End Sub

    Private Sub btnBorrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBorrar.Click

        Call TomaValor()

        mDIVISION = New CLS_GENERAL

        _ValorSelec = CveEmpresa.Trim

        Try

            ' Going by the messages, True means the division is referenced by departments and was
            ' not removed, and False means it was deleted.
            If (mDIVISION.BorraDivisiones(CveEmpresa.Trim, CveDivision.Trim)) Then

                MessageBox.Show("La Division Seleccionada tiene Referencias en Departamentos, no se puede borrar.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Else

                ' For example, company 01 and division 03 named NORTE give "CATALOGO DIVISIONES,
                ' Operacion: BORRAR, Empresa: 01, Division: 03-NORTE".
                _descripcionBITA = "CATALOGO DIVISIONES, Operacion: BORRAR"
                _descripcionBITA &= ", Empresa: " & CveEmpresa.Trim
                _descripcionBITA &= ", Division: " & CveDivision.Trim & "-" & _desDivision.Trim
                Call CreaBitacora()

                MessageBox.Show("Division Borrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' Clears the highlight on the deleted row before the grid is rebound.
                dgDatos.UnSelect(dgDatos.CurrentRowIndex)
                Call TomaCatalogo()

            End If

        Catch ex As Exception

            MessageBox.Show("btnBorrar_Click  : " + ex.Message)

        End Try

        ' Runs even when the delete failed, so the combo always returns to the saved company.
        cmbEmpresa.SelectedValue = _ValorSelec.Trim

    End Sub

    Private Sub btnExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExcel.Click

        ' The other buttons are locked while Excel is filled, so the catalog cannot change during
        ' the export.
        btnNuevo.Enabled = False
        btnEditar.Enabled = False
        btnBorrar.Enabled = False
        btnCerrar.Enabled = False

        Call Me.ExportaDataGridToExcel(dgDatos)

        btnNuevo.Enabled = True
        btnEditar.Enabled = True
        btnBorrar.Enabled = True
        btnCerrar.Enabled = True

    End Sub

    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)

        ' Arrays with bounds 0 to 200 hold up to 201 column headers and mapping names.
        Dim ColHead(200) As String
        Dim Columna(200) As String
        Dim Col, Ren, MX, Fila As Integer
        Dim X As String
        Dim oExcel, oHoja As Object
        Dim CulturaOriginal As CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture

        Try

            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

            'Apunto a la primer Fila de Excel
            Fila = 1
            Ren = 0
            MX = 0

            ' Only the columns defined in the grid style are exported, in their style order, with
            ' their header texts.
            If Datos.TableStyles(0) IsNot Nothing Then

                Dim Ts As DataGridTableStyle = Datos.TableStyles(0)
                Dim Col1 As DataGridColumnStyle

                For Each Col1 In Ts.GridColumnStyles
                    ColHead(MX) = Col1.HeaderText ' Get Header Text
                    Columna(MX) = Col1.MappingName
                    MX += 1
                Next
            End If

            ' Excel is started by late-bound COM automation, so every call below is resolved at
            ' run time.
            oExcel = CreateObject("Excel.Application")

            ' The thread uses the en-US culture while the export runs.
            System.Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")

            'Creo Libro
            With oExcel
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()

                ' Row 1 receives the headers, placed in columns 1 to MX.
                For Col = 0 To MX - 1
                    X = ColHead(Col)
                    .Cells(Fila, Col + 1).Value = X
                Next

                Fila = Fila + 1
                'Exporto los Datos  que aparecen en el DataGrid
                For Each r As DataRow In CType(Datos.DataSource, DataTable).Rows
                    Col = 1
                    For Ren = 0 To MX - 1
                        ' Each cell is written separately, looking up the row value by the mapping
                        ' name of the column.
                        .Cells(Fila, Ren + 1).Value = r.Item(Columna(Ren).Trim)
                    Next
                    Fila = Fila + 1
                Next

                'Hago el libro visible

                oExcel.Visible = True
            End With

        Catch ex As Exception

            MessageBox.Show("ExportaDataGridToExcel : " + ex.Message)

        Finally

            ' Restores the thread culture even when the export failed.
            System.Threading.Thread.CurrentThread.CurrentCulture = CulturaOriginal

            If oExcel IsNot Nothing Then
                ' Frees the application reference held by this code. The workbook stays open
                ' because Excel was made visible.
                If System.Runtime.InteropServices.Marshal.IsComObject(oExcel) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oExcel)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Whatever cell is clicked, the current cell is moved to column 0 and the whole row is
    ''' highlighted.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged

        Dim miLugar As DataGridCell
        miLugar.RowNumber = dgDatos.CurrentRowIndex
        miLugar.ColumnNumber = 0
        dgDatos.CurrentCell = miLugar
        dgDatos.Select(miLugar.RowNumber)

    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged

        ' Ignored during the initial load, when TomaCatalogo filters the divisions itself.
        If lcontinua Then

            CveEmpresa = Me.cmbEmpresa.SelectedValue

            Call FiltraDivisiones()

        End If

    End Sub

    Private Sub CreaBitacora()

        Try
            Dim mDatosReporte As New CLS_PARAMETROS

            ' Keeps only the first 2000 characters of the audit text.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            mDatosReporte.Bita_Fecha = Now.Date
            ' Time in 24-hour form, for example 14:05:09, stored apart from the date.
            mDatosReporte.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            mDatosReporte.Bita_Usuario = gUSUARIO.Login.Trim
            mDatosReporte.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            mDatosReporte.Bita_Descripcion = _descripcionBITA
            ' The machine name comes from the COMPUTERNAME environment variable.
            mDatosReporte.Bita_NombrePc = Environ("COMPUTERNAME")

            mDatosReporte.InsertBitacoraUsuarios()

        Catch ex As Exception

            MessageBox.Show("CreaBitacora : " + ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Turns the company combo, grid and all action buttons on or off together. Close is not
    ''' affected.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)

        cmbEmpresa.Enabled = Valor
        dgDatos.Enabled = Valor
        btnNuevo.Enabled = Valor
        btnEditar.Enabled = Valor
        btnBorrar.Enabled = Valor
        btnExcel.Enabled = Valor

    End Sub

    Private Sub LinkLabel1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel1.Click

        Call Ejecuta_Link_Video(0)

    End Sub

    Private Sub Ejecuta_Link_Video(ByVal Secuencia As Integer)

        Try

            Dim Direc As String
            Dim Pantalla As String = Me.Name.Trim
            Dim Modulo As String = Path.GetFileName(Application.ExecutablePath)

            ' Drops the last four characters, the extension, so "APP.exe" becomes "APP". A name
            ' shorter than four characters fails and is reported by the Catch.
            Modulo = Mid(Modulo.Trim, 1, Len(Modulo.Trim) - 4)

            ' The help link is looked up by executable name, form name and sequence number.
            Direc = CLS_CATALOGOS.GetLinkURLVideo(Modulo.Trim, Pantalla.Trim, Secuencia)

            ' If no link is returned (Nothing), Trim throws and the generic error message below is
            ' shown.
            If (Direc.Trim <> String.Empty) Then
                Call System.Diagnostics.Process.Start("Iexplore.exe", Direc.Trim)
            Else
                Call MessageBox.Show("La Pantalla " & Pantalla.Trim & " no Cuenta con Video de Ayuda.", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        Catch ex As Exception

            Call MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

End Class
End Namespace
