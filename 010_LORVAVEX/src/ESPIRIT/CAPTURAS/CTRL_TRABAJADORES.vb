' Provides a user control for picking one worker. The user narrows the list by group, company,
' branch and status, filters it by key or by name, and confirms. Load fills the group combo;
' FiltraPorGrupo then fills companies, FiltraPorEmpresa fills branches, and GetTrabajadores_ loads
' the workers into dtTRABAJADORES and the grid. The key box, the name box and the status combo
' only change that table's DataView row filter and do not query again. On Aceptar or a grid
' double-click, returnValueSelected_ stores the chosen key in ClaveTrabajador,
' GetTrabajadorenLinea checks the record's lock, and AceptarClick is raised only when no user
' holds the record.
Imports LORVAVEX.PROCNASA
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.CLS_TRABAJADOR
Imports LORVAVEX.ESPIRIT.CLIENTE.CLS_GENERA_PROCESO
Namespace ESPIRIT.CAPTURAS
''' <summary>
''' The host sets Filtro and Operacion before the control loads, handles AceptarClick, and reads
''' ClaveTrabajador there. ClaveTrabajador is empty when the selection was rejected.
''' </summary>
Public Class CTRL_TRABAJADORES
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region
    ''' <summary>
    ''' contadore and MiContar hold the number of spaces in the name box. Contar writes MiContar,
    ''' and txtnomcomp_TextChanged1 copies it into contadore to choose how many words to match.
    ''' </summary>
    Private contadore As Integer
    Private MiContar As Integer
    ''' <summary>
    ''' Apalabra2 to Apalabra4 hold the second to fourth words of the name filter. They keep their
    ''' old values when the text has fewer words, but only the words that the current count selects
    ''' are put into the filter.
    ''' </summary>
    Private Apalabra2 As String
    Private Apalabra3 As String
    Private Apalabra4 As String
    ''' <summary>
    ''' FiltroEmpresa and FiltroSucursal are the keys the combos held at the last load.
    ''' FiltroEmpresa is also the company that the lock check and the parameter load use.
    ''' </summary>
    Private FiltroEmpresa As String
    Private FiltroSucursal As String
    Private FiltroGrupo As String
    Private lContinua As Boolean = True
    ''' <summary>
    ''' Stays False until the first group loads workers. While it is False, the company, branch and
    ''' status combos ignore their SelectedIndexChanged events, so the initial fill runs each step
    ''' once through explicit calls.
    ''' </summary>
    Private lContinua2 As Boolean = False
    ''' <summary>
    ''' Set by ayudaTrabajadoresByNombre_: False when a row was picked and the lookup finished, True
    ''' when the search was closed without a row or threw. The F4 and double-click paths read it.
    ''' </summary>
    Private lCancelar As Boolean = False
    ''' <summary>
    ''' Kept False until the group combo is bound and positioned. This stops binding from firing
    ''' FiltraPorGrupo through cmbGrupo_SelectedIndexChanged before Load calls it explicitly.
    ''' </summary>
    Private FGrupos As Boolean = False

    ''' <summary>
    ''' Holds the rows of the current company, branch and status. The grid binds to it, and its
    ''' DefaultView.RowFilter carries every text and status filter. GetTrabajadores_ replaces it on
    ''' each load.
    ''' </summary>
    Private dtTRABAJADORES As DataTable
    Private dtNUMEMPLEADOS As DataTable
    Private dtCOMPANIAS As DataTable
    Private dtSUCURSALES As DataTable
    Private dtGRUPOS As DataTable
    ''' <summary>
    ''' Raised only after the chosen worker's lock row shows ENLINEA false. Handlers read
    ''' ClaveTrabajador, which is empty when the finiquito check rejected the worker.
    ''' </summary>
    Public Event AceptarClick(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' When 0, the status combo is shown and starts at its first entry. Any other value picks that
    ''' index, capped at the last entry. When the value is 2, the open-finiquito check in
    ''' returnValueSelected_ also runs.
    ''' </summary>
    Public _filtro As Integer
    ''' <summary>
    ''' The selected worker's key, written by returnValueSelected_ and exposed as ClaveTrabajador.
    ''' </summary>
    Private _CLAVE_TRABAJADOR As String
    ''' <summary>
    ''' Sent unchanged as the option argument of GetTrabajadorenLinea when the lock is checked.
    ''' </summary>
    Private _Operacion As String

    Public Property Filtro() As Integer
        Get
            Return Me._filtro
        End Get
        Set(ByVal Value As Integer)
            Me._filtro = Value
        End Set
    End Property
    Public Property ClaveTrabajador() As String
        Get
            Return Me._CLAVE_TRABAJADOR
        End Get
        Set(ByVal Value As String)
            Me._CLAVE_TRABAJADOR = Value
        End Set
    End Property
    Public Property Operacion() As String
        Get
            Return Me._Operacion
        End Get
        Set(ByVal Value As String)
            Me._Operacion = Value
        End Set
    End Property

    Private mCATALOGOS As CLS_CATALOGOS
    'Variable para recuperar las caracteristicas del perfil del usuario
    Private _ReqAcceso As Boolean
    Private _ReqModifica As Boolean
    ''' <summary>
    ''' Holds the first row that GetTrabajadorenLinea returns. The _ABC fields copy its company,
    ''' worker, user, option and ENLINEA flag for the busy message.
    ''' </summary>
    Private dtTRABABC As DataTable
    Private _ABCcveemp As String
    Private _ABCcvetra As String
    Private _ABCusuario As String
    Private _ABCopcion As String
    Private _ABCenLinea As Boolean

    ''' <summary>
    ''' The profile and status combo must be ready before the groups load, because FiltraPorGrupo
    ''' picks a status index and GetTrabajadores_ sends the status text to the query. The table
    ''' style must exist before the grid is first bound. With no groups, every input stays disabled.
    ''' </summary>
    Private Sub CTRL_TRABAJADORES_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mCATALOGOS = New CLS_CATALOGOS
        LlenaComboFiltro()
        lblNombre.Text = ""
        SetTableStyle_()

        dtGRUPOS = CLS_CATALOGOS.GetCatalogoGrupo("")
        If Not dtGRUPOS Is Nothing AndAlso dtGRUPOS.Rows.Count > 0 Then
            cmbGrupo.Enabled = True
            cmbGrupo.DataSource = dtGRUPOS
            cmbGrupo.DisplayMember = "DESCRIPCION"
            cmbGrupo.ValueMember = "CLAVE"
            ' Setting the index before FGrupos becomes True keeps cmbGrupo_SelectedIndexChanged
            ' from running FiltraPorGrupo a second time.
            cmbGrupo.SelectedIndex = 0
            FGrupos = True
            HabilitaDesa(True)
            FiltraPorGrupo()
        Else
            HabilitaDesa(False)
            FGrupos = False
        End If

    End Sub
    ''' <summary>
    ''' Turns the group, company and branch combos, the key box, the grid and Aceptar on or off
    ''' together. It does not touch the status combo or the name box.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbGrupo.Enabled = Valor
        cmbEmpresa.Enabled = Valor
        cmbSucursales.Enabled = Valor
        txtClave.Enabled = Valor
        dgDatos.Enabled = Valor
        btnAceptar.Enabled = Valor
    End Sub
    ''' <summary>
    ''' Reads the user's profile through mCATALOGOS. Because it clears the combo's items, it must
    ''' run before any status index is chosen.
    ''' </summary>
    Private Sub LlenaComboFiltro()
        'Tomando los datos del perfil
        mCATALOGOS.GetPropiedadesPerfilUsuario(gUSUARIO.Login.Trim)
        _ReqAcceso = IIf(mCATALOGOS.Perfil_ReqAcceso.Trim = "SI", True, False)
        _ReqModifica = IIf(mCATALOGOS.Perfil_ReqModifica.Trim = "SI", True, False)

        Me.cmbReFiltro.Items.Clear()
        ' sino tiene permiso para los trabajadores que no son requisición, solo podra ver la requisición
        If _ReqAcceso Then
            Me.cmbReFiltro.Items.Add("REQUISICION")
        Else
            Me.cmbReFiltro.Items.Add("TODOS")
            Me.cmbReFiltro.Items.Add("ACTIVOS")
            Me.cmbReFiltro.Items.Add("INACTIVOS")
        End If
    End Sub
    ''' <summary>
    ''' Reloads the companies that the user's profile allows in the selected group, then fills the
    ''' branches and the workers of the first company. With no company, it clears the dependent
    ''' combos, disables the inputs, sets the four counters to zero and drops lContinua2, so later
    ''' combo events do nothing.
    ''' </summary>
    Private Sub FiltraPorGrupo()
        FiltroGrupo = CStr(cmbGrupo.SelectedValue)
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasByGrupoPfl(gUSUARIO.Login.Trim, FiltroGrupo.Trim, "")
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.Enabled = True
            ' Once lContinua2 is True, rebinding here also fires cmbEmpresa_SelectedIndexChanged,
            ' and the branch combo's rebinding fires a worker load. The explicit calls below then
            ' repeat those steps.
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "descripcion_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            FiltraPorEmpresa()
            cmbReFiltro.Enabled = True
            txtClave.Enabled = True
            btnAceptar.Enabled = True
            If _filtro = 0 Then
                cmbReFiltro.Visible = True
                cmbReFiltro.SelectedIndex = 0
                Label5.Visible = True
            Else
                cmbReFiltro.SelectedIndex = Math.Min(_filtro, cmbReFiltro.Items.Count - 1)
            End If
            ' The status index must be set first, because the query takes the combo's text as the
            ' status argument.
            GetTrabajadores_()
            lContinua2 = True

            txtClave.Focus()
        Else
            lContinua2 = False
            cmbEmpresa.DataSource = Nothing
            cmbEmpresa.Enabled = False
            cmbSucursales.DataSource = Nothing
            cmbSucursales.Enabled = False
            cmbReFiltro.Enabled = False
            Label5.Enabled = False
            txtClave.Enabled = False
            btnAceptar.Enabled = False
            Me.dgDatos.Enabled = False
            Me.dgDatos.DataSource = Nothing
            lblTotal.Text = "Empleados : " &
                                  "0"
            lblActivos.Text = "Activos : " &
                                  "0"
            lblInactivos.Text = "Inactivos : " &
                                  "0"
            lblrequisicion.Text = "Requisicion : " &
                                  "0"
        End If
    End Sub
    Private Sub CTRL_TRABAJADORES_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
    End Sub

    Private Sub CTRL_TRABAJADORES_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed

    End Sub

    Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus

    End Sub

    ''' <summary>
    ''' F4 in the key box opens the search by name, as a double-click does.
    ''' </summary>
    Private Sub txtClave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaTrabajadoresByNombre_()
            lContinua = True
            If Not lCancelar Then
                ' F4 and double-click open the search by name and then act as Aceptar unless the
                ' search set lCancelar. The search sets lCancelar when it is cancelled or fails.
                btnAceptar_Click(sender, New System.EventArgs)
            End If
        End If
    End Sub

    Private Sub txtClave_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.DoubleClick
        lContinua = False
        ayudaTrabajadoresByNombre_()
        lContinua = True
        If Not lCancelar Then
            btnAceptar_Click(sender, New System.EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Combines a substring match on the key with the status condition. With ACTIVOS and the text
    ''' 12, the filter is (CLAVE_TRABAJADOR LIKE '%12%') and (REQUISICION = 'NO') AND (vigente='SI'
    ''' OR vigente='Si'). Quotes in the text are doubled so they stay inside the literal. Empty text
    ''' leaves only the status condition.
    ''' </summary>
    Private Sub txtClave_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
        Dim lcFiltro As String

        If cmbReFiltro.Text.Trim = "ACTIVOS" Then
            lcFiltro = "(REQUISICION = 'NO') AND (vigente='SI' OR vigente='Si')"
        ElseIf cmbReFiltro.Text.Trim = "INACTIVOS" Then
            lcFiltro = "(REQUISICION = 'NO') AND (vigente='NO' OR vigente='No')"
        ElseIf cmbReFiltro.Text.Trim = "REQUISICION" Then
            lcFiltro = "(REQUISICION = 'SI')"
        Else
            lcFiltro = ""
        End If

        If txtClave.Text.Trim = "" Then
            lcFiltro = "" + lcFiltro
        Else
            lcFiltro = "(CLAVE_TRABAJADOR LIKE '%" + txtClave.Text.Replace("'", "''") + "%') " + IIf(lcFiltro.Trim = String.Empty, lcFiltro, " and " + lcFiltro)
        End If


        ' Mono's grid begins editing a cell as its rows change, and takes the focus from the key the user types;
        ' unbound while it is filtered, so that it takes the rows anew after a filter that left none, and bound
        ' again also when the filter refuses the key.
        Dim Foco As Boolean = txtClave.Focused
        Dim Fuente As Object = dgDatos.DataSource
        dgDatos.DataSource = Nothing
        Try
            Me.dtTRABAJADORES.DefaultView.RowFilter = lcFiltro
        Finally
            dgDatos.DataSource = Fuente
        End Try
        If dtTRABAJADORES.DefaultView.Count > 0 Then
            dgDatos.Select(0)
            btnAceptar.Enabled = True
        Else
            btnAceptar.Enabled = False
        End If
        If Foco AndAlso Not txtClave.Focused Then txtClave.Focus()
    End Sub

    ''' <summary>
    ''' Order matters here. returnValueSelected_ must set _CLAVE_TRABAJADOR before the lock query.
    ''' An empty result makes Rows.Item(0) throw, and the catch shows that message instead of
    ''' raising the event. After a successful accept, the list is reloaded from the database.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            returnValueSelected_()
            dtTRABABC = GetTrabajadorenLinea(FiltroEmpresa.Trim, _CLAVE_TRABAJADOR, gUSUARIO.Login.Trim, Operacion)
            _ABCcveemp = dtTRABABC.Rows.Item(0).Item("CLAVE_EMPRESA")
            _ABCcvetra = dtTRABABC.Rows.Item(0).Item("CLAVE_TRABAJADOR")
            _ABCusuario = dtTRABABC.Rows.Item(0).Item("USUARIO")
            _ABCopcion = dtTRABABC.Rows.Item(0).Item("OPCION")
            _ABCenLinea = dtTRABABC.Rows.Item(0).Item("ENLINEA")
            If _ABCenLinea Then
                MessageBox.Show("El Registro del Empleado " & _ABCcvetra.Trim & " se Encuentra Ocupado por el Usuario " & _ABCusuario.Trim & " en la Opcion " & _ABCopcion.Trim, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                RaiseEvent AceptarClick(sender, New System.EventArgs)
                GetTrabajadores_()
            End If

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Same accept path as Aceptar, except that the worker list is not reloaded after the event.
    ''' </summary>
    Private Sub dgDatos_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.DoubleClick
        Try
            returnValueSelected_()

            dtTRABABC = GetTrabajadorenLinea(FiltroEmpresa.Trim, _CLAVE_TRABAJADOR, gUSUARIO.Login.Trim, Operacion)
            _ABCcveemp = dtTRABABC.Rows.Item(0).Item("CLAVE_EMPRESA")
            _ABCcvetra = dtTRABABC.Rows.Item(0).Item("CLAVE_TRABAJADOR")
            _ABCusuario = dtTRABABC.Rows.Item(0).Item("USUARIO")
            _ABCopcion = dtTRABABC.Rows.Item(0).Item("OPCION")
            _ABCenLinea = dtTRABABC.Rows.Item(0).Item("ENLINEA")
            If _ABCenLinea Then
                MessageBox.Show("El Registro del Empleado " & _ABCcvetra.Trim & " se Encuentra Ocupado por el Usuario " & _ABCusuario.Trim & " en la Opcion " & _ABCopcion.Trim, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                RaiseEvent AceptarClick(sender, New System.EventArgs)
            End If

        Catch ex As Exception
            MessageBox.Show("dgDatos_DoubleClick : " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Whatever cell the user clicks, the current cell is moved to the first column and the whole
    ''' row is selected, so the grid behaves as a row picker.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim celda As New DataGridCell
        celda.RowNumber = dgDatos.CurrentRowIndex
        celda.ColumnNumber = 0
        dgDatos.CurrentCell = celda
        dgDatos.Select(celda.RowNumber)
    End Sub

    ''' <summary>
    ''' Rebuilds dtTRABAJADORES from the database for the selected company, branch and status text.
    ''' It rebinds the grid and fills the four counters from the first row whose tot_emp is above
    ''' zero; for example, 1234 prints as Empleados : 1,234. With no rows, it disables the grid, the
    ''' key box, the name box and Aceptar.
    ''' </summary>
    Public Function GetTrabajadores_()
        Try
            If Not dtTRABAJADORES Is Nothing Then
                dtTRABAJADORES.Clear()
                dtTRABAJADORES.Dispose()
            End If

            ' Must be reread here, because the lock check and the parameter load use FiltroEmpresa
            ' as it was at the last load.
            FiltroEmpresa = CStr(cmbEmpresa.SelectedValue)  'Id de la empresa
            FiltroSucursal = CStr(cmbSucursales.SelectedValue)
            dtTRABAJADORES = CLS_CATALOGOS.GetTrabajadoresTodosEmpresaSucursalByGrupoEstadoPflABC(FiltroEmpresa.Trim, FiltroSucursal.Trim, cmbReFiltro.Text.Trim)

            If Not dtTRABAJADORES Is Nothing AndAlso dtTRABAJADORES.Rows.Count > 0 Then
                ' Stops the bound grid from offering a blank row for new entries.
                dtTRABAJADORES.DefaultView.AllowNew = False
                dgDatos.Enabled = True
                dgDatos.DataSource = dtTRABAJADORES
                dgDatos.Select(0)

                btnAceptar.Enabled = True
                txtClave.Enabled = True
                txtnomcomp.Enabled = True

                Dim dTots() As DataRow

                dTots = Me.dtTRABAJADORES.Select("tot_emp > 0")

                If dTots.Length > 0 Then

                    Dim dtotales As DataRow = dTots(0)
                    Dim lintTot As Integer

                    ' A DBNull total counts as 0. Any other value is trimmed and then converted to
                    ' Integer when it is assigned.
                    lintTot = IIf(Not IsDBNull(dtotales("tot_emp")), Trim(dtotales("tot_emp")), 0)
                    Me.lblTotal.Text = "Empleados : " & Format(lintTot, "##,##0")

                    lintTot = IIf(Not IsDBNull(dtotales("tot_activos")), Trim(dtotales("tot_activos")), 0)
                    Me.lblActivos.Text = "Activos : " & Format(lintTot, "##,##0")

                    lintTot = IIf(Not IsDBNull(dtotales("tot_inactivos")), Trim(dtotales("tot_inactivos")), 0)
                    Me.lblInactivos.Text = "Inactivos : " & Format(lintTot, "##,##0")

                    lintTot = IIf(Not IsDBNull(dtotales("tot_requisicion")), Trim(dtotales("tot_requisicion")), 0)
                    Me.lblrequisicion.Text = "Requisicion : " & Format(lintTot, "##,##0")

                Else

                    Me.lblTotal.Text = "Empleados : " & "0"
                    Me.lblActivos.Text = "Activos : " & "0"
                    Me.lblInactivos.Text = "Inactivos : " & "0"
                    Me.lblrequisicion.Text = "Requisicion : " & "0"
                End If

                'Filtros para el catalogo de trabajadores
                FiltroMuestra()

            Else
                dgDatos.Enabled = False
                dgDatos.DataSource = Nothing
                btnAceptar.Enabled = False
                txtClave.Enabled = False
                txtnomcomp.Enabled = False

                Me.lblTotal.Text = "Empleados : " & "0"
                Me.lblActivos.Text = "Activos : " & "0"
                Me.lblInactivos.Text = "Inactivos : " & "0"
                Me.lblrequisicion.Text = "Requisicion : " & "0"
            End If

        Catch ex As Exception
            MessageBox.Show("GetTrabajadores_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Opens the lookup over the loaded rows, searching by key with the current text. A picked
    ''' row's key is written to the key box, which fires txtClave_TextChanged and filters the grid
    ''' to it.
    ''' </summary>
    Private Sub ayudaTrabajadoresByClave_()

        Try
            Dim row As DataRow = Funciones.ayudaF4x_(dtTRABAJADORES, txtClave.Text.Trim, "Catálogo de Trabajadores", "CLAVE_TRABAJADOR", "Clave", "nombre_completo", "Nombre", "", "", "", "")

            If Not row Is Nothing Then
                txtClave.Text = Trim(row.Item("CLAVE_TRABAJADOR"))
            End If

        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadoresByClave_ : " + ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Opens the lookup by full name over the loaded rows. A picked row's key goes into the key
    ''' box, which filters the grid so that the Aceptar call made by the F4 and double-click
    ''' handlers acts on it. No pick or any exception sets lCancelar, which skips that call.
    ''' </summary>
    Private Sub ayudaTrabajadoresByNombre_()

        Try


            Dim rowX As DataRow = Funciones.ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            Dim conx As SqlConnection
            Dim cmdx As SqlCommand
            Dim lcResultado As String
            If Not rowX Is Nothing Then
                lCancelar = False
                ' The system connection is closed and disposed in the Finally, even when the query
                ' throws; the outer Catch then sets lCancelar.
                conx = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                Try
                conx.Open()
                cmdx = New SqlClient.SqlCommand
                cmdx.Connection = conx
                cmdx.CommandType = CommandType.Text
                cmdx.CommandText = "select cve343 from dbENC77 where (cve107 = @cve107) and (cve340 = @cve340)"
                cmdx.Parameters.AddWithValue("@cve107", Trim(rowX.Item("CLAVE_TRABAJADOR")))
                cmdx.Parameters.AddWithValue("@cve340", Trim(rowX.Item("CLAVE_COMPANIA")))
                lcResultado = CStr(cmdx.ExecuteScalar)
                Finally
                    conx.Close()
                    conx.Dispose()
                End Try

                ' Assigned after the query, so a failed query leaves the key box, and with it the
                ' grid filter, unchanged.
                txtClave.Text = Trim(rowX.Item("CLAVE_TRABAJADOR"))

            Else
                lCancelar = True
            End If


        Catch ex As Exception
            lCancelar = True
            MessageBox.Show("ayudaTrabajadoresByNombre_ : " + ex.Message)

        End Try

    End Sub
    ''' <summary>
    ''' Same lookup by name as ayudaTrabajadoresByNombre_, but it only copies the picked key into
    ''' the key box. It does not query the database or touch lCancelar.
    ''' </summary>
    Private Sub ayudaTrabajadoresByNombre_X_()

        Try
            Dim row As DataRow = Funciones.ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")

            If Not row Is Nothing Then
                txtClave.Text = Trim(row.Item("CLAVE_TRABAJADOR"))
            End If

        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadoresByNombre_X_ : " + ex.Message)

        End Try

    End Sub


    ''' <summary>
    ''' Lookup over the separate first-name and surname columns. It shows the picked row's full name
    ''' in lblNombre and copies its key into the key box.
    ''' </summary>
    Private Sub ayudaTrabajadoresByNombre2_()

        Try
            Dim row As DataRow = Funciones.ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores", "nombre", "Nombre", "paterno", "Paterno", "materno", "Materno", "", "")

            If Not row Is Nothing Then
                txtClave.Text = Trim(row.Item("CLAVE_TRABAJADOR"))
                lblNombre.Text = Trim(row.Item("nombre_completo"))
            End If

        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadorByNombre2_: " + ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Adds column styles to the grid's first table style, which must already exist. Otherwise
    ''' Item(0) throws and only a message is shown. ID is mapped with width 0, so it stays column 0
    ''' but is hidden, which places the key in column 1, the column returnValueSelected_ reads.
    ''' </summary>
    Private Sub SetTableStyle_()
        'Con esta funcion se fijan las propiedades de las columnas del datagrid
        Dim columna As New DataGridTextBoxColumn
        Dim ts As DataGridTableStyle
        Try
            ts = dgDatos.TableStyles.Item(0)

            columna = New DataGridTextBoxColumn()
            columna.MappingName = "ID"
            columna.HeaderText = "Id"
            columna.Width = 0
            ts.GridColumnStyles.Add(columna)

            columna = New DataGridTextBoxColumn()
            columna.MappingName = "CLAVE_TRABAJADOR"
            columna.HeaderText = "Clave"
            columna.Alignment = HorizontalAlignment.Left
            columna.Width = 70
            columna.NullText = ""
            ts.GridColumnStyles.Add(columna)

            columna = New DataGridTextBoxColumn()
            columna.MappingName = "nombre_completo"
            columna.HeaderText = "Nombre"
            columna.Alignment = HorizontalAlignment.Left
            columna.NullText = ""
            columna.Width = 270
            ts.GridColumnStyles.Add(columna)

            columna = New DataGridTextBoxColumn()
            columna.MappingName = "fecha_ingreso"
            columna.HeaderText = "Ingreso"
            columna.Alignment = HorizontalAlignment.Left
            columna.NullText = ""
            columna.Width = 70
            ts.GridColumnStyles.Add(columna)

            columna = New DataGridTextBoxColumn()
            columna.MappingName = "fecha_baja"
            columna.HeaderText = "Baja"
            columna.Alignment = HorizontalAlignment.Left
            columna.NullText = ""
            columna.Width = 70
            ts.GridColumnStyles.Add(columna)

            columna = New DataGridTextBoxColumn()
            columna.MappingName = "tipo_factor"
            columna.HeaderText = "Factor"
            columna.Alignment = HorizontalAlignment.Left
            columna.NullText = ""
            columna.Width = 45
            ts.GridColumnStyles.Add(columna)

            columna = New DataGridTextBoxColumn()
            columna.MappingName = "vigente"
            columna.HeaderText = "Activo"
            columna.Alignment = HorizontalAlignment.Center
            columna.Width = 45
            columna.NullText = ""
            ts.GridColumnStyles.Add(columna)


        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " + ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Returns False and puts the focus back on the key box when no key was typed.
    ''' </summary>
    Private Function validaDatos_() As Boolean

        'DEVUELVE TRUE SI NO HAY PROBLEMA CON LA INFORMACION REQUERIDA

        If txtClave.Text.Trim = String.Empty Then
            MessageBox.Show("Indique clave de Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtClave.Focus()
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Reads the key from column 1 of the grid's current row and looks it up in dtTRABAJADORES.
    ''' When the view is empty, _CLAVE_TRABAJADOR keeps its previous value. A key with no matching
    ''' row, or an open finiquito under Filtro 2, leaves it empty.
    ''' </summary>
    Private Sub returnValueSelected_()

        'OBTIENE EL VALOR SELECCIONADO POR EL USUARIO 
        If dtTRABAJADORES.DefaultView.Count > 0 Then
            Dim lcClave_Trabajadores As String
            Dim dRows() As DataRow
            Dim celda As New DataGridCell(dgDatos.CurrentRowIndex, 1)

            lcClave_Trabajadores = dgDatos.Item(celda)

            dRows = dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" + lcClave_Trabajadores + "'")

            If dRows.Length > 0 Then

                _CLAVE_TRABAJADOR = dRows(0)("CLAVE_TRABAJADOR")
                ' Loads the worker's parameters into the shared gPARAMS02 before ClaveFormulario
                ' is read. The finiquito check is skipped when that form key equals the literal
                ' compared here.
                gPARAMS02.LoadParametrosByTrabajador(_CLAVE_TRABAJADOR.Trim, FiltroEmpresa.Trim)
                If gPARAMS02.ClaveFormulario <> "HYATTRM" Then
                    If _filtro = 2 Then 'Si es de la opcion de Finiquitos
                        'En este punto se vadliar que el trabajador no tenga algun finiquito abierto para no dejar que integre otro
                        Dim dtFINIQUITO As DataTable = ValidaExisteFiniquito(_CLAVE_TRABAJADOR.Trim)
                        If Not dtFINIQUITO Is Nothing AndAlso dtFINIQUITO.Rows.Count > 0 Then
                            MessageBox.Show("Existen Finiquitos Abiertos de Este Trabajador ... Revisar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            _CLAVE_TRABAJADOR = ""
                        End If
                    End If
                End If
            Else
                _CLAVE_TRABAJADOR = ""

            End If
        End If

    End Sub

    ''' <summary>
    ''' Only reapplies the status row filter to the rows already loaded. It does not query again,
    ''' and it drops any key or name filter.
    ''' </summary>
    Private Sub cmbReFiltro_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbReFiltro.SelectedIndexChanged
        If lContinua2 Then
            FiltroMuestra()
        End If
    End Sub

    Private Sub FiltroMuestra()
        'Filtros para el catalogo de trabajadores
        If cmbReFiltro.Text.Trim = "ACTIVOS" Then
            Me.dtTRABAJADORES.DefaultView.RowFilter = "(REQUISICION = 'NO') AND (vigente='SI' OR vigente='Si')"
        ElseIf cmbReFiltro.Text.Trim = "INACTIVOS" Then
            Me.dtTRABAJADORES.DefaultView.RowFilter = "(REQUISICION = 'NO') AND (vigente='NO' OR vigente='No')"
        ElseIf cmbReFiltro.Text.Trim = "REQUISICION" Then
            Me.dtTRABAJADORES.DefaultView.RowFilter = "(REQUISICION = 'SI')"
        Else
            Me.dtTRABAJADORES.DefaultView.RowFilter = ""
        End If

    End Sub

    ''' <summary>
    ''' Matches every space-separated word of the name anywhere in nombre_completo, with * as the
    ''' wildcard. For example, ana lo gives one space and (nombre_completo LIKE '*ana*' and
    ''' nombre_completo LIKE '*lo*'). A trailing space adds an empty word, whose '**' matches every
    ''' name. With more than three spaces, only the status condition applies.
    ''' </summary>
    Private Sub txtnomcomp_TextChanged1(ByVal sender As Object, ByVal e As EventArgs) Handles txtnomcomp.TextChanged

        Dim lcFiltro As String
        If cmbReFiltro.Text.Trim = "ACTIVOS" Then
            lcFiltro = "(REQUISICION = 'NO') AND (vigente='SI' OR vigente='Si')"
        ElseIf cmbReFiltro.Text.Trim = "INACTIVOS" Then
            lcFiltro = "(REQUISICION = 'NO') AND (vigente='NO' OR vigente='No')"
        ElseIf cmbReFiltro.Text.Trim = "REQUISICION" Then
            lcFiltro = "(REQUISICION = 'SI')"
        Else
            lcFiltro = ""
        End If

        ' Contar leaves the count in MiContar, which is read on the next line; its return value is
        ' not used.
        Contar(Me.txtnomcomp.Text, " ")

        contadore = MiContar

        ' Quotes are doubled before splitting so that each word can be placed inside a filter
        ' literal. The space count always equals the upper bound of this array, so indexes 1 to 3
        ' exist for the counts that use them.
        Dim palabras() As String = Split(Me.txtnomcomp.Text.Replace("'", "''"), " ")
        Dim Split1 As String = palabras(0)

        If contadore = 1 Then
            Dim Split2 As String = palabras(1)
            Apalabra2 = Split2
        ElseIf contadore = 2 Then
            Dim Split2 As String = palabras(1)
            Dim Split3 As String = palabras(2)

            Apalabra2 = Split2
            Apalabra3 = Split3
        ElseIf contadore = 3 Then
            Dim Split2 As String = palabras(1)
            Dim Split3 As String = palabras(2)
            Dim Split4 As String = palabras(3)

            Apalabra2 = Split2
            Apalabra3 = Split3
            Apalabra4 = Split4
        End If


        If txtnomcomp.Text.Trim = "" Then
            lcFiltro = "" + lcFiltro
        ElseIf contadore = 0 Then
            lcFiltro = "(nombre_completo LIKE '*" + Split1 + "*') " + IIf(lcFiltro.Trim = String.Empty, lcFiltro, " and " + lcFiltro)
        ElseIf contadore = 1 Then
            lcFiltro = "(nombre_completo LIKE '*" + Split1 + "*' and nombre_completo LIKE '*" + Apalabra2 + "*') " + IIf(lcFiltro.Trim = String.Empty, lcFiltro, " and " + lcFiltro)
        ElseIf contadore = 2 Then
            lcFiltro = "(nombre_completo LIKE '*" + Split1 + "*' and nombre_completo LIKE '*" + Apalabra2 + "*' and nombre_completo LIKE '*" + Apalabra3 + "*') " + IIf(lcFiltro.Trim = String.Empty, lcFiltro, " and " + lcFiltro)
        ElseIf contadore = 3 Then
            lcFiltro = "(nombre_completo LIKE '*" + Split1 + "*' and nombre_completo LIKE '*" + Apalabra2 + "*' and nombre_completo LIKE '*" + Apalabra3 + "*' and nombre_completo LIKE '*" + Apalabra4 + "*') " + IIf(lcFiltro.Trim = String.Empty, lcFiltro, " and " + lcFiltro)
        End If

        Me.dtTRABAJADORES.DefaultView.RowFilter = lcFiltro
        If dtTRABAJADORES.DefaultView.Count > 0 Then
            dgDatos.Select(0)
            btnAceptar.Enabled = True
        Else
            btnAceptar.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' F4 opens the search by name but never calls Aceptar here. F6 switches back to entry by key
    ''' and clears both boxes, which resets the row filter through their TextChanged handlers.
    ''' </summary>
    Private Sub txtnomcomp_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtnomcomp.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaTrabajadoresByNombre_()
            lContinua = True
        ElseIf e.KeyCode = Keys.F6 Then
            Me.Label1.Visible = True
            Me.txtClave.Visible = True
            Me.Label2.Visible = False
            Me.txtnomcomp.Visible = False
            Me.txtClave.Text = ""
            Me.txtnomcomp.Text = ""
        ElseIf e.KeyCode = Keys.Space Then
            ' The next TextChanged of the name box recomputes contadore from the text, so this
            ' increment holds only until then.
            contadore = contadore + 1
        End If
    End Sub

    ''' <summary>
    ''' Counts how many times Caracter occurs in Cadena and leaves the total in MiContar. InStr is
    ''' 1-based and returns 0 when there is no match, so for ANA LOPEZ the first search finds
    ''' position 4, the next one, starting at 5, finds nothing, and MiContar ends at 1.
    ''' </summary>
    Function Contar(ByVal Cadena As String, ByVal Caracter As String) As Integer

        ' Posicion del Caracter, 0 no lo encuentra (InStr empieza con uno)
        Dim Valor As Integer
        Dim Posicion As Integer = 0
        Valor = 0

        MiContar = 0
        Do
            Posicion = InStr(Posicion + 1, Cadena, Caracter)
            If Posicion = 0 Then Exit Do
            MiContar += 1
        Loop

        Return Valor

    End Function

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua2 Then
            FiltraPorEmpresa()
        End If
    End Sub
    ''' <summary>
    ''' Reloads the branches of the selected company with the S option. With no branches, the combo
    ''' is cleared and disabled. Binding the branch combo fires cmbSucursales_SelectedIndexChanged,
    ''' which reloads the workers only after lContinua2 is True.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        Try
            FiltroEmpresa = CStr(cmbEmpresa.SelectedValue)  'Id de la empresa
            dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesOpcionalByGrupoPfl(gUSUARIO.Login, FiltroEmpresa.Trim, "S")
            If Not dtSUCURSALES Is Nothing AndAlso dtSUCURSALES.Rows.Count > 0 Then
                cmbSucursales.Enabled = True
                ' Display and value members are set before DataSource, so the combo binds with the
                ' right columns the first time.
                cmbSucursales.DisplayMember = "nombre_sucursal"
                cmbSucursales.ValueMember = "CLAVE_SUCURSAL"
                cmbSucursales.DataSource = dtSUCURSALES
                cmbSucursales.SelectedIndex = 0
            Else
                cmbSucursales.DataSource = Nothing
                cmbSucursales.Enabled = False
            End If


        Catch ex As Exception
            MessageBox.Show("FiltraPorEmpresa : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Each branch change queries the workers again, but only once the first load has set
    ''' lContinua2.
    ''' </summary>
    Private Sub cmbSucursales_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSucursales.SelectedIndexChanged
        If lContinua2 Then
            GetTrabajadores_()
        End If
    End Sub

    ''' <summary>
    ''' FGrupos stays False when no groups loaded, so the handler does nothing.
    ''' </summary>
    Private Sub cmbGrupo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbGrupo.SelectedIndexChanged
        If FGrupos Then
            FiltraPorGrupo()
        End If

    End Sub
End Class
End Namespace
