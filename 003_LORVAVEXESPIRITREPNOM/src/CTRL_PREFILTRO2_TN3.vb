' A WinForms user control that filters payroll data. The user picks companies, branches, a
' grouping with its options, worker types and payroll concepts from catalog-bound lists, along
' with a payroll type and a period. Catalogs come from CLS_CATALOGOS at load, and the grouping
' combo decides which catalog fills the options list. Company and branch changes drive each other
' through SelectedIndexChanged handlers that only run when the cargado and info flags allow it.
' The host sets column names through the campo properties, fills the groupings through
' cmbOpciones, seeds a default selection with CheckAllItems, and then reads Filtro and
' FiltroConceptos, which validate the lists and return "column in ['a','b']" clauses joined by "
' And ".
Imports System.Windows.Forms

Public Class CTRL_PREFILTRO2_TN3

#Region " Variables "
    ''' <summary>
    ''' Catalog tables are loaded once at Load; departments, cost centers and positions are bound to
    ''' chklConceptos only when their grouping is chosen.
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
    Dim dtCONCEPTOS As DataTable

    ''' <summary>
    ''' These hold the column names written into the filter clauses, since each is passed as the
    ''' field argument to armaCadenaSQL; the host sets them through the campo properties.
    ''' </summary>
    Dim compania As String = ""
    Dim sucursal As String = ""
    Dim depto As String = ""
    Dim centro_costo As String = ""
    Dim puesto As String = ""
    Dim tipo_trabajador As String = ""
    Dim tipo_nomina As String = ""
    ''' <summary>
    ''' Unlike the fields above, Clave_Periodo holds the selected period key, refreshed whenever
    ''' cmbPeriodos changes.
    ''' </summary>
    Dim Clave_Periodo As String = ""
    ''' <summary>
    ''' Only stored; the String property converts to and from this Integer implicitly, so setting a
    ''' non-numeric text throws.
    ''' </summary>
    Dim indice_sucursal As Integer = 0
    Dim operacion As String
    ''' <summary>
    ''' Holds the "Periodo" value returned by the current-period lookup for the chosen payroll type
    ''' and period.
    ''' </summary>
    Dim NominaActual As String
    Dim Conceptos As String
    Dim Capturas As String
    ''' <summary>
    ''' Last concepts clause built by either filter getter.
    ''' </summary>
    Dim Filtro_Conceptos As String

    ''' <summary>
    ''' Index of the single company kept checked; the company handler unchecks this index when
    ''' another company is selected.
    ''' </summary>
    Dim chklcompapun As Integer

    ''' <summary>
    ''' While False, the company and branch handlers do nothing; CheckAllItems raises it and
    ''' setFiltroSQL lowers it while it moves list selections.
    ''' </summary>
    Dim cargado As Boolean = False
    ''' <summary>
    ''' Arms the branch handler for one run; that handler clears it before calling armaCadenaSQL,
    ''' which sets it again at its end.
    ''' </summary>
    Dim info As Boolean = False
    Dim Str As String = ""

    ''' <summary>
    ''' Stays False until Load finishes, so binding cmbTipoNomina during setup does not reload
    ''' periods a second time.
    ''' </summary>
    Dim lContinua As Boolean = False
    Public cmbOpcionSeleccionada As String = ""
    Public cmbNivelSeleccionado As String = ""
#End Region

    ''' <summary>
    ''' Reading builds the clause on demand and can show validation messages; assigned values are
    ''' discarded.
    ''' </summary>
    Public Property Filtro() As String
        Get
            Return setFiltroSQL()
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

    ''' <summary>
    ''' Same on-demand behaviour as Filtro, returning only the concepts clause.
    ''' </summary>
    Public Property FiltroConceptos() As String
        Get
            Return setFiltroConceptosSQL()
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

    Public Property campoNominaActual() As String
        Get
            Return NominaActual
        End Get
        Set(ByVal Value As String)
            NominaActual = Value
        End Set
    End Property

    Public Property campoPeriodo() As String
        Get
            Return Clave_Periodo
        End Get
        Set(ByVal Value As String)
            Clave_Periodo = Value
        End Set
    End Property

    Public Property campoOperacion() As String
        Get
            Return operacion
        End Get
        Set(ByVal Value As String)
            operacion = Value
        End Set
    End Property

    Public Property campoCia() As String
        Get
            Return compania
        End Get
        Set(ByVal Value As String)
            compania = Value
        End Set
    End Property

    Public Property campoSuc() As String
        Get
            Return sucursal
        End Get
        Set(ByVal Value As String)
            sucursal = Value
        End Set
    End Property

    Public Property campoDepto() As String
        Get
            Return depto
        End Get
        Set(ByVal Value As String)
            depto = Value
        End Set
    End Property

    Public Property campoCentroCosto() As String
        Get
            Return centro_costo
        End Get
        Set(ByVal Value As String)
            centro_costo = Value
        End Set
    End Property

    Public Property campoPuesto() As String
        Get
            Return puesto
        End Get
        Set(ByVal Value As String)
            puesto = Value
        End Set
    End Property

    Public Property campoTipoTrabajador() As String
        Get
            Return tipo_trabajador
        End Get
        Set(ByVal Value As String)
            tipo_trabajador = Value
        End Set
    End Property

    Public Property campoTipoNomina() As String
        Get
            Return tipo_nomina
        End Get
        Set(ByVal Value As String)
            tipo_nomina = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting copies the given combo's items into cmbAgrupacion and then checks every option in
    ''' chklConceptos; the getter returns Nothing.
    ''' </summary>
    Public Property cmbOpciones() As System.Windows.Forms.ComboBox
        Get
        End Get
        Set(ByVal Value As System.Windows.Forms.ComboBox)
            SetCmbAgrupacion_(Value)
            CheckListItems_(chklConceptos)
        End Set
    End Property

    Public Property indiceSucursal() As String
        Get
            Return indice_sucursal
        End Get
        Set(ByVal Value As String)
            indice_sucursal = Value
        End Set
    End Property

    Public Property campoConceptos() As String
        Get
            Return Conceptos
        End Get
        Set(ByVal Value As String)
            Conceptos = Value
        End Set
    End Property

    ''' <summary>
    ''' Catalogs are bound before the combos are positioned, and lContinua is raised last so the
    ''' payroll type handler only reacts to changes after load.
    ''' </summary>
    Private Sub CTRL_PREFILTRO_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales_()
        cmbNivel.SelectedIndex = 1
        cmbOrden.SelectedIndex = 0
        lContinua = True
    End Sub

    Private Sub SetCatalogosGenerales_()

        ' Setting index 0 fires cmbOperacion's handler, which fills operacion.
        cmbOperacion.SelectedIndex = 0
        dtCONCEPTOS = CLS_CATALOGOS.GetCatalogoConceptosPDC("1", "", "")
        lstConceptos.DataSource = dtCONCEPTOS
        lstConceptos.DisplayMember = "clave_nombre"
        lstConceptos.ValueMember = "CLAVE_CONCEPTO"

        dtTIPONOMINA = CLS_CATALOGOS.GetCatalogoTiposNomina
        cmbTipoNomina.DataSource = dtTIPONOMINA
        cmbTipoNomina.DisplayMember = "descripcion"
        cmbTipoNomina.ValueMember = "CLAVE_NOMINA"
        ' cmbTipoNomina must be bound and positioned before FiltraPeriodos, which reads its
        ' SelectedValue.
        cmbTipoNomina.SelectedIndex = 0

        FiltraPeriodos()

        dtCOMPANIAS = CLS_CATALOGOS.GetCatologoCompanias
        infoLstconceptos(chklCompanias, dtCOMPANIAS, "nombre_compania", "CLAVE_COMPANIA")

        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursales
        infoLstconceptos(chklSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTipoTrabajador
        infoLstconceptos(chklTrabajadores, dtTIPOTRABAJADOR, "clave_nombre", "CLAVE_FACTOR")

        dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentos
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatalogoCentrosCosto
        dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestos
    End Sub

    ''' <summary>
    ''' Appends without clearing, so setting cmbOpciones twice duplicates the entries; selecting
    ''' index 0 fires the grouping handler, which binds the first grouping's catalog. An empty
    ''' source adds and selects nothing.
    ''' </summary>
    Public Sub SetCmbAgrupacion_(ByVal cmb As System.Windows.Forms.ComboBox)
        Dim c As Integer = 0
        If cmb.Items.Count > 0 Then
            For c = 0 To cmb.Items.Count - 1
                cmbAgrupacion.Items().Add(cmb.Items().Item(c))
            Next
            cmbAgrupacion.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Sets both the check state and the checked flag for each item by position; an empty list is
    ''' left untouched.
    ''' </summary>
    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)
        Next
    End Sub

    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Unchecked)
            chkList.SetItemChecked(i, False)
        Next
    End Sub

    ''' <summary>
    ''' Seeds a default selection: the first company is checked, chklcompapun is reset to match it,
    ''' branches are filtered to the selected company's key and all checked, and worker types are
    ''' checked when shown. cargado is raised last so the handlers ignore these changes.
    ''' </summary>
    Public Sub CheckAllItems()
        chklCompanias.SetItemChecked(0, True)
        chklcompapun = 0
        ' LIKE with a trailing * matches a prefix: a selected key "01" keeps branches whose
        ' CLAVE_COMPANIA starts with "01".
        dtSUCURSALES.DefaultView.RowFilter() = "CLAVE_COMPANIA LIKE " & ("'" & chklCompanias.SelectedValue.ToString.Trim & "*'")

        CheckListItems_(chklSucursales)
        If chklTrabajadores.Visible And chklTrabajadores.Enabled Then
            CheckListItems_(chklTrabajadores)
        End If

        cargado = True
    End Sub

    ''' <summary>
    ''' Clears every checked list except lstConceptos.
    ''' </summary>
    Public Sub UnCheckAllItems()
        UnCheckListItems_(chklCompanias)
        UnCheckListItems_(chklSucursales)

        UnCheckListItems_(chklConceptos)
        UnCheckListItems_(chklTrabajadores)
    End Sub

    ''' <summary>
    ''' Each button toggles its own list; only the branch button passes opcion 1, which also re-runs
    ''' the branch handler.
    ''' </summary>
    Private Sub btns_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccion1.Click, _
                                                                    btnSeleccion2.Click, btnSeleccion3.Click, btnSeleccion4.Click
        If sender Is Me.btnSeleccion1 Then
            selecdeselec(chklSucursales, btnSeleccion1, e, 1)
        ElseIf sender Is Me.btnSeleccion2 Then
            selecdeselec(chklConceptos, btnSeleccion2, e, 0)
        ElseIf sender Is Me.btnSeleccion3 Then
            selecdeselec(chklTrabajadores, btnSeleccion3, e, 0)
        ElseIf sender Is Me.btnSeleccion4 Then
            selecdeselec(lstConceptos, btnSeleccion4, e, 0)
        End If
    End Sub

    ''' <summary>
    ''' The button's first letter is the toggle state. If it is "S" or nothing is checked, all items
    ''' are checked and "S" becomes "Des", so "Seleccionar" reads "Deseleccionar"; otherwise all
    ''' items are unchecked and "Des" turns back into "S".
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal e As System.EventArgs, ByVal opcion As Integer)
        Dim btnText As String = Mid(boton.Text, 1, 1)

        If chkList.CheckedItems.Count = 0 Or btnText = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")

        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If

        ' Re-running the branch handler enables or disables the options list from the new branch
        ' checks.
        Select Case opcion
            Case 1
                chklSucursales_SelectedIndexChanged(chkList, e)
        End Select
    End Sub
    ''' <summary>
    ''' Returns Nothing when validation fails or after an exception message. cargado is lowered
    ''' because armaCadenaSQL moves the selection in each list, which would otherwise fire the
    ''' company and branch handlers.
    ''' </summary>
    Private Function setFiltroSQL() As String
        Try

            Str = ""

            If validaListas() = True Then
                cargado = False

                ' Each fragment ends in " And ", e.g. "CIA in ['01'] And SUC in ['A','B'] And ".
                Dim cadenaFiltro As String = armaCadenaSQL(chklCompanias, compania, "[", "]")
                cadenaFiltro += armaCadenaSQL(chklSucursales, sucursal, "[", "]")

                ' The options list is filtered by the column matching the grouping; "General" or
                ' any other text adds no options clause.
                If cmbAgrupacion.Text = "Departamento" Then
                    cadenaFiltro += armaCadenaSQL(chklConceptos, depto, "[", "]")

                ElseIf cmbAgrupacion.Text = "Centro Costo" Then
                    cadenaFiltro += armaCadenaSQL(chklConceptos, centro_costo, "[", "]")

                ElseIf cmbAgrupacion.Text = "Puesto" Then
                    cadenaFiltro += armaCadenaSQL(chklConceptos, puesto, "[", "]")

                ElseIf cmbAgrupacion.Text = "Tipo Trabajador" Then
                    cadenaFiltro += armaCadenaSQL(chklConceptos, tipo_trabajador, "[", "]")

                End If

                ' Worker types are hidden under the "Tipo Trabajador" grouping, so that column is
                ' added once rather than twice.
                If chklTrabajadores.Visible And chklTrabajadores.Enabled Then
                    cadenaFiltro += armaCadenaSQL(chklTrabajadores, tipo_trabajador, "[", "]")
                End If

                Filtro_Conceptos = armaCadenaSQL(lstConceptos, Conceptos, "[", "]")

                ' The trailing " And " is exactly five characters; removing it leaves "CIA in
                ' ['01'] And SUC in ['A','B']".
                If cadenaFiltro <> "" Then
                    cadenaFiltro = Mid(cadenaFiltro, 1, Len(cadenaFiltro) - 5) 'QUITAR " And "
                End If

                Dim tipoNomina As String = cmbTipoNomina.SelectedValue

                cargado = True
                Return cadenaFiltro

            Else

            End If

        Catch ex As Exception
            MessageBox.Show("setFiltroSQL :" & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs the same validation as setFiltroSQL, so a missing company or branch also blocks the
    ''' concepts clause; returns Nothing on failure.
    ''' </summary>
    Private Function setFiltroConceptosSQL() As String

        Try

            Str = ""

            If validaListas() = True Then
                Filtro_Conceptos = armaCadenaSQL(lstConceptos, Conceptos, "[", "]")

                Return Filtro_Conceptos
            Else

            End If
        Catch ex As Exception
            MessageBox.Show("setFiltroConceptosSQL :" & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' CheckedItems yields the bound rows, so each one is made the selected item in turn to read
    ''' its ValueMember through SelectedValue. With "(" and ")" and keys 01 and 02, the result is
    ''' "campo in ('01','02') And ". Moving the selection raises the list's SelectedIndexChanged.
    ''' </summary>
    Public Function armaCadenaSQL(ByVal chkList As CheckedListBox, ByVal campo As String, ByVal startChar As String, ByVal endChar As String) As String
        Dim cadena As String = campo & " in " & startChar
        Dim coleccion As CheckedListBox.CheckedItemCollection = chkList.CheckedItems

        For index As Integer = 0 To coleccion.Count - 1
            chkList.SelectedItem = coleccion.Item(index)
            cadena = cadena & "'" & chkList.SelectedValue.ToString.Trim & "',"
        Next

        ' Drops the final comma; with nothing checked it drops the start character instead, giving
        ' "campo in ] And ".
        cadena = Mid(cadena, 1, Len(cadena) - 1)
        cadena = cadena & endChar & " And "

        ' Setting info re-arms the branch handler for its next run.
        info = True
        Return cadena
    End Function

    ''' <summary>
    ''' Same construction as armaCadenaSQL, but always over chklCompanias.
    ''' </summary>
    Public Function armaCadenaSucursalesSql(ByVal campo As String, ByVal startChar As String, ByVal endChar As String) As String
        Dim cadena As String = campo & " in " & startChar
        Dim coleccion As CheckedListBox.CheckedItemCollection = chklCompanias.CheckedItems

        For index As Integer = 0 To chklCompanias.CheckedItems.Count - 1
            chklCompanias.SelectedItem = coleccion.Item(index)
            cadena = cadena & "'" & chklCompanias.SelectedValue.ToString.Trim & "',"
        Next

        cadena = Mid(cadena, 1, Len(cadena) - 1)
        cadena = cadena & endChar & " And "

        info = True
        Return cadena
    End Function

    ''' <summary>
    ''' Checks the lists in a fixed order and stops at the first one that is visible and empty,
    ''' after its warning. Options are required only while pnlCombos is visible, and worker types
    ''' only while that list is visible and enabled.
    ''' </summary>
    Public Function validaListas() As Boolean
        If elemenMarcados(chklCompanias, "la Empresa") = True Then
            Return False

        ElseIf elemenMarcados(chklSucursales, "la(s) Sucursal(es)") = True Then
            Return False

        ElseIf elemenMarcados(lstConceptos, "los conceptos") = True Then
            Return False

        ElseIf pnlCombos.Visible = True And elemenMarcados(chklConceptos, "la(s) Opcion(es)") Then
            Return False

        ElseIf chklTrabajadores.Visible And chklTrabajadores.Enabled AndAlso elemenMarcados(chklTrabajadores, "el Tipo de Trabajador") = True Then
            Return False

        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns True when the list is visible but has no checks, after warning the user and focusing
    ''' the list; a hidden list always passes.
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
    ''' Keeps one company checked: when the selection moves, the tracked index is unchecked and the
    ''' new index becomes the tracked one. Branches are then refiltered to the selected company's
    ''' key. With no company checked, branches are filtered to empty keys and the options list is
    ''' disabled. The list stays disabled while this runs.
    ''' </summary>
    Private Sub chklCompanias_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chklCompanias.SelectedIndexChanged
        If cargado = True Then

            If chklcompapun <> chklCompanias.SelectedIndex Then
                chklCompanias.SetItemChecked(chklcompapun, False)
                chklcompapun = chklCompanias.SelectedIndex
            End If

            If chklCompanias.CheckedItems.Count > 0 Then

                Cursor.Current = Cursors.WaitCursor
                chklCompanias.Enabled = False
                dtSUCURSALES.DefaultView.RowFilter() = "CLAVE_COMPANIA LIKE " & ("'" & chklCompanias.SelectedValue.ToString.Trim & "*'")

                ' Flips the branch button label each time the company selection is handled.
                If Mid(btnSeleccion1.Text, 1, 1) = "S" Then
                    btnSeleccion1.Text = btnSeleccion1.Text.Replace("S", "Des")
                Else
                    btnSeleccion1.Text = btnSeleccion1.Text.Replace("Des", "S")
                End If

                MessageBox.Show("Seleccione una o varias Sucursales", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                ' Re-arms the branch handler so the next branch click rebuilds Str.
                info = True

            ElseIf chklCompanias.CheckedItems.Count = 0 Then
                Cursor.Current = Cursors.WaitCursor
                chklCompanias.Enabled = False
                ' LIKE '' without a wildcard matches only empty company keys.
                dtSUCURSALES.DefaultView.RowFilter() = "CLAVE_COMPANIA LIKE " & ("''")
                btnSeleccion2.Enabled = False
                chklConceptos.Enabled = False
                MessageBox.Show("Necesita seleccionar una Compañía", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)

            End If
            chklCompanias.Enabled = True
            chklSucursales.Enabled = True

        Else
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the branch clause into Str and enables the options list only when at least one
    ''' branch is checked. info is cleared first because armaCadenaSQL changes this list's selection
    ''' and raises this event again; the nested call sees info False and returns.
    ''' </summary>
    Private Sub chklSucursales_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chklSucursales.SelectedIndexChanged
        If cargado = True Then
            If info = True Then
                Cursor.Current = Cursors.WaitCursor
                chklSucursales.Enabled = False
                info = False

                Str = armaCadenaSQL(chklSucursales, "CLAVE_SUCURSAL", "(", ")")
                ' With nothing checked, the clause is "CLAVE_SUCURSAL in ) And " at 24 characters;
                ' one key '01' gives "CLAVE_SUCURSAL in ('01') And " at 29, so 25 separates zero
                ' checked branches from one or more.
                If Str.Length < 25 Then
                    btnSeleccion2.Enabled = False
                    chklConceptos.Enabled = False
                Else
                    btnSeleccion2.Enabled = True
                    chklConceptos.Enabled = True
                End If
                chklSucursales.Enabled = True
            End If
        Else
        End If
    End Sub

    Private Sub cmbNivel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNivel.SelectedIndexChanged
        ' Exposes the level text to the host.
        cmbNivelSeleccionado = cmbNivel.Text.Trim

    End Sub

    ''' <summary>
    ''' Declared as a Function without a return value, so it returns Nothing; callers use it only
    ''' for the binding.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value

    End Function

    Private Sub cmbTipoNomina_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTipoNomina.SelectedIndexChanged
        If lContinua = True Then
            FiltraPeriodos()
        End If
    End Sub

    ''' <summary>
    ''' DisplayMember is set before DataSource, and selecting index 0 raises the period handler,
    ''' which loads NominaActual. An empty period table makes that SelectedIndex assignment throw.
    ''' </summary>
    Private Sub FiltraPeriodos()
        dtPERIODOS = CLS_CATALOGOS.GetPeriodosByTipoNomina(cmbTipoNomina.SelectedValue)
        cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
        cmbPeriodos.DataSource = dtPERIODOS
        cmbPeriodos.SelectedIndex = 0
    End Sub

    Private Sub cmbPeriodos_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPeriodos.SelectedIndexChanged
        Clave_Periodo = cmbPeriodos.Text.Trim
        ' Reading Rows(0) needs the lookup to return at least one row.
        dtPERACTUAL = CLS_CATALOGOS.GetPeriodoActualSiNo(cmbTipoNomina.SelectedValue, Clave_Periodo.Trim)
        NominaActual = dtPERACTUAL.Rows(0).Item("Periodo")

    End Sub

    Private Sub cmbOperacion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbOperacion.SelectedIndexChanged
        operacion = cmbOperacion.Text.Trim
    End Sub

    ''' <summary>
    ''' Rebinds chklConceptos to the grouping's catalog and key column. The worker-type list is
    ''' hidden for "Tipo Trabajador" because the options list already holds that catalog. Only
    ''' "General" resets cmbNivel to index 0 and locks it.
    ''' </summary>
    Private Sub cmbAgrupacion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAgrupacion.SelectedIndexChanged

        If cmbAgrupacion.Text = "Departamento" Then
            cmbNivel.Enabled = True
            pnlCombos.Visible = True
            infoLstconceptos(chklConceptos, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            Label7.Visible = True
            chklTrabajadores.Visible = True
            btnSeleccion3.Visible = True
        ElseIf cmbAgrupacion.Text = "Centro Costo" Then
            cmbNivel.Enabled = True
            pnlCombos.Visible = True
            infoLstconceptos(chklConceptos, dtCENTROCOSTO, "clave_nombre", "CLAVE_CENTRO")
            Label7.Visible = True
            chklTrabajadores.Visible = True
            btnSeleccion3.Visible = True
        ElseIf cmbAgrupacion.Text = "Puesto" Then
            cmbNivel.Enabled = True
            pnlCombos.Visible = True
            infoLstconceptos(chklConceptos, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            Label7.Visible = True
            chklTrabajadores.Visible = True
            btnSeleccion3.Visible = True
        ElseIf cmbAgrupacion.Text = "Tipo Trabajador" Then
            cmbNivel.Enabled = True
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

            cmbNivel.SelectedIndex = 0
            cmbNivel.Enabled = False
        Else
            pnlCombos.Visible = False
            Label7.Visible = False
            chklTrabajadores.Visible = False
            btnSeleccion3.Visible = False
        End If
        cmbOpcionSeleccionada = cmbAgrupacion.Text.Trim
        ' Resets the options button so its next click checks all options.
        btnSeleccion2.Text = "Seleccionar Todas las Opciones"

    End Sub

    Private Sub ValidaCalculo()

        ' Only warns when the pending-calculation query returns False for the chosen type and
        ' period; nothing is returned to the caller.
        If CLS_CATALOGOS.GetCalculoPendienteByPeriodo(cmbTipoNomina.SelectedValue, Clave_Periodo.Trim, "") = False Then
            MessageBox.Show("En este periodo existen conceptos sin calcular" + Chr(13) + Chr(10) + "debe realizar un calculo general o individual", "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub

End Class
