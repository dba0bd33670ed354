Imports LORVAVEX.PROCNASA.Funciones

Namespace ESPIRIT.CAPTURAS
''' <summary>
''' Screen that looks up a worker by key or by name and shows the worker's data and histories. Built
''' with a key, it shows only that worker and cannot change to another.
''' </summary>
Public Class NC360011
    Private mTRABAJADOR As CLS_TRABAJADOR
    'Controles para las consultas
    Private mPUESTOsHISTRIAL As CTRL_PUESTOS
    Private mDEPTOsHISTRIAL As CTRL_DEPTOS
    Private mSUCURSALsHISTRIAL As CTRL_SUCURSALES

    'DataTables para Jerarquías
    Private dtTRABAJADORES As DataTable
    Private dtHISTSUCURSALES As DataTable
    Private dtHISTDEPTOS As DataTable
    Private dtHISTPUESTOS As DataTable

    'Variables
    Private _CLAVE_TRABAJADOR As String
    Private _FILTRO_EMPRESA As String
    Private _FILTRO_DEPTO As String
    ''' <summary>
    ''' Set to False while the name search is open, so the LostFocus raised when the search takes
    ''' focus does not validate the half-typed key.
    ''' </summary>
    Private lContinua As Boolean = True

    'Constructores
    Public Sub New()
        MyBase.New()
        'Llamada necesaria para el diseñador.
        InitializeComponent()
        'Inicializamos variables
        _CLAVE_TRABAJADOR = ""
    End Sub
    ''' <summary>
    ''' The key given here puts the form in read-only mode when it loads.
    ''' </summary>
    Public Sub New(ByVal ClaveTrabajador As String)
        MyBase.New()
        'Llamada necesaria para el diseñador.
        InitializeComponent()
        'Inicializamos variables
        _CLAVE_TRABAJADOR = ClaveTrabajador
    End Sub
    'Propiedades
    Public Property ClaveTrabajador() As String
        Get
            Return _CLAVE_TRABAJADOR
        End Get
        Set(ByVal Value As String)
            _CLAVE_TRABAJADOR = Value
        End Set
    End Property
    Public Property FiltroEmpresa() As String
        Get
            Return _FILTRO_EMPRESA
        End Get
        Set(ByVal Value As String)
            _FILTRO_EMPRESA = Value
        End Set
    End Property
    Public Property FiltroDepto() As String
        Get
            Return _FILTRO_DEPTO
        End Get
        Set(ByVal Value As String)
            _FILTRO_DEPTO = Value
        End Set
    End Property

    Private Sub NC360011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Limpiar los textboxs y controles para no tener ningú Item seleccionado en ese
        'instante.
        LimpiaCampos()
        'Contruimos los datatables GLOBALES
        SetCatalogosGenerales()

        'Creamos el objeto del trabajador
        mTRABAJADOR = New CLS_TRABAJADOR

        'Primero creamos los Historiales
        'Creamos su tableStyle
        SetTableStyleHistSucursales_()
        SetTableStyleHistDeptos_()
        ' With a fixed key the worker is loaded at once, and the key box and Aceptar are turned
        ' off, so the form cannot move to another worker.
        If _CLAVE_TRABAJADOR.Trim <> String.Empty Then
            'Buscamos por la clave recibida
            mTRABAJADOR.Clave = _CLAVE_TRABAJADOR
            ' mTRABAJADOR.Clave must be set before the history tables and controls below are
            ' built, because they all read from this same object.
            LoadTrabajador(_CLAVE_TRABAJADOR)
            txtClaveTrabajador.Enabled = False
            txtClaveTrabajador.BackColor = Color.White
            btnGrabar.Enabled = False
            btnCancelar.Text = "      &Cerrar"
        Else
            'Para que no reinicialice los combos
            mTRABAJADOR.Clave = "xxx"
        End If

        'Contruimos los datatables que dependende de la claveTrabajador
        SetCatalogoSucursales_()
        SetCatalogoDepartamentos_()

        'Historial de Puestos
        mPUESTOsHISTRIAL = New CTRL_PUESTOS(mTRABAJADOR)
        mPUESTOsHISTRIAL.EnableControles = True
        ' FiltroEmpresa and FiltroDepto must be assigned before the form is shown. They are
        ' trimmed here without a Nothing check.
        mPUESTOsHISTRIAL.FiltroEmpresa = FiltroEmpresa.Trim
        mPUESTOsHISTRIAL.FiltroDepto = FiltroDepto.Trim
        tpHistorialPuestos.Controls.Add(mPUESTOsHISTRIAL)

        'Historial de Departamentos
        mDEPTOsHISTRIAL = New CTRL_DEPTOS(mTRABAJADOR)
        mDEPTOsHISTRIAL.EnableControles = True
        mDEPTOsHISTRIAL.FiltroEmpresa = FiltroEmpresa.Trim
        tpHistorialDeptos.Controls.Add(mDEPTOsHISTRIAL)

        'Historial de Sucursales
        mSUCURSALsHISTRIAL = New CTRL_SUCURSALES(mTRABAJADOR)
        mSUCURSALsHISTRIAL.EnableControles = True
        mSUCURSALsHISTRIAL.FiltroEmpresa = FiltroEmpresa.Trim
        tpHistorialSucursales.Controls.Add(mSUCURSALsHISTRIAL)

        Cursor.Current = Cursors.Default
    End Sub

    Private Sub NC360011_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' KeyPreview is on, so Enter moves to the next control like Tab wherever the focus is.
        If e.KeyCode = Keys.Enter Then 'ENTER
            ProcessTabKey(True)
        End If
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        'Permitir salir
        Me.Close()
        If Not Me.Modal Then Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Aceptar saves nothing. It only clears the screen for the next lookup.
    ''' </summary>
    Private Sub btnGrabar_Click(ByVal myObject As System.Object, ByVal myEventArgs As System.EventArgs) Handles btnGrabar.Click
        LimpiaCampos()
        txtClaveTrabajador.Focus()
    End Sub

#Region "Controles TXT"
    Private Sub txtClaveTrabajador_GotFocus(ByVal myObject As System.Object, ByVal myEventArgs As System.EventArgs) Handles txtClaveTrabajador.GotFocus
        sbpMensaje.Text = "<F4>Busqueda por Nombre"
    End Sub

    Private Sub txtClaveTrabajador_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveTrabajador.KeyDown
        If e.KeyCode = Keys.F4 Then       'F4
            ' lContinua goes back to True only after the search closes. The key it fills in is
            ' checked on the next LostFocus.
            lContinua = False
            ayudaTrabajadoresByNombre_()
            lContinua = True
        End If
    End Sub

    Private Sub txtClaveTrabajador_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.DoubleClick
        lContinua = False
        ayudaTrabajadoresByNombre_()
        lContinua = True
    End Sub

    Private Sub txtClaveTrabajador_LostFocus(ByVal myObject As System.Object, ByVal myEventArgs As System.EventArgs) Handles txtClaveTrabajador.LostFocus
        Try
            'Revisar si tiene un valor
            If lContinua AndAlso txtClaveTrabajador.Text.Trim <> String.Empty Then
                sbpMensaje.Text = ""
                ' Single quotes are doubled so the key stays one literal in the Select expression.
                ' For example, AB'1 becomes 'AB''1'. Only keys in dtTRABAJADORES are accepted.
                If dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & txtClaveTrabajador.Text.Trim.Replace("'", "''") & "'").Length > 0 Then 'Existe
                    'Cargar los datos requeridos
                    LoadTrabajador(txtClaveTrabajador.Text.Trim)
                    'Actualizamos el Historial de Trabajador
                    If txtClaveTrabajador.Text <> txtClaveTrabajador.Tag Then
                        ' Tag holds the last key loaded, so the histories are rebuilt only when
                        ' the key changes.
                        SetCatalogoSucursales_()
                        SetCatalogoDepartamentos_()
                        'Recargamos solo si son diferentes
                        mPUESTOsHISTRIAL.ShowDatos()
                    End If
                    txtClaveTrabajador.Tag = txtClaveTrabajador.Text.Trim
                Else 'No existe
                    ' An unknown key is cleared and the focus goes back to the box.
                    MessageBox.Show("Clave del Trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    txtClaveTrabajador.Text = ""
                    txtClaveTrabajador.Focus()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_LostFocus : " & ex.Message)
        End Try
    End Sub
#End Region

    '######## MÉTODOS PARA LA INFORMACIÓN DE HISTORIALES ########

    Private Sub SetCatalogosGenerales()
        ' This list is read once per load. It is filtered by company and by the fixed key, and it
        ' feeds both key checking and the name search.
        dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresTodosEmpresaPflByTrabajador(_FILTRO_EMPRESA.Trim, _CLAVE_TRABAJADOR.Trim)
    End Sub

    ''' <summary>
    ''' Método para llenar el datatable de Historial de Sucursales
    ''' </summary>
    ''' <remarks>
    ''' Utiliza el método GetHistorialSucursalesEmp de Trabajador
    ''' </remarks>
    Private Sub SetCatalogoSucursales_()
        Try
            'Seteamos el Catalogo
            dtHISTSUCURSALES = mTRABAJADOR.GetHistorialSucursalesEmp
            ' The grid applies tsSucursales only to a table with this name, and the style maps the
            ' name SUCURSALES.
            dtHISTSUCURSALES.TableName = "SUCURSALES"
            ' Stops the grid from showing an empty row for new entries.
            dtHISTSUCURSALES.DefaultView.AllowNew = False
            'Seteamos la fuente de datos DataGrid
            dgHistSucursales.DataSource = Nothing
            ' The old source is released before the new table is bound.
            dgHistSucursales.DataSource = dtHISTSUCURSALES
            'Seleccionamos el primer renglón del grid
            If dtHISTSUCURSALES.Rows.Count > 0 Then
                dgHistSucursales.Select(0)
            End If
        Catch ex As Exception
            MessageBox.Show("SetCatalogoSucursales : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Método para llenar el datatable de Historial de Departamentos
    ''' </summary>
    ''' <remarks>
    ''' Utiliza el método GetHistorialDepartamentosEmp de Trabajador
    ''' </remarks>
    Private Sub SetCatalogoDepartamentos_()
        Try
            'Seteamos el Catalogo
            dtHISTDEPTOS = mTRABAJADOR.GetHistorialDepartamentosEmp
            dtHISTDEPTOS.TableName = "DEPTOS"
            dtHISTDEPTOS.DefaultView.AllowNew = False
            'Seteamos la fuente de datos DataGrid
            dgHistDeptos.DataSource = Nothing
            dgHistDeptos.DataSource = dtHISTDEPTOS
            'Seleccionamos el primer renglón del grid
            If dtHISTDEPTOS.Rows.Count > 0 Then
                dgHistDeptos.Select(0)
            End If
        Catch ex As Exception
            MessageBox.Show("SetCatalogoDepartamentos : " & ex.Message)
        End Try
    End Sub

    Private Sub SetTableStyleHistSucursales_()
        Dim nTextos As New DataGridTextBoxColumn
        Try
            'Aquí introducimos las columnas del Historial
            Dim myGridStyle As DataGridTableStyle = dgHistSucursales.TableStyles(0)
            myGridStyle.MappingName = "SUCURSALES"
            'Creamos la columna del ID
            nTextos = New DataGridTextBoxColumn
            nTextos.MappingName = "ID"
            nTextos.HeaderText = "ID"
            ' A width of 0 keeps the ID column mapped but hidden.
            nTextos.Width = 0
            myGridStyle.GridColumnStyles.Add(nTextos)
            'Creamos la columna de la Fecha del Cambio
            nTextos = New DataGridTextBoxColumn
            nTextos.MappingName = "fecha_cambio"
            nTextos.HeaderText = "Fecha"
            nTextos.Alignment = HorizontalAlignment.Center
            nTextos.Width = 100
            nTextos.NullText = ""
            ' The day comes first. Null dates show as blank.
            nTextos.Format = "dd/MM/yyyy"
            myGridStyle.GridColumnStyles.Add(nTextos)
            'Creamos la columna de la Clave de la Sucursal
            nTextos = New DataGridTextBoxColumn
            nTextos.MappingName = "CLAVE_SUCURSAL"
            nTextos.HeaderText = "Clave"
            nTextos.Alignment = HorizontalAlignment.Left
            nTextos.Width = 80
            nTextos.NullText = ""
            myGridStyle.GridColumnStyles.Add(nTextos)
            'Creamos la columna del nombre de la Sucursal
            nTextos = New DataGridTextBoxColumn
            nTextos.MappingName = "nombre_sucursal"
            nTextos.HeaderText = "Sucursal"
            nTextos.Alignment = HorizontalAlignment.Left
            nTextos.Width = 550
            nTextos.NullText = ""
            myGridStyle.GridColumnStyles.Add(nTextos)
            'Ajustes para el datagrid
            myGridStyle.ReadOnly = True
            myGridStyle.RowHeadersVisible = False
            ' Sorting is off, so rows stay in the order they came from the source.
            myGridStyle.AllowSorting = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyleSucursal_ : " + ex.Message)
        End Try
    End Sub

    Private Sub SetTableStyleHistDeptos_()
        Dim nTextos As New DataGridTextBoxColumn
        Try
            'Aquí introducimos las columnas del Historial
            Dim myGridStyle As DataGridTableStyle = dgHistDeptos.TableStyles(0)
            ' Columns are appended, so this must run only once.
            myGridStyle.MappingName = "Deptos"
            'Creamos la columna del ID
            nTextos = New DataGridTextBoxColumn
            nTextos.MappingName = "ID"
            nTextos.HeaderText = "ID"
            nTextos.Width = 0
            myGridStyle.GridColumnStyles.Add(nTextos)
            'Creamos la columna de la Fecha del Cambio
            nTextos = New DataGridTextBoxColumn
            nTextos.MappingName = "Fecha_Cambio"
            nTextos.HeaderText = "Fecha"
            nTextos.Alignment = HorizontalAlignment.Center
            nTextos.Width = 100
            nTextos.NullText = ""
            nTextos.Format = "dd/MM/yyyy"
            myGridStyle.GridColumnStyles.Add(nTextos)
            'Creamos la columna de la Clave del Departamento
            nTextos = New DataGridTextBoxColumn
            nTextos.MappingName = "Clave_Depto"
            nTextos.HeaderText = "Clave"
            nTextos.Alignment = HorizontalAlignment.Left
            nTextos.Width = 80
            nTextos.NullText = ""
            myGridStyle.GridColumnStyles.Add(nTextos)
            'Creamos la columna del nombre del Departamento
            nTextos = New DataGridTextBoxColumn
            nTextos.MappingName = "Nombre_Depto"
            nTextos.HeaderText = "Departamento"
            nTextos.Alignment = HorizontalAlignment.Left
            nTextos.Width = 550
            nTextos.NullText = ""
            myGridStyle.GridColumnStyles.Add(nTextos)
            'Ajustes para el datagrid
            myGridStyle.ReadOnly = True
            myGridStyle.RowHeadersVisible = False
            myGridStyle.AllowSorting = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyleHistDeptos_ : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' An empty key clears the filter and shows every row. After filtering, the last row of the
    ''' view is selected.
    ''' </summary>
    Private Sub SetViewHistSucursales_(ByVal ClaveTrabajador As String)
        Dim Filtro As String
        Dim RowPos As Integer

        'Sin clave se muestran todos los datos
        If (ClaveTrabajador = "") Then
            Filtro = ""
        Else
            Filtro = "CLAVE_TRABAJADOR='" & ClaveTrabajador.Trim.Replace("'", "''") & "'"
        End If
        ' The key is quoted the same way as in the lookup. A key of AB'1 becomes AB''1.
        dtHISTSUCURSALES.DefaultView.RowFilter = Filtro
        RowPos = dtHISTSUCURSALES.DefaultView.Count

        If RowPos > 0 Then 'mandamos llamar al grid
            dgHistSucursales.Select(RowPos - 1)
        End If
    End Sub

    Private Sub SetViewHistDeptos_(ByVal ClaveTrabajador As String)
        Dim Filtro As String
        Dim RowPos As Integer

        'Sin clave se muestran todos los datos
        If (ClaveTrabajador = "") Then
            Filtro = ""
        Else
            Filtro = "CLAVE_TRABAJADOR='" & ClaveTrabajador.Trim.Replace("'", "''") & "'"
        End If
        dtHISTDEPTOS.DefaultView.RowFilter = Filtro
        RowPos = dtHISTDEPTOS.DefaultView.Count

        If RowPos > 0 Then 'mandamos llamar al grid
            dgHistDeptos.Select(RowPos - 1)
        End If
    End Sub

    Private Sub LoadTrabajador(ByVal ClaveTrabajador As String)
        Try
            ' Setting the key here also changes the worker seen by the history controls, which
            ' share this object.
            mTRABAJADOR.Clave = ClaveTrabajador
            mTRABAJADOR.LoadKardexBasico()
            With mTRABAJADOR
                ' The box shows the key as stored on the worker, not as typed.
                txtClaveTrabajador.Text = .Clave
                lblPaterno.Text = .Paterno
                lblMaterno.Text = .Materno
                lblNombre.Text = .Nombre
                ' #12:00:00 AM# is the default Date value, meaning no hire date was set. In that
                ' case the hire label shows FechaIngreso and the rehire label stays blank.
                ' Otherwise the hire label shows FechaAlta and the rehire label shows
                ' FechaIngreso.
                lblFechaAlta.Text = IIf(.FechaAlta = #12:00:00 AM#, .FechaIngreso.ToShortDateString, .FechaAlta.ToShortDateString)
                'Si la fecha de alta no es nula busca la fecha de Reingreso
                lblFechaIngreso.Text = IIf(.FechaAlta = #12:00:00 AM#, "", .FechaIngreso.ToShortDateString)
                'Cargamos el estatus con una imagen 
                picEstatusActivo.Visible = .Activo
                ' Only one of the two status icons is visible at a time. Both sit in the same
                ' spot.
                picEstatusInactivo.Visible = Not .Activo
                'Seteamos la foto
                picFoto.Image = .GetFotografia()
            End With
        Catch ex As Exception
            MessageBox.Show("LoadTrabajador_ : " + ex.Message)
        End Try
    End Sub

    Private Sub ayudaTrabajadores_()
        Try
            Dim Row As DataRow
            Row = ayudaF4x_(dtTRABAJADORES, txtClaveTrabajador.Text, "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            If Not (Row Is Nothing) Then 'Sí es nulo significa eque no seleccionó ninguna fila, osea que no cambió la clave
                txtClaveTrabajador.Text = Row("CLAVE_TRABAJADOR")
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " + ex.Message)
        End Try
    End Sub

    Private Sub LimpiaCampos()
        'Textos y combos
        txtClaveTrabajador.Text = ""
        ' Clearing Tag makes the next lookup rebuild the histories, even for the same key.
        txtClaveTrabajador.Tag = ""
        lblPaterno.Text = ""
        lblMaterno.Text = ""
        lblNombre.Text = ""
        lblFechaAlta.Text = ""
        lblFechaIngreso.Text = ""

        'Ponemos false el estatus del trabajador
        picEstatusActivo.Visible = False
        picEstatusInactivo.Visible = False

        'Foto
        picFoto.Image = Nothing

        'Historial de Sucursales
        If Not (dtHISTSUCURSALES Is Nothing) Then
            ' Clear removes the rows but keeps the table bound to its grid.
            dtHISTSUCURSALES.Clear()
        End If

        'Historial de Departamentos
        If Not (dtHISTDEPTOS Is Nothing) Then
            dtHISTDEPTOS.Clear()
        End If

        'Historial de Puestos
        If Not (dtHISTPUESTOS Is Nothing) Then
            dtHISTPUESTOS.Clear()
        End If

        'Los controles que dependende de Trabajador
        If Not (mPUESTOsHISTRIAL Is Nothing) Then
            mPUESTOsHISTRIAL.ClearDatos()
        End If
    End Sub

    Private Sub ayudaTrabajadoresByNombre_()
        Try
            Dim Row As DataRow
            Row = ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            If Not (Row Is Nothing) Then 'Sí es nulo significa eque no seleccionó ninguna fila, osea que no cambió la clave
                ' The chosen key is trimmed before it goes into the box, so it matches the trimmed
                ' text used by the lookup.
                txtClaveTrabajador.Text = Trim(Row("CLAVE_TRABAJADOR"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " + ex.Message)
        End Try
    End Sub
End Class
End Namespace
