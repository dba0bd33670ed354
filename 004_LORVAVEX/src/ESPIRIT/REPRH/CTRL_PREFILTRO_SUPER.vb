' Provides a user control with two checked lists, chklSucursales and chklDeptos, that turns their
' ticked values into SQL-style "column in (...)" text. The contents of chklDeptos depend on the
' choice made in cmbAgrupacion. Load fills chklSucursales and caches the other catalogs. The host
' then sets the campo* column names and cmbOpciones, and the combo selection rebinds chklDeptos.
' Reading Filtro or calling clbClaves walks the ticked items by selecting each one, which
' re-enters the chklSucursales handler. For this reason the shared cargado and info flags gate
' that handler around every walk.
Namespace ESPIRIT.REPRH
Public Class CTRL_PREFILTRO_SUPER
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Raised by the chklSucursales handler on each selection change while cargado is True. This
    ''' includes the direct call made by selecdeselec after the select-all button changes the ticks.
    ''' </summary>
    Public Event clb_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
    Dim dtCOMPANIAS As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtDEPTOS As DataTable
    Dim dtTIPOTRABAJADOR As DataTable
    Dim dtCENTROCOSTO As DataTable
    Dim dtPUESTO As DataTable
    Dim dtSUPERVISORES As DataTable
    Dim dsCATALOGOS As DataSet
    Dim compania As String = ""
    Dim sucursal As String = ""
    Dim depto As String = ""
    Dim centro_costo As String = ""
    Dim puesto As String = ""
    Dim tipo_trabajador As String = ""
    Dim supervisor As String = ""
    Dim chklcompapun As Int32
    ''' <summary>
    ''' While False, chklSucursales_SelectedIndexChanged does nothing; it turns True only in
    ''' CheckAllItems, setFiltroSQL, clbClaves and that handler after its rebuild.
    ''' </summary>
    Dim cargado As Boolean = False
    ''' <summary>
    ''' Stays False until armaCadenaSQL runs for the first time. Until then, the chklSucursales
    ''' handler raises its event but leaves chklDeptos as it is.
    ''' </summary>
    Dim info As Boolean = False
    ''' <summary>
    ''' Holds the last clause built by the chklSucursales handler; its length decides whether
    ''' chklDeptos is enabled.
    ''' </summary>
    Dim Str As String = ""
    Private _is_filtroDepto As Boolean
    ''' <summary>
    ''' Set to the trimmed cmbAgrupacion text on each change of that combo.
    ''' </summary>
    Public cmbOpcionSeleccionada As String = ""
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub


    ''' <summary>
    ''' Each read rebuilds the filter from the current ticks through setFiltroSQL, and the setter
    ''' discards what it is given.
    ''' </summary>
    Property Filtro() As String
        Get
            Return setFiltroSQL()
        End Get

        Set(ByVal Value As String)
        End Set
    End Property

    Property campoCia() As String
        Get
            Return compania
        End Get
        Set(ByVal Value As String)
            compania = Value
        End Set
    End Property

    ''' <summary>
    ''' Like campoDepto and the other campo* properties, this holds a column name that setFiltroSQL
    ''' places to the left of "in". An empty name yields a clause such as " in ['01']".
    ''' </summary>
    Property campoSuc() As String
        Get
            Return sucursal
        End Get
        Set(ByVal Value As String)
            sucursal = Value
        End Set
    End Property

    Property campoDepto() As String
        Get
            Return depto
        End Get
        Set(ByVal Value As String)
            depto = Value
        End Set
    End Property


    Property campocentro_costo() As String
        Get
            Return centro_costo
        End Get
        Set(ByVal Value As String)
            centro_costo = Value
        End Set
    End Property


    Property campopuesto() As String
        Get
            Return puesto
        End Get
        Set(ByVal Value As String)
            puesto = Value
        End Set
    End Property


    Property campotipo_trabajador() As String
        Get
            Return tipo_trabajador
        End Get
        Set(ByVal Value As String)
            tipo_trabajador = Value
        End Set
    End Property


    Property camposupervisor() As String
        Get
            Return supervisor
        End Get
        Set(ByVal Value As String)
            supervisor = Value
        End Set
    End Property

    ''' <summary>
    ''' When this or Label3.Enabled is True, validaListas also requires ticks in chklDeptos, and the
    ''' chklSucursales handler manages chklDeptos enablement.
    ''' </summary>
    Public Property IsFiltroDepartamento() As Boolean
        Get
            Return _is_filtroDepto
        End Get
        Set(ByVal Value As Boolean)
            _is_filtroDepto = Value
        End Set
    End Property

    ''' <summary>
    ''' The catalog tables are filled only on Load, so this setter must run after Load. Otherwise,
    ''' selecting index 0 binds chklDeptos to an empty table. The setter copies the items, which
    ''' triggers the rebind, and then ticks every chklDeptos entry.
    ''' </summary>
    Public Property cmbOpciones() As ComboBox
        Get
        End Get
        Set(ByVal Value As ComboBox)
            SetCmbAgrupacion_(Value)
            CheckListItems_(chklDeptos)
        End Set
    End Property

    Private Sub CTRL_PREFILTRO_SUPER_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales_()
    End Sub

    ''' <summary>
    ''' Only chklSucursales is bound here; chklDeptos stays unbound until cmbAgrupacion gets a
    ''' selection.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursales()

        chklSucursales.DataSource = dtSUCURSALES
        chklSucursales.DisplayMember = "nombre_sucursal"
        chklSucursales.ValueMember = "CLAVE_SUCURSAL"

        dtDEPTOS = CLS_CATALOGOS.GetCatalogoDepartamentos()
        dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTipoTrabajador()
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatalogoCentrosCosto()
        dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestos()
        dtSUPERVISORES = CLS_CATALOGOS.GetSupervisoresCatalogo()
    End Sub

    ''' <summary>
    ''' Appends without clearing, so a second call duplicates the entries. When the source combo is
    ''' empty, nothing is selected and chklDeptos is not bound.
    ''' </summary>
    Sub SetCmbAgrupacion_(ByVal cmb As ComboBox)
        Dim index As Int32 = 0
        If cmb.Items.Count > 0 Then
            For index = 0 To cmb.Items.Count - 1
                cmbAgrupacion.Items.Add(cmb.Items.Item(index))
            Next
            cmbAgrupacion.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Sets both the check state and the checked flag for every row; an empty list is left
    ''' untouched.
    ''' </summary>
    Private Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim index As Int32
        For index = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(index, CheckState.Checked)
            chkList.SetItemChecked(index, True)
        Next index
    End Sub

    Private Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim index As Int32
        For index = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(index, CheckState.Unchecked)
            chkList.SetItemChecked(index, False)
        Next index
    End Sub

    ''' <summary>
    ''' Enables cargado after ticking, so the ticking itself raises no clb_SelectedIndexChanged
    ''' event, while later user changes do.
    ''' </summary>
    Public Sub CheckAllItems()
        CheckListItems_(chklSucursales)
        CheckListItems_(chklDeptos)
        cargado = True
    End Sub

    Public Sub UnCheckAllItems()
        UnCheckListItems_(chklSucursales)
        UnCheckListItems_(chklDeptos)
    End Sub

    Private Sub btns_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccion1.Click, btnSeleccion2.Click
        If sender Is btnSeleccion1 Then
            selecdeselec(sender, chklSucursales, btnSeleccion1, e, 1)
        ElseIf sender Is btnSeleccion2 Then
            selecdeselec(sender, chklDeptos, btnSeleccion2, e, 0)
        End If
    End Sub

    ''' <summary>
    ''' The first letter of the button text picks the mode. For example, "Seleccionar Todas" ticks
    ''' all rows and becomes "Deseleccionar Todas", and "Deseleccionar Todas" unticks all rows and
    ''' becomes "Seleccionar Todas" again. An empty list of ticks always leads to ticking.
    ''' </summary>
    Private Sub selecdeselec(ByVal sender As Object, ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal e As System.EventArgs, ByVal opcion As Integer)
        Dim palabra As String
        palabra = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or palabra = "S" Then
            CheckListItems_(chkList)
            If palabra = "S" Then
                boton.Text = "Des" & Mid(boton.Text, 2)
            End If
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
        ' Only the chklSucursales button re-runs the handler, so chklDeptos enablement follows the
        ' new ticks.
        If opcion = 1 Then
            chklSucursales_SelectedIndexChanged(chkList, e)
        End If
    End Sub

    ''' <summary>
    ''' Example: with ticks '01' and '02' in chklSucursales, ticks 'A' in chklDeptos and
    ''' "Departamento" chosen, this returns "suc in ['01','02'] And dep in ['A']". If an exception
    ''' occurs, the message is shown and the function returns Nothing.
    ''' </summary>
    Private Function setFiltroSQL() As String
        Dim sqlStr As String = ""
        Try
            cargado = False
            sqlStr += armaCadenaSQL(chklSucursales, sucursal, "[", "]")

            ' Any other combo text leaves only the chklSucursales clause in the result.
            If cmbAgrupacion.Text = "Departamento" Then
                sqlStr += armaCadenaSQL(chklDeptos, depto, "[", "]")
            ElseIf cmbAgrupacion.Text = "Centro Costo" Then
                sqlStr += armaCadenaSQL(chklDeptos, centro_costo, "[", "]")
            ElseIf cmbAgrupacion.Text = "Puesto" Then
                sqlStr += armaCadenaSQL(chklDeptos, puesto, "[", "]")
            ElseIf cmbAgrupacion.Text = "Tipo Trabajador" Then
                sqlStr += armaCadenaSQL(chklDeptos, tipo_trabajador, "[", "]")
            ElseIf cmbAgrupacion.Text = "Supervisor" Then
                sqlStr += armaCadenaSQL(chklDeptos, supervisor, "[", "]")
            End If

            If sqlStr <> "" Then
                ' Cuts the final " And ", which is exactly 5 characters long.
                sqlStr = Mid(sqlStr, 1, Len(sqlStr) - 5)
            End If

            cargado = True
            Return sqlStr
        Catch ex As Exception
            MessageBox.Show("setFiltroSQL :" + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For campo "CLAVE" with "(" and ")" and ticks '01' and '02', this gives "CLAVE in ('01','02')
    ''' And ". The last-character cut removes the trailing comma. When there are no ticks, it
    ''' removes the start character instead.
    ''' </summary>
    Function armaCadenaSQL(ByVal chkList As CheckedListBox, ByVal campo As String, ByVal startChar As String, ByVal endChar As String) As String
        Dim sqlStr As String = campo + " in " + startChar
        For Each itm As Object In chkList.CheckedItems
            ' Selecting the item is how its ValueMember column is read through SelectedValue, and
            ' it raises SelectedIndexChanged on the list.
            chkList.SelectedItem = itm
            sqlStr += "'" + chkList.SelectedValue.ToString().Trim() + "',"
        Next
        sqlStr = Mid(sqlStr, 1, Len(sqlStr) - 1)
        sqlStr += endChar + " And "
        info = True
        Return sqlStr
    End Function

    ''' <summary>
    ''' Returns, for example, "('01','02')" for "Sucursal" or "Departamento" when the list has rows,
    ''' and "" for any other option.
    ''' </summary>
    Function clbClaves(ByVal Opcion As String)
        Dim cadena As String = ""
        Try
            cargado = False
            If Opcion = "Sucursal" And chklSucursales.Items.Count > 0 Then
                cadena = armaCadenaToF4(chklSucursales)
            ElseIf Opcion = "Departamento" And chklDeptos.Items.Count > 0 Then
                cadena = armaCadenaToF4(chklDeptos)
            Else
                cadena = ""
            End If
            Return cadena
        Catch ex As Exception
            MessageBox.Show("clbClaves :" + ex.Message)
        Finally
            ' Runs even after a failure, so the chklSucursales handler is re-enabled in every
            ' case.
            cargado = True
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when no item is ticked, since sqlStr is then never assigned.
    ''' </summary>
    Public Function armaCadenaToF4(ByVal chkList As CheckedListBox) As String
        Dim sqlStr As String
        If chkList.CheckedItems.Count > 0 Then
            sqlStr = "("
            For Each itm As Object In chkList.CheckedItems
                chkList.SelectedItem = itm
                sqlStr += "'" + chkList.SelectedValue.ToString().Trim() + "',"
            Next
            sqlStr = Mid(sqlStr, 1, Len(sqlStr) - 1)
            sqlStr += ")"
        End If
        Return sqlStr
    End Function

    ''' <summary>
    ''' Checks chklSucursales first, so at most one warning is shown per call. True means the
    ''' required lists have ticks.
    ''' </summary>
    Public Function validaListas() As Boolean
        If elemenMarcados(chklSucursales, "la(s) Sucursal(es)") = True Then
            Return False
        ElseIf (Label3.Enabled = True Or _is_filtroDepto = True) AndAlso elemenMarcados(chklDeptos, "el(los) Departamento(s)") = True Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' True means the list has no ticks; in that case the user is warned and focus moves to the
    ''' list.
    ''' </summary>
    Private Function elemenMarcados(ByVal chkList As CheckedListBox, ByVal mentext As String) As Boolean
        If chkList.CheckedItems.Count <= 0 Then
            MessageBox.Show("Seleccione " + mentext + " a consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            chkList.Focus()
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Disables chklSucursales while it rebuilds Str, so the user cannot change ticks during the
    ''' walk over the checked items.
    ''' </summary>
    Private Sub chklSucursales_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chklSucursales.SelectedIndexChanged
        If cargado = True Then
            RaiseEvent clb_SelectedIndexChanged(sender, New System.EventArgs)
            If Label3.Enabled = True Or _is_filtroDepto = True Then
                If info = True Then
                    Cursor.Current = Cursors.WaitCursor
                    chklSucursales.Enabled = False
                    ' Cleared before armaCadenaSQL, which selects items and re-enters this
                    ' handler; the inner call sees cargado False and does nothing, and
                    ' armaCadenaSQL sets info back to True.
                    info = False
                    cargado = False
                    Str = armaCadenaSQL(chklSucursales, "CLAVE_SUCURSAL", "(", ")")
                    cargado = True

                    ' "CLAVE_SUCURSAL in (" with no ticks loses its "(" and becomes
                    ' "CLAVE_SUCURSAL in ) And ", which is 24 characters. One tick, such as '1',
                    ' gives 28 characters, so 25 separates "none ticked" from "at least one".
                    If Str.Length < 25 Then
                        btnSeleccion2.Enabled = False
                        chklDeptos.Enabled = False
                    Else
                        btnSeleccion2.Enabled = True
                        chklDeptos.Enabled = True
                    End If

                    chklSucursales.Enabled = True

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebinds chklDeptos to the cached catalog for the chosen text and ticks every row. It also
    ''' resets the button text so the next click deselects. Unmatched text leaves the list as it is.
    ''' </summary>
    Private Sub cmbAgrupacion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAgrupacion.SelectedIndexChanged
        If cmbAgrupacion.Text = "Departamento" Then
            infoLstconceptos(chklDeptos, dtDEPTOS, "clave_nombre", "CLAVE_DEPTO")
        ElseIf cmbAgrupacion.Text = "Centro Costo" Then
            infoLstconceptos(chklDeptos, dtCENTROCOSTO, "clave_nombre", "CLAVE_CENTRO")
        ElseIf cmbAgrupacion.Text = "Puesto" Then
            infoLstconceptos(chklDeptos, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
        ElseIf cmbAgrupacion.Text = "Tipo Trabajador" Then
            infoLstconceptos(chklDeptos, dtTIPOTRABAJADOR, "clave_nombre", "CLAVE_FACTOR")
        ElseIf cmbAgrupacion.Text = "Supervisor" Then
            infoLstconceptos(chklDeptos, dtSUPERVISORES, "Nombre", "clave_trabajador")
        End If
        cmbOpcionSeleccionada = cmbAgrupacion.Text.Trim()
        btnSeleccion2.Text = "Seleccionar Todas las Opciones"
    End Sub

    ''' <summary>
    ''' Ticks chklDeptos whatever list is passed in, and returns Nothing.
    ''' </summary>
    Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
        CheckListItems_(chklDeptos)
    End Function

End Class
End Namespace
