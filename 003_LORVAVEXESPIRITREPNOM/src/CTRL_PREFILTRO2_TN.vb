' Builds a filter panel for payroll reports: the user picks one company, its branches, a grouping
' with its options, worker types, a payroll type and a period, and the host reads the `Filtro`
' property to get an SQL condition. The `campo*` properties hold the column names the host
' supplies, and the checked items supply the values. The host must call `CheckAllItems` after
' loading; until then `cargado` stays False and the selection handlers do nothing. Changing the
' payroll type reloads the periods. That refreshes `Clave_Periodo` and `NominaActual` and warns
' when concepts in the period are still uncalculated. The grouping combo decides which catalog
' fills `chklConceptos` and whether the worker-type list is shown.
Imports MinetraLogic.ProcHuespedes
Imports MinetraLogic.Procesos
Imports System.Data
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Printing

Public Class CTRL_PREFILTRO2_TN

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent() 

    End Sub

#Region "Variables componente"
    ''' <summary>
    ''' Catalog tables are loaded once at startup; the department, cost-center and position tables
    ''' are bound only when a matching grouping is chosen.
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
    ''' <summary>
    ''' These hold column names set by the host through the `campo*` properties, not selected
    ''' values; `armaCadenaSQL` puts them in front of each IN list.
    ''' </summary>
    Private compania As String = ""
    Private sucursal As String = ""
    Private depto As String = ""
    Private centro_costo As String = ""
    Private puesto As String = ""
    Private tipo_trabajador As String = ""
    Private tipo_nomina As String = ""
    Private Clave_Periodo As String = ""
    ''' <summary>
    ''' Position in `cmbAgrupacion` where "Sucursal" is removed or reinserted when the level
    ''' changes.
    ''' </summary>
    Private indice_sucursal As Integer = 0
    Private operacion As String
    Private NominaActual As String
    ''' <summary>
    ''' Index of the company currently kept checked, so that checking another one unchecks it.
    ''' </summary>
    Private chklcompapun As Integer
    ''' <summary>
    ''' Gates the company, branch and level handlers; it is False during load and while
    ''' `setFiltroSQL` moves list selections.
    ''' </summary>
    Private cargado As Boolean = False
    ''' <summary>
    ''' Set by `armaCadenaSQL` and by picking a company; the branch handler only recomputes the
    ''' concept-list state when it is True, then clears it.
    ''' </summary>
    Private info As Boolean = False
    Private Str As String = ""
    ''' <summary>
    ''' Keeps the payroll-type handler from reloading periods while the combo is being bound during
    ''' load.
    ''' </summary>
    Private lContinua As Boolean = False
    Public cmbOpcionSeleccionada As String = ""
    Public cmbNivelSeleccionado As String = ""
#End Region

#Region "Propiedades publicas"
    Public Property Filtro() As String
        Get
            ' Builds the condition on every read; the setter ignores its value.
            Return setFiltroSQL()
        End Get
        Set(ByVal Value As String)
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
    ''' Copies the host combo's items into `cmbAgrupacion`, then checks every option; the getter
    ''' returns Nothing.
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
    ''' Exposed as String but stored as Integer, so VB converts the value implicitly and a
    ''' non-numeric string raises an exception.
    ''' </summary>
    Public Property indiceSucursal() As String
        Get
            Return indice_sucursal
        End Get
        Set(ByVal value As String)
            indice_sucursal = value
        End Set
    End Property
#End Region

    Private Sub CTRL_PREFILTRO_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' `lContinua` becomes True only after the catalogs are bound, so from then on each
        ' payroll-type change reloads the periods.
        SetCatalogosGenerales_()
        Me.cmbNivel.SelectedIndex = 0
        Me.cmbImportes.SelectedIndex = 0
        lContinua = True
    End Sub

    Private Sub SetCatalogosGenerales_()
        ' Setting the index raises `cmbOperacion_SelectedIndexChanged`, which stores the text in
        ' `operacion`.
        Me.cmbOperacion.SelectedIndex = 0 'Establece vista en CALCULADA

        ' Binding raises `SelectedIndexChanged` while `lContinua` is still False, so periods are
        ' not loaded here; `FiltraPeriodos` is called explicitly below once the value member is
        ' set.
        dtTIPONOMINA = CLS_CATALOGOS.GetCatalogoTiposNomina
        cmbTipoNomina.DataSource = dtTIPONOMINA
        cmbTipoNomina.DisplayMember() = "descripcion"
        cmbTipoNomina.ValueMember() = "CLAVE_NOMINA"
        Me.cmbTipoNomina.SelectedIndex = 0


        FiltraPeriodos()

        dtCOMPANIAS = CLS_CATALOGOS.GetCatologoCompanias
        infoLstconceptos(chklCompanias, dtCOMPANIAS, "nombre_compania", "CLAVE_COMPANIA")


        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursales
        infoLstconceptos(chklSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")


        dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTipoTrabajador
        infoLstconceptos(Me.chklTrabajadores, dtTIPOTRABAJADOR, "clave_nombre", "CLAVE_FACTOR")

        dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentos
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatalogoCentrosCosto
        dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestos
    End Sub

#Region "Listas"

    ''' <summary>
    ''' Replica las opciones del combobox 
    ''' de la forma padre en el combo 
    ''' cmbAgrupacion.
    ''' </summary>
    ''' <param name="cmb"></param>
    Public Sub SetCmbAgrupacion_(ByVal cmb As ComboBox)
        Dim iCont As Integer = 0
        ' An empty source combo leaves `cmbAgrupacion` untouched; otherwise the first copied item
        ' is selected, which runs the grouping handler.
        If cmb.Items.Count > 0 Then
            For iCont = 0 To cmb.Items.Count - 1
                Me.cmbAgrupacion.Items.Add(cmb.Items(iCont))
            Next
            cmbAgrupacion.SelectedIndex = 0
        End If
    End Sub


    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim iCont As Integer
        For iCont = 0 To chkList.Items.Count - 1
            ' Sets both the check state and the checked flag; with `cargado` True, each check can
            ' raise the list's handlers.
            chkList.SetItemCheckState(iCont, CheckState.Checked)
            chkList.SetItemChecked(iCont, True)
        Next
    End Sub

    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim iCont As Integer
        For iCont = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(iCont, CheckState.Unchecked)
            chkList.SetItemChecked(iCont, False)
        Next
    End Sub


    Public Sub CheckAllItems()

        ' Checks the first company and tracks index 0 as the single checked company. Branches are
        ' then filtered to keys starting with the selected company's value, and all visible
        ' branches are checked.
        Me.chklCompanias.SetItemChecked(0, True)
        Me.chklcompapun = 0
        Me.dtSUCURSALES.DefaultView.RowFilter = "CLAVE_COMPANIA LIKE '" & Me.chklCompanias.SelectedValue.ToString.Trim() & "*'"
        Me.CheckListItems_(Me.chklSucursales)

        If Me.chklTrabajadores.Visible = True And Me.chklTrabajadores.Enabled = True Then
            Me.CheckListItems_(chklTrabajadores)
        End If
        ' From here on the selection handlers respond to user changes.
        cargado = True
    End Sub

    Public Sub UnCheckAllItems()
        Me.UnCheckListItems_(chklCompanias)
        Me.UnCheckListItems_(chklSucursales)
        Me.UnCheckListItems_(chklConceptos)
        Me.UnCheckListItems_(chklTrabajadores)
    End Sub
#End Region

    Private Sub btns_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion1.Click, btnSeleccion2.Click, btnSeleccion3.Click
        ' `btnSeleccion1` works on branches and passes 1, so the branch handler runs afterwards to
        ' update the options list; the other two buttons pass 0.
        If sender Is btnSeleccion1 Then
            selecdeselec(chklSucursales, btnSeleccion1, e, 1)
        ElseIf sender Is btnSeleccion2 Then
            selecdeselec(chklConceptos, btnSeleccion2, e, 0)
        ElseIf sender Is btnSeleccion3 Then
            selecdeselec(chklTrabajadores, btnSeleccion3, e, 0)
        End If
    End Sub

    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal e As System.EventArgs, ByVal opcion As Int32)
        Dim sOpcion As String = ""
        sOpcion = Mid(boton.Text, 1, 1)
        ' The button caption decides the action: a caption starting with "S" selects all, as does
        ' a list with nothing checked. Otherwise all items are cleared. The caption is then
        ' swapped between the "S" and "Des" forms.
        If chkList.CheckedItems.Count = 0 Or sOpcion = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
        If opcion = 1 Then
            chklSucursales_SelectedIndexChanged(chkList, e)
        End If
    End Sub

    Private Function setFiltroSQL() As String
        Try
            ' `armaCadenaSQL` moves each list's selection, which raises `SelectedIndexChanged`;
            ' with `cargado` False, the company and branch handlers ignore those moves.
            Me.cargado = False
            ' Each call returns "column in [values] And ". Example: company column CIA with 01
            ' checked, branch column SUC with A and B checked, and General grouping give "CIA in
            ' ['01'] And SUC in ['A','B'] And ".
            Dim sFiltro As String = Me.armaCadenaSQL(chklCompanias, compania, "[", "]")
            sFiltro &= Me.armaCadenaSQL(chklSucursales, sucursal, "[", "]")

            ' Only the named groupings add an options clause; General and any other text add none.
            If Me.cmbAgrupacion.Text = "Departamento" Then
                sFiltro &= Me.armaCadenaSQL(chklConceptos, depto, "[", "]")
            ElseIf Me.cmbAgrupacion.Text = "Centro Costo" Then
                sFiltro &= Me.armaCadenaSQL(chklConceptos, centro_costo, "[", "]")
            ElseIf Me.cmbAgrupacion.Text = "Puesto" Then
                sFiltro &= Me.armaCadenaSQL(chklConceptos, puesto, "[", "]")
            ElseIf cmbAgrupacion.Text = "Tipo Trabajador" Then
                sFiltro &= Me.armaCadenaSQL(chklConceptos, tipo_trabajador, "[", "]")
            End If
            ' The worker-type list is hidden for the "Tipo Trabajador" grouping, so the
            ' `tipo_trabajador` column is never filtered twice.
            If Me.chklTrabajadores.Visible = True And Me.chklTrabajadores.Enabled = True Then
                sFiltro &= Me.armaCadenaSQL(chklTrabajadores, tipo_trabajador, "[", "]")
            End If

            If sFiltro <> "" Then
                'Eliminar el último 'and'
                sFiltro = Mid(sFiltro, 1, Len(sFiltro) - 5)
            End If

            'filtro para el tipo de Nómina seleccionada
            Dim tipoNomina As String = cmbTipoNomina.SelectedValue
            ' When a payroll-type column was supplied, appends an equality on the selected
            ' `CLAVE_NOMINA`. Example: column NOM with Q selected appends " and NOM = 'Q'".
            If campoTipoNomina.Trim <> "" Then
                sFiltro &= " and " & Me.campoTipoNomina.Trim & " = '" & tipoNomina.ToString.Trim() & "'"
            End If

            Me.cargado = True
            Return sFiltro
        Catch ex As Exception
            ' On an error the message is shown and the function returns Nothing, so the host gets
            ' no filter.
            Me.cargado = True
            MessageBox.Show("setFiltroSQL :" & ex.Message)
        End Try
    End Function

    Public Function armaCadenaSQL(ByVal chkList As CheckedListBox, ByVal campo As String, ByVal startChar As String, ByVal endChar As String) As String
        ' The list is read through `SelectedValue`, so values come from the bound `ValueMember`
        ' column, not the display text.
        Dim sSQL As String = campo & " in " & startChar
        Dim iCont As Int32

        Dim arrVal As System.Windows.Forms.CheckedListBox.CheckedItemCollection = chkList.CheckedItems

        For iCont = 0 To arrVal.Count - 1 Step 1
            ' Selecting each checked item is how its value is reached; this changes the visible
            ' selection and raises the list's handlers.
            chkList.SelectedItem = arrVal(iCont)
            sSQL &= "'" & chkList.SelectedValue.ToString.Trim() & "',"
        Next
        ' Drops the last comma before closing the bracket.
        sSQL = Mid(sSQL, 1, Len(sSQL) - 1)
        sSQL &= endChar & " And "
        info = True
        Return sSQL
    End Function

    ''' <summary>
    ''' Same construction as `armaCadenaSQL`, fixed to the companies list.
    ''' </summary>
    Public Function armaCadenaSucursalesSql(ByVal campo As String, ByVal startChar As String, ByVal endChar As String) As String
        Dim sSQL As String = campo & " in " & startChar
        Dim iCont As Int32
        Dim arrVal As System.Windows.Forms.CheckedListBox.CheckedItemCollection = chklCompanias.CheckedItems

        For iCont = 0 To Me.chklCompanias.CheckedItems.Count - 1 Step 1
            chklCompanias.SelectedItem = arrVal(iCont)
            sSQL &= "'" & chklCompanias.SelectedValue.ToString.Trim() & "',"
        Next
        sSQL = Mid(sSQL, 1, Len(sSQL) - 1)
        sSQL &= endChar & " And "
        info = True
        Return sSQL
    End Function

#Region "OTRAS RUTINAS"
    Public Function validaListas() As Boolean
        ' Checks run in order: company, branches, options (only while their panel is visible),
        ' then worker types (only when visible and enabled). The first empty list shows its
        ' message and makes the result False.
        If Me.elemenMarcados(chklCompanias, "la Empresa") Then
            Return False
        ElseIf Me.elemenMarcados(chklSucursales, "la(s) Sucursal(es)") Then
            Return False
        ElseIf Me.pnlCombos.Visible = True And Me.elemenMarcados(Me.chklConceptos, "la(s) Opcion(es)") Then
            Return False
        ElseIf Me.chklTrabajadores.Visible = True And Me.chklTrabajadores.Enabled = True Then
            If Me.elemenMarcados(Me.chklTrabajadores, "el Tipo de Trabajador") Then
                Return False
            End If
        End If
        Return True
    End Function

    'Esta función fue modificada para validar también que tenga elementos, ya que por ejemplo en los conceptos
    'resulta necesario validar y que tenga algún elemento
    ''' <summary>
    ''' Muestra los posibles elementos no selecionados en este tipo de listas,
    ''' por ejemplo Empresas, sucursales u opciones.
    ''' </summary>
    ''' <param name="chkList">nombre del checkedlistbox</param>
    Private Function elemenMarcados(ByVal chkList As CheckedListBox, ByVal mentext As String) As Boolean
        ' Returns True when a visible list has nothing checked, after warning and focusing it.
        ' Hidden lists always pass.
        If chkList.CheckedItems.Count <= 0 And chkList.Visible = True Then
            MessageBox.Show("Seleccione " & mentext & " a consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            chkList.Focus()
            Return True
        End If
        Return False
    End Function

    Private Sub chklCompanias_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chklCompanias.SelectedIndexChanged
        If cargado Then
            ' Keeps one company checked: moving to another row unchecks the previously tracked
            ' one.
            If chklcompapun <> chklCompanias.SelectedIndex Then
                chklCompanias.SetItemChecked(chklcompapun, False)
                chklcompapun = chklCompanias.SelectedIndex
            End If
            If chklCompanias.CheckedItems.Count > 0 Then
                Cursor.Current = Cursors.WaitCursor
                chklCompanias.Enabled = False
                ' The pattern uses the DataView wildcard, so branches whose `CLAVE_COMPANIA`
                ' starts with the selected key remain. Example: key 01 keeps 01 and 010.
                dtSUCURSALES.DefaultView.RowFilter = "CLAVE_COMPANIA LIKE '" & Me.chklCompanias.SelectedValue.ToString.Trim() & "*'"
                If Mid(btnSeleccion1.Text, 1, 1) = "S" Then
                    btnSeleccion1.Text = btnSeleccion1.Text.Replace("S", "Des")
                Else
                    btnSeleccion1.Text = btnSeleccion1.Text.Replace("Des", "S")
                End If
                MessageBox.Show("Seleccione una o varias Sucursales", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                info = True
            ElseIf chklCompanias.CheckedItems.Count = 0 Then
                Cursor.Current = Cursors.WaitCursor
                chklCompanias.Enabled = False
                ' An empty LIKE pattern matches only empty keys, which clears the branch list; the
                ' options list is disabled until a company is picked.
                dtSUCURSALES.DefaultView.RowFilter = "CLAVE_COMPANIA LIKE ''"
                btnSeleccion2.Enabled = False
                chklConceptos.Enabled = False
                MessageBox.Show("Necesita seleccionar una Compañía", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            ' The list is disabled during the work so that further clicks are not taken
            ' mid-update; both lists are re-enabled whatever the branch.
            chklCompanias.Enabled = True
            chklSucursales.Enabled = True
        End If
    End Sub

    Private Sub chklSucursales_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chklSucursales.SelectedIndexChanged
        If cargado Then
            If info Then
                Cursor.Current = Cursors.WaitCursor
                chklSucursales.Enabled = False
                info = False
                ' The length shows whether any branch is checked. With none, "CLAVE_SUCURSAL in ("
                ' loses its "(" and gains ") And ", which is 24 characters. One branch x gives
                ' "CLAVE_SUCURSAL in ('x') And ", which is 28. Under 25 therefore disables the
                ' options.
                Str = Me.armaCadenaSQL(chklSucursales, "CLAVE_SUCURSAL", "(", ")")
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

    Private Sub cmbAgrupacion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAgrupacion.SelectedIndexChanged
        ' Each grouping binds its own catalog to `chklConceptos`. "Tipo Trabajador" hides the
        ' separate worker list because the options already list worker types. General and unknown
        ' texts hide the options panel too.
        If Me.cmbAgrupacion.Text = "Departamento" Then
            Me.pnlCombos.Visible = True
            Me.infoLstconceptos(Me.chklConceptos, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            Me.Label7.Visible = True
            Me.chklTrabajadores.Visible = True
            Me.btnSeleccion3.Visible = True
        ElseIf Me.cmbAgrupacion.Text = "Centro Costo" Then
            Me.pnlCombos.Visible = True
            Me.infoLstconceptos(Me.chklConceptos, dtCENTROCOSTO, "clave_nombre", "CLAVE_CENTRO")
            Me.Label7.Visible = True
            Me.chklTrabajadores.Visible = True
            Me.btnSeleccion3.Visible = True
        ElseIf Me.cmbAgrupacion.Text = "Puesto" Then
            Me.pnlCombos.Visible = True
            Me.infoLstconceptos(Me.chklConceptos, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            Me.Label7.Visible = True
            Me.chklTrabajadores.Visible = True
            Me.btnSeleccion3.Visible = True
        ElseIf Me.cmbAgrupacion.Text = "Tipo Trabajador" Then
            Me.pnlCombos.Visible = True
            Me.infoLstconceptos(Me.chklConceptos, dtTIPOTRABAJADOR, "clave_nombre", "CLAVE_FACTOR")
            Me.Label7.Visible = False
            Me.chklTrabajadores.Visible = False
            Me.btnSeleccion3.Visible = False
        ElseIf Me.cmbAgrupacion.Text = "General" Then
            Me.pnlCombos.Visible = False
            Me.Label7.Visible = False
            Me.chklTrabajadores.Visible = False
            Me.btnSeleccion3.Visible = False
        Else
            Me.pnlCombos.Visible = False
            Me.Label7.Visible = False
            Me.chklTrabajadores.Visible = False
            Me.btnSeleccion3.Visible = False
        End If
        ' Records the chosen grouping for the host, and resets the options button to its
        ' select-all caption for the new list.
        cmbOpcionSeleccionada = cmbAgrupacion.Text.Trim
        btnSeleccion2.Text = "Seleccionar Todas las Opciones"
    End Sub

    Private Sub cmbNivel_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNivel.SelectedIndexChanged
        If cargado Then
            ' Level index 1 (Sucursal) removes the item at indice_sucursal from the grouping list
            ' and selects the first item; any other level inserts Sucursal back at that position
            ' when it is missing. Nothing changes until cargado is True.
            If Me.cmbNivel.SelectedIndex = 1 And Not indice_sucursal = 0 Then
                Me.cmbAgrupacion.Items.RemoveAt(indice_sucursal)
                cmbAgrupacion.SelectedIndex = 0
            ElseIf Me.cmbNivel.SelectedIndex <> 1 AndAlso Not Me.cmbAgrupacion.Items.Contains("Sucursal") Then
                Me.cmbAgrupacion.Items.Insert(indice_sucursal, "Sucursal")
            End If
        End If
        ' Recorded even before `cargado` is True, so the host always sees the current level text.
        cmbNivelSeleccionado = cmbNivel.Text.Trim()
    End Sub

    'Utilitarios

    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        ' `DataSource` is set before the members, so they are resolved against the new table's
        ' columns.
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function


    Public Function setCoordenadaspnlAgrupacion()
        Dim posicion As New Point
        ' Fixed position at the top of the control, 336 pixels from the left.
        posicion.X = 336
        posicion.Y = 0
        pnlAgrupacion.Location = posicion
    End Function

#End Region

    Private Sub cmbTipoNomina_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTipoNomina.SelectedIndexChanged
        If lContinua Then
            FiltraPeriodos()
        End If
    End Sub

    Private Sub FiltraPeriodos()
        'Actualiza Catalogo de Periodos cada que el usuario
        'cambie el tipo de nómina.
        dtPERIODOS = CLS_CATALOGOS.GetPeriodosByTipoNomina(cmbTipoNomina.SelectedValue)
        cmbPeriodos.DisplayMember() = "CLAVE_PERIODO"
        cmbPeriodos.DataSource = dtPERIODOS
        cmbPeriodos.SelectedIndex = 0
        ValidaCalculo()
    End Sub

    Private Sub cmbPeriodos_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPeriodos.SelectedIndexChanged
        'Obtener y almacenar la clave del periodo seleccionado
        Clave_Periodo = Me.cmbPeriodos.Text.Trim()
        'Obtener si esa nomina y ese periodo es el actual
        dtPERACTUAL = CLS_CATALOGOS.GetPeriodoActualSiNo(cmbTipoNomina.SelectedValue, Clave_Periodo.Trim())
        ' Reads the first row's "Periodo" column, so the lookup must return at least one row.
        NominaActual = dtPERACTUAL.Rows(0).Item("Periodo")
    End Sub
    Private Sub cmbOperacion_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbOperacion.SelectedIndexChanged
        operacion = Me.cmbOperacion.Text.Trim
    End Sub

    Private Sub ValidaCalculo()
        'Validar si es que tiene conceptos por calcular
        If Not CLS_CATALOGOS.GetCalculoPendienteByPeriodo(cmbTipoNomina.SelectedValue, Clave_Periodo.Trim(), "") Then
            MessageBox.Show("En este periodo existen conceptos sin calcular" & vbNewLine & "debe realizar un calculo general o individual", "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

End Class
