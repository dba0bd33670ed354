''' <summary>
''' Loads the catalogs the current user may see into combo boxes and checked lists, and turns the
''' checked items into "field in [...]" condition strings that a host form reads through the Filtro
''' and FiltroConceptos properties. Selecting a company runs FiltraPorEmpresa, which reloads every
''' company-scoped catalog, rebinds the grouping list and checks all items; choosing a payroll type
''' reloads periods, and choosing a period reloads NominaActual and reruns the calculation checks.
''' The host must set the campo* field names and pass the grouping options through cmbOpciones
''' before reading Filtro. The lContinua, cargado and info flags keep data binding and the filter
''' builder from firing handlers while lists are still being filled.
''' </summary>
Public Class CTRL_PREFILTRO2EMP_TN3

    ''' <summary>
    ''' Cached catalog tables, refilled by FiltraPorEmpresa for each company; the department, cost
    ''' center, position and worker-type tables are later rebound into chklConceptos when the
    ''' grouping changes.
    ''' </summary>
    Private dtCOMPANIAS As DataTable
    Private dtSUCURSALES As DataTable
    Private dtDEPARTAMENTOS As DataTable
    Private dtCENTROCOSTO As DataTable
    Private dtPUESTO As DataTable
    Private dtTIPOTRABAJADOR As DataTable
    Private dtTIPONOMINA As DataTable
    Private dtPERIODOS As DataTable
    Private dtPERACTUAL As DataTable
    Private dtCONCEPTOS As DataTable
    Private dtCOMPANIAS2 As DataTable

    ''' <summary>
    ''' Column names set by the host through the campo* properties; armaCadenaSQL writes each one
    ''' before " in ", so they must be set before Filtro is read.
    ''' </summary>
    Private compania As String = ""
    Private sucursal As String = ""
    Private depto As String = ""
    Private centro_costo As String = ""
    Private puesto As String = ""
    Private tipo_trabajador As String = ""
    Private tipo_nomina As String = ""
    Private Clave_Periodo As String = ""
    Private indice_sucursal As Integer = 0

    Private operacion As String
    Private NominaActual As String
    Private Conceptos As String
    Private Capturas As String
    Private Filtro_Conceptos As String
    Private chklcompapun As Integer
    ''' <summary>
    ''' False until setFiltroSQL finishes once, and False again while it runs, so
    ''' chklSucursales_SelectedIndexChanged ignores the selection changes armaCadenaSQL makes while
    ''' it reads values.
    ''' </summary>
    Private cargado As Boolean = False
    ''' <summary>
    ''' Set True at the end of each armaCadenaSQL call and cleared by the branch handler before it
    ''' builds its own string, which stops that handler from running again inside itself.
    ''' </summary>
    Private info As Boolean = False
    Private Str As String = ""
    ''' <summary>
    ''' Stays False until the Load handler has finished its first fill, so the SelectedIndexChanged
    ''' events raised by the first data binding do not repeat the company, period and calculation
    ''' loads.
    ''' </summary>
    Private lContinua As Boolean = False
    Private FiltroEmpresa As String
    ''' <summary>
    ''' Trimmed text of the current grouping and level, kept public so the host can read them
    ''' without touching the combos.
    ''' </summary>
    Public cmbOpcionSeleccionada As String = ""
    Public cmbNivelSeleccionado As String = ""

#Region "Cargar Combos de Conceptos y Companias"

    ''' <summary>
    ''' SetCatalogosGenerales_ must run before lContinua is set, so the first company load happens
    ''' once through the explicit call and not through the combo events.
    ''' </summary>
    Private Sub CTRL_PREFILTRO_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        SetCatalogosGenerales_()
        cmbNivel.SelectedIndex = 1
        cmbOrden.SelectedIndex = 0
        lContinua = True

    End Sub

    ''' <summary>
    ''' With at least one company for the login, binds the company combo, enables the inputs, loads
    ''' that company's catalogs and runs the calculation checks; with none, disables every input so
    ''' no filter can be built.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()

        cmbOperacion.SelectedIndex = 0
        dtCOMPANIAS2 = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If dtCOMPANIAS2 IsNot Nothing AndAlso dtCOMPANIAS2.Rows.Count > 0 Then

            cmbEmpresa.Enabled = True
            cmbEmpresa.DataSource = dtCOMPANIAS2
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0

            cmbTipoNomina.Enabled = True
            cmbPeriodos.Enabled = True
            cmbOrden.Enabled = True
            cmbOperacion.Enabled = True
            cmbAgrupacion.Enabled = True
            cmbNivel.Enabled = True
            ckbVerCapturas.Enabled = True
            btnSeleccion1.Enabled = True
            btnSeleccion2.Enabled = True
            btnSeleccion3.Enabled = True
            btnSeleccion4.Enabled = True

            FiltraPorEmpresa()

            'Validaciones de Calculo
            ValidaCalculo()
            ' Returning here skips the block below that disables the controls.
            Return

        End If

        cmbEmpresa.Enabled = False
        cmbTipoNomina.Enabled = False
        cmbPeriodos.Enabled = False
        cmbOrden.Enabled = False
        cmbOperacion.Enabled = False
        cmbAgrupacion.Enabled = False
        cmbNivel.Enabled = False
        ckbVerCapturas.Enabled = False
        btnSeleccion1.Enabled = False
        btnSeleccion2.Enabled = False
        btnSeleccion3.Enabled = False
        btnSeleccion4.Enabled = False


    End Sub

#End Region

#Region "Combo de Agrupacion"

    ''' <summary>
    ''' Appends the caller's items to cmbAgrupacion without clearing it first, so a second call
    ''' leaves duplicate entries; selecting index 0 raises the grouping handler, which binds
    ''' chklConceptos.
    ''' </summary>
    Public Sub SetCmbAgrupacion_(ByVal cmb As System.Windows.Forms.ComboBox)

        Dim i As Integer = 0
        If cmb.Items.Count > 0 Then

            For i = 0 To cmb.Items.Count - 1
                cmbAgrupacion.Items.Add(cmb.Items.Item(i))
            Next i
            cmbAgrupacion.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' Sets both the check state and the checked flag for each row so every item counts in
    ''' CheckedItems; an empty list does nothing.
    ''' </summary>
    Public Sub CheckListItems_(ByVal chkList As System.Windows.Forms.CheckedListBox)

        Dim intRow As Integer
        For intRow = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(intRow, CheckState.Checked)
            chkList.SetItemChecked(intRow, True)
        Next intRow

    End Sub

    Public Sub UnCheckListItems_(ByVal chkList As System.Windows.Forms.CheckedListBox)

        Dim intRow As Integer
        For intRow = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(intRow, CheckState.Unchecked)
            chkList.SetItemChecked(intRow, False)
        Next intRow

    End Sub

    ''' <summary>
    ''' Both of these have empty bodies and change nothing when called.
    ''' </summary>
    Public Sub CheckAllItems()

    End Sub

    Public Sub UnCheckAllItems()

    End Sub

#End Region

#Region "Bontones de Seleccion"

    ''' <summary>
    ''' One handler serves all four toggle buttons; only the branch button passes option 1, so only
    ''' branch toggles recompute whether the grouping list is enabled.
    ''' </summary>
    Private Sub btns_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccion1.Click, btnSeleccion2.Click, btnSeleccion3.Click, btnSeleccion4.Click

        If sender Is btnSeleccion1 Then selecdeselec(chklSucursales, btnSeleccion1, e, 1)
        If sender Is btnSeleccion2 Then selecdeselec(chklConceptos, btnSeleccion2, e, 0)
        If sender Is btnSeleccion3 Then selecdeselec(chklTrabajadores, btnSeleccion3, e, 0)
        If sender Is btnSeleccion4 Then selecdeselec(lstConceptos, btnSeleccion4, e, 0)

    End Sub

    ''' <summary>
    ''' Chooses the action from the button text: when nothing is checked or the text starts with
    ''' "S", it checks everything and turns "S" into "Des" (for example "Seleccionar Todas" becomes
    ''' "Deseleccionar Todas"); otherwise it unchecks everything and turns "Des" back into "S".
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As System.Windows.Forms.CheckedListBox, ByVal boton As System.Windows.Forms.Button, ByVal e As System.EventArgs, ByVal opcion As Integer)

        Dim resx As String = Mid(boton.Text, 1, 1)
        ' Replace changes every capital "S" in the text, not only the first one.
        If (chkList.CheckedItems.Count = 0) Or (resx = "S") Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
        ' Calls the branch handler directly because checking items by code does not change the
        ' selected index.
        If opcion = 1 Then chklSucursales_SelectedIndexChanged(chkList, e)

    End Sub

#End Region

#Region "Armado de Cadena SQL"

    ''' <summary>
    ''' Rebuilds the filter on every read, so each read can show validation messages and moves the
    ''' selection in the lists; the setter discards its value.
    ''' </summary>
    Public Property Filtro() As String
        Get
            Filtro = SetFiltroSQL()
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

    Public Property FiltroConceptos() As String
        Get
            FiltroConceptos = SetFiltroConceptosSQL()
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

    ''' <summary>
    ''' The rest of these properties hold plain values for the host; campoCveEmpresa also feeds the
    ''' period, catalog and calculation queries.
    ''' </summary>
    Public Property campoCveEmpresa() As String
        Get
            Return FiltroEmpresa
        End Get
        Set(ByVal Value As String)
            FiltroEmpresa = Value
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
    ''' Writing this property fills the grouping combo from another combo's items and then checks
    ''' all grouping entries; reading it returns Nothing.
    ''' </summary>
    Public Property cmbOpciones() As System.Windows.Forms.ComboBox
        Get
        End Get
        Set(ByVal Value As System.Windows.Forms.ComboBox)
            SetCmbAgrupacion_(Value)
            CheckListItems_(chklConceptos)
        End Set
    End Property

    ''' <summary>
    ''' Stored as an integer, so CInt fails on text that is not numeric.
    ''' </summary>
    Public Property indiceSucursal() As String
        Get
            Return CStr(indice_sucursal)
        End Get
        Set(ByVal Value As String)
            indice_sucursal = CInt(Value)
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
    ''' Returns Nothing when validation fails or an exception is caught; the message box names this
    ''' function.
    ''' </summary>
    Private Function setFiltroSQL() As String

        Try
            Str = ""
            Dim lfiltro As String
            Dim lvalidaListas As Boolean

            lvalidaListas = ValidaListas()
            If lvalidaListas = True Then

                ' Keeps the branch handler from running while armaCadenaSQL moves the selection in
                ' chklSucursales.
                cargado = False
                lfiltro = armaCadenaSQL(chklCompanias, compania, "[", "]")
                lfiltro = lfiltro + armaCadenaSQL(chklSucursales, sucursal, "[", "]")

                ' The grouping list holds different keys depending on the grouping text, so the
                ' column name is chosen to match; for "General" or any other text no grouping
                ' clause is added.
                If cmbAgrupacion.Text = "Departamento" Then
                    lfiltro = lfiltro + armaCadenaSQL(chklConceptos, depto, "[", "]")
                ElseIf cmbAgrupacion.Text = "Centro Costo" Then
                    lfiltro = lfiltro + armaCadenaSQL(chklConceptos, centro_costo, "[", "]")
                ElseIf cmbAgrupacion.Text = "Puesto" Then
                    lfiltro = lfiltro + armaCadenaSQL(chklConceptos, puesto, "[", "]")
                ElseIf cmbAgrupacion.Text = "Tipo Trabajador" Then
                    lfiltro = lfiltro + armaCadenaSQL(chklConceptos, tipo_trabajador, "[", "]")
                End If
                If (chklTrabajadores.Visible = True And chklTrabajadores.Enabled = True) Then
                    ' The worker-type list only counts while it is both visible and enabled, the
                    ' same condition validaListas uses.
                    lfiltro = lfiltro + armaCadenaSQL(chklTrabajadores, tipo_trabajador, "[", "]")
                End If
                ' Side effect: refreshes the stored concept filter, which is not part of the
                ' returned string.
                Filtro_Conceptos = armaCadenaSQL(lstConceptos, Conceptos, "[", "]")
                If lfiltro <> "" Then
                    ' Each clause ends with " And " (5 characters), and this drops the last one;
                    ' for example "cia in ['01'] And suc in ['A','B'] And " becomes "cia in ['01']
                    ' And suc in ['A','B']".
                    lfiltro = Mid(lfiltro, 1, Len(lfiltro) - 5)
                End If

                Dim Filtro_TipoNomina As String = CStr(cmbTipoNomina.SelectedValue)
                cargado = True

                Return lfiltro

            End If

        Catch ex As Exception
            MessageBox.Show("setFiltroSQL :" & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Builds only the concept clause, after the same list validation, so its text keeps the
    ''' trailing " And " that setFiltroSQL removes from the main filter.
    ''' </summary>
    Private Function setFiltroConceptosSQL() As String

        Try
            Str = ""
            Dim lvalidaListas As Boolean

            lvalidaListas = ValidaListas()
            If lvalidaListas = True Then

                Filtro_Conceptos = armaCadenaSQL(lstConceptos, Conceptos, "[", "]")

                Return Filtro_Conceptos

            End If

        Catch ex As Exception
            MessageBox.Show("setFiltroConceptosSQL :" & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Reads each checked item's ValueMember value by making it the selected item, so afterwards
    ''' the list's selection sits on the last checked item and its SelectedIndexChanged handler
    ''' fires. With campo "CLAVE_SUCURSAL", brackets "[" "]" and checked values "01" and "02", the
    ''' result is "CLAVE_SUCURSAL in ['01','02'] And ".
    ''' </summary>
    Public Function armaCadenaSQL(ByVal chkList As System.Windows.Forms.CheckedListBox, ByVal campo As String, ByVal startChar As String, ByVal endChar As String) As String

        Dim contador As Integer
        Dim totCount As Integer
        Dim item As Object
        Dim cadena As String
        cadena = campo & " in " & startChar
        totCount = chkList.CheckedItems.Count - 1
        For contador = 0 To totCount
            item = chkList.CheckedItems.Item(contador)
            chkList.SelectedItem = item
            cadena = cadena & "'" & chkList.SelectedValue.ToString.Trim & "',"
        Next contador
        ' Drops the trailing comma left by the loop.
        cadena = Mid(cadena, 1, Len(cadena) - 1)
        cadena = cadena & endChar & " And "
        info = True
        Return cadena

    End Function

    ''' <summary>
    ''' Builds the same clause shape as armaCadenaSQL but always reads the checked items of
    ''' chklCompanias.
    ''' </summary>
    Public Function armaCadenaSucursalesSql(ByVal campo As String, ByVal startChar As String, ByVal endChar As String) As String

        Dim strx As String

        strx = campo & " in " & startChar

        Dim totCount As Integer = chklCompanias.CheckedItems.Count - 1
        For contador As Integer = 0 To totCount

            Dim item As Object = chklCompanias.CheckedItems.Item(contador)
            chklCompanias.SelectedItem = item
            strx = strx & "'" & chklCompanias.SelectedValue.ToString.Trim & "',"

        Next contador

        strx = Mid(strx, 1, Len(strx) - 1)
        strx = strx & endChar & " And "
        info = True

        Return strx

    End Function

    ''' <summary>
    ''' Checks the lists in order and stops at the first visible one with nothing checked, which
    ''' shows a warning and receives focus; the grouping list is checked only while its panel is
    ''' visible.
    ''' </summary>
    Public Function validaListas() As Boolean

        If elemenMarcados(chklCompanias, "la Empresa") Then Return False
        If elemenMarcados(chklSucursales, "la(s) Sucursal(es)") Then Return False
        If elemenMarcados(lstConceptos, "los conceptos") Then Return False
        If pnlCombos.Visible = True And (elemenMarcados(chklConceptos, "la(s) Opcion(es)") = True) Then Return False
        If (chklTrabajadores.Visible = True And chklTrabajadores.Enabled = True) Then
            If elemenMarcados(chklTrabajadores, "el Tipo de Trabajador") Then Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' Returns True when the list is empty of checks and visible; hidden lists always pass.
    ''' </summary>
    Private Function elemenMarcados(ByVal chkList As System.Windows.Forms.CheckedListBox, ByVal mentext As String) As Boolean

        If chkList.CheckedItems.Count <= 0 And chkList.Visible = True Then
            MessageBox.Show("Seleccione " & mentext & " a consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            chkList.Focus()
            Return True
        End If
        Return False

    End Function

#End Region

#Region "Controles"

    Private Sub chklCompanias_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chklCompanias.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Works only after a filter has been built (cargado) and an armaCadenaSQL call has set info.
    ''' The list is disabled while the string is built, so user clicks cannot change it midway.
    ''' </summary>
    Private Sub chklSucursales_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chklSucursales.SelectedIndexChanged

        If (cargado = True And info = True) Then

            Cursor.Current = Cursors.WaitCursor
            chklSucursales.Enabled = False
            info = False
            Str = armaCadenaSQL(chklSucursales, "CLAVE_SUCURSAL", "(", ")")
            ' With no branch checked the string is "CLAVE_SUCURSAL in " plus ")" and " And ", 24
            ' characters, so anything under 25 means no branch is checked and the grouping list
            ' and its button are disabled. One branch "01" already gives 29.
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

    Private Sub cmbNivel_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNivel.SelectedIndexChanged

        cmbNivelSeleccionado = cmbNivel.Text.Trim

    End Sub

    ''' <summary>
    ''' Binds a checked list to a table with the given display and value columns; the function
    ''' returns nothing the callers use.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As System.Windows.Forms.CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function

#End Region

#Region "Filtros"

    ''' <summary>
    ''' The lContinua guard keeps the first binding from loading periods twice during Load, because
    ''' FiltraPorEmpresa already calls FiltraPeriodos itself.
    ''' </summary>
    Private Sub cmbTipoNomina_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTipoNomina.SelectedIndexChanged
        If lContinua Then
            FiltraPeriodos()
        End If
    End Sub

    ''' <summary>
    ''' Periods depend on both the payroll type and the company key. Setting index 0 selects the
    ''' first period, so the period handler fills NominaActual.
    ''' </summary>
    Private Sub FiltraPeriodos()

        dtPERIODOS = CLS_PERIODO.GetPeriodosByTipoNominaEmpresa(CStr(cmbTipoNomina.SelectedValue), FiltroEmpresa.Trim)
        cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
        cmbPeriodos.DataSource = dtPERIODOS
        cmbPeriodos.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Takes the "Periodo" value of the first row returned for the type and period as NominaActual.
    ''' The calculation checks run here only after Load, because during Load SetCatalogosGenerales_
    ''' runs them once.
    ''' </summary>
    Private Sub cmbPeriodos_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPeriodos.SelectedIndexChanged

        Clave_Periodo = (cmbPeriodos.Text.Trim)
        dtPERACTUAL = CLS_CATALOGOS.GetPeriodoActualSiNo(CStr(cmbTipoNomina.SelectedValue), Clave_Periodo.Trim)
        NominaActual = CStr(dtPERACTUAL.Rows.Item(0).Item("Periodo"))

        If lContinua Then
            ValidaCalculo()
        End If

    End Sub

    Private Sub cmbOperacion_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbOperacion.SelectedIndexChanged

        operacion = cmbOperacion.Text.Trim

    End Sub

    ''' <summary>
    ''' Rebinds the grouping list to the catalog cached for the chosen grouping. Under "Tipo
    ''' Trabajador" the separate worker-type list is hidden because the grouping list already shows
    ''' that catalog; under "General" the level combo goes back to its first entry and is locked.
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
            infoLstconceptos(chklConceptos, dtCENTROCOSTO, "txt1", "cve1")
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
            infoLstconceptos(chklConceptos, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")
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

        ' Resets the toggle caption because the new binding leaves nothing checked.
        btnSeleccion2.Text = "Seleccionar Todas las Opciones"

    End Sub

    ''' <summary>
    ''' Runs two checks for the selected type, period and company and shows an error for the first
    ''' one that fails; it does not disable any control, so the user can still build a filter.
    ''' </summary>
    Private Sub ValidaCalculo()

        If CLS_CATALOGOS.GetValidaExistePeriodo(CStr(cmbTipoNomina.SelectedValue), Clave_Periodo.Trim, FiltroEmpresa.Trim) = False Then
            MessageBox.Show("No se a realizado calculo del periodo " + Clave_Periodo.Trim + " en la empresa " + FiltroEmpresa.Trim,
                            "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If CLS_CATALOGOS.GetCalculoPendienteByPeriodo(CStr(cmbTipoNomina.SelectedValue), Clave_Periodo.Trim, FiltroEmpresa.Trim) = False Then
            MessageBox.Show("Existen conceptos sin calcular en el perido " + Clave_Periodo.Trim + " en la empresa " + FiltroEmpresa.Trim,
                            "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub

    ''' <summary>
    ''' Reloads everything that depends on the company key in the order later steps need it:
    ''' FiltroEmpresa first, then the payroll types before the periods, and the department, cost
    ''' center, position and worker-type tables before the grouping list is rebound.
    ''' </summary>
    Private Sub FiltraPorEmpresa()

        FiltroEmpresa = CStr(cmbEmpresa.SelectedValue)
        'CATALOGOS POR EMPRESA
        dtCONCEPTOS = CLS_CATALOGOS.GetCatalogoConceptosPDC("1", "", "")
        lstConceptos.DataSource = dtCONCEPTOS
        lstConceptos.DisplayMember = "clave_nombre"
        lstConceptos.ValueMember = "CLAVE_CONCEPTO"
        dtCOMPANIAS = CLS_CATALOGOS.GetCatEmpresas(FiltroEmpresa.Trim)
        infoLstconceptos(chklCompanias, dtCOMPANIAS, "txt204", "cve153")

        dtTIPONOMINA = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        cmbTipoNomina.DataSource = dtTIPONOMINA
        cmbTipoNomina.DisplayMember = "descripcion"
        cmbTipoNomina.ValueMember = "CLAVE_NOMINA"
        cmbTipoNomina.SelectedIndex = 0

        FiltraPeriodos()

        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chklSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chklTrabajadores, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")

        dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim, "")
        dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)

        ' Same branches as the grouping handler, repeated so that chklConceptos shows the new
        ' company's tables without a change of grouping.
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
            infoLstconceptos(chklConceptos, dtCENTROCOSTO, "txt1", "cve1")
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
            infoLstconceptos(chklConceptos, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")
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
        ' Every list except lstConceptos starts fully checked, so a filter built right after a
        ' company change covers all branches and groups.
        CheckListItems_(chklCompanias)
        CheckListItems_(chklSucursales)
        CheckListItems_(chklConceptos)
        CheckListItems_(chklTrabajadores)

    End Sub

    ''' <summary>
    ''' The lContinua guard skips the reload raised when the company combo is first bound, because
    ''' SetCatalogosGenerales_ already calls FiltraPorEmpresa.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then
            FiltraPorEmpresa()
        End If
    End Sub

#End Region

End Class
