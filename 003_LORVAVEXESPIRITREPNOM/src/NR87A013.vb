' Lets the user narrow a set of employees by group, company, branch, worker type, grouping, pay
' type, amount and period, then runs stored procedures that stage the chosen employees and shows
' the PreNomina_Unico report in a CR_VISOR window. Operacion_Origen picks the variant: "N" gives
' the NOMINA variant, which filters on T., N., DV. and RP. prefixed columns, and any other value
' gives the FINIQUITO variant, which uses F. columns and shows pnlFiniquitos. Loading runs in a
' fixed chain: groups, then the companies of the chosen group, then every catalog that depends on
' company and group, and finally FiltraTrabajadores. FiltraTrabajadores turns the selections into
' SQL filter strings kept in fields and refills the two worker grids, and the right grid lists the
' employees sent to the report. The lContinua flag keeps the change handlers quiet until that
' first chain has finished.
Imports LORVAVEX.PROCNASA
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports DevExpress.XtraGrid.Views.Grid
Public Class NR87A013
    Inherits System.Windows.Forms.Form

    Private da As DataAccess.DataHelper
    Private dt As DataTable
    Private row As DataRow

    ''' <summary>
    ''' dtDEPARTAMENTOS, dtCENTROCOSTO, dtDIVISIONES, dtPUESTO and dtREGPATRONAL are filled by
    ''' FiltraPorEmpresa and kept so that cmbAgrupar can rebind chkAgrupado without querying again.
    ''' </summary>
    Private dtPERIODOS As DataTable
    ''' <summary>
    ''' dtCOMPANIAS2 feeds the cmbEmpresa combo in FiltraPorGrupo, while dtCOMPANIAS feeds the
    ''' chkEmpresa list in FiltraPorEmpresa; they come from different catalog calls.
    ''' </summary>
    Private dtCOMPANIAS As DataTable
    Private dtCOMPANIAS2 As DataTable
    Private dtSUCURSALES As DataTable
    Private dtTIPOTRABAJADOR As DataTable
    Private dtDEPARTAMENTOS As DataTable
    Private dtCENTROCOSTO As DataTable
    Private dtPUESTO As DataTable
    Private dtDIVISIONES As DataTable
    Private dtREGPATRONAL As DataTable
    Private dtGRUPOS As DataTable
    Private dtEJERCICIOS As DataTable

    ''' <summary>
    ''' Holds CadenaFiltro as FiltraTrabajadores left it, including the pay and personal clauses, so
    ''' btnAceptar_Click_1 always starts its column renaming from an unrewritten string.
    ''' </summary>
    Private CadenaFiltroOriginal As String

    ''' <summary>
    ''' Column filter on company, branch, worker type, grouping and pay type; btnAceptar_Click_1
    ''' overwrites it with its rewritten form, and FiltraTrabajadores rebuilds it on the next filter
    ''' change.
    ''' </summary>
    Private CadenaFiltro As String
    ''' <summary>
    ''' Amount and cancellation filter that goes to GetTrabajadoresByPeriodoByGrupo next to
    ''' CadenaFiltro.
    ''' </summary>
    Private CadenaFiltro2 As String

    Private lContinua As Boolean = False
    Private NominaCan As String
    Private _Operacion_Origen As String
    Private _tipreporte As String
    ''' <summary>
    ''' Value of cmbEmpresa. "*" enables chkEmpresa so that several companies can be chosen, and the
    ''' value is passed to nearly every catalog call and to the report.
    ''' </summary>
    Private FiltroEmpresa As String
    Private FiltroGrupo As String
    Public cmbOpcionSeleccionada As String = ""

    ''' <summary>
    ''' "N" selects the NOMINA variant and any other value the FINIQUITO one. Load reads it to set
    ''' up the panel and captions, and later code reads it again for column prefixes and procedure
    ''' parameters, so it must be set before the form is shown.
    ''' </summary>
    Property Operacion_Origen() As String
        Get
            Return _Operacion_Origen
        End Get

        Set(ByVal Value As String)
            _Operacion_Origen = Value
        End Set
    End Property

    Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Sets defaults before SetCatalogosGenerales_ runs. lContinua is still False, so the date and
    ''' combo changes made here trigger no queries.
    ''' </summary>
    Private Sub NR87A013_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        chkEmpresa.Enabled = False
        btnSeleccion1.Enabled = False
        chkMostrarFirma.Checked = True
        cmbFechaFin.SelectedIndex = 0
        cmbMostrarDatos.SelectedIndex = 1
        dtpFechaIni.Value = Now.Date
        dtpFechaFin.Value = Now.Date
        SetCatalogosGenerales_()
    End Sub

    ''' <summary>
    ''' Picks the variant, styles both grids and loads the groups. When no group comes back,
    ''' HabilitaDesa(False) disables every input including cmbGrupo, and no company catalog is
    ''' loaded.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()
        If _Operacion_Origen = "N" Then
            pnlFiniquitos.Visible = False
            _tipreporte = "NOMINA"
            Label3.Text = "DETALLE DE NOMINA"
        Else
            pnlFiniquitos.Visible = True
            cmbEjercicio.Visible = False
            Label20.Visible = False
            _tipreporte = "FINIQUITO"
            Label3.Text = "DETALLE DE FINIQUITO"
        End If

        SetTableStyle1_()
        SetTableStyle2_()
        dtGRUPOS = CLS_CATALOGOS.GetCatalogoGrupo("")
        If Not dtGRUPOS Is Nothing AndAlso dtGRUPOS.Rows.Count > 0 Then
            cmbGrupo.Enabled = True
            cmbGrupo.DataSource = dtGRUPOS
            cmbGrupo.DisplayMember = "DESCRIPCION"
            cmbGrupo.ValueMember = "CLAVE"
            ' The handler for this assignment is ignored while lContinua is False, so
            ' FiltraPorGrupo is called explicitly.
            cmbGrupo.SelectedIndex = 0
            FiltraPorGrupo()
        Else
            HabilitaDesa(False)
        End If


    End Sub

    ''' <summary>
    ''' Loads the companies of the selected group that the user's login may see. On later group
    ''' changes lContinua is already True, so assigning cmbEmpresa can raise
    ''' cmbEmpresa_SelectedIndexChanged, which runs FiltraPorEmpresa before the explicit call below
    ''' runs it again.
    ''' </summary>
    Private Sub FiltraPorGrupo()
        FiltroGrupo = cmbGrupo.SelectedValue
        dtCOMPANIAS2 = CLS_CATALOGOS.GetCatalogoCompaniasByGrupoPfl(gUSUARIO.Login.Trim, FiltroGrupo.Trim, "")
        If Not dtCOMPANIAS2 Is Nothing AndAlso dtCOMPANIAS2.Rows.Count > 0 Then

            cmbEmpresa.DataSource = dtCOMPANIAS2
            cmbEmpresa.DisplayMember = "descripcion_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            HabilitaDesa(True)
            FiltraPorEmpresa()
            ' Set after the first full load, or when a group has no companies. Until then every
            ' handler guarded by lContinua ignores the SelectedIndexChanged events raised while
            ' DataSource and SelectedIndex are being assigned.
            lContinua = True
        Else
            ' HabilitaDesa(False) also disables cmbGrupo, so it is enabled again here to let the
            ' user pick another group.
            HabilitaDesa(False)
            cmbGrupo.Enabled = True
            lContinua = True
        End If
    End Sub

    ''' <summary>
    ''' Enter moves focus to the next control as Tab would.
    ''' </summary>
    Private Sub NR87A013_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then Me.ProcessTabKey(True)
    End Sub

    ''' <summary>
    ''' Works in two stages that share one connection and one command. Stage 1 rewrites the filter
    ''' and calls sp_rpt_ReciboCreaDatosGeneralesP0_ once with "C", then once with "I" for each
    ''' employee in the right grid. Stage 2 runs only if stage 1 completed: it calls
    ''' sp_rpt_ReciboCreaDatosGeneralesP1_ with every report setting, then builds PreNomina_Unico
    ''' and shows it modally. The buttons stay disabled until Finally restores them.
    ''' </summary>
    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim rpt As PreNomina_Unico
        Dim frm As CR_VISOR
        Dim con As SqlConnection
        Dim cmd As SqlCommand
        Dim trab As String
        Dim strSoloResumen As String
        Dim strMostrarFirmas As String
        Dim lPaso1 As Boolean = False
        Try
            strSoloResumen = IIf(chkbSoloResumen.Checked = True, "SI", "NO")
            strMostrarFirmas = IIf(chkMostrarFirma.Checked = True, "SI", "NO")

            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            btnFirma.Enabled = False
            Cursor.Current = Cursors.WaitCursor
            ' *** Quitar filtro de cve340 (Empresa), Agrega filtro con nombre de Campo Reporte
            ' TRABAJADORES
            CadenaFiltro = CadenaFiltroOriginal
            ' Renames the prefixed columns used by FiltraTrabajadores to plain column names; for
            ' example "(T.cve340 in ('01'))" becomes "(CLAVE_COMPANIA in ('01'))". The F. columns
            ' of the FINIQUITO variant contain none of these patterns and pass through unchanged.
            CadenaFiltro = CadenaFiltro.Replace("T.cve340", "CLAVE_COMPANIA")
            CadenaFiltro = CadenaFiltro.Replace("T.cve111", "CLAVE_SUCURSAL")
            CadenaFiltro = CadenaFiltro.Replace("T.cve329", "CLAVE_FACTOR")
            CadenaFiltro = CadenaFiltro.Replace("T.cve109", "CLAVE_DEPTO")
            CadenaFiltro = CadenaFiltro.Replace("T.cve342", "CLAVE_CENTRO")
            CadenaFiltro = CadenaFiltro.Replace("T.cve110", "CLAVE_PUESTO")
            CadenaFiltro = CadenaFiltro.Replace("DV.CLAVE", "CLAVE_DIVISION")
            CadenaFiltro = CadenaFiltro.Replace("RP.cve13", "REGPAT_CLAVE")
            ' The pay-type column becomes a "/" marker, so the next line can cut the string at
            ' that point.
            CadenaFiltro = CadenaFiltro.Replace("N.cve118", "/")
            If InStr(CadenaFiltro, "/") <> 0 Then CadenaFiltro = Mid(CadenaFiltro, 1, InStr(CadenaFiltro, "/") - 6)

            ' The connection opened here stays open through stage 2 and is closed only in the
            ' Finally of the second Try.
            con = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            con.Open()

            cmd = New SqlCommand()
            cmd.Connection = con
            ' SqlCommand.CommandTimeout is in seconds.
            cmd.CommandTimeout = 30000

            'CALCULO PARA CANTIDAD DE EMPLEADOS (SOLO NOMINA)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP0_"
            ' The "C" call carries an empty worker key and runs once before the per-employee "I"
            ' calls.
            cmd.Parameters.Add("@operacion", "C")
            cmd.Parameters.Add("@clave_trabajador", "")
            cmd.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim())
            cmd.ExecuteNonQuery()
            ' The same command object is reused for every call, so its parameters must be cleared;
            ' otherwise the next call would also send the old ones.
            cmd.Parameters.Clear()

            ' Reads the table bound to the right grid, so rows moved in with the Carga buttons are
            ' included and rows moved out are not.
            For Each gRow As DataRow In CType(dtgTrab2.DataSource, DataTable).Rows
                trab = gRow("CLAVE_TRABAJADOR")
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP0_"
                cmd.Parameters.Add("@operacion", "I")
                cmd.Parameters.Add("@clave_trabajador", trab)
                cmd.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim())
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
            Next
            ' Set only after every P0 call has succeeded; any exception leaves it False, and stage
            ' 2 then does nothing.
            lPaso1 = True

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click (Paso 1)  : " & ex.Message)
        End Try

        ' This block is skipped when the first block failed, but its Finally still restores the
        ' form.
        Try
            If Not lPaso1 Then Exit Try

            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP1_"
            ' The period goes by its displayed text, and the payment date is always today.
            cmd.Parameters.Add("@periodo", cmbPeriodos.Text.Trim())
            cmd.Parameters.Add("@TIPREPORTE", _tipreporte.Trim())
            cmd.Parameters.Add("@FECHAPAGO", Now.Date)
            cmd.Parameters.Add("@NOMINACAN", NominaCan)
            cmd.Parameters.Add("@VERSALDOS", "S")
            cmd.Parameters.Add("@VALESESPECIE", "N")
            cmd.Parameters.Add("@AGRUPACION", cmbOpcionSeleccionada.Trim())
            cmd.Parameters.Add("@FORMATO", "D")
            cmd.Parameters.Add("@OPERACION_ORIGEN", _Operacion_Origen)
            ' These three parameters send list positions rather than texts, so reordering the
            ' items in cmbEstadoFin, cmbMostrarDatos or cmbTipoRecibo changes what the procedure
            ' receives.
            cmd.Parameters.Add("@FIN_ACTIVO", cmbEstadoFin.SelectedIndex)
            cmd.Parameters.Add("@FECHA_I", dtpFechaIni.Value)
            cmd.Parameters.Add("@FECHA_F", dtpFechaFin.Value)
            cmd.Parameters.Add("@VEREMPSUC", cmbMostrarDatos.SelectedIndex.ToString())
            ' Carries the rewritten and trimmed CadenaFiltro, not CadenaFiltroOriginal.
            cmd.Parameters.Add("@FILTRORT", CadenaFiltro.Trim())
            cmd.Parameters.Add("@CVEEMPRESA", FiltroEmpresa.Trim())
            cmd.Parameters.Add("@VERIMPORTES", cmbTipoRecibo.SelectedIndex)
            cmd.Parameters.Add("@TIPONOMINA", cmbNomina.SelectedValue)
            cmd.Parameters.Add("@TIPOINFORMACION", "N")
            cmd.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim())
            cmd.Parameters.Add("@CVEGRUPO", FiltroGrupo.Trim())
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            ' The main report takes the grouping, the summary and signature flags ("SI"/"NO"), the
            ' user, the company and @OPERACION 0.
            rpt = New PreNomina_Unico()
            rpt.SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada)
            rpt.SetParameterValue("@SoloResumen", strSoloResumen.Trim.ToUpper)
            rpt.SetParameterValue("@MostrarFirmas", strMostrarFirmas.Trim.ToUpper)
            rpt.SetParameterValue("@USUARIO", gUSUARIO.Login.Trim)
            rpt.SetParameterValue("@CLAVE_EMPRESA", FiltroEmpresa.Trim)
            rpt.SetParameterValue("@OPERACION", 0)
            ' @CampoAgrupacion is set again for each named subreport, because the value set on the
            ' main report is separate from the subreports' values.
            rpt.SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada, "srPRECEPCIONESGRUPO")
            rpt.SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada, "srDEDUCCIONESGRUPO")
            rpt.SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada, "srFORMULASGRUPO")

            frm = New CR_VISOR()
            frm.ReporteLogon(rpt)

            frm.crvVisor.ReportSource = rpt
            ' ShowDialog blocks until the viewer closes, so the cleanup in Finally runs after the
            ' user has closed the report.
            frm.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click (Paso 2)  : " & ex.Message)

        Finally
            If Not frm Is Nothing Then
                frm.Dispose()
                frm.Close()
            End If
            If Not rpt Is Nothing Then
                rpt.Close()
                rpt.Dispose()
            End If
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
            btnFirma.Enabled = True
            ' The connection and command are released here rather than after stage 1 because stage
            ' 2 reuses them.
            If Not con Is Nothing Then con.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            If Not con Is Nothing Then con.Dispose()

        End Try

    End Sub

    ''' <summary>
    ''' Loads the periods for the selected nomina type, company, group and exercise.
    ''' cmbEjercicio.Text is converted implicitly to Integer, so it must hold numeric text; in the
    ''' FINIQUITO variant the combo is hidden but still used.
    ''' </summary>
    Private Sub FiltraPeriodos()

        Dim _ejercicio As Integer
        _ejercicio = cmbEjercicio.Text.Trim
        dtPERIODOS = CLS_CATALOGOS.GetPeriodosByTipoNominaEmpresaByGrupoEjercicio(cmbNomina.SelectedValue, FiltroEmpresa.Trim, FiltroGrupo.Trim, _ejercicio)
        ' When no periods come back, cmbPeriodos is cleared.
        If Not dtPERIODOS Is Nothing AndAlso dtPERIODOS.Rows.Count > 0 Then

            cmbPeriodos.DataSource = dtPERIODOS
            ' No ValueMember is set; the other code reads the period through cmbPeriodos.Text.
            cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
            cmbPeriodos.SelectedIndex = 0

        Else
            cmbPeriodos.DataSource = Nothing
            cmbPeriodos.Text = ""
        End If
    End Sub


    ''' <summary>
    ''' Binds a CheckedListBox to a table, using the given display and value columns. No value is
    ''' returned, and every caller ignores the result.
    ''' </summary>
    Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)

        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value

    End Function

    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        ' Only the periods are reloaded here. The workers follow through
        ' cmbPeriodos_SelectedIndexChanged when FiltraPeriodos changes the period selection.
        If lContinua Then FiltraPeriodos()
    End Sub

    ''' <summary>
    ''' One handler for the four select/deselect buttons, each tied to its own check list. The
    ''' workers are re-filtered afterwards because the checked sets have changed.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion1.Click, btnSeleccion2.Click _
        , btnSeleccion3.Click, btnSeleccion4.Click

        If sender Is btnSeleccion1 Then
            selecdeselec(chkEmpresa, btnSeleccion1, 1)
        ElseIf sender Is btnSeleccion2 Then
            selecdeselec(chkSucursales, btnSeleccion2, 1)
        ElseIf sender Is btnSeleccion3 Then
            selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        ElseIf sender Is btnSeleccion4 Then
            selecdeselec(chkAgrupado, btnSeleccion4, 1)
        End If

        FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' Toggles a check list and the caption of its button. With nothing checked, or a caption
    ''' starting with "S", every item is checked and each "S" becomes "Des"; for example
    ''' "Seleccionar" turns into "Deseleccionar". Otherwise every item is unchecked and "Des" turns
    ''' back into "S". The opcion argument is not read.
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)

        Dim letra As String
        letra = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or letra = "S" Then

            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else

            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")

        End If

    End Sub

    ''' <summary>
    ''' Checks every item, whatever its current state. FiltraPorEmpresa and cmbAgrupar use it to
    ''' start each list fully selected.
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
    ''' Rebinds chkAgrupado to the catalog that matches the grouping text and checks all of its
    ''' items; any other text empties and disables the list. It runs even while lContinua is False
    ''' and does not re-filter workers, so the new list takes effect on the next LostFocus or filter
    ''' change. FiltraTrabajadores maps the grouping by index, so item texts and order must stay
    ''' aligned with the branches here.
    ''' </summary>
    Private Sub cmbAgrupar_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAgrupar.SelectedIndexChanged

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
        ElseIf cmbAgrupar.Text = "Divisiones" Then
            infoLstconceptos(chkAgrupado, dtDIVISIONES, "DESCRIPCION", "CLAVE")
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
        ElseIf cmbAgrupar.Text = "Registro Patronal" Then
            infoLstconceptos(chkAgrupado, dtREGPATRONAL, "descripcion_registro", "registro_patronal")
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

        ' Kept for btnAceptar_Click_1, which sends it to the procedure and the report.
        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim

    End Sub

    ''' <summary>
    ''' Adds a single read-only column for CLAVE_TRABAJADOR to the left grid's first table style,
    ''' which must already exist. Errors are shown and not rethrown.
    ''' </summary>
    Private Sub SetTableStyle1_()

        Try
            Dim grd1 As DataGridTableStyle
            Dim col1 As DataGridTextBoxColumn

            grd1 = dtgTrab1.TableStyles(0)
            col1 = New DataGridTextBoxColumn()
            col1.MappingName = "CLAVE_TRABAJADOR"
            col1.HeaderText = "Trabajador"
            col1.Alignment = HorizontalAlignment.Left
            col1.Width = 92
            col1.NullText = ""
            grd1.GridColumnStyles.Add(col1)
            grd1.ReadOnly = True
            grd1.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle1_ : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Same setup for the right grid; both grids show only the worker key.
    ''' </summary>
    Private Sub SetTableStyle2_()

        Try
            Dim grd2 As DataGridTableStyle
            Dim col2 As DataGridTextBoxColumn

            grd2 = dtgTrab2.TableStyles(0)
            col2 = New DataGridTextBoxColumn()
            col2.MappingName = "CLAVE_TRABAJADOR"
            col2.HeaderText = "Trabajador"
            col2.Alignment = HorizontalAlignment.Left
            col2.Width = 92
            col2.NullText = ""
            grd2.GridColumnStyles.Add(col2)
            grd2.ReadOnly = True
            grd2.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Builds four IN-style clauses for company, branch, worker type and grouping and joins them
    ''' with AND, then adds the pay clause and, in the NOMINA variant, the personal clause. It saves
    ''' the result in CadenaFiltroOriginal, builds CadenaFiltro2 and NominaCan, then queries the
    ''' workers and refills both grids. Almost every filter change handler ends up here.
    ''' </summary>
    Private Sub FiltraTrabajadores()

        Dim dtTRABAJADORES As Data.DataTable
        Dim fieldSql As String
        Dim c_empresa As String
        Dim FiltroT560 As String
        Dim FiltroSUCURSAL As String
        Dim FiltroTIPOTRA As String
        Dim FiltroAGRUPADO As String
        Dim colecc As CheckedListBox.CheckedItemCollection
        Dim i As Integer

        '******************************************** FILTROS DE CAPTURA  *********************************************
        FiltroT560 = ""
        FiltroSUCURSAL = ""
        FiltroTIPOTRA = ""
        FiltroAGRUPADO = ""

        'FILTROS POR ARREGLOS SELECCIONADOS CON EL CLICK.
        '-------------------------------------------------------------------------
        '
        '*********** FILTRO EMPRESA
        fieldSql = IIf(_Operacion_Origen = "N", "T.cve340", "F.CLAVE_COMPANIA")
        ' The company clause uses T.cve340 in the NOMINA variant and F.CLAVE_COMPANIA otherwise.
        colecc = chkEmpresa.CheckedItems
        If colecc.Count > 0 Then
            ' With two checked companies whose values are 01 and 02, the NOMINA variant yields
            ' "(T.cve340 in ('01','02'))"; a comma goes between items but not after the last.
            FiltroT560 = "(" + fieldSql + " in ("
            For i = 0 To colecc.Count - 1

                ' Selecting each checked item is how the loop reads its ValueMember value through
                ' SelectedValue. The last checked item stays selected afterwards.
                chkEmpresa.SelectedItem = colecc(i)

                c_empresa = chkEmpresa.SelectedValue.ToString.Trim()
                FiltroT560 = FiltroT560 + "'" + c_empresa + "'"
                If i < colecc.Count - 1 Then
                    FiltroT560 = FiltroT560 + ","
                End If

            Next
            FiltroT560 = FiltroT560 + "))"

        Else
            ' An empty list still yields a clause with a single empty literal, so the four-part
            ' AND keeps its shape.
            FiltroT560 = "(" + fieldSql + " in ('')" + ")"
        End If


        '*********** FILTRO DE SUCURSAL
        '********************************************************************************
        fieldSql = IIf(_Operacion_Origen = "N", "T.cve111", "F.CLAVE_SUCURSAL")
        colecc = chkSucursales.CheckedItems
        If colecc.Count > 0 Then
            FiltroSUCURSAL = "(" + fieldSql + " in ("
            For i = 0 To colecc.Count - 1

                chkSucursales.SelectedItem = colecc(i)

                c_empresa = chkSucursales.SelectedValue.ToString.Trim()
                FiltroSUCURSAL = FiltroSUCURSAL + "'" + c_empresa + "'"
                If i < colecc.Count - 1 Then
                    FiltroSUCURSAL = FiltroSUCURSAL + ","
                End If

            Next
            FiltroSUCURSAL = FiltroSUCURSAL + "))"

        Else
            FiltroSUCURSAL = "(" + fieldSql + " in ('')" + ")"
        End If

        '*********** FILTRO TIPO DE TRABAJADOR
        '********************************************************************************
        fieldSql = IIf(_Operacion_Origen = "N", "T.cve329", "F.TIPO_FACTOR")
        colecc = chkTipoTrabajador.CheckedItems
        If colecc.Count > 0 Then
            FiltroTIPOTRA = "(" + fieldSql + " in ("
            For i = 0 To colecc.Count - 1

                chkTipoTrabajador.SelectedItem = colecc(i)

                c_empresa = chkTipoTrabajador.SelectedValue.ToString.Trim()
                FiltroTIPOTRA = FiltroTIPOTRA + "'" + c_empresa + "'"
                If i < colecc.Count - 1 Then
                    FiltroTIPOTRA = FiltroTIPOTRA + ","
                End If

            Next
            FiltroTIPOTRA = FiltroTIPOTRA + "))"

        Else
            FiltroTIPOTRA = "(" + fieldSql + " in ('')" + ")"
        End If

        '*********** FILTRO AGRUPADO
        '********************************************************************************
        If cmbAgrupar.SelectedIndex = 0 Then
            ' Index positions 0 to 6 map to department, cost centre, division, position, branch,
            ' company and registration columns. Other indexes set no column.
            fieldSql = IIf(_Operacion_Origen = "N", "T.cve109", "F.CLAVE_DEPTO")
        ElseIf cmbAgrupar.SelectedIndex = 1 Then
            fieldSql = IIf(_Operacion_Origen = "N", "T.cve342", "F.CLAVE_CENTRO")
        ElseIf cmbAgrupar.SelectedIndex = 2 Then
            fieldSql = IIf(_Operacion_Origen = "N", "DV.CLAVE", "F.CLAVE_DIVISION")
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            fieldSql = IIf(_Operacion_Origen = "N", "T.cve110", "F.CLAVE_PUESTO")
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            fieldSql = IIf(_Operacion_Origen = "N", "T.cve111", "F.CLAVE_SUCURSAL")
        ElseIf cmbAgrupar.SelectedIndex = 5 Then
            fieldSql = IIf(_Operacion_Origen = "N", "T.cve340", "F.CLAVE_COMPANIA")
        ElseIf cmbAgrupar.SelectedIndex = 6 Then
            fieldSql = IIf(_Operacion_Origen = "N", "RP.cve13", "F.REG_PATRONAL")
        End If
        '
        If cmbAgrupar.SelectedIndex = 0 Or cmbAgrupar.SelectedIndex = 1 Or cmbAgrupar.SelectedIndex = 2 Or cmbAgrupar.SelectedIndex = 3 Or cmbAgrupar.SelectedIndex = 6 Then

            ' Indexes 0 to 3 and 6 filter on the keys checked in chkAgrupado, using the same
            ' list-building pattern as above.
            colecc = chkAgrupado.CheckedItems
            If colecc.Count > 0 Then
                FiltroAGRUPADO = "(" + fieldSql + " in ("
                For i = 0 To colecc.Count - 1

                    chkAgrupado.SelectedItem = colecc(i)

                    c_empresa = chkAgrupado.SelectedValue.ToString.Trim()
                    FiltroAGRUPADO = FiltroAGRUPADO + "'" + c_empresa + "'"
                    If i < colecc.Count - 1 Then
                        FiltroAGRUPADO = FiltroAGRUPADO + ","
                    End If

                Next
                FiltroAGRUPADO = FiltroAGRUPADO + "))"

            Else
                FiltroAGRUPADO = "(" + fieldSql + " in ('')" + ")"
            End If

        ElseIf cmbAgrupar.SelectedIndex = 4 Then  'Sucursal

            ' For branch and company grouping chkAgrupado is disabled, and the branch and company
            ' clauses above already restrict those columns, so this clause only requires a
            ' non-empty key.
            FiltroAGRUPADO = "(" + fieldSql + " <> ''" + ")"

        ElseIf cmbAgrupar.SelectedIndex = 5 Then  'Empresa

            FiltroAGRUPADO = "(" + fieldSql + " <> ''" + ")"

        End If
        '
        CadenaFiltro = FiltroT560 + " AND " + FiltroSUCURSAL + " AND " + FiltroTIPOTRA + " AND " + FiltroAGRUPADO

        '*********** FILTRO PAGO  
        '********************************************************************************
        If _Operacion_Origen = "N" Then
            If cmbTipoPago.SelectedIndex = 0 Then
                CadenaFiltro += " AND (N.cve118 <> 'TODOS')"
            Else
                CadenaFiltro += " AND (N.cve118 = '" + cmbTipoPago.Text.Trim + "')"
            End If

        Else
            If cmbTipoPago.SelectedIndex = 0 Then
                CadenaFiltro += " AND (F.TIPO_PAGO <> 'TODOS')"
            Else
                CadenaFiltro += " AND (F.TIPO_PAGO = '" + cmbTipoPago.Text.Trim + "')"
            End If
        End If

        If _Operacion_Origen = "N" Then
            ' Applies only in the NOMINA variant; index 2 adds no condition, only a space.
            If cmbPersonal.SelectedIndex = 0 Then
                CadenaFiltro = CadenaFiltro + " AND (T.cve343 = 'SI') "
            ElseIf cmbPersonal.SelectedIndex = 1 Then
                CadenaFiltro = CadenaFiltro + " AND (T.cve343 = 'NO') "
            ElseIf cmbPersonal.SelectedIndex = 2 Then
                CadenaFiltro = CadenaFiltro + " "
            End If
        End If

        ' Saved before CadenaFiltro2 is built; btnAceptar_Click_1 starts from this copy.
        CadenaFiltroOriginal = CadenaFiltro
        '******* FILTRO DE NOMINA CANCELADA
        If cmbTipoRecibo.SelectedIndex = 0 Then
            ' Index 0 yields a condition that holds for any non-null amount, so it adds no real
            ' restriction.
            CadenaFiltro2 = " ((importe <> 0) or (importe = 0)) "
        ElseIf cmbTipoRecibo.SelectedIndex = 1 Then
            CadenaFiltro2 = " (importe > 0) "
        ElseIf cmbTipoRecibo.SelectedIndex = 2 Then
            CadenaFiltro2 = " (importe = 0) "
        ElseIf cmbTipoRecibo.SelectedIndex = 3 Then
            CadenaFiltro2 = " (importe < 0) "
        End If

        If (_Operacion_Origen = "N") Then
            ' The cancellation clause and the caption apply only to NOMINA; index 2 adds no clause
            ' and labels the report as both calculated and cancelled.
            If cmbNominaCancelada.SelectedIndex = 0 Then
                CadenaFiltro2 += " and (cancelada = 'NO') "
                NominaCan = "* CALCULADA *"
            ElseIf cmbNominaCancelada.SelectedIndex = 1 Then
                CadenaFiltro2 += " and (cancelada = 'SI') "
                NominaCan = "* CANCELADA *"
            Else
                NominaCan = "* CALCULADA Y CANCELADA *"
            End If
        Else
            NominaCan = ""
        End If

        ' The grids and the count are cleared before the query, so an empty or failed result
        ' leaves nothing stale on screen.
        dtgTrab1.Enabled = False
        dtgTrab1.DataSource = Nothing
        dtgTrab2.Enabled = False
        dtgTrab2.DataSource = Nothing
        Label11.Text = "Empleados: 0"
        '*********** TERMINO DE FILTROS ORIGINALES;
        dtTRABAJADORES = CLS_CATALOGOS.GetTrabajadoresByPeriodoByGrupo(cmbPeriodos.Text.Trim,
                                                                       CadenaFiltro,
                                                                       CadenaFiltro2,
                                                                       _Operacion_Origen,
                                                                       cmbEstadoFin.SelectedIndex,
                                                                       dtpFechaIni.Value,
                                                                       dtpFechaFin.Value,
                                                                       FiltroEmpresa.Trim,
                                                                       cmbNomina.SelectedValue,
                                                                       "N",
                                                                       FiltroGrupo.Trim,
                                                                       cmbFechaFin.SelectedIndex)
        ' The right grid gets every row found, so all employees start out selected. The left grid
        ' gets an empty clone with the same columns, so ImportRow can move rows between the two
        ' tables.
        If Not dtTRABAJADORES Is Nothing AndAlso dtTRABAJADORES.Rows.Count > 0 Then
            'Siempre ordena por CLAVE_TRABAJADOR
            dtTRABAJADORES.DefaultView.Sort = "CLAVE_TRABAJADOR"
            dtTRABAJADORES.DefaultView.AllowNew = False
            Dim dtTrabajadoresFiltrados As DataTable
            dtTrabajadoresFiltrados = dtTRABAJADORES.Clone
            'Siempre ordena por CLAVE_TRABAJADOR
            dtTrabajadoresFiltrados.DefaultView.Sort = "CLAVE_TRABAJADOR"
            dtTrabajadoresFiltrados.DefaultView.AllowNew = False

            dtgTrab1.Enabled = True
            dtgTrab1.DataSource = dtTrabajadoresFiltrados
            dtgTrab2.Enabled = True
            dtgTrab2.DataSource = dtTRABAJADORES

            Label11.Text = "Empleados: " & dtTRABAJADORES.Rows.Count


            btnAceptar.Enabled = True
            ' Runs after btnAceptar is enabled so that a pending calculation can disable it again.
            ValidaCalculo()
        Else
            btnAceptar.Enabled = False
        End If


    End Sub

    ''' <summary>
    ''' Any change to period, pay type, cancellation, personal or amount type re-queries the workers
    ''' once loading is done.
    ''' </summary>
    Private Sub cmbPeriodos_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                                                                        Handles cmbPeriodos.SelectedIndexChanged _
                                                                        , cmbTipoPago.SelectedIndexChanged _
                                                                        , cmbNominaCancelada.SelectedIndexChanged _
                                                                        , cmbPersonal.SelectedIndexChanged _
                                                                        , cmbTipoRecibo.SelectedIndexChanged

        If lContinua Then FiltraTrabajadores()

    End Sub

    ''' <summary>
    ''' The check lists re-filter when they lose focus rather than on every tick.
    ''' </summary>
    Private Sub chkEmpresa_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) _
                                                                Handles chkEmpresa.LostFocus _
                                                                        , chkSucursales.LostFocus _
                                                                        , chkTipoTrabajador.LostFocus _
                                                                        , chkAgrupado.LostFocus
        If lContinua Then FiltraTrabajadores()

    End Sub

    ''' <summary>
    ''' Moves every row of the left grid to the right grid, one current row at a time. The loop's
    ''' upper bound is read once, so it runs once for each row that was in the left table at the
    ''' start.
    ''' </summary>
    Private Sub btnCargaTodos_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCargaTodos.Click

        Try
            Dim col1, col2 As DataTable
            Dim row As DataRow
            Dim i As Integer

            col1 = dtgTrab1.DataSource
            col2 = dtgTrab2.DataSource

            For i = 1 To col1.Rows.Count
                If Not col1 Is Nothing AndAlso col1.Rows.Count > 0 Then
                    ' ImportRow copies the row into the right table and Remove deletes the
                    ' original; clearing RowFilter brings back rows hidden by the txtClave prefix
                    ' filter.
                    row = CType(dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember).Current, DataRowView).Row
                    col2.ImportRow(row)
                    col1.Rows.Remove(row)
                    col1.DefaultView.RowFilter = ""
                End If
            Next
            Label11.Text = "Empleados: " & col2.Rows.Count
        Catch exc As Exception

            MessageBox.Show("btnCargaUno_Click : " & exc.Message)
        End Try


    End Sub


    ''' <summary>
    ''' Moves the current row of the left grid to the right grid.
    ''' </summary>
    Private Sub btnCargaUno_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCargaUno.Click

        Try
            Dim col1, col2 As DataTable
            Dim row As DataRow
            'Quita de la izquierda
            'Agrega a la derecha
            col1 = dtgTrab1.DataSource
            col2 = dtgTrab2.DataSource
            If Not col1 Is Nothing AndAlso col1.Rows.Count > 0 Then

                row = CType(dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember).Current, DataRowView).Row
                col2.ImportRow(row)
                col1.Rows.Remove(row)
                col1.DefaultView.RowFilter = ""
            End If
            ' Clearing the text raises txtClave_TextChanged, which applies an empty prefix that
            ' matches every key.
            txtClave.Text = ""
            Label11.Text = "Empleados: " & col2.Rows.Count

        Catch exc As Exception

            MessageBox.Show("btnCargaUno_Click : " & exc.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Moves the current row of the right grid back to the left grid; the count shown is the right
    ''' grid's remainder.
    ''' </summary>
    Private Sub btnQuitaUno_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnQuitaUno.Click

        Try

            Dim col1, col2 As DataTable
            Dim row As DataRow

            col1 = dtgTrab1.DataSource
            col2 = dtgTrab2.DataSource

            If Not col2 Is Nothing AndAlso col2.Rows.Count > 0 Then
                row = CType(dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember).Current, DataRowView).Row
                col1.ImportRow(row)
                col2.Rows.Remove(row)
            End If
            Label11.Text = "Empleados: " & col2.Rows.Count
        Catch exc As Exception

            MessageBox.Show("btnQuitaUno_Click : " & exc.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Moves every right-grid row back to the left grid; the loop bound is read once at the start.
    ''' </summary>
    Private Sub btnQuitaTodos_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnQuitaTodos.Click

        Try
            Dim col1, col2 As DataTable
            Dim row As DataRow
            Dim i As Integer

            col1 = dtgTrab1.DataSource
            col2 = dtgTrab2.DataSource

            For i = 1 To col2.Rows.Count
                If Not col2 Is Nothing AndAlso col2.Rows.Count > 0 Then
                    row = CType(dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember).Current, DataRowView).Row
                    col1.ImportRow(row)
                    col2.Rows.Remove(row)
                End If
            Next
            Label11.Text = "Empleados: " & col2.Rows.Count

        Catch exc As Exception

            MessageBox.Show("btnQuitaTodos_Click : " & exc.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Filters the left grid by key prefix; typing "12" gives "CLAVE_TRABAJADOR like '12%'". Single
    ''' quotes are doubled, so O'B becomes 'O''B%'. The first match is then selected, so btnCargaUno
    ''' moves the top match.
    ''' </summary>
    Private Sub txtClave_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged

        Try

            Dim col1 As DataTable
            col1 = dtgTrab1.DataSource()

            col1.DefaultView.RowFilter = "CLAVE_TRABAJADOR like '" & txtClave.Text.Replace("'", "''") & "%'"

            If col1.DefaultView.Count > 0 Then dtgTrab1.Select(0)

        Catch exc As Exception

            MessageBox.Show("txtClave_TextChanged : " & exc.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Runs only in the NOMINA variant and only when a period is shown. A False result from
    ''' GetCalculoPendienteByPeriodoByGrupo disables btnAceptar and shows the error; True enables
    ''' the button.
    ''' </summary>
    Private Sub ValidaCalculo()

        'Verifica que NO existan conceptos sin calcular en el periodo seleccionado
        If _Operacion_Origen = "N" Then
            If cmbPeriodos.Text.Trim <> String.Empty Then
                If CLS_CATALOGOS.GetCalculoPendienteByPeriodoByGrupo(cmbNomina.SelectedValue, cmbPeriodos.Text.Trim, FiltroEmpresa.Trim, FiltroGrupo.Trim) = False Then
                    btnAceptar.Enabled = False
                    MessageBox.Show("En este periodo existen conceptos sin calcular" & Chr(13) & Chr(10) & _
                                    "debe realizar un calculo general o individual", "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    btnAceptar.Enabled = True
                End If
            End If
        End If

    End Sub

    Private Sub cmbEstadoFin_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEstadoFin.SelectedIndexChanged
        ' A change of finiquito state re-queries the workers.
        If lContinua Then FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' Keeps the start date no later than the end date. Moving dtpFechaFin raises its own
    ''' ValueChanged, which also calls FiltraTrabajadores, so such an adjustment queries twice.
    ''' </summary>
    Private Sub dtpFechaIni_ValueChanged(sender As Object, e As EventArgs) Handles dtpFechaIni.ValueChanged
        If lContinua Then
            If dtpFechaIni.Value > dtpFechaFin.Value Then
                dtpFechaFin.Value = dtpFechaIni.Value
            End If
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' Mirror rule: the end date never precedes the start date, with the same double query when the
    ''' start date is moved.
    ''' </summary>
    Private Sub dtpFechaFin_ValueChanged(sender As Object, e As EventArgs) Handles dtpFechaFin.ValueChanged
        If lContinua Then
            If dtpFechaFin.Value < dtpFechaIni.Value Then
                dtpFechaIni.Value = dtpFechaFin.Value
            End If
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' Reloads every catalog for the selected company and group, resets the filter controls to
    ''' their defaults, then refreshes periods, the calculation check and the workers in that order.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        FiltroEmpresa = cmbEmpresa.SelectedValue
        ' Only the "*" company choice lets the user pick individual companies in chkEmpresa.
        chkEmpresa.Enabled = IIf(FiltroEmpresa.Trim = "*", True, False)
        btnSeleccion1.Enabled = IIf(FiltroEmpresa.Trim = "*", True, False)
        ' The finiquito state goes back to index 1 on every company change.
        cmbEstadoFin.SelectedIndex = 1

        dtCOMPANIAS = CLS_CATALOGOS.GetCatEmpresasByGrupo(FiltroEmpresa.Trim, FiltroGrupo.Trim)
        infoLstconceptos(chkEmpresa, dtCOMPANIAS, "txt204", "cve153")
        CheckListItems_(chkEmpresa)
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesByGrupoPfl(gUSUARIO.Login, FiltroEmpresa, FiltroGrupo.Trim)
        infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")
        dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTiposFactoresByGrupoPfl(gUSUARIO.Login, FiltroEmpresa, FiltroGrupo.Trim)
        infoLstconceptos(chkTipoTrabajador, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")
        dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentosByGruposPfl(gUSUARIO.Login, FiltroEmpresa, FiltroGrupo.Trim)
        dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestosByGrupoPfl(gUSUARIO.Login, FiltroEmpresa, FiltroGrupo.Trim)
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCostoByGrupo(FiltroEmpresa.Trim, "*", FiltroGrupo.Trim)
        dtDIVISIONES = CLS_CATALOGOS.GetCatDivisionesByGrupo(FiltroEmpresa.Trim, "*", FiltroGrupo.Trim)
        '
        dtREGPATRONAL = CLS_CATALOGOS.GetCatalogoRegistrosPatronalesByGrupoPfl(gUSUARIO.Login, FiltroEmpresa, FiltroGrupo.Trim)
        ' cmbNomina must be filled before FiltraPeriodos and ValidaCalculo read its SelectedValue.
        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaByGrupoPfl(gUSUARIO.Login, FiltroEmpresa, FiltroGrupo.Trim)
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0

        cmbTipoPago.DataSource = CLS_CATALOGOS.GetCatalogoTiposPago2()
        cmbTipoPago.DisplayMember = "descripcion"
        cmbTipoPago.ValueMember = "descripcion"

        '
        dtEJERCICIOS = CLS_CATALOGOS.GetEjerciciosEmpresa(FiltroEmpresa.Trim)
        cmbEjercicio.DataSource = dtEJERCICIOS
        cmbEjercicio.DisplayMember = "ejercicio"
        cmbEjercicio.ValueMember = "ejercicio"
        ' The first exercise is selected because FiltraPeriodos converts cmbEjercicio.Text to a
        ' number.
        cmbEjercicio.SelectedIndex = 0

        ' 0.- Personal ACTIVO, 1.- Personal NO ACTIVO, 2.- Cuando se combinan los dos filtros
        cmbPersonal.SelectedIndex = 2
        ' When lContinua is True, each of these assignments can raise its handler and query again
        ' before the explicit calls at the end.
        cmbNominaCancelada.SelectedIndex = 0
        cmbAgrupar.SelectedIndex = 0
        cmbTipoPago.SelectedIndex = 0
        cmbTipoRecibo.SelectedIndex = 0
        CheckListItems_(chkSucursales)
        CheckListItems_(chkTipoTrabajador)
        ' chkAgrupado may still be bound to the previous company's table at this point; the block
        ' below rebinds it.
        CheckListItems_(chkAgrupado)

        btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
        'Despliegue para clave de nombre departamento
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
        ElseIf cmbAgrupar.Text = "Divisiones" Then
            infoLstconceptos(chkAgrupado, dtDIVISIONES, "DESCRIPCION", "CLAVE")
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
        ElseIf cmbAgrupar.Text = "Registro Patronal" Then
            infoLstconceptos(chkAgrupado, dtREGPATRONAL, "descripcion_registro", "registro_patronal")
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

        ' Periods come first because ValidaCalculo and FiltraTrabajadores read cmbPeriodos.Text.
        FiltraPeriodos()
        ValidaCalculo()
        FiltraTrabajadores()
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' A change of company reloads every dependent catalog once loading has finished.
        If lContinua Then FiltraPorEmpresa()
    End Sub

    ''' <summary>
    ''' Enables or disables the filter and action controls together. chkEmpresa, btnSeleccion1 and
    ''' the check lists are not covered; FiltraPorEmpresa sets the first two.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        cmbEstadoFin.Enabled = Valor
        dtpFechaIni.Enabled = Valor
        dtpFechaFin.Enabled = Valor
        cmbNomina.Enabled = Valor
        cmbPersonal.Enabled = Valor
        cmbTipoPago.Enabled = Valor
        cmbTipoRecibo.Enabled = Valor
        cmbNominaCancelada.Enabled = Valor
        cmbPeriodos.Enabled = Valor
        chkbSoloResumen.Enabled = Valor
        txtClave.Enabled = Valor
        cmbAgrupar.Enabled = Valor
        btnSeleccion2.Enabled = Valor
        btnSeleccion3.Enabled = Valor
        btnSeleccion4.Enabled = Valor
        btnCargaTodos.Enabled = Valor
        btnCargaUno.Enabled = Valor
        btnQuitaUno.Enabled = Valor
        btnQuitaTodos.Enabled = Valor
        btnAceptar.Enabled = Valor
        cmbGrupo.Enabled = Valor
        chkMostrarFirma.Enabled = Valor
        btnFirma.Enabled = Valor
        cmbFechaFin.Enabled = Valor

    End Sub

    Private Sub cmbGrupo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbGrupo.SelectedIndexChanged
        ' A change of group reloads its companies and everything that depends on them.
        If lContinua Then
            FiltraPorGrupo()
        End If
    End Sub

    ''' <summary>
    ''' Opens NR720010 modally and disposes it afterwards, even when showing it fails.
    ''' </summary>
    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles btnFirma.Click
        Dim frm As NR720010
        Try
            frm = New NR720010

            frm.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("frmf : " & ex.Message)
        Finally
            Me.Enabled = True
            If Not frm Is Nothing Then
                frm.Dispose()
            End If
        End Try
    End Sub

    Private Sub cmbFechaFin_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFechaFin.SelectedIndexChanged
        ' A change in cmbFechaFin's index re-queries the workers; its SelectedIndex is passed as
        ' the last argument of GetTrabajadoresByPeriodoByGrupo.
        If lContinua Then FiltraTrabajadores()
    End Sub

    Private Sub cmbEjercicio_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEjercicio.SelectedIndexChanged
        ' A change of exercise reloads only the periods.
        If lContinua Then FiltraPeriodos()
    End Sub
End Class
