' Lets a user narrow a payroll report by company, branch, grouping option and worker type, and
' turns those choices into a SQL condition string read through Filtro. On load, the companies
' allowed for the current login fill cmbEmpresa. Each company selection reloads the payroll types,
' periods and catalogs behind the check lists. Choosing a period looks up whether it is the
' current payroll, and the period load warns when concepts are still uncalculated. The host
' supplies column names through the campo properties, copies its grouping choices in through
' cmbOpciones, and can set defaults with CheckAllItems and check completeness with validaListas
' before reading Filtro. The flags cargado, info and lContinua keep list and combo handlers from
' reacting while data is bound or the filter is built.
Option Explicit On
Option Strict On
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CLS_DB

Public Class CTRL_PREFILTRO2EMP_TN

    '*******Inicio Variables
    Dim dtCOMPANIAS, dtSUCURSALES, dtDEPARTAMENTOS As DataTable
    ''' <summary>
    ''' Grouping catalogs loaded per company by FiltraPorEmpresa; they are bound to chklConceptos
    ''' only when cmbAgrupacion picks that grouping.
    ''' </summary>
    Dim dtCENTROCOSTO, dtPUESTO, dtTIPOTRABAJADOR As DataTable
    ''' <summary>
    ''' dtCOMPANIAS2 feeds cmbEmpresa from the user's profile, while dtCOMPANIAS fills
    ''' chklCompanias; the first row of dtPERACTUAL gives NominaActual.
    ''' </summary>
    Dim dtTIPONOMINA, dtPERIODOS, dtPERACTUAL, dtCOMPANIAS2 As DataTable

    ''' <summary>
    ''' These strings are column names, not values: setFiltroSQL puts each one on the left of an "in
    ''' [...]" list, so the host sets them through the campo properties before reading Filtro.
    ''' </summary>
    Dim compania As String = "", sucursal As String = "", depto As String = ""
    Dim centro_costo As String = "", puesto As String = "", tipo_trabajador As String = ""
    ''' <summary>
    ''' tipo_nomina is also a column name, but Clave_Periodo holds the selected period key, and
    ''' indice_sucursal is the position in cmbAgrupacion where the "Sucursal" grouping is removed or
    ''' reinserted.
    ''' </summary>
    Dim tipo_nomina As String = "", Clave_Periodo As String = "", indice_sucursal As Integer = 0
    Dim operacion As String
    Dim NominaActual As String
    ''' <summary>
    ''' Index of the company last checked; the company list handler unchecks it when another company
    ''' is selected, so checking a new company drops the previous one.
    ''' </summary>
    Dim chklcompapun As Integer
    ''' <summary>
    ''' cargado gates the list handlers: it is False until CheckAllItems or a finished setFiltroSQL
    ''' sets it, and is held False while the filter is built. info must also be True for the branch
    ''' handler to run; armaCadenaSQL sets it at the end of each call.
    ''' </summary>
    Dim cargado As Boolean = False, info As Boolean = False
    ''' <summary>
    ''' Last branch condition built by the branch handler; only its length is used.
    ''' </summary>
    Dim Str As String = ""
    ''' <summary>
    ''' Stays False until the first company load finishes, so the company and payroll-type handlers
    ''' do not rebuild catalogs while SetCatalogosGenerales_ binds them.
    ''' </summary>
    Dim lContinua As Boolean = False
    ''' <summary>
    ''' Hold the last grouping and level chosen, as trimmed combo text, for the host to read.
    ''' </summary>
    Public cmbOpcionSeleccionada As String = "", cmbNivelSeleccionado As String = ""
    ''' <summary>
    ''' Key of the selected company, set from cmbEmpresa by FiltraPorEmpresa and passed to the
    ''' catalog and period queries.
    ''' </summary>
    Private FiltroEmpresa As String
    '*******Fin Variables

    '*******Inicio Propiedades
    Public Property Filtro() As String
        Get
            ' Each read rebuilds the condition from the current check lists; the setter ignores
            ' its value.
            Filtro = setFiltroSQL()
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    ''' <summary>
    ''' Writing it reloads nothing, and the next FiltraPorEmpresa overwrites it from cmbEmpresa.
    ''' </summary>
    Public Property campoCveEmpresa() As String
        Get
            campoCveEmpresa = FiltroEmpresa
        End Get
        Set(ByVal value As String)
            FiltroEmpresa = value
        End Set
    End Property
    ''' <summary>
    ''' Also overwritten on each period change, from the Periodo column of the current-period
    ''' lookup.
    ''' </summary>
    Public Property campoNominaActual() As String
        Get
            campoNominaActual = NominaActual
        End Get
        Set(ByVal value As String)
            NominaActual = value
        End Set
    End Property
    ''' <summary>
    ''' Also overwritten with the trimmed text of cmbPeriodos on each period change.
    ''' </summary>
    Public Property campoPeriodo() As String
        Get
            campoPeriodo = Clave_Periodo
        End Get
        Set(ByVal value As String)
            Clave_Periodo = value
        End Set
    End Property

    ''' <summary>
    ''' Overwritten with the trimmed cmbOperacion text whenever that selection changes.
    ''' </summary>
    Public Property campoOperacion() As String
        Get
            campoOperacion = operacion
        End Get
        Set(ByVal value As String)
            operacion = value
        End Set
    End Property

    Public Property campoCia() As String
        Get
            campoCia = compania
        End Get
        Set(ByVal value As String)
            compania = value
        End Set
    End Property

    Public Property campoSuc() As String
        Get
            campoSuc = sucursal
        End Get
        Set(ByVal value As String)
            sucursal = value
        End Set
    End Property

    Public Property campoDepto() As String
        Get
            campoDepto = depto
        End Get
        Set(ByVal value As String)
            depto = value
        End Set
    End Property

    Public Property campoCentroCosto() As String
        Get
            campoCentroCosto = centro_costo
        End Get
        Set(ByVal value As String)
            centro_costo = value
        End Set
    End Property

    Public Property campoPuesto() As String
        Get
            campoPuesto = puesto
        End Get
        Set(ByVal value As String)
            puesto = value
        End Set
    End Property

    Public Property campoTipoTrabajador() As String
        Get
            campoTipoTrabajador = tipo_trabajador
        End Get
        Set(ByVal value As String)
            tipo_trabajador = value
        End Set
    End Property

    ''' <summary>
    ''' Column name compared with the selected payroll type; when blank, setFiltroSQL adds no
    ''' payroll-type condition.
    ''' </summary>
    Public Property campoTipoNomina() As String
        Get
            campoTipoNomina = tipo_nomina
        End Get
        Set(ByVal value As String)
            tipo_nomina = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns Nothing. Assigning a combo appends its items to cmbAgrupacion without
    ''' clearing it, so a second assignment adds them again.
    ''' </summary>
    Public Property cmbOpciones() As ComboBox
        Get
        End Get
        Set(ByVal value As ComboBox)
            SetCmbAgrupacion_(value) 'Integra informacion a la combo de agrupación
            ' When items were copied, SetCmbAgrupacion_ has already selected item 0, which raises
            ' the grouping handler and binds chklConceptos, so the items checked here belong to
            ' the newly bound catalog.
            CheckListItems_(chklConceptos) 'Visualiza a todos los conceptos en sus casillas los paint.

        End Set
    End Property

    Public Property indiceSucursal() As String
        Get
            indiceSucursal = CStr(indice_sucursal)
        End Get
        Set(ByVal value As String)
            ' CInt rounds a decimal string to the nearest even integer on a tie ("2.5" gives 2)
            ' and throws on text that is not numeric.
            indice_sucursal = CInt(value)
        End Set
    End Property
    '*******Fin Propiedades
    '*******Fin Nueva dinamica de Herencia Visual

    Private Sub CTRL_PREFILTRO_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Loads the companies and, through them, every catalog before the level and amount combos
        ' get their default selection.
        SetCatalogosGenerales_()

        cmbNivel.SelectedIndex = 0
        cmbImportes.SelectedIndex = 0

        ' Only from here on do the company and payroll-type handlers react to selection changes.
        lContinua = True
    End Sub

    Private Sub SetCatalogosGenerales_()

        cmbOperacion.SelectedIndex = 0

        ' Companies come from the login's profile; with none, every selector is disabled and no
        ' catalog is loaded.
        dtCOMPANIAS2 = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

        If Not dtCOMPANIAS2 Is Nothing AndAlso dtCOMPANIAS2.Rows.Count > 0 Then

            cmbEmpresa.Enabled = True
            cmbEmpresa.DataSource = dtCOMPANIAS2
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' lContinua is still False on first load, so this selection does not run
            ' FiltraPorEmpresa through the handler; it is called explicitly below.
            cmbEmpresa.SelectedIndex = 0

            cmbTipoNomina.Enabled = True
            cmbPeriodos.Enabled = True
            cmbImportes.Enabled = True
            cmbOperacion.Enabled = True
            cmbAgrupacion.Enabled = True
            cmbNivel.Enabled = True
            btnSeleccion2.Enabled = True
            btnSeleccion3.Enabled = True

            FiltraPorEmpresa()

            lContinua = True

        Else

            cmbEmpresa.Enabled = False
            cmbTipoNomina.Enabled = False
            cmbPeriodos.Enabled = False
            cmbImportes.Enabled = False
            cmbOperacion.Enabled = False
            cmbAgrupacion.Enabled = False
            cmbNivel.Enabled = False
            btnSeleccion2.Enabled = False
            btnSeleccion3.Enabled = False

        End If
    End Sub

    ''' <summary>
    ''' Copies each item of the supplied combo in order and selects the first, which raises
    ''' cmbAgrupacion_SelectedIndexChanged; an empty combo leaves the grouping untouched.
    ''' </summary>
    Public Sub SetCmbAgrupacion_(ByVal cmb As ComboBox)

        Dim i As Integer = 0

        If cmb.Items.Count > 0 Then

            For i = 0 To cmb.Items.Count - 1

                cmbAgrupacion.Items.Add(cmb.Items.Item(i))

            Next

            cmbAgrupacion.SelectedIndex = 0

        End If

    End Sub

    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)

        Dim a As Integer = 0

        For a = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(a, CheckState.Checked)
            chkList.SetItemChecked(a, True)
        Next

    End Sub

    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)

        Dim a As Integer = 0

        For a = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(a, CheckState.Unchecked)
            chkList.SetItemChecked(a, False)
        Next

    End Sub

    ''' <summary>
    ''' Default state: checks the first company, restricts branches to keys starting with the
    ''' selected company's value, checks all branches and, when shown, all worker types. Setting
    ''' cargado at the end switches the list handlers on.
    ''' </summary>
    Public Sub CheckAllItems()

        chklCompanias.SetItemChecked(0, True)
        chklcompapun = 0 'define set default first index

        ' LIKE with a trailing * is a prefix match, so a company value "01" keeps rows whose
        ' CLAVE_COMPANIA is "01", "010" and so on.
        dtSUCURSALES.DefaultView.RowFilter = "CLAVE_COMPANIA LIKE '" + chklCompanias.SelectedValue.ToString.Trim + "*'"

        CheckListItems_(chklSucursales)

        If chklTrabajadores.Visible = True And chklTrabajadores.Enabled = True Then
            CheckListItems_(chklTrabajadores)
        End If

        cargado = True

    End Sub

    ''' <summary>
    ''' Leaves cargado and chklcompapun as they are.
    ''' </summary>
    Public Sub UnCheckAllItems()

        UnCheckListItems_(chklCompanias)
        UnCheckListItems_(chklSucursales)
        UnCheckListItems_(chklConceptos)
        UnCheckListItems_(chklTrabajadores)

    End Sub

    ''' <summary>
    ''' Only the branch button passes option 1, because branch checks decide whether the concept
    ''' list is enabled.
    ''' </summary>
    Private Sub btns_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccion2.Click, btnSeleccion3.Click, btnSeleccion1.Click

        If sender Is Me.btnSeleccion1 Then

            selecdeselec(chklSucursales, btnSeleccion1, e, 1)

        ElseIf sender Is Me.btnSeleccion2 Then

            selecdeselec(chklConceptos, btnSeleccion2, e, 0)

        ElseIf sender Is Me.btnSeleccion3 Then

            selecdeselec(chklTrabajadores, btnSeleccion3, e, 0)

        End If

    End Sub

    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal e As System.EventArgs, ByVal opcion As Integer)
        ' The first letter of the button text is the mode: "S" means this click checks all,
        ' anything else means it unchecks all.
        Dim selec As String = Mid(boton.Text, 1, 1)

        ' An empty list is always filled, whatever the text says.
        If chkList.CheckedItems.Count = 0 Or selec = "S" Then

            CheckListItems_(chkList)
            ' Replace swaps each uppercase S, so "Seleccionar Todas" becomes "Deseleccionar
            ' Todas"; the else branch turns "Des" back into "S".
            boton.Text = boton.Text.Replace("S", "Des")

        Else

            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")

        End If

        If opcion = 1 Then
            ' Re-runs the branch handler so the concept list is enabled or disabled to match; it
            ' acts only while cargado and info are both True.
            chklSucursales_SelectedIndexChanged(chkList, e)
        End If

    End Sub

    ''' <summary>
    ''' Builds "column in ['v1','v2'] And ..." for companies, branches, the grouping list and worker
    ''' types, trims the last connector and adds the payroll-type equality.
    ''' </summary>
    Private Function setFiltroSQL() As String
        Try
            ' Held False while building because armaCadenaSQL changes each list's SelectedItem,
            ' which raises the list handlers; cargado keeps them from acting on those changes.
            cargado = False

            Dim cadenaSQL As String = armaCadenaSQL(chklCompanias, compania, "[", "]")

            cadenaSQL = cadenaSQL + armaCadenaSQL(chklSucursales, sucursal, "[", "]")

            ' Grouping texts must match these literals exactly; "General", "Sucursal" or any other
            ' text adds no grouping condition.
            If cmbAgrupacion.Text = "Departamento" Then
                cadenaSQL = cadenaSQL + armaCadenaSQL(chklConceptos, depto, "[", "]")
            ElseIf cmbAgrupacion.Text = "Centro Costo" Then
                cadenaSQL = cadenaSQL + armaCadenaSQL(chklConceptos, centro_costo, "[", "]")
            ElseIf cmbAgrupacion.Text = "Puesto" Then
                cadenaSQL = cadenaSQL + armaCadenaSQL(chklConceptos, puesto, "[", "]")
            ElseIf cmbAgrupacion.Text = "Tipo Trabajador" Then
                cadenaSQL = cadenaSQL + armaCadenaSQL(chklConceptos, tipo_trabajador, "[", "]")
            End If

            If chklTrabajadores.Visible = True And chklTrabajadores.Enabled = True Then
                ' Uses the same tipo_trabajador column as the Tipo Trabajador grouping; that
                ' grouping hides chklTrabajadores, so the column appears only once.
                cadenaSQL = cadenaSQL + armaCadenaSQL(chklTrabajadores, tipo_trabajador, "[", "]")
            End If

            If cadenaSQL <> "" Then
                ' Drops the trailing " And " (five characters): "cia in ['A'] And suc in ['B'] And
                ' " becomes "cia in ['A'] And suc in ['B']".
                cadenaSQL = Mid(cadenaSQL, 1, Len(cadenaSQL) - 5)
            End If

            Dim tipoNomina As String
            tipoNomina = CStr(cmbTipoNomina.SelectedValue)
            If campoTipoNomina.Trim <> "" Then

                ' The selected value has its single quotes doubled; with column "tn" and value "Q"
                ' this appends " and tn = 'Q'".
                cadenaSQL = cadenaSQL + " and " + campoTipoNomina.Trim + " = '" & tipoNomina.ToString.Trim.Replace("'", "''") & "'"

            End If

            cargado = True

            Return cadenaSQL

        Catch ex As Exception
            ' Restores cargado so the handlers work again; after the message the function returns
            ' Nothing.
            cargado = True
            MessageBox.Show("setFiltroSQL :" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Each checked item is made the selected item so SelectedValue yields its ValueMember value,
    ''' which is trimmed and quote-escaped; the selection is left on the last checked item.
    ''' </summary>
    Public Function armaCadenaSQL(ByVal chkList As CheckedListBox, ByVal campo As String, ByVal startChar As String, ByVal endChar As String) As String
        Dim cadenaSQL As String = ""
        Dim i As Integer = 0

        cadenaSQL = campo + " in " + startChar

        With chkList.CheckedItems

            For i = 0 To .Count - 1

                chkList.SelectedItem = .Item(i)

                cadenaSQL = cadenaSQL + "'" & chkList.SelectedValue.ToString.Trim.Replace("'", "''") & "',"

            Next
        End With
        ' Removes the trailing comma; with nothing checked it removes the opening delimiter
        ' instead.
        cadenaSQL = Mid(cadenaSQL, 1, Len(cadenaSQL) - 1)

        cadenaSQL = cadenaSQL + endChar + " And "
        ' Re-arms the info flag the branch handler needs.
        info = True

        Return cadenaSQL

    End Function


    ''' <summary>
    ''' Builds the same list form as armaCadenaSQL, always over the checked companies, and also sets
    ''' info.
    ''' </summary>
    Public Function armaCadenaSucursalesSql(ByVal campo As String, ByVal startChar As String, ByVal endChar As String) As String

        Dim cadenaSQL As String = ""
        Dim i As Integer = 0

        cadenaSQL = campo + " in " + startChar

        With chklCompanias.CheckedItems

            For i = 0 To chklCompanias.CheckedItems.Count - 1

                chklCompanias.SelectedItem = .Item(i)

                cadenaSQL = cadenaSQL + "'" & chklCompanias.SelectedValue.ToString.Trim.Replace("'", "''") & "',"

            Next
        End With
        cadenaSQL = Mid(cadenaSQL, 1, Len(cadenaSQL) - 1)

        cadenaSQL = cadenaSQL + endChar + " And "
        info = True

        Return cadenaSQL

    End Function

    ''' <summary>
    ''' Checks the lists in the order company, branch, grouping options (only with pnlCombos shown),
    ''' worker types (only when shown and enabled); the first empty one shows a prompt, takes focus
    ''' and makes the result False.
    ''' </summary>
    Public Function validaListas() As Boolean
        If elemenMarcados(chklCompanias, "la Empresa") Then
            Return False
        ElseIf elemenMarcados(chklSucursales, "la(s) Sucursal(es)") Then
            Return False
        ElseIf pnlCombos.Visible And elemenMarcados(chklConceptos, "la(s) Opcion(es)") Then
            Return False
        ElseIf chklTrabajadores.Visible = True And chklTrabajadores.Enabled = True AndAlso elemenMarcados(chklTrabajadores, "el Tipo de Trabajador") Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Function elemenMarcados(ByVal chkList As CheckedListBox, ByVal mentext As String) As Boolean

        ' A hidden list never counts as missing, so an empty hidden list passes.
        If chkList.CheckedItems.Count <= 0 And chkList.Visible Then

            MessageBox.Show("Seleccione " + mentext + " a consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            chkList.Focus()

            Return True

        Else

            Return False

        End If

    End Function


    Private Sub chklCompanias_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chklCompanias.SelectedIndexChanged

        ' Ignored until cargado is set, so binding the company list during load does nothing here.
        If cargado Then
            ' Unchecks the previously recorded company when the selection moves, then records the
            ' new index.
            If chklcompapun <> chklCompanias.SelectedIndex Then
                chklCompanias.SetItemChecked(chklcompapun, False)
                chklcompapun = chklCompanias.SelectedIndex
            End If

            If chklCompanias.CheckedItems.Count > 0 Then

                Cursor.Current = Cursors.WaitCursor

                ' The list is disabled while the branch view is refiltered and the prompt is
                ' shown, and re-enabled below in both cases.
                chklCompanias.Enabled = False

                dtSUCURSALES.DefaultView.RowFilter = "CLAVE_COMPANIA LIKE '" + chklCompanias.SelectedValue.ToString.Trim + "*'"

                ' Toggles the branch button between its select and deselect wording.
                If Mid(btnSeleccion1.Text, 1, 1) = "S" Then
                    btnSeleccion1.Text = btnSeleccion1.Text.Replace("S", "Des")
                Else
                    btnSeleccion1.Text = btnSeleccion1.Text.Replace("Des", "S")
                End If

                MessageBox.Show("Seleccione una o varias Sucursales", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)

                ' Sets info so the next branch change re-evaluates the concept list.
                info = True

            ElseIf chklCompanias.CheckedItems.Count = 0 Then

                Cursor.Current = Cursors.WaitCursor

                chklCompanias.Enabled = False

                ' With no company checked, the branch view gets a filter with an empty pattern and
                ' the concept list is disabled.
                dtSUCURSALES.DefaultView.RowFilter = "CLAVE_COMPANIA LIKE ''"
                btnSeleccion2.Enabled = False
                chklConceptos.Enabled = False

                MessageBox.Show("Necesita seleccionar una Compañía", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)

            End If

            chklCompanias.Enabled = True
            chklSucursales.Enabled = True

        End If

    End Sub

    Private Sub chklSucursales_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chklSucursales.SelectedIndexChanged

        ' Needs both flags; info is cleared first so the SelectedItem changes inside armaCadenaSQL
        ' re-raise this handler without re-entering it, and armaCadenaSQL sets info True again.
        If cargado And info Then

            Cursor.Current = Cursors.WaitCursor
            chklSucursales.Enabled = False
            info = False
            Str = armaCadenaSQL(chklSucursales, "CLAVE_SUCURSAL", "(", ")")

            ' With no branch checked the text is 24 long: "CLAVE_SUCURSAL in (" is 19, the
            ' trailing cut takes one, and ")" plus " And " add six. One checked branch "1" gives
            ' 28, so 25 or more means at least one branch is checked.
            If Str.Length < 25 Then
                btnSeleccion2.Enabled = False
                chklConceptos.Enabled = False
            Else
                btnSeleccion2.Enabled = True
                chklConceptos.Enabled = True
            End If
            chklSucursales.Enabled = True

        End If

    End Sub

    Private Sub cmbAgrupacion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAgrupacion.SelectedIndexChanged

        ' Each grouping rebinds chklConceptos to its catalog with that catalog's display and key
        ' columns; for Tipo Trabajador the separate worker-type list is hidden because the
        ' concepts list already shows that catalog.
        If cmbAgrupacion.Text = "Departamento" Then

            pnlCombos.Visible = True
            infoLstconceptos(chklConceptos, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            Me.Label7.Visible = True
            chklTrabajadores.Visible = True
            btnSeleccion3.Visible = True

        ElseIf cmbAgrupacion.Text = "Centro Costo" Then

            pnlCombos.Visible = True
            infoLstconceptos(chklConceptos, dtCENTROCOSTO, "txt1", "cve1")
            Me.Label7.Visible = True
            chklTrabajadores.Visible = True
            btnSeleccion3.Visible = True

        ElseIf cmbAgrupacion.Text = "Puesto" Then

            pnlCombos.Visible = True
            infoLstconceptos(chklConceptos, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            Me.Label7.Visible = True
            chklTrabajadores.Visible = True
            btnSeleccion3.Visible = True

        ElseIf cmbAgrupacion.Text = "Tipo Trabajador" Then

            pnlCombos.Visible = True
            infoLstconceptos(chklConceptos, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")
            Me.Label7.Visible = False
            chklTrabajadores.Visible = False
            btnSeleccion3.Visible = False

        ElseIf cmbAgrupacion.Text = "General" Then

            pnlCombos.Visible = False
            Me.Label7.Visible = False
            chklTrabajadores.Visible = False
            btnSeleccion3.Visible = False

        Else
            pnlCombos.Visible = False
            Me.Label7.Visible = False
            chklTrabajadores.Visible = False
            btnSeleccion3.Visible = False

        End If

        cmbOpcionSeleccionada = cmbAgrupacion.Text.Trim
        ' Resets the concept button to its select wording, so its next click checks every option
        ' of the new catalog.
        btnSeleccion2.Text = "Seleccionar Todas las Opciones"

    End Sub

    Private Sub cmbNivel_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNivel.SelectedIndexChanged

        If cargado Then

            ' Level 1 is "Sucursal". It removes the Sucursal grouping at indice_sucursal, and an
            ' index of 0 never removes anything. Any other level inserts it back when it is missing.
            If cmbNivel.SelectedIndex = 1 And indice_sucursal <> 0 Then

                cmbAgrupacion.Items.RemoveAt(indice_sucursal)
                ' Selecting the first grouping raises the grouping handler, which rebinds or hides
                ' the concept list.
                cmbAgrupacion.SelectedIndex = 0

            ElseIf cmbNivel.SelectedIndex <> 1 AndAlso Not cmbAgrupacion.Items.Contains("Sucursal") Then

                ' Insert needs indice_sucursal within 0 to the item count, or it throws.
                cmbAgrupacion.Items.Insert(indice_sucursal, "Sucursal")

            End If

        End If

        ' Recorded whether or not cargado is set.
        cmbNivelSeleccionado = cmbNivel.Text.Trim

    End Sub

    ''' <summary>
    ''' Binds a checked list to a table; it returns Nothing, and callers ignore the result.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String) As Object
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function

    ''' <summary>
    ''' Places pnlAgrupacion at (336, 0) within its parent; it returns Nothing.
    ''' </summary>
    Public Function setCoordenadaspnlAgrupacion() As Object
        Dim punto As New Point
        punto.X = 336
        punto.Y = 0
        pnlAgrupacion.Location = punto
    End Function

    Private Sub cmbTipoNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoNomina.SelectedIndexChanged

        ' Skipped during first load, when FiltraPorEmpresa calls FiltraPeriodos itself.
        If lContinua Then

            FiltraPeriodos()

        End If


    End Sub

    Private Sub FiltraPeriodos()

        ' Periods are limited to the selected payroll type and company.
        dtPERIODOS = CLS_PERIODO.GetPeriodosByTipoNominaEmpresa(CType(cmbTipoNomina.SelectedValue, String), FiltroEmpresa.Trim)
        cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
        cmbPeriodos.DataSource = dtPERIODOS
        ' Binding and selecting the first period raise cmbPeriodos_SelectedIndexChanged, which
        ' refreshes Clave_Periodo and NominaActual before ValidaCalculo reads the period.
        cmbPeriodos.SelectedIndex = 0

        ' Only warns; the period stays selected when concepts are still uncalculated.
        ValidaCalculo()

    End Sub

    Private Sub cmbPeriodos_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPeriodos.SelectedIndexChanged

        ' Clave_Periodo feeds ValidaCalculo and campoPeriodo.
        Clave_Periodo = cmbPeriodos.Text.Trim

        dtPERACTUAL = CLS_CATALOGOS.GetPeriodoActualSiNo(CType(cmbTipoNomina.SelectedValue, String), Clave_Periodo.Trim)
        ' Expects the lookup to return at least one row; NominaActual takes its Periodo column as
        ' a string.
        NominaActual = CStr(dtPERACTUAL.Rows(0).Item("Periodo"))

    End Sub

    Private Sub cmbOperacion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbOperacion.SelectedIndexChanged
        operacion = cmbOperacion.Text.Trim
    End Sub

    Private Sub ValidaCalculo()

        If Not CLS_CATALOGOS.GetCalculoPendienteByPeriodo(CType(cmbTipoNomina.SelectedValue, String), Clave_Periodo.Trim, FiltroEmpresa.Trim) Then
            MessageBox.Show("En este periodo existen conceptos sin calcular" + vbNewLine + "debe realizar un calculo general o individual", "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End If
    End Sub

    Private Sub FiltraPorEmpresa()

        ' Every catalog below is scoped by this key, and the login's profile further narrows
        ' payroll types, branches, worker types, departments and positions.
        FiltroEmpresa = CType(cmbEmpresa.SelectedValue, String)

        dtTIPONOMINA = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        cmbTipoNomina.DataSource = dtTIPONOMINA
        cmbTipoNomina.DisplayMember = "descripcion"
        cmbTipoNomina.ValueMember = "CLAVE_NOMINA"
        cmbTipoNomina.SelectedIndex = 0

        FiltraPeriodos()


        'DATOS PARA PRE.FILTROS ........-------]
        dtCOMPANIAS = CLS_CATALOGOS.GetCatEmpresas(FiltroEmpresa.Trim)
        infoLstconceptos(chklCompanias, dtCOMPANIAS, "txt204", "cve153")

        ' The new table replaces any branch RowFilter set earlier by CheckAllItems or the company
        ' handler.
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chklSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chklTrabajadores, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")

        ' Loaded now but bound to chklConceptos only when cmbAgrupacion chooses that grouping.
        dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim, "")
        dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)

    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged

        ' Keeps this handler idle while SetCatalogosGenerales_ binds cmbEmpresa on first load.
        If lContinua Then
            FiltraPorEmpresa()
        End If

    End Sub

End Class
