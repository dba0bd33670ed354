' Lets the user choose companies, branches, a grouping option and worker types in checked lists,
' and turns the checked items into a text filter. Catalog tables load on Load. Until CheckAllItems
' sets cargado, the company, branch and level handlers do nothing. The company handler keeps one
' company checked and filters the branch view by it; the branch handler enables the concept list.
' Reading Filtro asks each list for its checked values through armaCadenaSQL, using the field
' names set through the campo properties.
Namespace ESPIRIT.REPRH
Public Class CTRL_PREFILTRO2
    ''' <summary>
    ''' Catalog tables bound to the lists; the branch list shows dtSUCURSALES.DefaultView, so
    ''' changing its RowFilter changes which branches appear and can be checked.
    ''' </summary>
    Dim dtCOMPANIAS As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtDEPARTAMENTOS As DataTable
    Dim dtCENTROCOSTO As DataTable
    Dim dtPUESTO As DataTable
    Dim dtTIPOTRABAJADOR As DataTable

    'cadenas internas que almacenan temporalmente los nombres de los campos que posteriormente seran utilizados para el FILTRO SQL
    Dim compania As String = ""
    Dim sucursal As String = ""
    Dim depto As String = ""
    Dim centro_costo As String = ""
    Dim puesto As String = ""
    Dim tipo_trabajador As String = ""

    'almacena el indice de la sucursal que se va a cambiar por el tema de marcados y no marcados
    Dim indice_sucursal As Integer = 0

    ''' <summary>
    ''' Reading builds a new filter from the current checks each time; assigned values are
    ''' discarded.
    ''' </summary>
    Public Property Filtro() As String
        Get
            Return setFiltroSQL()
        End Get
        Set(ByVal Value As String)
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
    ''' <summary>
    ''' Setting copies the given items into cmbAgrupacion; selecting index 0 there binds
    ''' chklConceptos first, so the check-all that follows acts on the new rows.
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
    ''' Exposed as String but stored as Integer, so a value set here must convert to a number; it is
    ''' the position where cmbNivel removes and re-inserts "Sucursal".
    ''' </summary>
    Public Property indiceSucursal() As String
        Get
            Return indice_sucursal
        End Get
        Set(ByVal Value As String)
            indice_sucursal = Value
        End Set
    End Property
    ''' <summary>
    ''' Index of the one company kept checked; the company handler unchecks this item when the
    ''' selection moves elsewhere.
    ''' </summary>
    Private chklcompapun As Integer
    ''' <summary>
    ''' Gate for the company, branch and level handlers; cleared while the filter is built so that
    ''' selection changes made by armaCadenaSQL do not run them.
    ''' </summary>
    Private cargado As Boolean = False
    ''' <summary>
    ''' Second gate for the branch handler, set by armaCadenaSQL and by the company handler after a
    ''' company is chosen.
    ''' </summary>
    Private info As Boolean = False
    ''' <summary>
    ''' Last branch clause built by the branch handler; only its length is tested.
    ''' </summary>
    Private Str As String = ""
    Public cmbOpcionSeleccionada As String = ""
    Public cmbNivelSeleccionado As String = ""

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Setting cmbNivel here runs its handler while cargado is still False, so only
    ''' cmbNivelSeleccionado is stored.
    ''' </summary>
    Private Sub CTRL_PREFILTRO_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales_()
        cmbNivel.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Departments, cost centers and positions are only loaded here; they are bound later, when
    ''' cmbAgrupacion picks one of them.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()
        dtCOMPANIAS = CLS_CATALOGOS.GetCatologoCompanias()
        infoLstconceptos(chklCompanias, dtCOMPANIAS, "nombre_compania", "CLAVE_COMPANIA")

        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursales()
        infoLstconceptos(chklSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTipoTrabajador()
        infoLstconceptos(chklTrabajadores, dtTIPOTRABAJADOR, "clave_nombre", "CLAVE_FACTOR")

        dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentos()

        dtCENTROCOSTO = CLS_CATALOGOS.GetCatalogoCentrosCosto()

        dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestos()
    End Sub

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
    ''' Sets every item, so items hidden by a RowFilter are not reached; only the rows in the
    ''' current view are checked.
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
    ''' The branch filter uses the selected company's value with a trailing * wildcard, so branch
    ''' keys starting with that value stay visible; the branches are checked after filtering, so
    ''' only those rows are checked.
    ''' </summary>
    Public Sub CheckAllItems()
        chklCompanias.SetItemChecked(0, True)
        chklcompapun = 0
        'se filtran las sucursales segun la primera compañia
        dtSUCURSALES.DefaultView.RowFilter = "CLAVE_COMPANIA LIKE '" & chklCompanias.SelectedValue.ToString.Trim & "*'"
        'se marcan todos los elementos de el control de lista de sucursales
        CheckListItems_(chklSucursales)
        ' The worker list is touched only when it is shown and enabled, the same test used by
        ' setFiltroSQL and validaListas.
        If chklTrabajadores.Visible And chklTrabajadores.Enabled = True Then
            CheckListItems_(chklTrabajadores)
        End If
        ' From here the selection handlers become active.
        cargado = True
    End Sub
    Public Sub UnCheckAllItems()
        'se desmarca el contenido de las listas
        UnCheckListItems_(chklCompanias)
        UnCheckListItems_(chklSucursales)
        UnCheckListItems_(chklConceptos)
        UnCheckListItems_(chklTrabajadores)

    End Sub

    ''' <summary>
    ''' Only the branch button asks for the follow-up branch handling, through opcion 1.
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
    ''' The first letter of the button text is the mode: "S" checks all, anything else unchecks all
    ''' unless nothing is checked. Replace acts on every match, so "Seleccionar Todas las Opciones"
    ''' becomes "Deseleccionar Todas las Opciones" and back, provided the label holds one capital S.
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal e As EventArgs, ByVal opcion As Integer)
        Dim opc As String = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or opc = "S" Then
            'se marcan todos los elementos del control de lista
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            'se desmarcan todos los elementos de la lista
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
        'se evalua si el evento se detono por el boton 1 que deseleccion las sucursales 
        'En este caso llamamos al evento que se dispara por la seleccion para que se deseleccionen todas las opciones
        If opcion = 1 Then
            ' Rebuilds the branch clause so the concept list is enabled or disabled to match the
            ' new checks.
            chklSucursales_SelectedIndexChanged(chkList, e)
        End If
    End Sub

    Private Function setFiltroSQL() As String
        Dim FiltroSQL As String = ""
        Try
            ' Building reads values by changing each list's selection, so the handlers are
            ' switched off until the end. After an exception cargado stays False and the function
            ' returns Nothing.
            cargado = False


            ' Each clause has the form field in ['a','b'] followed by " And "; companies and
            ' branches always take part.
            FiltroSQL = armaCadenaSQL(chklCompanias, compania, "[", "]")
            FiltroSQL = FiltroSQL & armaCadenaSQL(chklSucursales, sucursal, "[", "]")
            ' Only one concept clause is added, chosen by the grouping text; "General" or any
            ' other text adds none.
            If cmbAgrupacion.Text = "Departamento" Then
                FiltroSQL = FiltroSQL & armaCadenaSQL(chklConceptos, depto, "[", "]")
            ElseIf cmbAgrupacion.Text = "Centro Costo" Then
                FiltroSQL = FiltroSQL & armaCadenaSQL(chklConceptos, centro_costo, "[", "]")
            ElseIf cmbAgrupacion.Text = "Puesto" Then
                FiltroSQL = FiltroSQL & armaCadenaSQL(chklConceptos, puesto, "[", "]")
            ElseIf cmbAgrupacion.Text = "Tipo Trabajador" Then
                FiltroSQL = FiltroSQL & armaCadenaSQL(chklConceptos, tipo_trabajador, "[", "]")
            End If
            ' The worker list also writes to the tipo_trabajador field, so with "Tipo Trabajador"
            ' grouping that field could appear twice; the grouping hides this list in that case.
            If chklTrabajadores.Visible And chklTrabajadores.Enabled = True Then
                FiltroSQL = FiltroSQL & armaCadenaSQL(chklTrabajadores, tipo_trabajador, "[", "]")
            End If
            ' Drops the last " And " (5 characters), leaving e.g. "cia in ['01'] And suc in
            ' ['A','B']".
            If FiltroSQL <> "" Then FiltroSQL = Mid(FiltroSQL, 1, Len(FiltroSQL) - 5)
            cargado = True
            Return FiltroSQL

        Catch ex As Exception
            MessageBox.Show("setFiltroSQL :" & ex.Message)
        End Try
    End Function

    'Pasando un checklistbox, un nombre de un campo de la base de datos y dos caracteres
    'para delimitador, regresa una cadena SQL en formato (string in ()) 
    Public Function armaCadenaSQL(ByVal chkList As CheckedListBox, ByVal campo As String, ByVal startChar As String, ByVal endChar As String) As String
        ' Delimiters come from the caller: setFiltroSQL passes brackets and the branch handler
        ' passes parentheses.
        Dim cadenaSQL As String = campo & " in " & startChar
        Dim i As Integer
        With chkList.CheckedItems
            For i = 0 To .Count - 1
                ' Selecting each checked item is how its value member is read; this changes the
                ' list's selection and fires its SelectedIndexChanged handler.
                chkList.SelectedItem = .Item(i)
                cadenaSQL = cadenaSQL & "'" & chkList.SelectedValue.ToString.Trim & "',"
            Next
        End With
        ' Removes the trailing comma, or the start delimiter when nothing is checked: with "(", an
        ' empty list gives "CLAVE_SUCURSAL in ) And " (24 characters) and one key 'X' gives
        ' "CLAVE_SUCURSAL in ('X') And " (28).
        cadenaSQL = Mid(cadenaSQL, 1, Len(cadenaSQL) - 1)
        cadenaSQL = cadenaSQL & endChar & " And "
        info = True
        Return cadenaSQL
    End Function
    ''' <summary>
    ''' Same construction as armaCadenaSQL, but always over the checked companies, whatever field
    ''' name is passed.
    ''' </summary>
    Public Function armaCadenaSucursalesSql(ByVal campo As String, ByVal startChar As String, ByVal endChar As String) As String
        Dim cadenaSQL As String = campo & " in " & startChar
        Dim i As Integer
        With chklCompanias.CheckedItems
            For i = 0 To chklCompanias.CheckedItems.Count - 1
                chklCompanias.SelectedItem = .Item(i)

                cadenaSQL = cadenaSQL & "'" & chklCompanias.SelectedValue.ToString.Trim & "',"
            Next
        End With
        cadenaSQL = Mid(cadenaSQL, 1, Len(cadenaSQL) - 1)
        cadenaSQL = cadenaSQL & endChar & " And "
        info = True
        Return cadenaSQL
    End Function
    'Validacion de las Listas
    Public Function validaListas() As Boolean
        ' Stops at the first list with nothing checked, in this order, so the user sees one
        ' warning at a time.
        If elemenMarcados(chklCompanias, "la Empresa") = True Then
            Return False
        End If
        If elemenMarcados(chklSucursales, "la(s) Sucursal(es)") = True Then
            Return False
        End If
        'Validar que se hayan marcado elementos en la lista de magrupacion de conceptos.
        '-----------------------------------------------------------------------------------------
        If pnlCombos.Visible = True And elemenMarcados(chklConceptos, "la(s) Opcion(es)") = True Then
            Return False
        End If
        ' The worker list is checked only under the same visible-and-enabled test used when
        ' building the filter.
        If chklTrabajadores.Visible And chklTrabajadores.Enabled = True Then
            If elemenMarcados(chklTrabajadores, "el Tipo de Trabajador") = True Then
                Return False
            End If
        End If

        'Termino con las validaciones con todos los resultados ok
        Return True
    End Function

    'verifica si hay elementos marcados en la lista que se le pasa
    Private Function elemenMarcados(ByVal chkList As CheckedListBox, ByVal mentext As String) As Boolean
        ' Returns True when the list is visible and empty, which callers treat as a failure;
        ' hidden lists always pass.
        If chkList.CheckedItems.Count <= 0 And chkList.Visible = True Then
            MessageBox.Show("Seleccione " & mentext & " a consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            chkList.Focus()
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Keeps a single company checked and refilters branches for it; does nothing before
    ''' CheckAllItems has run.
    ''' </summary>
    Private Sub chklCompanias_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chklCompanias.SelectedIndexChanged
        If cargado = True Then
            ' Example: with company 0 checked, selecting item 2 unchecks item 0 and records 2.
            If chklcompapun <> chklCompanias.SelectedIndex Then
                chklCompanias.SetItemChecked(chklcompapun, False)
                chklcompapun = chklCompanias.SelectedIndex
            End If

            If chklCompanias.CheckedItems.Count > 0 Then
                Cursor.Current = Cursors.WaitCursor
                chklCompanias.Enabled = False
                ' The company list is disabled while the branch view is refiltered and re-enabled
                ' after the message.
                dtSUCURSALES.DefaultView.RowFilter = "CLAVE_COMPANIA LIKE '" & chklCompanias.SelectedValue.ToString.Trim & "*'"
                ' Flips the branch button label between its check-all and uncheck-all forms.
                If Mid(btnSeleccion1.Text, 1, 1) = "S" Then btnSeleccion1.Text = btnSeleccion1.Text.Replace("S", "Des") Else btnSeleccion1.Text = btnSeleccion1.Text.Replace("Des", "S")
                MessageBox.Show("Seleccione una o varias Sucursales", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                info = True
            ElseIf chklCompanias.CheckedItems.Count = 0 Then
                ' With no company checked, the pattern has no wildcard, so only rows whose company
                ' key equals that literal stay; the concept list is locked.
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
    ''' Needs both gates; clearing info before armaCadenaSQL stops the selection changes it causes
    ''' from re-entering here, and armaCadenaSQL sets info again when done.
    ''' </summary>
    Private Sub chklSucursales_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chklSucursales.SelectedIndexChanged
        If cargado = True And info = True Then
            Cursor.Current = Cursors.WaitCursor
            'se descarga la info que contega el control de lista
            chklSucursales.Enabled = False
            info = False

            Str = armaCadenaSQL(chklSucursales, "CLAVE_SUCURSAL", "(", ")")

            ' Under 25 characters means no branch was checked (24 from the empty form), so the
            ' concept list stays locked; any checked key gives at least 27.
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

    ''' <summary>
    ''' Binds chklConceptos to the catalog that matches the grouping and shows or hides the separate
    ''' worker list.
    ''' </summary>
    Private Sub cmbAgrupacion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAgrupacion.SelectedIndexChanged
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
            ' With worker-type grouping the concept list already holds worker types, so the
            ' separate worker list is hidden.
            infoLstconceptos(chklConceptos, dtTIPOTRABAJADOR, "clave_nombre", "CLAVE_FACTOR")
            Label7.Visible = False
            chklTrabajadores.Visible = False
            btnSeleccion3.Visible = False
        ElseIf cmbAgrupacion.Text = "General" Then
            ' General and unknown texts hide the concept panel, so validaListas skips the concept
            ' list and setFiltroSQL adds no concept clause.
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
        ' Stored for the host and the button label is reset, since the concept list has been
        ' rebound.
        cmbOpcionSeleccionada = cmbAgrupacion.Text.Trim
        btnSeleccion2.Text = "Seleccionar Todas las Opciones"
    End Sub
    ''' <summary>
    ''' Level 1 removes the "Sucursal" grouping and any other level puts it back at indice_sucursal.
    ''' This pairing holds only when changes alternate with level 1, and the index must be valid for
    ''' cmbAgrupacion.
    ''' </summary>
    Private Sub cmbNivel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNivel.SelectedIndexChanged
        If cargado = True Then
            If cmbNivel.SelectedIndex = 1 Then
                cmbAgrupacion.Items.RemoveAt(indice_sucursal)
                cmbAgrupacion.SelectedIndex = 0
            Else
                cmbAgrupacion.Items.Insert(indice_sucursal, "Sucursal")
            End If
        End If
        cmbNivelSeleccionado = cmbNivel.Text.Trim
    End Sub
    ''' <summary>
    ''' Binds a checked list to a table, shows the display column and reads values from the value
    ''' column; the return value is never set.
    ''' </summary>
    Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String) As Object
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function
    ''' <summary>
    ''' Moves the grouping panel to a fixed position of 336, 0 within its container.
    ''' </summary>
    Function setCoordenadaspnlAgrupacion() As Object
        Dim loc As System.Drawing.Point
        loc.X = 336
        loc.Y = 0
        pnlAgrupacion.Location = loc
    End Function
End Class
End Namespace
