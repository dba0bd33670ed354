' Windows Forms user control that gathers payroll report criteria from combos and checked lists
' and turns them into a filter string. On load it fills the combos and lists from CLS_CATALOGOS
' tables. Choosing a company narrows the branch list, the grouping combo picks which catalog fills
' the options list, and the payroll type drives the period list. The host sets column names
' through the campo* properties and then reads Filtro, which joins one "column in [...]" clause
' per list. The cargado and info flags are shared between the string builders and the list
' handlers, so selection changes made by the code itself don't re-run those handlers.
Imports Procesos.CatalogosHelper
Imports LORVAVEX.Cls_Cons_Generales

Public Class CTRL_PREFILTRO2_TN2

#Region " Variables Privadas "

    ''' <summary>
    ''' Catalog tables, each loaded once in SetCatalogosGenerales_. The lists bind to them, so a
    ''' RowFilter on dtSUCURSALES.DefaultView changes which branches chklSucursales shows.
    ''' </summary>
    Private dtCOMPANIAS, dtSUCURSALES, dtDEPARTAMENTOS, dtCENTROCOSTO, dtPUESTO, dtTIPOTRABAJADOR As DataTable
    Private dtTIPONOMINA, dtPERIODOS, dtPERACTUAL As DataTable

    ''' <summary>
    ''' compania through tipo_nomina hold the column names, set through the campo* properties, that
    ''' setFiltroSQL puts in front of each clause; they start empty.
    ''' </summary>
    Private compania As String = ""
    Private sucursal As String = ""
    Private depto As String = ""
    Private centro_costo As String = ""
    Private puesto As String = ""
    Private tipo_trabajador As String = ""
    Private tipo_nomina As String = ""
    ''' <summary>
    ''' Period key copied from cmbPeriodos text on every period change; it can also be set through
    ''' campoPeriodo.
    ''' </summary>
    Private Clave_Periodo As String = ""
    Private indice_sucursal As Integer = 0
    ''' <summary>
    ''' Text of cmbOperacion, refreshed on each selection change; it is separate from _Operacion.
    ''' </summary>
    Private operacion As String
    ''' <summary>
    ''' Value of the "Periodo" column in the first row returned for the selected payroll type and
    ''' period.
    ''' </summary>
    Private NominaActual As String
    Private Negativos As String
    Private MenoresA As Double
    Private FormaPago As String
    ''' <summary>
    ''' Index that chklCompanias_SelectedIndexChanged treats as the one checked company;
    ''' CheckAllItems resets it to 0.
    ''' </summary>
    Private chklcompapun As Integer
    ''' <summary>
    ''' The company and branch handlers do nothing while this is False. setFiltroSQL clears it while
    ''' armaCadenaSQL moves the selection through the lists, so those moves don't re-run the
    ''' handlers.
    ''' </summary>
    Private cargado As Boolean = False
    ''' <summary>
    ''' Set by armaCadenaSQL, armaCadenaSucursalesSql and the company handler. The branch handler
    ''' runs only when it is True, and clears it first.
    ''' </summary>
    Private info As Boolean = False
    ''' <summary>
    ''' Last branch clause built by the branch handler; only its length is used.
    ''' </summary>
    Private Str As String = ""
    ''' <summary>
    ''' When "N", setFiltroSQL adds the payroll-type clause and each period change runs
    ''' ValidaCalculo.
    ''' </summary>
    Private _Operacion As String

    ''' <summary>
    ''' Stays False until Load finishes, so the payroll-type handler doesn't reload periods while
    ''' SetCatalogosGenerales_ binds cmbTipoNomina.
    ''' </summary>
    Private lContinua As Boolean = False

    ''' <summary>
    ''' Trimmed grouping text, updated on every cmbAgrupacion change.
    ''' </summary>
    Public cmbOpcionSeleccionada As String = ""

#End Region

#Region " Propiedades "

    ''' <summary>
    ''' Each read rebuilds the filter from the current UI state through setFiltroSQL; the setter
    ''' ignores its value.
    ''' </summary>
    Public Property Filtro() As String
        Get
            Filtro = setFiltroSQL()
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    Public Property campoNominaActual() As String
        Get
            campoNominaActual = NominaActual
        End Get
        Set(ByVal Value As String)
            NominaActual = Value
        End Set
    End Property
    Public Property OperacionNF() As String
        Get
            OperacionNF = _Operacion
        End Get
        Set(ByVal Value As String)
            _Operacion = Value

        End Set
    End Property
    Public Property campoPeriodo() As String
        Get
            campoPeriodo = Clave_Periodo
        End Get
        Set(ByVal Value As String)
            Clave_Periodo = Value
        End Set
    End Property

    Public Property campoOperacion() As String
        Get
            campoOperacion = operacion
        End Get
        Set(ByVal Value As String)
            operacion = Value
        End Set
    End Property

    Public Property campoCia() As String
        Get
            campoCia = compania
        End Get
        Set(ByVal Value As String)
            compania = Value
        End Set
    End Property

    Public Property campoSuc() As String
        Get
            campoSuc = sucursal
        End Get
        Set(ByVal Value As String)
            sucursal = Value
        End Set
    End Property

    Public Property campoDepto() As String
        Get
            campoDepto = depto
        End Get
        Set(ByVal Value As String)
            depto = Value
        End Set
    End Property

    Public Property campoCentroCosto() As String
        Get
            campoCentroCosto = centro_costo
        End Get
        Set(ByVal Value As String)
            centro_costo = Value
        End Set
    End Property

    Public Property campoPuesto() As String
        Get
            campoPuesto = puesto
        End Get
        Set(ByVal Value As String)
            puesto = Value
        End Set
    End Property

    Public Property campoTipoTrabajador() As String
        Get
            campoTipoTrabajador = tipo_trabajador
        End Get
        Set(ByVal Value As String)
            tipo_trabajador = Value
        End Set
    End Property

    Public Property campoTipoNomina() As String
        Get
            campoTipoNomina = tipo_nomina
        End Get
        Set(ByVal Value As String)
            tipo_nomina = Value
        End Set
    End Property

    ''' <summary>
    ''' Get returns Nothing. Setting appends the given combo's items to cmbAgrupacion and selects
    ''' index 0, which can fire the grouping handler that binds chklConceptos; CheckListItems_ then
    ''' checks the options now in that list.
    ''' </summary>
    Public Property cmbOpciones() As ComboBox
        Get

        End Get
        Set(ByVal Value As ComboBox)
            SetCmbAgrupacion_(Value)
            CheckListItems_(chklConceptos)
        End Set
    End Property

    ''' <summary>
    ''' String-typed wrapper over an Integer field, converted implicitly both ways, so a non-numeric
    ''' string throws on set.
    ''' </summary>
    Public Property indiceSucursal() As String
        Get
            indiceSucursal = indice_sucursal
        End Get
        Set(ByVal Value As String)
            indice_sucursal = Value
        End Set
    End Property

    ''' <summary>
    ''' Overwritten with "S" or "N" from chkSoloNegativos every time Filtro is read.
    ''' </summary>
    Public Property ImportesNegativos() As String
        Get
            ImportesNegativos = Negativos
        End Get
        Set(ByVal Value As String)
            Negativos = Value
        End Set
    End Property

    ''' <summary>
    ''' Overwritten with CDbl of txtMenoresA every time Filtro is read.
    ''' </summary>
    Public Property ImportesMenoresA() As Double
        Get
            ImportesMenoresA = MenoresA
        End Get
        Set(ByVal Value As Double)
            MenoresA = Value
        End Set
    End Property

    ''' <summary>
    ''' Overwritten with the trimmed cmbFormaPago text every time Filtro is read.
    ''' </summary>
    Public Property FormadePago() As String
        Get
            FormadePago = FormaPago
        End Get
        Set(ByVal Value As String)
            FormaPago = Value
        End Set
    End Property

#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#Region "Eventos del Control"

    Private Sub CTRL_PREFILTRO_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Catalogs are bound before lContinua is raised, so the bindings made here don't trigger a
        ' second period load.
        SetCatalogosGenerales_()
        lContinua = True
    End Sub

#End Region

#Region "Métodos Privados"

    Private Sub SetCatalogosGenerales_()
        ' Valores por Default
        cmbOperacion.SelectedIndex = 0
        cmbFormaPago.SelectedIndex = 0
        cmbOrden.SelectedIndex = 0

        ' Nóminas
        dtTIPONOMINA = CLS_CATALOGOS.GetCatalogoTiposNomina()

        ' CLAVE_NOMINA is the SelectedValue passed to the period lookups and used in the
        ' payroll-type clause.
        cmbTipoNomina.DataSource = dtTIPONOMINA
        cmbTipoNomina.DisplayMember = "descripcion"
        cmbTipoNomina.ValueMember = "CLAVE_NOMINA"
        ' This selection can fire cmbTipoNomina_SelectedIndexChanged, but lContinua is still
        ' False, so only the explicit FiltraPeriodos call below loads periods.
        cmbTipoNomina.SelectedIndex = 0

        ' Obtiene Lista de Períodos
        FiltraPeriodos()

        'Companias
        dtCOMPANIAS = CLS_CATALOGOS.GetCatologoCompanias()
        ' Companies, branches and worker types are bound now. Departments, cost centers and jobs
        ' are only fetched here; cmbAgrupacion_SelectedIndexChanged binds them to chklConceptos
        ' later.
        infoLstconceptos(chklCompanias, dtCOMPANIAS, "nombre_compania", "CLAVE_COMPANIA")

        'Sucursales
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursales()
        infoLstconceptos(chklSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        'TipoTrabajador
        dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTipoTrabajador()
        infoLstconceptos(chklTrabajadores, dtTIPOTRABAJADOR, "clave_nombre", "CLAVE_FACTOR")

        'Departamentos
        dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentos()

        'Centros de Costo
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatalogoCentrosCosto()

        'Puestos
        dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestos()
    End Sub

    ''' <summary>
    ''' Appends without clearing, so each call adds another copy of the items; an empty source adds
    ''' nothing and selects nothing.
    ''' </summary>
    Public Sub SetCmbAgrupacion_(ByVal cmb As ComboBox)
        Dim i As Integer = 0
        If cmb.Items.Count > 0 Then
            For i = 0 To cmb.Items.Count - 1
                cmbAgrupacion.Items.Add(cmb.Items(i))
            Next
            cmbAgrupacion.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Checks every item currently in the list; an empty list is left as is.
    ''' </summary>
    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)
        Next i
    End Sub

    ''' <summary>
    ''' Mirror of CheckListItems_, unchecking every item.
    ''' </summary>
    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Unchecked)
            chkList.SetItemChecked(i, False)
        Next i
    End Sub

    ''' <summary>
    ''' Needs at least one company item, because item 0 is checked directly.
    ''' </summary>
    Public Sub CheckAllItems()
        chklCompanias.SetItemChecked(0, True)
        chklcompapun = 0

        ' The filter uses the selected company, not necessarily item 0, and keeps branches whose
        ' key starts with it: key "01" gives LIKE '01*'.
        dtSUCURSALES.DefaultView.RowFilter = "CLAVE_COMPANIA LIKE '" & chklCompanias.SelectedValue.ToString().Trim() & "*'"
        CheckListItems_(chklSucursales)
        ' Worker types are touched only when that list is shown and enabled, the same test
        ' setFiltroSQL and validaListas apply.
        If chklTrabajadores.Visible = True And chklTrabajadores.Enabled = True Then
            CheckListItems_(chklTrabajadores)
        End If
        ' Set last, which switches on the company and branch handlers.
        cargado = True
    End Sub

    ''' <summary>
    ''' Clears all four lists but leaves cargado and chklcompapun as they were.
    ''' </summary>
    Public Sub UnCheckAllItems()
        UnCheckListItems_(chklCompanias)
        UnCheckListItems_(chklSucursales)
        UnCheckListItems_(chklConceptos)
        UnCheckListItems_(chklTrabajadores)
    End Sub

    ''' <summary>
    ''' Each button toggles one list. Only the branch button passes 1, so the options list is
    ''' re-enabled or disabled to match the new branch selection.
    ''' </summary>
    Private Sub btns_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccion1.Click, btnSeleccion2.Click, btnSeleccion3.Click
        If sender Is btnSeleccion1 Then
            selecdeselec(chklSucursales, btnSeleccion1, e, 1)
        ElseIf sender Is btnSeleccion2 Then
            selecdeselec(chklConceptos, btnSeleccion2, e, 0)
        ElseIf sender Is btnSeleccion3 Then
            selecdeselec(chklTrabajadores, btnSeleccion3, e, 0)
        End If

    End Sub

    ''' <summary>
    ''' The button text doubles as state: text starting with "S" means check all, anything else
    ''' means uncheck all. A list with nothing checked always takes the check-all path. The text is
    ''' then flipped, so "Seleccionar..." becomes "Deseleccionar...".
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal e As System.EventArgs, ByVal opcion As Integer)
        Dim txt As String = Microsoft.VisualBasic.Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or txt = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
        If opcion = 1 Then
            ' The branch handler has an effect here only when cargado and info are both True.
            chklSucursales_SelectedIndexChanged(chkList, e)
        End If
    End Sub

    ''' <summary>
    ''' Joins one clause per list. A failing step, such as non-numeric text in txtMenoresA, shows a
    ''' message and the function returns Nothing.
    ''' </summary>
    Private Function setFiltroSQL() As String

        Dim filtro As String
        Try
            Negativos = IIf(chkSoloNegativos.Checked, "S", "N")
            MenoresA = CDbl(txtMenoresA.Text)
            FormaPago = cmbFormaPago.Text.Trim
            ' Keeps the handlers quiet while armaCadenaSQL moves SelectedItem through the lists.
            cargado = False

            'Filtro de Compañias
            filtro = Me.armaCadenaSQL(Me.chklCompanias, Me.compania, "[", "]")

            'Filtro de Sucursales
            filtro = filtro & Me.armaCadenaSQL(Me.chklSucursales, Me.sucursal, "[", "]")

            'Filtramos las Opciones por Departamento, Centro de Costo, Puesto o Tipo de Trabajador
            If cmbAgrupacion.Text = "Departamento" Then
                ' Filtra por Departamento
                filtro = filtro & Me.armaCadenaSQL(Me.chklConceptos, Me.depto, "[", "]")
            ElseIf cmbAgrupacion.Text = "Centro Costo" Then
                ' Filtra por Centro de Costo
                filtro = filtro & Me.armaCadenaSQL(Me.chklConceptos, Me.centro_costo, "[", "]")
            ElseIf cmbAgrupacion.Text = "Puesto" Then
                ' Filtra por Puesto 
                filtro = filtro & Me.armaCadenaSQL(Me.chklConceptos, Me.puesto, "[", "]")
            ElseIf cmbAgrupacion.Text = "Tipo Trabajador" Then
                ' Filtra por Tipo Trabajador 
                filtro = filtro & Me.armaCadenaSQL(Me.chklConceptos, tipo_trabajador, "[", "]")
            End If

            ' This clause is added only while the worker-type list is shown and enabled. For
            ' grouping "Tipo Trabajador" that list is hidden, so tipo_trabajador isn't filtered
            ' twice.
            If chklTrabajadores.Visible = True And chklTrabajadores.Enabled = True Then
                filtro = filtro & Me.armaCadenaSQL(Me.chklTrabajadores, tipo_trabajador, "[", "]")
            End If

            If filtro <> "" Then
                ' Every clause ends in " And ", five characters, so cutting five removes only the
                ' last connector: "A in ['1'] And B in ['2'] And " becomes "A in ['1'] And B in
                ' ['2']".
                filtro = Microsoft.VisualBasic.Mid(filtro, 1, Len(filtro) - 5)
            End If

            Dim TipoNom As String = cmbTipoNomina.SelectedValue

            ' Payroll-type clause only for operation "N" with a non-blank column name. It compares
            ' with the selected CLAVE_NOMINA, e.g. TN = 'Q'.
            If _Operacion = "N" Then
                If campoTipoNomina.Trim <> "" Then
                    filtro = filtro & " and " & campoTipoNomina.Trim & " = '" & TipoNom.ToString.Trim & "'"
                End If
            End If

            cargado = True
            Return filtro

        Catch xc As Exception
            ' cargado is restored on failure too, so the handlers aren't left switched off.
            cargado = True
            MessageBox.Show("setFiltroSQL :" & xc.Message)
        End Try


    End Function

    ''' <summary>
    ''' Builds "campo in &lt;startChar&gt;'v1','v2'&lt;endChar&gt; And " from the ValueMember of
    ''' each checked item. To read a value, each checked item is made the selection, which fires the
    ''' list's SelectedIndexChanged handler and leaves the last checked item selected.
    ''' </summary>
    Public Function armaCadenaSQL(ByVal chkList As CheckedListBox, ByVal campo As String, ByVal startChar As String, ByVal endChar As String) As String
        Dim SQL As String = campo & " in " & startChar

        Dim Post As Object
        Dim j As Integer
        With chkList.CheckedItems
            For j = 0 To .Count - 1
                Post = .Item(j)
                chkList.SelectedItem = Post
                SQL = SQL & "'" & chkList.SelectedValue.ToString.Trim & "',"
            Next j

        End With
        ' Drops the trailing comma. With nothing checked it drops startChar instead, giving "campo
        ' in <endChar> And ".
        SQL = Microsoft.VisualBasic.Mid(SQL, 1, Len(SQL) - 1)
        SQL = SQL & endChar & " And "
        ' Lets the next branch selection change run its handler.
        info = True
        Return SQL
    End Function


    ''' <summary>
    ''' Same steps as armaCadenaSQL, but always over chklCompanias.
    ''' </summary>
    Public Function armaCadenaSucursalesSql(ByVal campo As String, ByVal startChar As String, ByVal endChar As String) As String
        Dim SQL As String = campo & " in " & startChar

        Dim Post As Object
        Dim j As Integer
        With chklCompanias.CheckedItems
            For j = 0 To chklCompanias.CheckedItems.Count - 1
                Post = .Item(j)
                chklCompanias.SelectedItem = Post
                SQL = SQL & "'" & chklCompanias.SelectedValue.ToString.Trim & "',"
            Next j
        End With
        SQL = Microsoft.VisualBasic.Mid(SQL, 1, Len(SQL) - 1)
        SQL = SQL & endChar & " And "
        info = True
        Return SQL
    End Function

    ''' <summary>
    ''' Checks company, branches, options and worker type in that order. It stops at the first
    ''' visible list with nothing checked, after that list's warning and focus. Options count only
    ''' while pnlCombos is shown.
    ''' </summary>
    Public Function validaListas() As Boolean
        ' Empresa
        If elemenMarcados(chklCompanias, "la Empresa") Then
            validaListas = False
            Exit Function
        End If

        ' Sucursales
        If elemenMarcados(chklSucursales, "la(s) Sucursal(es)") Then
            validaListas = False
            Exit Function
        End If

        ' Opciones
        If pnlCombos.Visible = True And elemenMarcados(chklConceptos, "la(s) Opcion(es)") Then
            validaListas = False
            Exit Function
        End If

        If chklTrabajadores.Visible = True And chklTrabajadores.Enabled = True Then
            If elemenMarcados(chklTrabajadores, "el Tipo de Trabajador") Then
                validaListas = False
                Exit Function
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns True, after warning and focusing, only for a visible list with no checked items, so
    ''' hidden lists always pass.
    ''' </summary>
    Private Function elemenMarcados(ByVal chkList As CheckedListBox, ByVal mentext As String) As Boolean
        If chkList.CheckedItems.Count <= 0 And chkList.Visible = True Then
            MessageBox.Show("Seleccione " & mentext & " a consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            chkList.Focus()
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Makes the company list single-choice: when the selection moves, the tracked index is
    ''' unchecked and the new index is tracked. With a company checked, branches narrow to keys
    ''' starting with its key. With none checked, LIKE '' keeps only rows whose company key is
    ''' empty, and the options list is disabled.
    ''' </summary>
    Private Sub chklCompanias_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chklCompanias.SelectedIndexChanged
        If cargado Then
            If chklcompapun <> chklCompanias.SelectedIndex Then
                chklCompanias.SetItemChecked(chklcompapun, False)
                chklcompapun = chklCompanias.SelectedIndex
            End If

            If chklCompanias.CheckedItems.Count > 0 Then

                Cursor.Current = Cursors.WaitCursor
                ' Both paths disable the list while working; it is re-enabled, with the branch
                ' list, at the end.
                chklCompanias.Enabled = False

                dtSUCURSALES.DefaultView.RowFilter = "CLAVE_COMPANIA LIKE '" & chklCompanias.SelectedValue.ToString().Trim() & "*'"

                If Microsoft.VisualBasic.Mid(btnSeleccion1.Text, 1, 1) = "S" Then
                    btnSeleccion1.Text = btnSeleccion1.Text.Replace("S", "Des")
                Else
                    btnSeleccion1.Text = btnSeleccion1.Text.Replace("Des", "S")
                End If

                MessageBox.Show("Seleccione una o varias Sucursales", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Raised so the next branch selection rebuilds the branch clause.
                info = True


            ElseIf chklCompanias.CheckedItems.Count = 0 Then


                Cursor.Current = Cursors.WaitCursor
                chklCompanias.Enabled = False

                dtSUCURSALES.DefaultView.RowFilter = "CLAVE_COMPANIA LIKE ''"

                btnSeleccion2.Enabled = False
                chklConceptos.Enabled = False

                MessageBox.Show("Necesita seleccionar una Compañía", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If

            chklCompanias.Enabled = True
            chklSucursales.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' info is cleared before armaCadenaSQL because that call re-selects branch items and fires
    ''' this handler again; armaCadenaSQL sets info back when it ends.
    ''' </summary>
    Private Sub chklSucursales_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chklSucursales.SelectedIndexChanged

        If cargado = True Then
            If info Then

                Cursor.Current = Cursors.WaitCursor
                chklSucursales.Enabled = False

                info = False
                Str = armaCadenaSQL(chklSucursales, "CLAVE_SUCURSAL", "(", ")")

                ' With nothing checked the clause is "CLAVE_SUCURSAL in ) And ", 24 characters;
                ' any checked key makes it longer. So below 25 means no branch is checked, and the
                ' options list is disabled.
                If Str.Length < 25 Then
                    btnSeleccion2.Enabled = False
                    chklConceptos.Enabled = False
                Else
                    btnSeleccion2.Enabled = True
                    chklConceptos.Enabled = True
                End If

                chklSucursales.Enabled = True
            End If
        End If


    End Sub

    ''' <summary>
    ''' For Departamento, Centro Costo and Puesto the worker-type list appears beside the options.
    ''' For Tipo Trabajador it is hidden, because the options already are worker types. General and
    ''' any other text hide the options panel too, which also exempts it from validaListas.
    ''' </summary>
    Private Sub cmbAgrupacion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAgrupacion.SelectedIndexChanged
        If cmbAgrupacion.Text = "Departamento" Then
            pnlCombos.Visible = True
            infoLstconceptos(chklConceptos, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            Label7.Visible = True
            chklTrabajadores.Visible = True
            btnSeleccion3.Visible = True
        ElseIf cmbAgrupacion.Text = "Centro Costo" Then
            pnlCombos.Visible = True
            infoLstconceptos(chklConceptos, dtCENTROCOSTO, "clave_nombre", "CLAVE_CENTRO")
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
            infoLstconceptos(chklConceptos, dtTIPOTRABAJADOR, "clave_nombre", "CLAVE_FACTOR")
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

        ' Resets the options button to its check-all state, the "S" that selecdeselec tests for.
        btnSeleccion2.Text = "Seleccionar Todas las Opciones"

    End Sub

    ''' <summary>
    ''' Binds clb to dt, showing the display column; value is the column whose values armaCadenaSQL
    ''' puts in the clause. Nothing is returned.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function

    Public Function setCoordenadaspnlAgrupacion()
        Dim cord As New System.Drawing.Point

        ' Fixed position inside the panel's container; the function returns nothing.
        cord.X = 336 : cord.Y = 0

        pnlAgrupacion.Location = cord

    End Function

    Private Sub cmbTipoNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoNomina.SelectedIndexChanged
        ' Periods reload only after Load has finished.
        If lContinua Then
            FiltraPeriodos()
        End If
    End Sub

    Private Sub FiltraPeriodos()
        ' Obtiene Lista de Períodos
        dtPERIODOS = CLS_CATALOGOS.GetPeriodosByTipoNomina(cmbTipoNomina.SelectedValue)
        cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
        cmbPeriodos.DataSource = dtPERIODOS
        ' Fires cmbPeriodos_SelectedIndexChanged, which updates Clave_Periodo and NominaActual for
        ' the first period.
        cmbPeriodos.SelectedIndex = 0
    End Sub

    Private Sub cmbPeriodos_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPeriodos.SelectedIndexChanged
        ' Keeps Clave_Periodo and NominaActual in step with the chosen period; with operation "N"
        ' the period is also checked for pending calculations.
        Clave_Periodo = cmbPeriodos.Text.Trim
        dtPERACTUAL = CLS_CATALOGOS.GetPeriodoActualSiNo(cmbTipoNomina.SelectedValue, Clave_Periodo.Trim)
        NominaActual = dtPERACTUAL.Rows(0)("Periodo")

        If _Operacion = "N" Then
            ValidaCalculo()
        End If

    End Sub

    Private Sub cmbOperacion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbOperacion.SelectedIndexChanged
        operacion = cmbOperacion.Text.Trim
    End Sub

    Private Sub chkSoloNegativos_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSoloNegativos.CheckedChanged
        ' "Only negatives" and the minimum amount exclude each other. Checking the box disables
        ' the amount; unchecking it re-enables the box and sets "0", so setFiltroSQL's CDbl gets a
        ' number.
        Label3.Enabled = Not chkSoloNegativos.Checked
        txtMenoresA.Enabled = Not chkSoloNegativos.Checked
        If chkSoloNegativos.Checked = False Then txtMenoresA.Text = "0"
    End Sub

    Private Sub ValidaCalculo()
        ' Only warns: the message appears when GetCalculoPendienteByPeriodo returns False, and the
        ' selection is kept either way.
        If Not CLS_CATALOGOS.GetCalculoPendienteByPeriodo(cmbTipoNomina.SelectedValue, Clave_Periodo.Trim, "") Then
            MessageBox.Show("En este periodo existen conceptos sin calcular" & vbCrLf & "debe realizar un calculo general o individual", "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub


#End Region


End Class
