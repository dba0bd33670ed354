' A Windows Forms user control that gathers report filters (company, branches, grouping options,
' worker types, payroll type and period, payment form, negative or threshold amounts) and turns
' the checked items into a filter string. On load the company combo is filled from the user's
' profile, and FiltraPorEmpresa then loads each per-company catalog, binds the payroll-type combo
' and calls FiltraPeriodos, whose binding raises the period handler. The host assigns the column
' names through the campo* properties and reads Filtro, which rebuilds the string through
' setFiltroSQL and armaCadenaSQL on every read. validaListas reports the first visible list with
' nothing checked. The catalog DataTables, FiltroEmpresa and lContinua are shared by these
' routines.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.REPNOM.MOD_GLOBAL

Public Class CTRL_PREFILTRO2EMP_TN2
    ''' <summary>
    ''' Per-company catalogs loaded by FiltraPorEmpresa and kept so that a change of grouping can
    ''' rebind chklConceptos without querying again; dtBANCO is loaded once at startup and does not
    ''' depend on the company.
    ''' </summary>
    Dim dtCOMPANIAS As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtDEPARTAMENTOS As DataTable
    Dim dtCENTROCOSTO As DataTable
    Dim dtPUESTO As DataTable
    Dim dtTIPOTRABAJADOR As DataTable
    Dim dtTIPONOMINA As DataTable
    Dim dtPERIODOS As DataTable
    Dim dtPERACTUAL As DataTable
    Dim dtCOMPANIAS2 As DataTable
    Dim dtBANCO As DataTable

#Region "campos"

    ''' <summary>
    ''' Column names set by the host; setFiltroSQL places each one on the left of an "in" clause
    ''' built from the matching list, so an empty name yields a clause with no column.
    ''' </summary>
    Private compania As String = String.Empty
    Private sucursal As String = String.Empty
    Private depto As String = String.Empty
    Private centro_costo As String = String.Empty
    Private puesto As String = String.Empty
    Private tipo_trabajador As String = String.Empty
    Private tipo_nomina As String = String.Empty
    Private Clave_Periodo As String = String.Empty
    Private indice_sucursal As Integer = 0
    Private operacion As String
    Private NominaActual As String
    Private Negativos As String
    Private MenoresA As Double
    Private FormaPago As String
    Private chklcompapun As Integer
    Private cargado As Boolean = False
    Private info As Boolean = False
    Private Str As String = ""
    ''' <summary>
    ''' When this holds "N", setFiltroSQL appends the payroll-type condition and choosing a period
    ''' runs ValidaCalculo.
    ''' </summary>
    Private _Operacion As String
    ''' <summary>
    ''' Stays False until SetCatalogosGenerales_ has finished, so the company and payroll-type
    ''' handlers do not reload catalogs while the combos are first being bound during loading.
    ''' </summary>
    Private lContinua As Boolean = False
    Private FiltroEmpresa As String
    Private Banco As String
    Private _FiltroBanco As String

#End Region

#Region "propiedades"
    Public Property FiltroBanco() As String
        Get
            Return _FiltroBanco
        End Get
        Set(ByVal value As String)
            _FiltroBanco = value
        End Set
    End Property

    Public Property campoBanco() As String
        Get
            Return Banco
        End Get
        Set(ByVal value As String)
            Banco = value
        End Set
    End Property
    ''' <summary>
    ''' Each read rebuilds the filter from the current UI state and, as a side effect, refreshes
    ''' Negativos, MenoresA, FormaPago and FiltroBanco; a value assigned to it is discarded.
    ''' </summary>
    Public Property Filtro() As String
        Get
            Return setFiltroSQL()

        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Property campoCveEmpresa() As String
        Get
            Return FiltroEmpresa
        End Get
        Set(ByVal value As String)
            FiltroEmpresa = value
        End Set
    End Property

    Public Property campoNominaActual() As String
        Get
            Return NominaActual
        End Get
        Set(ByVal value As String)
            NominaActual = value
        End Set
    End Property

    Public Property OperacionNF() As String
        Get
            Return _Operacion
        End Get
        Set(ByVal value As String)
            _Operacion = value
        End Set
    End Property

    Public Property campoPeriodo() As String
        Get
            Return Clave_Periodo
        End Get
        Set(ByVal value As String)
            Clave_Periodo = value
        End Set
    End Property

    Public Property campoOperacion() As String
        Get
            Return operacion
        End Get
        Set(ByVal value As String)
            operacion = value
        End Set
    End Property

    Public Property campoCia() As String
        Get
            Return compania
        End Get
        Set(ByVal value As String)
            compania = value
        End Set
    End Property

    Public Property campoSuc() As String
        Get
            Return sucursal
        End Get
        Set(ByVal value As String)
            sucursal = value
        End Set
    End Property


    Public Property campoDepto() As String
        Get
            Return depto
        End Get
        Set(ByVal value As String)
            depto = value
        End Set
    End Property

    Public Property campoCentroCosto() As String
        Get
            Return centro_costo
        End Get
        Set(ByVal value As String)
            centro_costo = value
        End Set
    End Property

    Public Property campoPuesto() As String
        Get
            Return puesto
        End Get
        Set(ByVal value As String)
            puesto = value
        End Set
    End Property
    Public Property campoTipoTrabajador() As String
        Get
            Return tipo_trabajador
        End Get
        Set(ByVal value As String)
            tipo_trabajador = value
        End Set
    End Property
    Public Property campoTipoNomina() As String
        Get
            Return tipo_nomina
        End Get
        Set(ByVal value As String)
            tipo_nomina = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning a combo copies its items into cmbAgrupacion, selects the first one, and checks
    ''' every item currently in chklConceptos.
    ''' </summary>
    Public Property cmbOpciones() As ComboBox
        Get

        End Get
        Set(ByVal value As ComboBox)
            SetCmbAgrupacion_(value)

            CheckListItems_(chklConceptos)

        End Set
    End Property

    ''' <summary>
    ''' Exposes the Integer field as a String; assigning text that is not a whole number fails in
    ''' the implicit conversion.
    ''' </summary>
    Public Property indiceSucursal() As String
        Get
            Return indice_sucursal
        End Get
        Set(ByVal value As String)
            indice_sucursal = value
        End Set
    End Property

    Public Property ImportesNegativos() As String
        Get
            Return Negativos
        End Get
        Set(ByVal value As String)
            Negativos = value
        End Set
    End Property

    Public Property ImportesMenoresA() As Double
        Get
            Return MenoresA
        End Get
        Set(ByVal value As Double)
            MenoresA = value
        End Set
    End Property

    Public Property FormadePago() As String
        Get
            Return FormaPago
        End Get
        Set(ByVal value As String)
            FormaPago = value
        End Set
    End Property

#End Region

#Region "metodos iniciales"
    'FUNCION GENERAL PARA LA INICIALIZACION DE CATALOGOS, FORMATOS  
    Private Sub CTRL_PREFILTRO_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' lContinua is raised only after this call, so FiltraPorEmpresa runs once, explicitly,
        ' from inside it rather than again from the company combo's event.
        Call SetCatalogosGenerales_()
        lContinua = True
    End Sub
    'FUNCION DE INICIO PARA LLENAR CATALOGOS Y OTROS CONTROLES
    Private Sub SetCatalogosGenerales_()
        cmbOperacion.SelectedIndex = 0
        cmbFormaPago.SelectedIndex = 0
        cmbOrden.SelectedIndex = 0
        ' The bank catalog is loaded before the company check, so it is available to the "Banco"
        ' grouping even when the user has no companies.
        dtBANCO = CLS_CATALOGOS.GetCatalogoBancosSAT
        dtCOMPANIAS2 = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        ' With no companies for the login every filter control is disabled and no per-company
        ' catalog is loaded.
        If Not dtCOMPANIAS2 Is Nothing AndAlso dtCOMPANIAS2.Rows.Count > 0 Then
            cmbEmpresa.Enabled = True
            cmbEmpresa.DataSource = dtCOMPANIAS2
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' Setting the index here raises cmbEmpresa_SelectedIndexChanged, but lContinua is
            ' still False, so the reload happens only through the explicit FiltraPorEmpresa call
            ' below.
            cmbEmpresa.SelectedIndex = 0
            cmbOperacion.Enabled = True
            cmbOrden.Enabled = True
            cmbFormaPago.Enabled = True
            cmbAgrupacion.Enabled = True
            txtMenoresA.Enabled = True
            chkSoloNegativos.Enabled = True
            btnSeleccion1.Enabled = True
            btnSeleccion2.Enabled = True
            btnSeleccion3.Enabled = True
            cmbEstadoFin.Enabled = True
            dtpFechaIni.Enabled = True
            dtpFechaFin.Enabled = True
            cmbTipoNomina.Enabled = True
            cmbPeriodos.Enabled = True
            FiltraPorEmpresa()
        Else
            cmbEmpresa.Enabled = False
            cmbOperacion.Enabled = False
            cmbOrden.Enabled = False
            cmbFormaPago.Enabled = False
            cmbAgrupacion.Enabled = False
            txtMenoresA.Enabled = False
            chkSoloNegativos.Enabled = False
            btnSeleccion1.Enabled = False
            btnSeleccion2.Enabled = False
            btnSeleccion3.Enabled = False
            cmbEstadoFin.Enabled = False
            dtpFechaIni.Enabled = False
            dtpFechaFin.Enabled = False
            cmbTipoNomina.Enabled = False
            cmbPeriodos.Enabled = False
        End If
    End Sub
    'REPLICAR OPCIONES DE AGRUPACION 
    Public Sub SetCmbAgrupacion_(ByVal cmb As ComboBox)
        Dim i As Integer = 0

        ' Items are appended, not replaced, so assigning the source combo twice duplicates the
        ' grouping options.
        If cmb.Items.Count > 0 Then
            i = 0

            For i = 0 To cmb.Items.Count - 1
                cmbAgrupacion.Items.Add(cmb.Items(i))
            Next
            cmbAgrupacion.SelectedIndex = 0
        End If

    End Sub

    'METODOS BASICOS CHECKLISTBOX
    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)

        Dim index As Integer


        ' Both the check state and the checked flag are set for each index; an empty list is left
        ' untouched.
        For index = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(index, CheckState.Checked)
            chkList.SetItemChecked(index, True)
        Next
    End Sub
    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)

        Dim index As Integer

        For index = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(index, CheckState.Unchecked)
            chkList.SetItemChecked(index, False)
        Next

    End Sub
    Public Sub CheckAllItems()

    End Sub
    Public Sub UnCheckAllItems()

    End Sub

#End Region

#Region "metodos basicos de funcion"
    'FUNCION PARA LOS BOTONES DE CHECKLISTBOX
    Private Sub btns_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion1.Click, btnSeleccion2.Click, btnSeleccion3.Click
        ' Branches and grouping options use selecdeselec with the same check or uncheck behavior;
        ' the sender decides which list and button pair is handled.
        If sender Is btnSeleccion1 Then
            selecdeselec(chklSucursales, btnSeleccion1, e, 1)
        ElseIf sender Is btnSeleccion2 Then
            selecdeselec(chklConceptos, btnSeleccion2, e, 0)
        ElseIf sender Is btnSeleccion3 Then
            selecdeselec(chklTrabajadores, btnSeleccion3, e, 0)
        End If
    End Sub
    'BOTON UTILIZADO PARA SELECCIONAR O DESELECCIONAR EL CONTENIDO DE CHECKLISTBOX
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal e As EventArgs, ByVal opcion As Integer)

        ' The button text doubles as the toggle state: a leading "S" means select-all is pending.
        ' Example: "Seleccionar Todas" checks every item and becomes "Deseleccionar Todas";
        ' pressing again finds "D" and checked items, so it unchecks all and the "Des" prefix is
        ' replaced by "S".
        Dim isA As String = Mid(boton.Text, 1, 1)

        ' A list with nothing checked is always checked in full, even if the button already reads
        ' "Des..."; in that case the text is left as it is.
        If chkList.CheckedItems.Count = 0 Or isA = "S" Then
            CheckListItems_(chkList)
            If isA = "S" Then boton.Text = "Des" & Mid(boton.Text, 2)
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub
#End Region

#Region "FUNCIONES DE CONCATENACION"

    'FUNCION PARA CONSTRUIR EL SIGUIENTE STRING DE BUSQUEDA="MODULO IN ('ALMACEN','TESORERIA','NOMINA') AND ANIO=2010"
    'CADA VALOR DE LA LISTA DE SELECCIONES DEL CHECKLISTBOX
    Private Function setFiltroSQL() As String
        Try
            ' These assignments convert the UI values into the fields exposed by
            ' ImportesNegativos, ImportesMenoresA and FormadePago; a non-numeric threshold fails
            ' the Double conversion and is reported by the Catch.
            Me.Negativos = IIf(chkSoloNegativos.Checked, "S", "N")
            Me.MenoresA = txtMenoresA.Text
            Me.FormaPago = cmbFormaPago.Text.Trim
            _FiltroBanco = ""
            ' cargado is True only if every step below succeeded, because the Catch path never
            ' sets it back.
            cargado = False
            Dim Str As String = armaCadenaSQL(chklCompanias, compania, "[", "]")
            Str &= armaCadenaSQL(chklSucursales, sucursal, "[", "]")
            ' Only one catalog column is filtered, chosen by the grouping text; "General" or any
            ' other text adds no grouping clause.
            If cmbAgrupacion.Text = "Departamento" Then
                Str &= armaCadenaSQL(chklConceptos, depto, "[", "]")
            ElseIf cmbAgrupacion.Text = "Centro Costo" Then
                Str &= armaCadenaSQL(chklConceptos, centro_costo, "[", "]")
            ElseIf cmbAgrupacion.Text = "Puesto" Then
                Str &= armaCadenaSQL(chklConceptos, puesto, "[", "]")
            ElseIf cmbAgrupacion.Text = "Tipo Trabajador" Then
                Str &= armaCadenaSQL(chklConceptos, tipo_trabajador, "[", "]")
            ElseIf cmbAgrupacion.Text = "Banco" Then
                ' The bank condition is kept apart from the main string and uses parentheses.
                ' Example: "CLAVE in ('01','02') And " has its trailing space trimmed for the
                ' length, and taking that length minus 4 characters leaves "CLAVE in ('01','02')".
                _FiltroBanco = armaCadenaSQL(chklConceptos, Banco, "(", ")")
                _FiltroBanco = Mid(_FiltroBanco, 1, Len(_FiltroBanco.Trim) - 4)
            End If
            ' The worker-type list is filtered only while it is shown and enabled, which the
            ' grouping handlers control.
            If chklTrabajadores.Visible = True And chklTrabajadores.Enabled = True Then
                Str &= armaCadenaSQL(chklTrabajadores, tipo_trabajador, "[", "]")
            End If

            If Str <> "" Then
                ' Every clause from armaCadenaSQL ends in " And "; removing the last five
                ' characters drops the final connector. Example: "A in ['1'] And B in ['2'] And "
                ' becomes "A in ['1'] And B in ['2']".
                Str = Mid(Str, 1, Len(Str) - 5)
            End If
            Dim iTipoNomina As String = cmbTipoNomina.SelectedValue

            ' The payroll-type clause is added only for operation "N" when a column name was
            ' supplied; single quotes in the value are doubled.
            If _Operacion = "N" Then
                If Me.campoTipoNomina.Trim <> "" Then
                    Str = Str & " and " & campoTipoNomina.Trim & " = '" & iTipoNomina.ToString.Trim.Replace("'", "''") & "'"
                End If
            End If
            cargado = True
            Return Str
        Catch ex As Exception
            ' After the message the function ends without a Return, so Filtro yields Nothing.
            MessageBox.Show("setFiltroSQL :" & ex.Message)
        End Try

    End Function

    'Funcion usada para construir cadena de Filtro de SQL 
    Public Function armaCadenaSQL(ByVal chkList As CheckedListBox, ByVal campo As String, ByVal startChar As String, ByVal endChar As String) As String
        Dim str As String
        ' Builds "campo in <start>'v1','v2'<end> And ", one value per checked item, for example
        ' "CVE in ['01','O''B'] And " for values 01 and O'B.
        str = campo & " in " & startChar
        Dim cuentaOnlin As Integer = 0
        Dim itemChecks As CheckedListBox.CheckedItemCollection = chkList.CheckedItems
        For cuentaOnlin = 0 To itemChecks.Count - 1
            ' The value comes from the list's ValueMember, so each checked item is made the
            ' selected item before SelectedValue is read; this leaves the last checked item
            ' selected.
            chkList.SelectedItem = itemChecks.Item(cuentaOnlin)
            str &= "'" & chkList.SelectedValue.ToString.Trim.Replace("'", "''") & "',"
        Next
        ' Drops the comma after the last value; when nothing is checked it drops the opening
        ' character instead, so callers rely on validaListas having reported empty lists.
        str = Mid(str, 1, Len(str) - 1)
        str &= endChar & " And "
        info = True
        Return str
    End Function
    'FUNCION ESPECIFICA PARA EL CAMPO CVE_SUCURSAL EL CUAL POSEE DOBLE CONDICION EN SU LLAVE (IN,CVE_COMPANIA)
    Public Function armaCadenaSucursalesSql(ByVal campo As String, ByVal startChar As String, ByVal endChar As String) As String

        Dim str As String
        str = campo & " in " & startChar
        Dim cuentaOnlin As Integer = 0
        Dim itemChecks As CheckedListBox.CheckedItemCollection = chklCompanias.CheckedItems
        For cuentaOnlin = 0 To chklCompanias.CheckedItems.Count - 1
            chklCompanias.SelectedItem = itemChecks.Item(cuentaOnlin)
            str &= "'" & chklCompanias.SelectedValue.ToString.Trim.Replace("'", "''") & "',"
        Next
        str = Mid(str, 1, Len(str) - 1)
        str &= endChar & " And "
        info = True
        Return str
    End Function
#End Region

#Region "funciones molestas"
    'VALIDACIONES NECESARIAS PARA GENERAR FILTROS COMPLETOS
    Public Function validaListas() As Boolean
        ' Checks lists in a fixed order and stops at the first empty one, which has already been
        ' warned about and focused by elemenMarcados; True means every required list has a
        ' selection.
        If elemenMarcados(chklCompanias, "la Empresa") = True Then
            Return False
        ElseIf elemenMarcados(chklSucursales, "la(s) Sucursal(es)") = True Then
            Return False
        ElseIf pnlCombos.Visible = True And elemenMarcados(chklConceptos, "la(s) Opcion(es)") = True Then
            Return False
        ElseIf chklTrabajadores.Visible = True And chklTrabajadores.Enabled = True Then
            If elemenMarcados(chklTrabajadores, "el Tipo de Trabajador") = True Then
                Return False
            End If
        End If
        Return True
    End Function
    'FUNCION PARA VALIDAR ELEMENTOS ACTIVOS EN CASILLAS SELECCIONABLES
    Private Function elemenMarcados(ByVal chkList As CheckedListBox, ByVal mentext As String) As Boolean
        ' A hidden list never counts as empty, so hidden lists do not block validation.
        If chkList.CheckedItems.Count <= 0 And chkList.Visible = True Then
            MessageBox.Show("Seleccione " & mentext & " a consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            chkList.Focus()
            Return True
        Else
            Return False
        End If

    End Function
    'EJECUTA CONSULTA EN BASE A SELECCION DE COMBO DE AGRUPACION 
    Private Sub cmbAgrupacion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAgrupacion.SelectedIndexChanged
        ' Each grouping binds chklConceptos to its catalog with its own display and value columns;
        ' for "Tipo Trabajador" and "Banco" the separate worker-type list is hidden, so
        ' setFiltroSQL and validaListas skip it.
        If cmbAgrupacion.Text = "Departamento" Then
            pnlCombos.Visible = True

            infoLstconceptos(chklConceptos, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            Label7.Visible = True
            chklTrabajadores.Visible = True
            btnSeleccion3.Visible = True
        ElseIf cmbAgrupacion.Text = "Centro Costo" Then
            pnlCombos.Visible = True

            infoLstconceptos(chklConceptos, dtCENTROCOSTO, "txt1", "cve1")
            Label7.Visible = True
            chklTrabajadores.Visible = True
            btnSeleccion3.Visible = True
        ElseIf cmbAgrupacion.Text = "Puesto" Then
            pnlCombos.Visible = True

            infoLstconceptos(chklConceptos, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            Label7.Visible = True
            chklTrabajadores.Visible = True
            btnSeleccion3.Visible = True
        ElseIf cmbAgrupacion.Text = "Tipo Trabajador" Then
            pnlCombos.Visible = True

            infoLstconceptos(chklConceptos, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")
            Label7.Visible = False
            chklTrabajadores.Visible = False
            btnSeleccion3.Visible = False
        ElseIf cmbAgrupacion.Text = "Banco" Then
            pnlCombos.Visible = True

            infoLstconceptos(chklConceptos, dtBANCO, "NOMBRE", "CLAVE")
            Label7.Visible = False
            chklTrabajadores.Visible = False
            btnSeleccion3.Visible = False
        ElseIf cmbAgrupacion.Text = "General" Then
            pnlCombos.Visible = False
            Label7.Visible = False
            chklTrabajadores.Visible = False
            btnSeleccion3.Visible = False
        Else
            pnlCombos.Visible = False
            Label7.Visible = False
            chklTrabajadores.Visible = False
            btnSeleccion3.Visible = False
        End If
        ' The grouping is recorded in the public field, and the button label is set to its
        ' select-all wording to match the freshly bound list.
        cmbOpcionSeleccionada = cmbAgrupacion.Text.Trim
        btnSeleccion2.Text = "Seleccionar Todas las Opciones"
    End Sub
    'Datasource
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        ' Clearing DataSource first forces the list to rebind even when the same table is assigned
        ' again.
        clb.DataSource = Nothing
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function
    'REEMPLAZO DE POSICION DE GRUPO CONCEPTOS (SOLO NOMINAS)
    Public Function setCoordenadaspnlAgrupacion()
        Dim ptr As System.Drawing.Point
        With ptr
            .X = 336
            .Y = 0
        End With
        pnlAgrupacion.Location = ptr
    End Function
#End Region
    ''' <summary>
    ''' Trimmed text of the current grouping, written by both the grouping handler and
    ''' FiltraPorEmpresa.
    ''' </summary>
    Public cmbOpcionSeleccionada As String = ""

    Private Sub cmbTipoNomina_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbTipoNomina.SelectedIndexChanged
        ' The guard keeps this event from reloading periods while FiltraPorEmpresa is binding the
        ' combo at load; FiltraPorEmpresa calls FiltraPeriodos itself afterwards.
        If lContinua = True Then
            Call FiltraPeriodos()
        End If
    End Sub
    Private Sub FiltraPeriodos()
        ' Periods depend on both the selected payroll type and FiltroEmpresa, so FiltroEmpresa
        ' must already hold the current company.
        Dim iTipoNomina As String = cmbTipoNomina.SelectedValue

        dtPERIODOS = CLS_PERIODO.GetPeriodosByTipoNominaEmpresa(iTipoNomina, FiltroEmpresa.Trim)
        cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
        cmbPeriodos.DataSource = dtPERIODOS
        ' Selecting the first period raises cmbPeriodos_SelectedIndexChanged, which sets
        ' Clave_Periodo and NominaActual.
        cmbPeriodos.SelectedIndex = 0
    End Sub

    Private Sub cmbPeriodos_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbPeriodos.SelectedIndexChanged


        Clave_Periodo = cmbPeriodos.Text.Trim
        ' This handler has no lContinua guard, so it also runs during the first binding; it reads
        ' the "Periodo" column of the first row returned, so the lookup must return at least one
        ' row.
        dtPERACTUAL = CLS_CATALOGOS.GetPeriodoActualSiNo(cmbTipoNomina.SelectedValue, Clave_Periodo.Trim)
        NominaActual = dtPERACTUAL.Rows(0).Item("Periodo")

        If _Operacion = "N" Then
            Call ValidaCalculo()
        End If

    End Sub

    Private Sub cmbOperacion_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbOperacion.SelectedIndexChanged
        operacion = cmbOperacion.Text.Trim
    End Sub

    Private Sub chkSoloNegativos_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkSoloNegativos.CheckedChanged
        ' Negatives only and the amount threshold are exclusive; unchecking resets the threshold
        ' to "0" so setFiltroSQL always has a numeric value to convert.
        Label3.Enabled = Not chkSoloNegativos.Checked
        txtMenoresA.Enabled = Not chkSoloNegativos.Checked
        If chkSoloNegativos.Checked = False Then
            txtMenoresA.Text = "0"
        End If

    End Sub

    Private Sub ValidaCalculo()

        Dim iTipoNomina As String = cmbTipoNomina.SelectedValue

        ' A False result from the pending-calculation lookup only shows an error; the period stays
        ' selected and nothing else is blocked.
        If Not CLS_CATALOGOS.GetCalculoPendienteByPeriodo(iTipoNomina, Clave_Periodo.Trim, FiltroEmpresa.Trim) Then
            MessageBox.Show("En este periodo existen conceptos sin calcular" & vbCrLf & "debe realizar un calculo general o individual", "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub

    Private Sub FiltraPorEmpresa()
        ' Every catalog below is keyed by this company key, so it is read first.
        FiltroEmpresa = cmbEmpresa.SelectedValue

        dtTIPONOMINA = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        cmbTipoNomina.DataSource = dtTIPONOMINA
        cmbTipoNomina.DisplayMember = "descripcion"
        cmbTipoNomina.ValueMember = "CLAVE_NOMINA"
        ' The payroll-type combo is bound before FiltraPeriodos because periods are looked up by
        ' its SelectedValue.
        cmbTipoNomina.SelectedIndex = 0

        FiltraPeriodos()

        dtCOMPANIAS = CLS_CATALOGOS.GetCatEmpresas(FiltroEmpresa.Trim)
        infoLstconceptos(chklCompanias, dtCOMPANIAS, "txt204", "cve153")


        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa.Trim)
        infoLstconceptos(chklSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa.Trim)
        infoLstconceptos(chklTrabajadores, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")
        ' The old department, cost-center and position tables are released before reloading, so a
        ' failed lookup does not leave another company's catalog behind.
        dtDEPARTAMENTOS = Nothing
        dtCENTROCOSTO = Nothing
        dtPUESTO = Nothing
        dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa.Trim)

        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim, "")
        dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa.Trim)

        ' Repeats the grouping binding because the tables behind chklConceptos were just replaced;
        ' without it the list would keep showing the previous company's items.
        If cmbAgrupacion.Text = "Departamento" Then
            pnlCombos.Visible = True
            infoLstconceptos(chklConceptos, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            Label7.Visible = True
            chklTrabajadores.Visible = True
            btnSeleccion3.Visible = True
        ElseIf cmbAgrupacion.Text = "Centro Costo" Then
            pnlCombos.Visible = True

            infoLstconceptos(chklConceptos, dtCENTROCOSTO, "txt1", "cve1")
            Label7.Visible = True
            chklTrabajadores.Visible = True
            btnSeleccion3.Visible = True
        ElseIf cmbAgrupacion.Text = "Puesto" Then
            pnlCombos.Visible = True

            infoLstconceptos(chklConceptos, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            Label7.Visible = True
            chklTrabajadores.Visible = True
            btnSeleccion3.Visible = True
        ElseIf cmbAgrupacion.Text = "Tipo Trabajador" Then
            pnlCombos.Visible = True

            infoLstconceptos(chklConceptos, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")
            Label7.Visible = False
            chklTrabajadores.Visible = False
            btnSeleccion3.Visible = False
        ElseIf cmbAgrupacion.Text = "Banco" Then
            pnlCombos.Visible = True

            infoLstconceptos(chklConceptos, dtBANCO, "NOMBRE", "CLAVE")
            Label7.Visible = False
            chklTrabajadores.Visible = False
            btnSeleccion3.Visible = False
        ElseIf cmbAgrupacion.Text = "General" Then
            pnlCombos.Visible = False
            Label7.Visible = False
            chklTrabajadores.Visible = False
            btnSeleccion3.Visible = False
        Else
            pnlCombos.Visible = False
            Label7.Visible = False
            chklTrabajadores.Visible = False
            btnSeleccion3.Visible = False
        End If
        cmbOpcionSeleccionada = cmbAgrupacion.Text.Trim
        btnSeleccion2.Text = "Seleccionar Todas las Opciones"
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Company changes reload every per-company catalog only after loading has finished.
        If lContinua = True Then
            Call FiltraPorEmpresa()
        End If
    End Sub

End Class
