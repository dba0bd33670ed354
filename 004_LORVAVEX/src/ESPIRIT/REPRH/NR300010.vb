' Collects filter choices on a form and uses them to run one of five reports chosen in
' cmbVencimiento. On load, the companies allowed for the logged-in user are bound to cmbEmpresa,
' and FiltraPorEmpresa fills the check lists and payroll combo for that company; later company
' changes repeat that load. When btnAceptar is clicked, the chosen report method first calls
' PreparaFiltro, which turns the checked lists and combo indexes into SQL condition fragments held
' in the Cadena* fields. Four report methods pass those fragments, FiltroEmpresa and the date
' range to a stored procedure through ExecuteNonQuery, then open a report in CR_VISOR with only
' the grouping name. Vencimiento_Evaluacion_Reef passes the same values straight to its report's
' parameters instead.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess


Namespace ESPIRIT.REPRH
Public Class NR300010

    Private da As DataHelper
    Private dt As DataTable
    Private row As DataRow

    ''' <summary>
    ''' Catalog tables for the selected company. dtCOMPANIAS is loaded once by
    ''' SetCatalogosGenerales_; the rest are reloaded by FiltraPorEmpresa, and dtDEPARTAMENTOS,
    ''' dtCENTROCOSTO and dtPUESTO are swapped into chkAgrupado according to cmbAgrupar.
    ''' </summary>
    Private dtCOMPANIAS As DataTable
    Private dtSUCURSALES As DataTable
    Private dtTIPOTRABAJADOR As DataTable
    Private dtDEPARTAMENTOS As DataTable
    Private dtCENTROCOSTO As DataTable
    Private dtPUESTO As DataTable

    Public cmbOpcionSeleccionada As String = ""
    Private CadenaFiltro As String

    ''' <summary>
    ''' Stays False until the first company load finishes, so SelectedIndexChanged events raised
    ''' while cmbEmpresa is being bound do not call FiltraPorEmpresa early.
    ''' </summary>
    Private lContinua As Boolean = False
    ''' <summary>
    ''' FiltroEmpresa holds the selected company key set by FiltraPorEmpresa; the Cadena* strings
    ''' are rebuilt by PreparaFiltro before each report, and all but CadenaSucursal are either empty
    ''' or start with " and ".
    ''' </summary>
    Private FiltroEmpresa As String
    Private CadenaSucursal As String
    Private CadenaTipoTrabajador As String
    Private CadenaAgrupado As String
    Private CadenaTipoNomina As String
    Private CadenaActivo As String

#Region "Window Form"

    Private Sub NR300010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Obtiene todas las companias con asignacion de nominas
        Dim dtNomina As New ComboBox

        SetCatalogosGenerales_()
    End Sub

    ''' <summary>
    ''' Sets both date pickers to midnight of the current day and loads the companies for the
    ''' current login. With at least one company it binds cmbEmpresa, enables the filter controls
    ''' and calls FiltraPorEmpresa; a Nothing or empty table leaves every input and btnAceptar
    ''' disabled, so no report can be started.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()

        dtpInicio.Value = Now.Date
        dtpFinal.Value = Now().Date

        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

        If Not dtCOMPANIAS Is Nothing Then
            If dtCOMPANIAS.Rows.Count > 0 Then

                cmbEmpresa.Enabled = True
                cmbEmpresa.DataSource = dtCOMPANIAS
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                ' Any SelectedIndexChanged raised by the binding or by this line is ignored
                ' because lContinua is still False, so FiltraPorEmpresa is called explicitly below
                ' instead.
                cmbEmpresa.SelectedIndex = 0

                cmbNomina.Enabled = True
                cmbPersonal.Enabled = True
                cmbVencimiento.Enabled = True
                dtpInicio.Enabled = True
                dtpFinal.Enabled = True
                cmbAgrupar.Enabled = True
                btnSeleccion2.Enabled = True
                btnSeleccion3.Enabled = True
                btnSeleccion4.Enabled = True
                btnAceptar.Enabled = True

                FiltraPorEmpresa()
                ' From here on each company change reloads the dependent catalogs through
                ' cmbEmpresa_SelectedIndexChanged.
                lContinua = True

            Else
                cmbEmpresa.Enabled = False
                cmbNomina.Enabled = False
                cmbPersonal.Enabled = False
                cmbVencimiento.Enabled = False
                dtpInicio.Enabled = False
                dtpFinal.Enabled = False
                cmbAgrupar.Enabled = False
                btnSeleccion2.Enabled = False
                btnSeleccion3.Enabled = False
                btnSeleccion4.Enabled = False
                btnAceptar.Enabled = False
            End If
        Else
            cmbEmpresa.Enabled = False
            cmbNomina.Enabled = False
            cmbPersonal.Enabled = False
            cmbVencimiento.Enabled = False
            dtpInicio.Enabled = False
            dtpFinal.Enabled = False
            cmbAgrupar.Enabled = False
            btnSeleccion2.Enabled = False
            btnSeleccion3.Enabled = False
            btnSeleccion4.Enabled = False
            btnAceptar.Enabled = False
        End If

    End Sub

    Private Sub NR300010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter acts like Tab, moving focus forward to the next control in tab order.
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    'Procedimiento Click del Boton Aceptar:
    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        ' vencimientos FM3
        If cmbVencimiento.SelectedIndex = 0 Then
            ' The cmbVencimiento index picks the report: 0 FM3, 1 Vencimiento_TarjetaSalud, 2
            ' Vencimiento_Contrato, 3 Vencimiento_ContratoContBaja, 4 Vencimiento_Evaluacion_Reef;
            ' any other index runs nothing.
            Vencimiento_FM3()
            ' vencimientos tarjeta de salud
        ElseIf cmbVencimiento.SelectedIndex = 1 Then
            Vencimiento_TarjetaSalud()
            ' vencimientos contratos
        ElseIf cmbVencimiento.SelectedIndex = 2 Then
            Vencimiento_Contrato()

            ' vencimientos contratos - continuaciones y bajas
        ElseIf cmbVencimiento.SelectedIndex = 3 Then
            Vencimiento_ContratoContBaja()

        ElseIf cmbVencimiento.SelectedIndex = 4 Then
            Vencimiento_Evaluacion_Reef()
        End If

    End Sub

    ''' <summary>
    ''' Unlike the other four report methods, runs no stored procedure: the eight filter and date
    ''' values go directly into the parameters of the Vencimientos_de_Contratos_Reef report.
    ''' PreparaFiltro runs inside Try, so an exception while building the filters is shown by the
    ''' same message box, and Finally restores the cursor and both buttons whatever happened.
    ''' </summary>
    Private Sub Vencimiento_Evaluacion_Reef()

        'vencimientos de evaluacion
        Try

            PreparaFiltro()
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            Dim rpt As New Vencimientos_de_Contratos_Reef

            rpt.SetParameterValue("@FiltroEmpresa", FiltroEmpresa.Trim)
            rpt.SetParameterValue("@CadenaSucursal", CadenaSucursal.Trim)
            rpt.SetParameterValue("@CadenaTipoTrabajador", CadenaTipoTrabajador.Trim)
            rpt.SetParameterValue("@CadenaAgrupado", CadenaAgrupado.Trim)
            rpt.SetParameterValue("@CadenaTipoNomina", CadenaTipoNomina.Trim)
            rpt.SetParameterValue("@CadenaActivo", CadenaActivo.Trim)
            ' The pickers' full DateTime values are passed, including any time part.
            rpt.SetParameterValue("@FECHA_I", dtpInicio.Value)
            rpt.SetParameterValue("@FECHA_F", dtpFinal.Value)

            Dim frm As New CR_VISOR
            frm.ReporteLogon(rpt)
            frm.crvVisor.ReportSource = rpt
            ' ShowDialog blocks until the viewer closes, so the Finally block re-enables the
            ' buttons only after the user is done with the report.
            frm.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("Vencimiento_Evaluacion_Reef : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try


    End Sub

    ''' <summary>
    ''' Runs sp_RH_GetDatosVenceFM3_ with the filter fragments and date range, then opens NR300010_R
    ''' in CR_VISOR. Because only ExecuteNonQuery is used, any rows the procedure returns are not
    ''' read here. Buttons stay disabled and the wait cursor shows for the whole run.
    ''' </summary>
    Private Sub Vencimiento_FM3()

        'vencimientos FM3
        Try

            PreparaFiltro()
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            Using con As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            con.Open()

            Using cmd As New SqlCommand

            cmd.Connection = con
            ' CommandTimeout is counted in seconds, so the call waits up to 30000 seconds before
            ' failing with a timeout.
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_RH_GetDatosVenceFM3_"

            ' Each .Add(name, value) binds a value whose SQL type is inferred; the Cadena* strings
            ' are sent as whole condition fragments, not as key lists.
            With cmd.Parameters
                .Add("@CVEEMPRESA", FiltroEmpresa.Trim)
                .Add("@FILTROSUCURSAL", CadenaSucursal.Trim)
                .Add("@FILTROTIPOTRAB", CadenaTipoTrabajador.Trim)
                .Add("@FILTROAGRUPA", CadenaAgrupado.Trim)
                .Add("@FILTRONOMINA", CadenaTipoNomina.Trim)
                .Add("@FILTROACTIVO", CadenaActivo.Trim)
                .Add("@FECHA_I", dtpInicio.Value)
                .Add("@FECHA_F", dtpFinal.Value)
            End With

            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            con.Close()

            cmd.Dispose()
            con.Dispose()
            End Using
            End Using

            ' The filters went to the procedure above; of the form's values the report itself is
            ' given only @CampoAgrupacion.
            Dim rpt As New NR300010_R

            rpt.SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada)

            Dim frm As New CR_VISOR
            frm.ReporteLogon(rpt)
            frm.crvVisor.ReportSource = rpt
            frm.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("Vencimiento_FM3 : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Same sequence as Vencimiento_FM3, but running sp_RH_GetDatosVenceTarjetaSalud_ and opening
    ''' NR300011_R; the error text is prefixed with this method's name.
    ''' </summary>
    Private Sub Vencimiento_TarjetaSalud()

        'vencimientos tarjeta de salud
        Try

            PreparaFiltro()
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            Using con As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            con.Open()

            Using cmd As New SqlCommand

            cmd.Connection = con
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_RH_GetDatosVenceTarjetaSalud_"

            With cmd.Parameters
                .Add("@CVEEMPRESA", FiltroEmpresa.Trim)
                .Add("@FILTROSUCURSAL", CadenaSucursal.Trim)
                .Add("@FILTROTIPOTRAB", CadenaTipoTrabajador.Trim)
                .Add("@FILTROAGRUPA", CadenaAgrupado.Trim)
                .Add("@FILTRONOMINA", CadenaTipoNomina.Trim)
                .Add("@FILTROACTIVO", CadenaActivo.Trim)
                .Add("@FECHA_I", dtpInicio.Value)
                .Add("@FECHA_F", dtpFinal.Value)
            End With

            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            con.Close()

            cmd.Dispose()
            con.Dispose()
            End Using
            End Using

            Dim rpt As New NR300011_R

            rpt.SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada)

            Dim frm As New CR_VISOR
            frm.ReporteLogon(rpt)
            frm.crvVisor.ReportSource = rpt
            frm.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("Vencimiento_TarjetaSalud : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Same sequence as Vencimiento_FM3, running sp_RH_GetDatosVenceContratos_ and opening
    ''' NR300012_R.
    ''' </summary>
    Private Sub Vencimiento_Contrato()

        'vencimientos de contratos
        Try

            PreparaFiltro()
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            Using con As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            con.Open()

            Using cmd As New SqlCommand

            cmd.Connection = con
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_RH_GetDatosVenceContratos_"

            With cmd.Parameters
                .Add("@CVEEMPRESA", FiltroEmpresa.Trim)
                .Add("@FILTROSUCURSAL", CadenaSucursal.Trim)
                .Add("@FILTROTIPOTRAB", CadenaTipoTrabajador.Trim)
                .Add("@FILTROAGRUPA", CadenaAgrupado.Trim)
                .Add("@FILTRONOMINA", CadenaTipoNomina.Trim)
                .Add("@FILTROACTIVO", CadenaActivo.Trim)
                .Add("@FECHA_I", dtpInicio.Value)
                .Add("@FECHA_F", dtpFinal.Value)
            End With

            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            con.Close()

            cmd.Dispose()
            con.Dispose()
            End Using
            End Using

            Dim rpt As New NR300012_R

            rpt.SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada)

            Dim frm As New CR_VISOR
            frm.ReporteLogon(rpt)
            frm.crvVisor.ReportSource = rpt
            frm.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("Vencimiento_Contrato : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Runs the same procedure, sp_RH_GetDatosVenceContratos_, with the same eight parameters as
    ''' Vencimiento_Contrato; it differs only in opening NR300013_R and in its error prefix.
    ''' </summary>
    Private Sub Vencimiento_ContratoContBaja()

        'vencimientos de contrato - continuacion y bajas
        Try

            PreparaFiltro()
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            Using con As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            con.Open()

            Using cmd As New SqlCommand

            cmd.Connection = con
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_RH_GetDatosVenceContratos_"

            With cmd.Parameters
                .Add("@CVEEMPRESA", FiltroEmpresa.Trim)
                .Add("@FILTROSUCURSAL", CadenaSucursal.Trim)
                .Add("@FILTROTIPOTRAB", CadenaTipoTrabajador.Trim)
                .Add("@FILTROAGRUPA", CadenaAgrupado.Trim)
                .Add("@FILTRONOMINA", CadenaTipoNomina.Trim)
                .Add("@FILTROACTIVO", CadenaActivo.Trim)
                .Add("@FECHA_I", dtpInicio.Value)
                .Add("@FECHA_F", dtpFinal.Value)
            End With

            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            con.Close()

            cmd.Dispose()
            con.Dispose()
            End Using
            End Using

            Dim rpt As New NR300013_R

            rpt.SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada)

            Dim frm As New CR_VISOR
            frm.ReporteLogon(rpt)
            frm.crvVisor.ReportSource = rpt
            frm.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("Vencimiento_ContratoContBaja : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try

    End Sub


    'Subprocedimiento que asigna las sucursales de acuerdo con la compania seccionada a los Check de Seleccion
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        ' Binding a CheckedListBox this way makes SelectedValue return the ValueMember column of
        ' the selected row, which PreparaFiltro uses to read each checked item's key.
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function

    'botones deseleccionar todas las sucursales para agrupar y nombre de supervisor
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion2.Click, btnSeleccion3.Click, btnSeleccion4.Click
        'checklist Sucursales
        If sender Is btnSeleccion2 Then
            ' The sender decides which list is toggled: btnSeleccion2 drives chkSucursales,
            ' btnSeleccion3 chkTipoTrabajador and btnSeleccion4 chkAgrupado.
            selecdeselec(chkSucursales, btnSeleccion2, 1)

            'checklist tipo trabajador
        ElseIf sender Is btnSeleccion3 Then
            selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)

        ElseIf sender Is btnSeleccion4 Then
            selecdeselec(chkAgrupado, btnSeleccion4, 1)

        End If
    End Sub


    'funcion para seleccionar o deseleccionar
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        Dim se As String 'variable que almacena el dato de si el boton seccionartodas o deseleccionar todas esta habilitado
        ' The caption's first letter records which action the button offers; a caption starting
        ' with "S" means check all.
        se = Mid(boton.Text, 1, 1)

        'decision para seleccionar o deseleccionar
        If chkList.CheckedItems.Count = 0 Or se = "S" Then
            ' Runs when nothing is checked or the caption starts with "S"; Replace turns each
            ' capital S into "Des", so "Seleccionar todas" becomes "Deseleccionar todas".
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            ' Otherwise every item is unchecked and "Des" becomes "S" again, turning
            ' "Deseleccionar todas" back into "Seleccionar todas".
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

#End Region

    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim Indice As Integer

        ' Walks every index and marks each item checked; an empty list leaves the loop without
        ' doing anything.
        For Indice = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(Indice, CheckState.Checked)
            chkList.SetItemChecked(Indice, True)
        Next
    End Sub

    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)

        Dim Indice As Integer

        ' Mirror of CheckListItems_, clearing the check on every item.
        For Indice = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(Indice, CheckState.Unchecked)
            chkList.SetItemChecked(Indice, False)
        Next
    End Sub

    Private Sub cmbAgrupar_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAgrupar.SelectedIndexChanged
        'checklist Agrupado.
        'Muestra los casos Departamento, Centro de Costo, puesto y en cada uno de ellos un checkbox para seleccionar o deseleccionar
        If cmbAgrupar.Text = "Departamento" Then
            infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Centro Costo" Then
            infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True

        ElseIf cmbAgrupar.Text = "Puesto" Then
            infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        Else
            UnCheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = False
            btnSeleccion4.Enabled = False
        End If

        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim
    End Sub

    ''' <summary>
    ''' Rebuilds the SQL condition fragments from the current selections. Check lists produce
    ''' clauses of the form (column in ('k1','k2')) from the keys of their checked items, while
    ''' combos map their index to a fixed condition. Every Cadena* field is reset first, so nothing
    ''' from an earlier report carries over.
    ''' </summary>
    Private Sub PreparaFiltro()

        'campos vacios
        CadenaSucursal = ""
        CadenaTipoTrabajador = ""
        CadenaAgrupado = ""
        CadenaTipoNomina = ""
        CadenaActivo = ""

        'para filtrar las sucursales seleccionadas
        Dim campo_filtro As String = "T.cve111" 'CAMPO CON EL QUE SE HARA EL FILTRO

        Dim SelItems As CheckedListBox.CheckedItemCollection = chkSucursales.CheckedItems
        Dim selItemValue As String
        Dim contadoritems As Integer
        ' Example: checked keys 01 and 02 give (T.cve111 in ('01','02')); a comma goes between
        ' items but never after the last. With none checked, the literal clause (T.cve111 in (''))
        ' is built instead, and this fragment never has a leading " and ".
        If SelItems.Count > 0 Then
            CadenaSucursal = "(" + campo_filtro + " in ("
            For contadoritems = 0 To SelItems.Count - 1
                ' Selecting each checked item is what makes SelectedValue return that item's key,
                ' so the loop leaves the list's selection on the last checked item.
                chkSucursales.SelectedItem = SelItems.Item(contadoritems)
                selItemValue = chkSucursales.SelectedValue.ToString.Trim
                CadenaSucursal += "'" + selItemValue + "'"
                If contadoritems < (SelItems.Count - 1) Then
                    CadenaSucursal += ","
                End If
            Next
            CadenaSucursal += "))"
        Else
            CadenaSucursal = "(" + campo_filtro + " in (''))"
        End If

        'para filtrar los tipos de trabajadores seleccionados
        campo_filtro = "T.cve329" 'CAMPO CON EL QUE SE HARA EL FILTRO

        SelItems = chkTipoTrabajador.CheckedItems
        ' Worker types filter on T.cve329 with a leading " and "; unlike chkSucursales, an empty
        ' selection adds no condition at all.
        If SelItems.Count > 0 Then
            CadenaTipoTrabajador = " and (" + campo_filtro + " in ("
            For contadoritems = 0 To SelItems.Count - 1
                chkTipoTrabajador.SelectedItem = SelItems.Item(contadoritems)
                selItemValue = chkTipoTrabajador.SelectedValue.ToString.Trim
                CadenaTipoTrabajador += "'" + selItemValue + "'"
                If contadoritems < (SelItems.Count - 1) Then
                    CadenaTipoTrabajador += ","
                End If
            Next
            CadenaTipoTrabajador += "))"
        Else
            CadenaTipoTrabajador = ""
        End If

        'Filtro para la agrupacion seleccionada en el combo de agrupar
        If cmbAgrupar.SelectedIndex = 0 Then 'Departamentos
            ' The grouping index picks the column; an index outside 0 to 4 leaves campo_filtro at
            ' T.cve329, and no grouping clause is built below.
            campo_filtro = "T.cve109"
        ElseIf cmbAgrupar.SelectedIndex = 1 Then 'Centro de Costo
            campo_filtro = "T.cve342"
        ElseIf cmbAgrupar.SelectedIndex = 2 Then 'Puesto
            campo_filtro = "T.cve110"
        ElseIf cmbAgrupar.SelectedIndex = 3 Then 'Sucursales
            campo_filtro = "T.cve111"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then 'General
            campo_filtro = "T.cve340"
        End If

        ' Indexes 0 to 2 filter on the keys checked in chkAgrupado, for example " and (T.cve110 in
        ' ('P1'))" when one puesto with key P1 is checked; indexes 3 and 4 only add a <> ''
        ' condition on their column.
        If cmbAgrupar.SelectedIndex = 0 Or cmbAgrupar.SelectedIndex = 1 Or cmbAgrupar.SelectedIndex = 2 Then
            'Filtro para la agrupacion seleccionada en el check list de Agrupado
            SelItems = chkAgrupado.CheckedItems
            If SelItems.Count > 0 Then
                CadenaAgrupado = " and (" + campo_filtro + " in ("
                For contadoritems = 0 To SelItems.Count - 1
                    chkAgrupado.SelectedItem = SelItems.Item(contadoritems)
                    selItemValue = chkAgrupado.SelectedValue.ToString.Trim
                    CadenaAgrupado += "'" + selItemValue + "'"
                    If contadoritems < (SelItems.Count - 1) Then
                        CadenaAgrupado += ","
                    End If
                Next
                CadenaAgrupado += "))"
            Else
                CadenaAgrupado = ""
            End If
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            CadenaAgrupado = " and (" + campo_filtro + " <> '')"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            CadenaAgrupado = " and (" + campo_filtro + " <> '')"
        End If

        'tipo de personal
        If cmbPersonal.SelectedIndex = 0 Then
            ' Index 0 adds T.cve343 = 'SI', index 1 adds 'NO', index 2 a <> '' condition; any
            ' other index leaves CadenaActivo empty.
            CadenaActivo = " and (T.cve343 = 'SI')"
        ElseIf cmbPersonal.SelectedIndex = 1 Then
            CadenaActivo = " and (T.cve343 = 'NO')"
        ElseIf cmbPersonal.SelectedIndex = 2 Then
            CadenaActivo = " and (T.cve343 <> '')"
        End If

        If cmbNomina.Text.ToUpper.Trim = "TODOS" Then
            CadenaTipoNomina &= ""
        Else
            CadenaTipoNomina &= " and (N.cve116 = '" & cmbNomina.SelectedValue.Trim & "')"
        End If

    End Sub

    ''' <summary>
    ''' Reloads everything that depends on the selected company: the two fixed check lists, the
    ''' three grouping catalogs and cmbNomina, then resets cmbVencimiento, cmbPersonal and
    ''' cmbAgrupar to their first entries and checks every item. FiltroEmpresa is read first because
    ''' every catalog call below uses it.
    ''' </summary>
    Private Sub FiltraPorEmpresa()

        'obtiene las sucursales con acuerdo a la compania
        FiltroEmpresa = cmbEmpresa.SelectedValue

        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        'obtiene los tipos de trabajadores con acuerdo a la compania selecionada
        dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkTipoTrabajador, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")

        dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim, "")

        ' Setting SelectedIndex to 0 needs at least one payroll row; an empty table makes that
        ' assignment throw.
        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaNomiExcelPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim, "T")
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0

        ' By default index 0 selects the FM3 report and, in PreparaFiltro, the 'SI' condition on
        ' T.cve343.
        cmbVencimiento.SelectedIndex = 0
        cmbPersonal.SelectedIndex = 0

        'tipo de agrupacion
        cmbAgrupar.SelectedIndex = 0

        'todos
        selecdeselec(chkSucursales, btnSeleccion2, 1)
        ' A freshly bound list with nothing checked sends selecdeselec down its check-all branch,
        ' which also switches the caption to its "Des" form.
        selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)

        ' chkAgrupado is checked again and its caption forced back to the "S" form, matching the
        ' state cmbAgrupar_SelectedIndexChanged leaves.
        selecdeselec(chkAgrupado, btnSeleccion4, 1)
        CheckListItems_(chkAgrupado)
        btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")

        ' Repeats cmbAgrupar_SelectedIndexChanged because setting SelectedIndex to 0 raises that
        ' event only when the index actually changes; without this, switching company while
        ' already on index 0 would leave chkAgrupado bound to the previous company's tables.
        If cmbAgrupar.Text = "Departamento" Then
            infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Centro Costo" Then
            infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True

        ElseIf cmbAgrupar.Text = "Puesto" Then
            infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        Else
            UnCheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = False
            btnSeleccion4.Enabled = False
        End If

        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim

    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Events raised during the initial binding are skipped here; SetCatalogosGenerales_ runs
        ' that first load itself.
        If lContinua = True Then
            'con cada compania obtiene las sucursales, tipos de trabajador y tipos de nominas asignadas a la misma
            FiltraPorEmpresa()
        End If
    End Sub


End Class
End Namespace
