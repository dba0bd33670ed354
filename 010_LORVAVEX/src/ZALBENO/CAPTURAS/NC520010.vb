' Windows Forms screen for browsing and maintaining a company's payment frequencies. On load it
' appends the grid's column styles and then fills the company combo with the companies tied to the
' logged-in user. Picking a company loads that company's rows into a read-only grid. Add and edit
' open NC520011, the calendar button opens NC470010 with the selected row, and delete calls
' CLS_GENERAL.BorraFrecuenciaPago and then writes a log entry. The form fields CveEmpresa,
' TipoNom, Categoria and _desTipoNom carry the current selection between these handlers, and after
' each dialog or delete the catalog is reloaded and the previously selected company is reselected.
Option Explicit On


Imports Microsoft.Win32
Imports System.Data
Namespace ZALBENO.CAPTURAS
Public Class NC520010
    Dim dtFRECUENCIAS As New DataTable
    Dim dtEMPRESA As New DataTable
    Dim bContinua As Boolean = True
    ''' <summary>
    ''' Gate for cmbEmpresa_SelectedIndexChanged. It stays False while the first TomaCatalogo binds
    ''' the combo, so binding events do not reload the grid; TomaCatalogo calls FiltraFrecuencias
    ''' itself. It is set True at the end of Load.
    ''' </summary>
    Dim lcontinua As Boolean = False
    Dim txtCurrent As TextBox
    Dim bCambio As Boolean = False
    ''' <summary>
    ''' TipoNom, _desTipoNom and Categoria are filled by TomaValor from the grid's current row. If
    ''' TomaValor finds no row, they keep whatever they held before.
    ''' </summary>
    Dim TipoNom As String
    Dim _desTipoNom As String
    Dim Categoria As String
    ''' <summary>
    ''' "A" is passed to NC520011 for a new record and "E" for an edit.
    ''' </summary>
    Dim Operacion As String
    Dim Clave_Concepto As String
    Dim _usuario As String
    Dim CveEmpresa As String
    Dim _descripcionBITA As String
    ''' <summary>
    ''' Company key saved before a dialog or delete. TomaCatalogo rebinds the combo and forces index
    ''' 0, so this value is used afterwards to reselect the same company.
    ''' </summary>
    Dim _ValorSelec As String

    Dim mFRECUENCIASPAGO As CLS_GENERAL

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

#Region "Propiedades"

    Public Property usuario() As String

        Get
            Return _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property

#End Region

#Region " Eventos "

    Private Sub NC520010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Show()
            ' Column styles are added before any data is bound, so the first FiltraFrecuencias
            ' already shows the styled columns.
            SetTableStyle_()
            SetCatalogosGenerales()
            lcontinua = True
        Catch exc As Exception
            MessageBox.Show("NC520010_Load : " & exc.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Disposing the form closes it; no separate Close call is made.
        Dispose(True)
    End Sub

#End Region

#Region "Inicializa Catalogos"

    Private Sub SetCatalogosGenerales()

        TomaCatalogo()


    End Sub

#End Region

#Region "Funciones y Procedimientos"

    Private Sub TomaCatalogo()
        Try

            ' Companies are looked up by the trimmed login. A Nothing or empty result disables
            ' every control through HabilitaDesa(False).
            dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
            If Not dtEMPRESA Is Nothing AndAlso dtEMPRESA.Rows.Count > 0 Then
                cmbEmpresa.DataSource = dtEMPRESA
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                ' Forcing index 0 is why every caller that reloads the catalog restores
                ' _ValorSelec afterwards.
                cmbEmpresa.SelectedIndex = 0
                ' Enabling everything first lets FiltraFrecuencias then disable the row-dependent
                ' buttons when the company has no rows. Reversing the order would leave those
                ' buttons enabled on an empty grid.
                HabilitaDesa(True)
                CveEmpresa = cmbEmpresa.SelectedValue
                FiltraFrecuencias()
            Else
                HabilitaDesa(False)
            End If
        Catch exc As Exception
            MessageBox.Show("TomaCatalogo : " & exc.Message)
        End Try

    End Sub

    Private Sub SetTableStyle_()
        Try
            Dim tsConceptos As DataGridTableStyle
            Dim tcTmp As DataGridTextBoxColumn

            'GENERA COLUMNAS DEL GRID DINAMICAMENTE
            'ESTO SE TIENE QUE HACER PARA TODOS LOS GRIDS QUE SE ALIMENTEN DE UNA TABLA MASTER_DETAIL
            dgDatos.AllowNavigation = True
            ' Uses the first table style already defined on the grid. If none exists, the catch
            ' reports the error and no columns are added. The columns are appended on every call,
            ' so this runs only once, from Load.
            tsConceptos = dgDatos.TableStyles.Item(0)


            tcTmp = New DataGridTextBoxColumn
            ' Each MappingName must match a column name returned by
            ' CLS_PERIODO.GetFrecuenciasPagoPfl. ExportaDataGridToExcel also reads rows through
            ' these MappingNames, in this order.
            tcTmp.MappingName = "Frecuencia"
            tcTmp.HeaderText = "Frecuencia"
            tcTmp.Alignment = HorizontalAlignment.Left
            tcTmp.Width = 70
            tsConceptos.GridColumnStyles.Add(tcTmp)

            tcTmp = New DataGridTextBoxColumn
            tcTmp.MappingName = "Categoria"
            tcTmp.HeaderText = "Categoria"
            tcTmp.Alignment = HorizontalAlignment.Left
            tcTmp.Width = 100
            tcTmp.NullText = ""
            tsConceptos.GridColumnStyles.Add(tcTmp)

            tcTmp = New DataGridTextBoxColumn
            tcTmp.MappingName = "Descripcion"
            tcTmp.HeaderText = "Descripcion"
            tcTmp.Alignment = HorizontalAlignment.Left
            tcTmp.Width = 160
            tcTmp.NullText = ""
            tsConceptos.GridColumnStyles.Add(tcTmp)

            tcTmp = New DataGridTextBoxColumn
            tcTmp.MappingName = "des_tabla"
            tcTmp.HeaderText = "Tabla ISPT"
            tcTmp.Alignment = HorizontalAlignment.Left
            tcTmp.Width = 170
            tcTmp.NullText = ""
            tsConceptos.GridColumnStyles.Add(tcTmp)

            tcTmp = New DataGridTextBoxColumn
            tcTmp.MappingName = "PeriodoActual"
            tcTmp.HeaderText = "Periodo Actual"
            tcTmp.Alignment = HorizontalAlignment.Left
            tcTmp.Width = 100
            tcTmp.NullText = ""
            tsConceptos.GridColumnStyles.Add(tcTmp)

            tcTmp = New DataGridTextBoxColumn
            tcTmp.MappingName = "TIPO"
            tcTmp.HeaderText = "Tipo Periodo"
            tcTmp.Alignment = HorizontalAlignment.Left
            tcTmp.Width = 100
            tcTmp.NullText = ""
            tsConceptos.GridColumnStyles.Add(tcTmp)

            tcTmp = New DataGridTextBoxColumn
            tcTmp.MappingName = "PeriodoInicio"
            tcTmp.HeaderText = "Periodo Inicio"
            tcTmp.Alignment = HorizontalAlignment.Left
            tcTmp.Width = 85
            tcTmp.NullText = ""
            ' The four date columns display as day/month/year, for example 05/03/2024.
            tcTmp.Format = "dd/MM/yyyy"
            tsConceptos.GridColumnStyles.Add(tcTmp)

            tcTmp = New DataGridTextBoxColumn
            tcTmp.MappingName = "PeriodoFinal"
            tcTmp.HeaderText = "Periodo Final"
            tcTmp.Alignment = HorizontalAlignment.Left
            tcTmp.Width = 85
            tcTmp.NullText = ""
            tcTmp.Format = "dd/MM/yyyy"
            tsConceptos.GridColumnStyles.Add(tcTmp)

            tcTmp = New DataGridTextBoxColumn
            tcTmp.MappingName = "CorteInicio"
            tcTmp.HeaderText = "Corte Inicio"
            tcTmp.Alignment = HorizontalAlignment.Left
            tcTmp.Width = 85
            tcTmp.NullText = ""
            tcTmp.Format = "dd/MM/yyyy"
            tsConceptos.GridColumnStyles.Add(tcTmp)

            tcTmp = New DataGridTextBoxColumn
            tcTmp.MappingName = "CorteFinal"
            tcTmp.HeaderText = "Corte Final"
            tcTmp.Alignment = HorizontalAlignment.Left
            tcTmp.Width = 85
            tcTmp.NullText = ""
            tcTmp.Format = "dd/MM/yyyy"
            tsConceptos.GridColumnStyles.Add(tcTmp)

            ' The grid is display only; changes go through the NC520011 dialog.
            tsConceptos.ReadOnly = True

        Catch exc As Exception
            MessageBox.Show("SetTableStyle_ : " & exc.Message)
        End Try
    End Sub

    Private Sub TomaValor()
        Try
            Dim row As DataRow
            Dim dt As DataTable

            ' DataSource is either the DataTable set by FiltraFrecuencias or Nothing.
            dt = dgDatos.DataSource
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                ' The BindingContext's Current gives the row under the grid's current position,
                ' which dgDatos_CurrentCellChanged keeps selected as a whole row.
                row = CType(dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current, DataRowView).Row
                ' CStr on a DBNull value throws, and the catch below reports it. A null frecuencia
                ' stops the read; a null Categoria or Descripcion is read as an empty string.
                TipoNom = CStr(row.Item("frecuencia"))
                ' ToString turns a DBNull into an empty string, so these two reads do not throw on
                ' nulls.
                Categoria = row.Item("Categoria").ToString()
                _desTipoNom = row.Item("Descripcion").ToString()
            End If
        Catch exc As Exception
            MessageBox.Show("TomaValor : " & exc.Message)
        End Try

    End Sub

    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        Dim frm As NC520011

        Operacion = "A"
        ' The company is saved before the dialog so it can be reselected after TomaCatalogo resets
        ' the combo.
        _ValorSelec = CveEmpresa.Trim
        frm = New NC520011
        frm.Operacion = Operacion.Trim
        frm.CveEmpresa = CveEmpresa.Trim
        ' A new record starts with an empty TipoNomina; the dialog is told the mode through
        ' Operacion.
        frm.TipoNomina = ""
        frm.usuario = gUSUARIO.Login
        frm.ShowDialog()
        frm.Dispose()
        ' The catalog is reloaded after the modal dialog closes so that any changes made there
        ' appear in the grid.
        TomaCatalogo()
        cmbEmpresa.SelectedValue = _ValorSelec.Trim
    End Sub

    ''' <summary>
    ''' Double-clicking the grid runs the same edit path as the button.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick
        Dim frm As NC520011

        ' DataSource is Nothing when the selected company has no rows, so there is nothing to
        ' edit.
        If dgDatos.DataSource Is Nothing Then Exit Sub
        TomaValor()
        Operacion = "E"
        _ValorSelec = CveEmpresa.Trim
        frm = New NC520011
        frm.Operacion = Operacion.Trim
        frm.CveEmpresa = CveEmpresa.Trim
        frm.DesEmpresa = cmbEmpresa.Text.Trim
        frm.TipoNomina = TipoNom.Trim
        frm.usuario = gUSUARIO.Login
        frm.ShowDialog()
        frm.Dispose()
        TomaCatalogo()
        cmbEmpresa.SelectedValue = _ValorSelec
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click

        TomaValor()

        ' A new CLS_GENERAL is created for each delete.
        mFRECUENCIASPAGO = New CLS_GENERAL

        _ValorSelec = CveEmpresa.Trim

        Try

            ' A True return means the frequency was not deleted because it has closed periods or a
            ' current payroll, so no log entry is written and the grid is not reloaded.
            If mFRECUENCIASPAGO.BorraFrecuenciaPago(CveEmpresa.Trim, TipoNom.Trim) = True Then
                MessageBox.Show("La Frecuencia de Pago tiene Periodos Cerrados o Nomina Actual, no se puede borrar.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Else
                'BITACORA
                _descripcionBITA = "CATALOGO FRECUENCIAS DE PAGO, Operacion: BORRAR"
                ' The log text is built from the company, the payroll type and its description,
                ' for example "..., Empresa: 01, Tipo Nomina: Q-Quincenal".
                _descripcionBITA &= ", Empresa: " & CveEmpresa.Trim
                _descripcionBITA &= ", Tipo Nomina: " & TipoNom.Trim & "-" & _desTipoNom.Trim
                CreaBitacora()
                MessageBox.Show("La Frecuencia de Pago sea Borrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' The current row is unselected before the grid is rebound by TomaCatalogo.
                dgDatos.UnSelect(dgDatos.CurrentRowIndex)
                TomaCatalogo()
            End If


            ' Runs on both branches, restoring the company after a reload, or reselecting it when
            ' nothing was reloaded.
            cmbEmpresa.SelectedValue = _ValorSelec.Trim

        Catch exc As Exception
            MessageBox.Show("btnBorrar_Click  : " & exc.Message)
        End Try

    End Sub

    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        ' Buttons are disabled while Excel is being filled. They are re-enabled afterwards even on
        ' failure, because the export catches its own exceptions.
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
        Dim xlApp As Object = Nothing
        Dim fila As Integer = 1
        Dim Row As DataRow
        Dim ix As Integer
        Dim i As DataGridTableStyle
        Dim c As DataGridColumnStyle
        ' Each array holds indexes 0 to 200, so at most 201 column styles fit; this grid defines
        ' 10.
        Dim ColNames(200) As String
        Dim ColMap(200) As String
        Dim cont As Integer
        Dim Texto As String


        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            ix = 0
            cont = 0
            ' Headers and mapping names are taken in table-style order, so only columns that have
            ' a style are exported.
            If Not Datos.TableStyles(0) Is Nothing Then
                i = Datos.TableStyles(0)
                'Genera los nombres de las colummnas
                For Each c In i.GridColumnStyles
                    ColNames(cont) = c.HeaderText
                    ColMap(cont) = c.MappingName
                    cont = cont + 1
                Next
            End If
            'CREA EL OBJETO DE EXCEL
            xlApp = CreateObject("Excel.Application")
            With xlApp
                'CREA UN NUEVO WORKBOOK
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' Row 1 gets the headers. With 10 styles, cells (1,1) to (1,10) are written and
                ' fila moves to 2 for the data.
                Do While (ix <= cont - 1)
                    'ESCRIBE LOS NOMBRES DE LAS COLUMAS
                    Texto = ColNames(ix)
                    .Cells(fila, ix + 1).Value = Texto
                    ix = ix + 1
                Loop
                fila = fila + 1

                'GENERA LOS DATOS
                For Each Row In CType(Datos.DataSource, DataTable).Rows
                    ix = 1
                    For ix = 0 To cont - 1
                        ' ColMap is indexed from 0 while Excel columns start at 1, hence ix + 1.
                        .Cells(fila, ix + 1).Value = Row(ColMap(ix).Trim)
                    Next
                    fila = fila + 1
                Next


                ' Excel is made visible only after all cells are written. The workbook stays open
                ' for the user, since Quit is never called.
                xlApp.Visible = True
            End With
        Catch exc As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & exc.Message)
        Finally
            If Not xlApp Is Nothing Then
                ' Only the COM reference held by this method is released in Finally; the Excel
                ' instance itself keeps running.
                If System.Runtime.InteropServices.Marshal.IsComObject(xlApp) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
            End If
        End Try
    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim cellActual As DataGridCell
        ' Whatever cell is clicked, the current cell is moved to column 0 and the whole row is
        ' selected, so the grid behaves as a row picker.
        cellActual.RowNumber = dgDatos.CurrentRowIndex
        cellActual.ColumnNumber = 0
        dgDatos.CurrentCell = cellActual
        dgDatos.Select(cellActual.RowNumber)


    End Sub

    Private Sub btnCalendario_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalendario.Click
        Dim frm As NC470010

        TomaValor()
        _ValorSelec = CveEmpresa.Trim()
        frm = New NC470010
        frm.TipoNomina = TipoNom.Trim
        ' The calendar form receives the user's initials, while NC520011 receives the login.
        frm.usuario = gUSUARIO.Iniciales
        frm.CveEmpresa = CveEmpresa.Trim
        frm.Categoria = Categoria.Trim

        frm.ShowDialog()
        frm.Dispose()
        cmbEmpresa.SelectedValue = _ValorSelec.Trim
    End Sub

    Private Sub FiltraFrecuencias()
        Try
            ' The key is read again from the combo, because this method also runs from the
            ' SelectedIndexChanged handler.
            CveEmpresa = cmbEmpresa.SelectedValue
            ' Rows are filtered by both the company and the user's login.
            dtFRECUENCIAS = CLS_PERIODO.GetFrecuenciasPagoPfl(CveEmpresa.Trim, gUSUARIO.Login.Trim)
            If Not dtFRECUENCIAS Is Nothing AndAlso dtFRECUENCIAS.Rows.Count > 0 Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dtFRECUENCIAS
                ' The first row is selected so that TomaValor has a current row right after
                ' binding.
                dgDatos.Select(0)
                btnEditar.Enabled = True
                btnBorrar.Enabled = True
                btnExcel.Enabled = True
                btnCalendario.Enabled = True
            Else
                ' With no rows, the grid is unbound and only New stays usable among the
                ' row-dependent actions.
                dgDatos.Enabled = False
                dgDatos.DataSource = Nothing
                btnEditar.Enabled = False
                btnBorrar.Enabled = False
                btnExcel.Enabled = False
                btnCalendario.Enabled = False
            End If

        Catch exc As Exception
            MessageBox.Show("FiltraFrecuencias : " & exc.Message)
        End Try
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' The handler is ignored until Load finishes; after that, a reload through TomaCatalogo
        ' can also fire it.
        If lcontinua = True Then
            FiltraFrecuencias()
        End If

    End Sub

    Private Sub CreaBitacora()

        Try

            Dim mBitacora As New CLS_PARAMETROS
            ' The description is cut to its first 2000 characters before it is stored.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            mBitacora.Bita_Fecha = Now.Date
            ' The time is stored separately as 24-hour text, for example 14:05:09.
            mBitacora.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            mBitacora.Bita_Usuario = gUSUARIO.Login.Trim
            ' Records the executable path and this form's name as where the action ran.
            mBitacora.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            mBitacora.Bita_Descripcion = _descripcionBITA
            ' The machine name comes from the COMPUTERNAME environment variable.
            mBitacora.Bita_NombrePc = Environ("COMPUTERNAME")
            mBitacora.InsertBitacoraUsuarios()

        Catch exc As Exception
            MessageBox.Show("CreaBitacora : " & exc.Message)
        End Try


    End Sub

    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        dgDatos.Enabled = Valor
        btnNuevo.Enabled = Valor
        btnEditar.Enabled = Valor
        btnBorrar.Enabled = Valor
        btnExcel.Enabled = Valor
        btnCalendario.Enabled = Valor
    End Sub

    Private Sub LinkLabel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkLabel1.Click
        ' Sequence 0 selects which help link is requested for this screen.
        Ejecuta_Link_Video(0)
    End Sub

    Private Sub Ejecuta_Link_Video(ByVal Secuencia As Integer)
        Try
            Dim Forma As String
            Dim Ejecuta As String
            Dim Mensaje As String

            'Obtenemos el nombre de la pantalla
            'La mandamos traer de nuestro catalogo de links por pantalla
            'y mientras ejecutamos la pantalla de Internet EXPLORER con la URL indicada
            Forma = Me.Name.Trim
            Ejecuta = System.IO.Path.GetFileName(Application.ExecutablePath)
            ' The last four characters are removed from the executable name, so "Nomina.exe"
            ' becomes "Nomina". The lookup key is this name together with the form name.
            Ejecuta = Mid(Ejecuta.Trim, 1, Len(Ejecuta.Trim) - 4)
            Mensaje = CLS_CATALOGOS.GetLinkURLVideo(Ejecuta.Trim, Forma.Trim, Secuencia)
            ' An empty result means no help video is registered for this screen. Any exception
            ' ends in the generic error message below.
            If Not Mensaje.Trim = String.Empty Then
                'Buscamos el link para video de la presente aplicación
                System.Diagnostics.Process.Start("Iexplore.exe", Mensaje.Trim)
            Else
                MessageBox.Show("La Pantalla " & Forma.Trim & " no Cuenta con Video de Ayuda.", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch exc As Exception
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

End Class
End Namespace
