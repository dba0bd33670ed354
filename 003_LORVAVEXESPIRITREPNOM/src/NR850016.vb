' Windows form that lets a user choose a company, payroll type, period and grouping values, builds
' the list of workers to print, then stages report data through stored procedures and shows
' payroll ("N") or settlement receipts in a Crystal Reports viewer. Load loads the companies the
' user may see, and FiltraPorEmpresa then loads every per-company catalog, checks all grouping
' items and runs FiltraPeriodos, FiltraTrabajadores, TomaValoresRecibos and SelFechaPago in that
' order. Most change handlers are gated by lContinua, which turns True only after that first pass,
' so they do not query while Load is still binding controls. FiltraTrabajadores leaves the chosen
' workers in dtgTrab2 and an empty copy in dtgTrab1, and the move buttons shift rows between the
' two. btnAceptar rewrites the saved filter for the staging procedures, sends one call per worker
' left in dtgTrab2, and loads the receipt file chosen by TomaValoresRecibos.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.ESPIRIT.MOD_APLICACION
Imports LORVAVEX.ESPIRIT
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared


''' <summary>
''' Receipt selection form. Callers set Operacion_Origen before the form loads: "N" gives payroll
''' receipts and any other value gives settlement receipts.
''' </summary>
Public Class NR850016
    Inherits System.Windows.Forms.Form

    Private da As DataHelper
    ''' <summary>
    ''' Catalog tables loaded by FiltraPorEmpresa, one for each cmbAgrupacion choice, which are
    ''' bound into lstconceptos. dt is a scratch table shared by infoLstconceptos and SelFechaPago,
    ''' so its rows last only until the next of those calls.
    ''' </summary>
    Private dt, dtPERIODOS, dtCOMPANIAS, dtCOMPANIAS2, dtSUCURSALES, _
            dtTIPOTRABAJADOR, dtDEPARTAMENTOS, dtCENTROCOSTO, dtPUESTO, dtDIVISIONES, dtCATRECIBOS As DataTable
    Private row As DataRow
    ''' <summary>
    ''' True when the grouping list is in its "all checked" state. btnSeleccionar flips it, and the
    ''' grouping code and company code reset it to True.
    ''' </summary>
    Private lSeleccionado As Boolean = False
    ''' <summary>
    ''' Stays False until Load has finished the first company setup. While it is False, the gated
    ''' change handlers skip their queries, because the catalogs and FiltroEmpresa they read do not
    ''' exist yet.
    ''' </summary>
    Private lContinua As Boolean = False
    ''' <summary>
    ''' CadenaFiltro is the worker filter built by FiltraTrabajadores, with aliased columns such as
    ''' T.cve340. CadenaFiltroOriginal keeps that aliased text because btnAceptar overwrites
    ''' CadenaFiltro with a rewritten copy. CadenaFiltro2 holds the amount and cancelled clauses.
    ''' </summary>
    Private NomTabla, CadenaFiltroOriginal, CadenaFiltro, CadenaFiltro2 As String
    Private DTRecibos As DataTable
    Private rows() As DataRow
    ''' <summary>
    ''' Paths of the receipt report files passed to ReportDocument.Load. They are set by
    ''' TomaValoresRecibos, and TomaValoresCatalogoRecibos sets only the original.
    ''' </summary>
    Private _RECIBO_ORIGINAL As String
    Private _RECIBO_COPIA As String
    ''' <summary>
    ''' Key of the selected company, taken from cmbEmpresa in FiltraPorEmpresa. Every catalog,
    ''' period and staging call is scoped by it.
    ''' </summary>
    Private FiltroEmpresa As String
    Private _Operacion_Origen As String
    Public Property Operacion_Origen() As String
        Get
            Return _Operacion_Origen
        End Get
        Set(ByVal Value As String)
            _Operacion_Origen = Value
        End Set
    End Property
    Private _tipreporte As String
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub NR850016_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The receipt catalog combo is hidden but is still bound below, so
        ' TomaValoresCatalogoRecibos can read its SelectedValue.
        cmbCatRecibos.Visible = False
        Me.SetTableStyle1_()
        Me.SetTableStyle2_()

        If Operacion_Origen = "N" Then
            _tipreporte = "NOMINA"
            Label4.Text = "RECIBOS DE NOMINA"
            pnlFiniquitos.Visible = False
        Else
            _tipreporte = "FINIQUITO"
            Label4.Text = "RECIBOS DE FINIQUITOS"
            pnlFiniquitos.Visible = True
        End If

        ' These defaults are set while lContinua is still False, so their SelectedIndexChanged
        ' handlers do not query yet.
        cmbEstadoFin.SelectedIndex = 0
        cmbTipoRecibo.SelectedIndex = 0
        cmbPersonal.SelectedIndex = 0
        cmbNominaCancelada.SelectedIndex = 0
        cmbMostrarDatos.SelectedIndex = 0
        cmbInformacion.SelectedIndex = 0

        dtCATRECIBOS = CLS_CATALOGOS.GetCatalogoRecibos("*")
        If Not dtCATRECIBOS Is Nothing Then
            If dtCATRECIBOS.Rows.Count > 0 Then
                cmbCatRecibos.DataSource = dtCATRECIBOS
                cmbCatRecibos.DisplayMember = "txt29"
                cmbCatRecibos.ValueMember = "cve40"
                cmbCatRecibos.SelectedIndex = 0
            End If
        End If

        ' Only the companies in the user's profile are offered. A null or empty result falls
        ' through to the block that disables every input.
        dtCOMPANIAS2 = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtCOMPANIAS2 Is Nothing Then
            If dtCOMPANIAS2.Rows.Count > 0 Then
                cmbEmpresa.Enabled = True
                cmbEmpresa.DataSource = dtCOMPANIAS2
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                cmbEmpresa.SelectedIndex = 0

                cmbNomina.Enabled = True
                cmbPeriodos.Enabled = True
                dtpFechaPago.Enabled = True
                cmbPersonal.Enabled = True
                cmbForma.Enabled = True
                cmbAgrupacion.Enabled = True
                btnSeleccionar.Enabled = True
                cmbTipoRecibo.Enabled = True
                cmbTipoPago.Enabled = True
                cmbNominaCancelada.Enabled = True
                chkVerSaldos.Enabled = True
                chkValesEspecie.Enabled = True
                cmbMostrarDatos.Enabled = True
                txtClave.Enabled = True
                btnCargaTodos.Enabled = True
                btnCargaUno.Enabled = True
                btnQuitaUno.Enabled = True
                btnQuitaTodos.Enabled = True
                btnAceptar.Enabled = True
                btnRecibos.Enabled = True
                cmbInformacion.Enabled = True

                ' FiltraPorEmpresa runs before lContinua becomes True, so its own combo bindings
                ' do not trigger the gated handlers. Exit Sub skips the disabling block below.
                FiltraPorEmpresa()
                lContinua = True
                Exit Sub
            End If
        End If

        ' Reached only when the user has no company, which leaves the form read-only except for
        ' Cancelar.
        cmbEmpresa.Enabled = False
        cmbNomina.Enabled = False
        cmbPeriodos.Enabled = False
        dtpFechaPago.Enabled = False
        cmbPersonal.Enabled = False
        cmbForma.Enabled = False
        cmbAgrupacion.Enabled = False
        btnSeleccionar.Enabled = False
        cmbTipoRecibo.Enabled = False
        cmbTipoPago.Enabled = False
        cmbNominaCancelada.Enabled = False
        chkVerSaldos.Enabled = False
        chkValesEspecie.Enabled = False
        cmbMostrarDatos.Enabled = False
        txtClave.Enabled = False
        btnCargaTodos.Enabled = False
        btnCargaUno.Enabled = False
        btnQuitaUno.Enabled = False
        btnQuitaTodos.Enabled = False
        btnAceptar.Enabled = False
        btnRecibos.Enabled = False
        cmbInformacion.Enabled = False

    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim reporte As ReportDocument
        Dim oVisor As CR_VISOR
        Dim oCnx As SqlConnection
        Dim oCmd As SqlCommand
        Dim lclave_trabajador, lagrupador2, lverSaldos, lvalesespecie, lclave_nomina As String

        Try
            ' Argument 0 picks the "select concepts" warning. The report runs only when at least
            ' one grouping item is checked.
            If validaCampos_(0) Then
                lagrupador2 = cmbAgrupacion.Text.Trim
                lverSaldos = IIf(chkVerSaldos.Checked, "S", "N")
                lvalesespecie = IIf(chkValesEspecie.Checked, "S", "N")

                ' Both buttons stay off while the staging calls and the viewer run. The Finally
                ' block turns them back on whatever the outcome.
                btnAceptar.Enabled = False
                btnCancelar.Enabled = False

                ' Starts from the aliased snapshot, not CadenaFiltro, so pressing Aceptar again
                ' rewrites the same source text instead of text that was already rewritten.
                CadenaFiltro = CadenaFiltroOriginal
                ' Maps each aliased column that FiltraTrabajadores may emit to the staging column
                ' name, with one replacement per cmbAgrupacion choice (0 to 6).
                CadenaFiltro = CadenaFiltro.Replace("T.cve340", "CLAVE_COMPANIA")
                CadenaFiltro = CadenaFiltro.Replace("T.cve111", "CLAVE_SUCURSAL")
                CadenaFiltro = CadenaFiltro.Replace("T.cve329", "CLAVE_FACTOR")
                CadenaFiltro = CadenaFiltro.Replace("T.cve109", "CLAVE_DEPTO")
                CadenaFiltro = CadenaFiltro.Replace("T.cve342", "CLAVE_CENTRO")
                CadenaFiltro = CadenaFiltro.Replace("T.cve110", "CLAVE_PUESTO")
                CadenaFiltro = CadenaFiltro.Replace("DV.CLAVE", "CLAVE_DIVISION")
                ' The payment-type column becomes a "/" marker. FiltraTrabajadores always appends
                ' that clause, so the marker is always present.
                CadenaFiltro = CadenaFiltro.Replace("N.cve118", "/")

                CadenaFiltro = Mid(CadenaFiltro, 1, InStr(CadenaFiltro, "/") - 6)

                oCnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                oCnx.Open()
                oCmd = New SqlCommand

                oCmd.Connection = oCnx
                ' The value is in seconds, so the staging procedures can run for a long time
                ' before the command gives up.
                oCmd.CommandTimeout = 30000
                oCmd.CommandType = CommandType.StoredProcedure
                ' One call with operation "C" and an empty worker key comes first, then one "I"
                ' call per worker, all on this one open connection in that order.
                oCmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP0_"
                oCmd.Parameters.Add("@operacion", "C")
                oCmd.Parameters.Add("@clave_trabajador", "")

                oCmd.ExecuteNonQuery()
                ' The same command object is reused, so its parameters are cleared after each
                ' call. Otherwise the next Add would repeat parameter names.
                oCmd.Parameters.Clear()
                ' -- insertamos recibos --
                For Each row As DataRow In CType(dtgTrab2.DataSource, DataTable).Rows
                    lclave_trabajador = row("CLAVE_TRABAJADOR")
                    oCmd.CommandType = CommandType.StoredProcedure
                    oCmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP0_"
                    oCmd.Parameters.Add("@operacion", "I")
                    oCmd.Parameters.Add("@clave_trabajador", lclave_trabajador)
                    oCmd.ExecuteNonQuery()
                    oCmd.Parameters.Clear()
                Next
                lclave_nomina = cmbNomina.SelectedValue
                oCmd.CommandType = CommandType.StoredProcedure
                oCmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP1_"
                oCmd.Parameters.Add("@periodo", cmbPeriodos.Text.Trim)
                oCmd.Parameters.Add("@TIPREPORTE", _tipreporte.Trim)
                oCmd.Parameters.Add("@FECHAPAGO", dtpFechaPago.Value)
                ' A fixed label text is sent for @NOMINACAN; the cmbNominaCancelada choice reaches
                ' the data only through CadenaFiltro2 in FiltraTrabajadores.
                oCmd.Parameters.Add("@NOMINACAN", "* NOMINA CALCULADA *")
                oCmd.Parameters.Add("@VERSALDOS", lverSaldos.Trim)
                oCmd.Parameters.Add("@VALESESPECIE", lvalesespecie.Trim)
                oCmd.Parameters.Add("@AGRUPACION", lagrupador2.Trim)
                oCmd.Parameters.Add("@FORMATO", "R")
                oCmd.Parameters.Add("@OPERACION_ORIGEN", Operacion_Origen.Trim)

                ' @FIN_ACTIVO, @VEREMPSUC and @VERIMPORTES are the raw combo indexes. Reordering
                ' those combos' items changes what the procedure receives.
                oCmd.Parameters.Add("@FIN_ACTIVO", cmbEstadoFin.SelectedIndex)
                oCmd.Parameters.Add("@FECHA_I", dtpdel.Value)
                oCmd.Parameters.Add("@FECHA_F", dtpAl.Value)
                oCmd.Parameters.Add("@VEREMPSUC", cmbMostrarDatos.SelectedIndex.ToString)

                oCmd.Parameters.Add("@FILTRORT", CadenaFiltro.Trim)
                oCmd.Parameters.Add("@CVEEMPRESA", FiltroEmpresa.Trim)
                oCmd.Parameters.Add("@VERIMPORTES", cmbTipoRecibo.SelectedIndex)
                oCmd.Parameters.Add("@TIPONOMINA", lclave_nomina.Trim)

                ' The first letter of the information combo is sent. TomaValoresRecibos uses the
                ' same letter to choose between RECIBO_* and RECIBOPEN_* paths.
                oCmd.Parameters.Add("@TIPOINFORMACION", Mid(cmbInformacion.Text.Trim, 1, 1))

                oCmd.ExecuteNonQuery()
                oCmd.Parameters.Clear()

                Cursor.Current = Cursors.WaitCursor

                reporte = New ReportDocument
                ' Index 0 of cmbForma loads the original receipt layout and any other index loads
                ' the copy. TomaValoresRecibos leaves Aceptar disabled when either path is blank.
                If cmbForma.SelectedIndex = 0 Then
                    reporte.Load(_RECIBO_ORIGINAL, OpenReportMethod.OpenReportByTempCopy)
                Else
                    reporte.Load(_RECIBO_COPIA, OpenReportMethod.OpenReportByTempCopy)
                End If
                reporte.SetParameterValue("@CampoAgrupacion", cmbAgrupacion.Text.Trim)

                oVisor = New CR_VISOR
                oVisor.ReporteLogon(reporte)

                oVisor.crvVisor.ReportSource = reporte
                ' ShowDialog blocks until the viewer closes, so the Finally cleanup runs only
                ' after the user is done with the report.
                oVisor.ShowDialog()

            End If
        Catch oExcept As Exception
            MessageBox.Show("btnAceptar_Click : " & oExcept.Message)
        Finally
            ' The locals start as Nothing, so these checks also hold when validation fails or an
            ' exception occurs before a given object was created.
            If oVisor IsNot Nothing Then
                oVisor.Dispose()
                oVisor.Close()
            End If
            If reporte IsNot Nothing Then
                reporte.Close()
                reporte.Dispose()
            End If
            Cursor.Current = Cursors.Default

            btnAceptar.Enabled = True
            btnCancelar.Enabled = True

            If oCnx IsNot Nothing Then oCnx.Close()
            If oCmd IsNot Nothing Then oCmd.Dispose()
            If oCnx IsNot Nothing Then oCnx.Dispose()
        End Try
    End Sub

    Private Sub NR850016_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        End If
    End Sub

#Region "Eventos de los Objetos del Formulario"
    ''' <summary>
    ''' Rebinds lstconceptos to the catalog for the chosen grouping (0 company, 1 branch, 2
    ''' department, 3 cost center, 4 division, 5 position, 6 worker type), checks every item and
    ''' reloads workers once loading is done.
    ''' </summary>
    Private Sub cmbAgrupacion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAgrupacion.SelectedIndexChanged
        If sender Is cmbAgrupacion Then
            If cmbAgrupacion.SelectedIndex = 0 Then
                infoLstconceptos2(lstconceptos, dtCOMPANIAS, "txt204", "cve153")
            ElseIf cmbAgrupacion.SelectedIndex = 1 Then
                infoLstconceptos2(lstconceptos, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")
            ElseIf cmbAgrupacion.SelectedIndex = 2 Then
                infoLstconceptos2(lstconceptos, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            ElseIf cmbAgrupacion.SelectedIndex = 3 Then
                infoLstconceptos2(lstconceptos, dtCENTROCOSTO, "txt1", "cve1")
            ElseIf cmbAgrupacion.SelectedIndex = 4 Then
                infoLstconceptos2(lstconceptos, dtDIVISIONES, "DESCRIPCION", "CLAVE")
            ElseIf cmbAgrupacion.SelectedIndex = 5 Then
                infoLstconceptos2(lstconceptos, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            ElseIf cmbAgrupacion.SelectedIndex = 6 Then
                infoLstconceptos2(lstconceptos, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")
            End If
            ' Rebinding the list drops its checks, so every item is checked again and the toggle
            ' state is reset to "all checked".
            lSeleccionado = True
            btnSeleccionar.Text = "Selecionar Todas las Opciones"
            Dim I As Integer
            For I = 0 To lstconceptos.Items.Count - 1
                lstconceptos.SetItemChecked(I, lSeleccionado)
            Next
            If lSeleccionado Then
                btnSeleccionar.Text = "Deselecionar Todas las Opciones"
            Else
                btnSeleccionar.Text = "Selecionar Todas las Opciones"
            End If

            If lContinua = True Then FiltraTrabajadores()
        End If
    End Sub

    Private Sub btnSeleccionar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccionar.Click
        ' Flips between checking and unchecking every item, then reloads workers. This runs even
        ' before lContinua is set.
        lSeleccionado = Not lSeleccionado
        Dim I As Integer
        For I = 0 To lstconceptos.Items.Count - 1
            lstconceptos.SetItemChecked(I, lSeleccionado)
        Next
        If lSeleccionado Then
            btnSeleccionar.Text = "Deselecionar Todas las Opciones"
        Else
            btnSeleccionar.Text = "Selecionar Todas las Opciones"
        End If
        FiltraTrabajadores()
    End Sub

    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.GotFocus, cmbAgrupacion.GotFocus, lstconceptos.GotFocus, btnSeleccionar.GotFocus, cmbTipoPago.GotFocus
        If sender Is cmbAgrupacion Then
            sbpMensaje.Text = "Seleccione una Opción"

        ElseIf sender Is lstconceptos Then
            sbpMensaje.Text = "Seleccione una o varias Opciones"

        ElseIf sender Is btnSeleccionar Then
            sbpMensaje.Text = "Seleccionar o Deseleccionar todas las opciones"
        ElseIf sender Is cmbTipoPago Then
            sbpMensaje.Text = "Seleccione el Tipo de Pago a Consultar"

        ElseIf sender Is btnAceptar Then
            ' The returned string is discarded. The call's only effect is that armaCadenaSQL moves
            ' the lstconceptos selection across each checked item.
            cadenaAyuda("", "", "(", ")", 1)
            sbpMensaje.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Only checks that at least one grouping item is checked. opcion 0 shows the report warning
    ''' and any other value shows the employee-help warning.
    ''' </summary>
    Private Function validaCampos_(ByVal opcion As Integer) As Boolean
        If lstconceptos.CheckedItems.Count <= 0 Then
            btnSeleccionar.Focus()
            If opcion = 0 Then
                MessageBox.Show("Seleccione Concepto(s) a consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                MessageBox.Show("Necesita seleccionar un Concepto(s) para la ayuda de Empleados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            Return False
        End If
        Return True
    End Function

#End Region

#Region "Funciones para el Datasource del ListBox (Conceptos)"
    ''' <summary>
    ''' The three arguments are pasted as-is into the query text against CONN_STRING_BOOK. The Clave
    ''' and Descripcion aliases are what the binding below relies on.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clave As String, ByVal descripcion As String, ByVal tabla As String)
        dt = SqlHelper.ExecuteDatatable("select " & clave & " as Clave, " & descripcion & " as Descripcion from " & tabla, gCONFIG.CONN_STRING_BOOK)

        lstconceptos.DataSource = dt
        lstconceptos.DisplayMember = "Descripcion"
        lstconceptos.ValueMember = "Clave"

    End Function

    ''' <summary>
    ''' Binds any CheckedListBox to a catalog with the given display and value columns. Rebinding
    ''' resets the items, so callers check them again afterwards.
    ''' </summary>
    Public Function infoLstconceptos2(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, _
        ByVal value As String)

        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value

    End Function

#End Region

#Region "Funciones para realizar SELECT"
    'Esta función arma la cadena en base a los conceptos seleccionados en el listbox
    Public Function armaCadenaSQL(ByVal campo As String, ByVal charini As String, ByVal charfin As String) As String
        Dim cadena As String
        cadena = campo & " in " & charini
        Dim integrantes As CheckedListBox.CheckedItemCollection = lstconceptos.CheckedItems
        Dim I As Integer
        For I = 0 To integrantes.Count - 1
            ' The value is read through SelectedValue, so each checked item is selected in turn,
            ' and the last checked item stays selected afterwards.
            lstconceptos.SelectedItem = integrantes(I)
            cadena = cadena & "'" & lstconceptos.SelectedValue.ToString.Trim.Replace("'", "''") & "',"
        Next
        ' Removes the last character, which is the trailing comma, or the opening character when
        ' no item is checked.
        cadena = Mid(cadena, 1, Len(cadena) - 1)
        cadena += charfin + " And "
        Return cadena
    End Function

    ''' <summary>
    ''' Builds an IN list over the dbENC77 column for groupings 0 to 5 and strips the trailing " And
    ''' ". For grouping 6, tabla is never assigned and concatenates as empty text.
    ''' </summary>
    Public Function cadenaAyuda(ByVal char1 As String, ByVal char2 As String, ByVal char3 As String, ByVal char4 As String, ByVal opcion As Integer) As String
        Dim cadAyu, tabla, tablaII As String
        If Me.cmbAgrupacion.SelectedIndex = 0 Then  ' EMPRESA ----
            tabla = "dbENC77.cve340"  'tabla encabezado
            tablaII = ""
        ElseIf Me.cmbAgrupacion.SelectedIndex = 1 Then  'SUCURSALES ----
            tabla = "dbENC77.cve111"   'tabla encabezado
            tablaII = ""
        ElseIf Me.cmbAgrupacion.SelectedIndex = 2 Then  'DEPARTAMENTOS ----
            tabla = "dbENC77.cve109"    'tabla encabezado
            tablaII = ""
        ElseIf Me.cmbAgrupacion.SelectedIndex = 3 Then    'CENTRO DE COSTOS ----
            tabla = "dbENC77.cve342"
            tablaII = ""
        ElseIf Me.cmbAgrupacion.SelectedIndex = 4 Then    'DIVISIONES  ----
            tabla = "dbENC77.cve110"   'tabla encabezado
            tablaII = ""
        ElseIf Me.cmbAgrupacion.SelectedIndex = 5 Then    'puesto ----
            tabla = "dbENC77.cve329"
            tablaII = ""
        End If
        If opcion = 1 Then
            cadAyu = armaCadenaSQL(char1 & tabla & char2, char3, char4)
        Else
            cadAyu = armaCadenaSQL(char1 & tablaII & char2, char3, char4)
        End If

        ' Drops the five characters of " And " that armaCadenaSQL appends.
        cadAyu = Mid(cadAyu, 1, Len(cadAyu) - 5)

        Return cadAyu
    End Function
#End Region

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Changing company reloads every per-company catalog and everything that depends on it.
        If lContinua = True Then FiltraPorEmpresa()
    End Sub

    ''' <summary>
    ''' Shared by both settlement date pickers, so leaving either one reloads the worker list.
    ''' </summary>
    Private Sub dtpdel_LostFocus(sender As Object, e As EventArgs) Handles dtpdel.LostFocus, dtpAl.LostFocus
        If lContinua = True Then FiltraTrabajadores()
    End Sub

    Private Sub cmbEstadoFin_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEstadoFin.SelectedIndexChanged
        If lContinua = True Then FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' A new payroll type brings a new period list and its payment date.
    ''' </summary>
    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        If lContinua = True Then
            FiltraPeriodos()
            SelFechaPago()
        End If
    End Sub

    Private Sub cmbPeriodos_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPeriodos.SelectedIndexChanged
        If lContinua = True Then
            FiltraTrabajadores()
            SelFechaPago()
        End If
    End Sub

    Private Sub cmbTipoPago_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTipoPago.SelectedIndexChanged
        If lContinua = True Then FiltraTrabajadores()
    End Sub

    Private Sub cmbTipoRecibo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTipoRecibo.SelectedIndexChanged
        If lContinua = True Then FiltraTrabajadores()
    End Sub

    Private Sub cmbPersonal_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPersonal.SelectedIndexChanged
        If lContinua = True Then FiltraTrabajadores()
    End Sub

    Private Sub cmbNominaCancelada_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNominaCancelada.SelectedIndexChanged
        If lContinua = True Then FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' This handler has no lContinua guard. Every time focus leaves the list, the worker query
    ''' reruns and rebuilds both grids, which discards any manual moves.
    ''' </summary>
    Private Sub lstconceptos_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstconceptos.LostFocus
        FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' When lContinua is set, rebinding fires cmbPeriodos_SelectedIndexChanged, which reloads the
    ''' workers. No period is selected if the payroll type has none.
    ''' </summary>
    Private Sub FiltraPeriodos()
        dtPERIODOS = CLS_PERIODO.GetPeriodosByTipoNominaEmpresa(cmbNomina.SelectedValue, FiltroEmpresa.Trim)

        cmbPeriodos.DataSource = dtPERIODOS
        ' No ValueMember is set, so other methods read the period key from cmbPeriodos.Text, which
        ' is the CLAVE_PERIODO text.
        cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
        If cmbPeriodos.Items.Count > 0 Then cmbPeriodos.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Rebuilds both filter strings from the current selections, loads the matching workers into
    ''' the right-hand grid with an empty clone on the left, updates the count and, in payroll mode,
    ''' rechecks the calculation state.
    ''' </summary>
    Private Sub FiltraTrabajadores()
        Dim dtEMPLEADOSACTIVOS, dtEMPLEADOSCLONADO As DataTable
        Dim lcampo As String

        ' The aliases here must match the Replace calls in btnAceptar_Click, or that rewrite
        ' leaves an alias the staging procedure cannot use.
        If cmbAgrupacion.SelectedIndex = 0 Then  ' EMPRESA ----
            lcampo = "T.cve340"  'tabla encabezado
        ElseIf cmbAgrupacion.SelectedIndex = 1 Then  'SUCURSALES ----
            lcampo = "T.cve111"   'tabla encabezado
        ElseIf cmbAgrupacion.SelectedIndex = 2 Then  'DEPARTAMENTOS ----
            lcampo = "T.cve109"    'tabla encabezado
        ElseIf cmbAgrupacion.SelectedIndex = 3 Then    'CENTRO DE COSTOS ----
            lcampo = "T.cve342"
        ElseIf cmbAgrupacion.SelectedIndex = 4 Then    'DIVISIONES  ----
            lcampo = "DV.CLAVE"
        ElseIf cmbAgrupacion.SelectedIndex = 5 Then    'puesto ----
            lcampo = "T.cve110"
        ElseIf cmbAgrupacion.SelectedIndex = 6 Then    'factor ----
            lcampo = "T.cve329"
        End If
        Dim integrantes As CheckedListBox.CheckedItemCollection = lstconceptos.CheckedItems

        ' Example: with branches 01 and 02 checked, the text is "(T.cve111 in ('01','02'))". With
        ' nothing checked, "in ('')" keeps the SQL valid and matches only blank keys.
        If integrantes.Count > 0 Then
            CadenaFiltro = "(" & lcampo & " in ("
            Dim cad As String
            For I As Integer = 0 To integrantes.Count - 1
                lstconceptos.SelectedItem = integrantes(I)
                cad = lstconceptos.SelectedValue.ToString.Trim
                CadenaFiltro += "'" & cad.Replace("'", "''") & "'"
                If I < (integrantes.Count - 1) Then
                    CadenaFiltro += ","
                End If
            Next
            CadenaFiltro += "))"
        Else
            CadenaFiltro = "(" & lcampo & " in (''))"
        End If

        If cmbTipoPago.SelectedIndex = 0 Then
            CadenaFiltro += " AND (N.cve118 <> 'TODOS')"
        Else
            CadenaFiltro += " AND (N.cve118 = '" & cmbTipoPago.Text.Trim.Replace("'", "''") & "')"
        End If

        ' The personal filter applies only to payroll. Index 2 adds a blank, which leaves the
        ' filter unchanged.
        If Operacion_Origen = "N" Then
            If cmbPersonal.SelectedIndex = 0 Then
                CadenaFiltro += " AND (T.cve343 = 'SI') "
            ElseIf cmbPersonal.SelectedIndex = 1 Then
                CadenaFiltro += " AND (T.cve343 = 'NO') "
            ElseIf cmbPersonal.SelectedIndex = 2 Then
                CadenaFiltro += " "
            End If
        End If

        ' The snapshot is taken before the receipt clauses go into CadenaFiltro2, so btnAceptar
        ' works only with the worker columns.
        CadenaFiltroOriginal = CadenaFiltro

        If cmbTipoRecibo.SelectedIndex = 0 Then
            ' Index 0 matches every non-null amount.
            CadenaFiltro2 = " ((importe <> 0) or (importe = 0))"
        ElseIf cmbTipoRecibo.SelectedIndex = 1 Then
            CadenaFiltro2 = " (importe > 0) "
        ElseIf cmbTipoRecibo.SelectedIndex = 2 Then
            CadenaFiltro2 = " (importe = 0) "
        ElseIf cmbTipoRecibo.SelectedIndex = 3 Then
            CadenaFiltro2 = " (importe < 0) "
        End If

        ' Index 2 adds no cancelled clause, so both cancelled and active payrolls are included.
        If cmbNominaCancelada.SelectedIndex = 0 Then
            CadenaFiltro2 += " and (cancelada = 'NO') "
        ElseIf cmbNominaCancelada.SelectedIndex = 1 Then
            CadenaFiltro2 += " and (cancelada = 'SI') "
        End If

        dtEMPLEADOSACTIVOS = CLS_CATALOGOS.GetTrabajadoresByPeriodo(cmbPeriodos.Text.Trim, CadenaFiltro, CadenaFiltro2, Operacion_Origen.Trim, cmbEstadoFin.SelectedIndex, dtpdel.Value, dtpAl.Value, FiltroEmpresa.Trim, cmbNomina.SelectedValue, Mid(cmbInformacion.Text.Trim, 1, 1))
        dtEMPLEADOSACTIVOS.DefaultView.Sort = "CLAVE_TRABAJADOR"
        dtEMPLEADOSACTIVOS.DefaultView.AllowNew = False

        ' Clone copies only the columns, so the left grid starts empty and fills only with rows
        ' the user moves out of the right grid.
        dtEMPLEADOSCLONADO = dtEMPLEADOSACTIVOS.Clone
        dtEMPLEADOSCLONADO.DefaultView.Sort = "CLAVE_TRABAJADOR"
        dtEMPLEADOSCLONADO.DefaultView.AllowNew = False

        dtgTrab1.DataSource = dtEMPLEADOSCLONADO
        dtgTrab2.DataSource = dtEMPLEADOSACTIVOS

        Label3.Text = "Empleados: " & CStr(dtEMPLEADOSACTIVOS.Rows.Count)

        ' Runs on every reload in payroll mode, so the "not calculated" warning can appear each
        ' time a filter changes.
        If Operacion_Origen = "N" Then ValidaCalculo()

    End Sub

#Region " PREPARACION Y FUNCIONALIDAD DEL D.A.GRID "
    Private Sub SetTableStyle1_()
        Try
            ' aquí se está dando toda la funcionalidad del data_grid
            ' el DataGridTableStyle1 viene de la prop. TableStyles del
            ' grid y es algo así como un array de propiedades de visualización
            ' y aquí declaramos cada una de las que formarán parte
            Dim gts As DataGridTableStyle
            ' Uses the table style defined in the designer. If it is missing, the indexer throws
            ' and the Catch shows the message instead of styling the grid.
            gts = dtgTrab1.TableStyles(0)

            ' Esta propiedad de visualización define una columna del A.G.
            Dim ogts As New DataGridTextBoxColumn
            ogts.MappingName = "CLAVE_TRABAJADOR"    ' qué columna del datasource
            ogts.HeaderText = "Trabajador"           ' qué texto mostrarle al usr.
            ogts.Alignment = HorizontalAlignment.Left  ' orientación del texto
            ogts.Width = 92                           ' ancho
            ogts.NullText = ""        ' qué poner a las celdas vacias

            ' Aquí cargamos la collection del Table desde 0, 1, 2...
            ' con cada una de las columnas que queramos definir
            gts.GridColumnStyles.Add(ogts)

            ' no dejamos modificar las celdas
            gts.ReadOnly = True

            ' no pintamos encabezados por cada fila
            gts.RowHeadersVisible = False

        Catch oExcept As Exception
            MessageBox.Show("SetTableStyle1_ : " & oExcept.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same style as the left grid, applied to the grid that holds the workers to be printed.
    ''' </summary>
    Private Sub SetTableStyle2_()
        Try
            ' aquí se está dando toda la funcionalidad del data_grid
            ' el DataGridTableStyle2 viene de la prop. TableStyles del
            ' grid y es algo así como un array de propiedades de visualización
            ' y aquí declaramos cada una de las que formarán parte
            Dim gts As DataGridTableStyle
            gts = dtgTrab2.TableStyles(0)

            ' Esta propiedad de visualización define una columna del A.G.
            Dim ogts As New DataGridTextBoxColumn
            ogts.MappingName = "CLAVE_TRABAJADOR"    ' qué columna del datasource
            ogts.HeaderText = "Trabajador"           ' qué texto mostrarle al usr.
            ogts.Alignment = HorizontalAlignment.Left  ' orientación del texto
            ogts.Width = 92                           ' ancho
            ogts.NullText = ""        ' qué poner a las celdas vacias

            ' Aquí cargamos la collection del Table desde 0, 1, 2...
            ' con cada una de las columnas que queramos definir
            gts.GridColumnStyles.Add(ogts)

            ' no dejamos modificar las celdas
            gts.ReadOnly = True

            ' no pintamos encabezados por cada fila
            gts.RowHeadersVisible = False

        Catch oExcept As Exception
            MessageBox.Show("SetTableStyle2_ : " & oExcept.Message)
        End Try
    End Sub
#End Region


#Region " SECCION DE CONTROL DE EVENTOS DEL DATA GRID "

    ''' <summary>
    ''' Moves the left grid's current row back into the print list. The row is copied into the right
    ''' table before it is removed from the left one.
    ''' </summary>
    Private Sub btnCargaUno_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles btnCargaUno.Click

        Dim row As DataRow
        Dim dtREPORT_DEMO, dtEMPLEADOSACTIVOS As DataTable
        Try
            dtREPORT_DEMO = CType(dtgTrab1.DataSource, DataTable)
            dtEMPLEADOSACTIVOS = CType(dtgTrab2.DataSource, DataTable)
            If Not dtREPORT_DEMO Is Nothing AndAlso dtREPORT_DEMO.Rows.Count > 0 Then
                row = CType(dtgTrab1.BindingContext(dtgTrab1.DataSource, _
                dtgTrab1.DataMember).Current, DataRowView).Row
                dtEMPLEADOSACTIVOS.ImportRow(row)
                dtREPORT_DEMO.Rows.Remove(row)
                ' Clears the key filter so the whole remaining left list is visible again.
                dtREPORT_DEMO.DefaultView.RowFilter = ""
            End If

            ' Emptying the box raises TextChanged, which reapplies a "like '%'" filter that
            ' matches every non-null key.
            txtClave.Text = ""
            Label3.Text = "Empleados: " & CStr(dtEMPLEADOSACTIVOS.Rows.Count)

        Catch oExcept As Exception
            MessageBox.Show("btnCargaUno_Click : " & oExcept.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the right grid's current row to the left table. It reads the current row through the
    ''' binding for dtgTrab2's data source.
    ''' </summary>
    Private Sub btnQuitaUno_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles btnQuitaUno.Click

        Dim row As DataRow
        Dim dtREPORT_DEMO, dtEMPLEADOSACTIVOS As DataTable
        Try
            dtREPORT_DEMO = CType(dtgTrab1.DataSource, DataTable)
            dtEMPLEADOSACTIVOS = CType(dtgTrab2.DataSource, DataTable)
            If Not dtEMPLEADOSACTIVOS Is Nothing AndAlso dtEMPLEADOSACTIVOS.Rows.Count > 0 Then
                row = CType(dtgTrab1.BindingContext(dtgTrab2.DataSource, _
                dtgTrab2.DataMember).Current, DataRowView).Row
                dtREPORT_DEMO.ImportRow(row)
                dtEMPLEADOSACTIVOS.Rows.Remove(row)
            End If

            Label3.Text = "Empleados: " & CStr(dtEMPLEADOSACTIVOS.Rows.Count)

        Catch oExcept As Exception
            MessageBox.Show("btnQuitaUno_Click : " & oExcept.Message)
        End Try
    End Sub

    Private Sub btnQuitaTodos_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles btnQuitaTodos.Click

        Dim row As DataRow
        Dim dtREPORT_DEMO, dtEMPLEADOSACTIVOS As DataTable
        Try
            dtREPORT_DEMO = CType(dtgTrab1.DataSource, DataTable)
            dtEMPLEADOSACTIVOS = CType(dtgTrab2.DataSource, DataTable)
            ' The loop bound is read once at the start. Each pass moves whichever row is current
            ' after the previous removal, so n passes empty a table of n rows.
            For i As Integer = 1 To dtEMPLEADOSACTIVOS.Rows.Count
                If Not dtEMPLEADOSACTIVOS Is Nothing AndAlso dtEMPLEADOSACTIVOS.Rows.Count > 0 Then
                    row = CType(dtgTrab1.BindingContext(dtgTrab2.DataSource, _
                    dtgTrab2.DataMember).Current, DataRowView).Row
                    dtREPORT_DEMO.ImportRow(row)
                    dtEMPLEADOSACTIVOS.Rows.Remove(row)
                End If
            Next
            Label3.Text = "Empleados: " & CStr(dtEMPLEADOSACTIVOS.Rows.Count)

        Catch oExcept As Exception
            MessageBox.Show("btnQuitaTodos_Click : " & oExcept.Message)
        End Try

    End Sub

    Private Sub btnCargaTodos_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles btnCargaTodos.Click
        Dim row As DataRow
        Dim dtREPORT_DEMO, dtEMPLEADOSACTIVOS As DataTable
        Try
            dtREPORT_DEMO = CType(dtgTrab1.DataSource, DataTable)
            dtEMPLEADOSACTIVOS = CType(dtgTrab2.DataSource, DataTable)
            ' Example: with a key filter showing 2 of 5 rows, the first pass moves the current
            ' filtered row and clears the filter, and the remaining four passes move the rest.
            For i As Integer = 1 To dtREPORT_DEMO.Rows.Count
                If Not dtREPORT_DEMO Is Nothing AndAlso dtREPORT_DEMO.Rows.Count > 0 Then
                    row = CType(dtgTrab1.BindingContext(dtgTrab1.DataSource, _
                    dtgTrab1.DataMember).Current, DataRowView).Row
                    dtEMPLEADOSACTIVOS.ImportRow(row)
                    dtREPORT_DEMO.Rows.Remove(row)
                    dtREPORT_DEMO.DefaultView.RowFilter = ""
                End If
            Next
            Label3.Text = "Empleados: " & CStr(dtEMPLEADOSACTIVOS.Rows.Count)

        Catch oExcept As Exception
            MessageBox.Show("btnCargaUno_Click : " & oExcept.Message)
        End Try
    End Sub

    Private Sub txtClave_TextChanged(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles txtClave.TextChanged
        Try
            Dim dtREPORT_DEMO As DataTable
            dtREPORT_DEMO = CType(dtgTrab1.DataSource, DataTable)
            ' Prefix match on the worker key, with quotes doubled. Typing "12" leaves only keys
            ' that start with 12, and the first match is highlighted.
            dtREPORT_DEMO.DefaultView.RowFilter = "CLAVE_TRABAJADOR like '" & txtClave.Text.Replace("'", "''") & "%'"
            If dtREPORT_DEMO.DefaultView.Count > 0 Then
                dtgTrab1.Select(0)
            End If
        Catch oExcept As Exception
            MessageBox.Show("txtClave_TextChanged : " & oExcept.Message)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Loads the payment date of the current period from CONN_STRING_BOOK into dtpFechaPago,
    ''' reusing the shared dt field.
    ''' </summary>
    Private Sub SelFechaPago()
        Using oCnxFecha As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
            ' The period text is passed as a parameter rather than concatenated into the query.
            Using oDaFecha As New SqlDataAdapter("select fha65 as fecha_pago from dbDET46 where (cve64 = @periodo)", oCnxFecha)
                oDaFecha.SelectCommand.Parameters.AddWithValue("@periodo", cmbPeriodos.Text.Trim)
                dt = New DataTable
                oDaFecha.Fill(dt)
            End Using
        End Using
        ' A period with no row leaves the date as it is. It also replaces any date
        ' the user typed whenever the period or payroll type changes. DataRow column lookup
        ' ignores case, so FECHA_PAGO finds the fecha_pago alias.
        If dt.Rows.Count > 0 Then dtpFechaPago.Value = CDate(dt.Rows(0)("FECHA_PAGO"))
    End Sub

    ''' <summary>
    ''' A False result from GetCalculoPendienteByPeriodo counts as a pending calculation: Aceptar
    ''' stays off until a later check returns True.
    ''' </summary>
    Private Sub ValidaCalculo()
        If CLS_CATALOGOS.GetCalculoPendienteByPeriodo(cmbNomina.SelectedValue, cmbPeriodos.Text.Trim, FiltroEmpresa.Trim) = False Then
            btnAceptar.Enabled = False
            MessageBox.Show("En este periodo existen conceptos sin calcular" & vbCrLf & "debe realizar un calculo general o individual", "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        btnAceptar.Enabled = True
    End Sub

    Private Sub btnRecibos_Click(sender As Object, e As EventArgs) Handles btnRecibos.Click
        ' After the receipt setup dialog closes, the configuration is read again so any new report
        ' paths take effect at once.
        Dim ofrom As New NR850017
        ofrom.ShowDialog()
        TomaValoresRecibos()
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        ' Disposing the form is how Cancelar closes it.
        Dispose(True)
    End Sub

    ''' <summary>
    ''' Takes the first configuration row with a non-empty RECIBO_ORIGINAL. An information letter of
    ''' "N" reads the RECIBO_* columns and any other letter reads the RECIBOPEN_* columns. Both
    ''' paths must be non-blank.
    ''' </summary>
    Private Sub TomaValoresRecibos()
        DTRecibos = CLS_CATALOGOS.GetRecibos
        rows = DTRecibos.Select("RECIBO_ORIGINAL <> ''")
        If rows.Length > 0 Then
            If Mid(cmbInformacion.Text, 1, 1) = "N" Then
                _RECIBO_ORIGINAL = Trim(rows(0)("RECIBO_ORIGINAL"))
                _RECIBO_COPIA = Trim(rows(0)("RECIBO_COPIA"))
            Else
                _RECIBO_ORIGINAL = Trim(rows(0)("RECIBOPEN_ORIGINAL"))
                _RECIBO_COPIA = Trim(rows(0)("RECIBOPEN_COPIA"))
            End If
            If _RECIBO_ORIGINAL.Trim = "" Or _RECIBO_COPIA.Trim = "" Then
                MessageBox.Show("No existen recibos configurados", "Recibos", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                btnAceptar.Enabled = False
                Exit Sub
            End If
            ' Settlement mode enables Aceptar whenever both paths exist. Payroll mode also
            ' requires the same calculation check that ValidaCalculo uses, but shows no message.
            btnAceptar.Enabled = Operacion_Origen <> "N" OrElse CLS_CATALOGOS.GetCalculoPendienteByPeriodo(cmbNomina.SelectedValue, cmbPeriodos.Text.Trim, FiltroEmpresa.Trim)
        Else
            MessageBox.Show("No existen recibos configurados", "Recibos", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            btnAceptar.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Reads the txt30 path from the catalog row for the hidden cmbCatRecibos value. Only the
    ''' original path is set, and the copy path keeps its earlier value.
    ''' </summary>
    Private Sub TomaValoresCatalogoRecibos()
        DTRecibos = CLS_CATALOGOS.GetCatalogoRecibos(cmbCatRecibos.SelectedValue)
        rows = DTRecibos.Select("txt30 <> ''")
        If rows.Length > 0 Then
            _RECIBO_ORIGINAL = Trim(rows(0)("txt30"))
            If _RECIBO_ORIGINAL.Trim = "" Then
                MessageBox.Show("No existen recibos configurados", "Recibos", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                btnAceptar.Enabled = False
                Exit Sub
            End If
            btnAceptar.Enabled = True
        Else
            MessageBox.Show("No existen recibos configurados", "Recibos", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            btnAceptar.Enabled = False
        End If
    End Sub

    Private Sub FiltraPorEmpresa()
        ' All catalogs are reloaded before cmbNomina is rebound, because its gated handler calls
        ' FiltraPeriodos, which needs the new FiltroEmpresa.
        FiltroEmpresa = cmbEmpresa.SelectedValue
        dtCOMPANIAS = CLS_CATALOGOS.GetCatEmpresas(FiltroEmpresa.Trim)
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim, "")
        dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        dtDIVISIONES = CLS_CATALOGOS.GetCatDivisiones(FiltroEmpresa.Trim, "")

        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login, FiltroEmpresa)
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0

        cmbTipoPago.DataSource = CLS_CATALOGOS.GetCatalogoTiposPago2
        cmbTipoPago.DisplayMember = "descripcion"
        cmbTipoPago.ValueMember = "descripcion"

        ' Each company change resets the grouping to company, the payment type to index 0 and the
        ' form to the original receipt.
        cmbAgrupacion.SelectedIndex = 0
        cmbTipoPago.SelectedIndex = 0
        cmbForma.SelectedIndex = 0

        ' Setting cmbAgrupacion to 0 raises no event when it is already 0, so the company list is
        ' rebound and rechecked here for the new company.
        infoLstconceptos2(lstconceptos, dtCOMPANIAS, "txt204", "cve153")
        lSeleccionado = True
        Dim I As Integer
        For I = 0 To lstconceptos.Items.Count - 1
            lstconceptos.SetItemChecked(I, lSeleccionado)
        Next
        If lSeleccionado Then
            btnSeleccionar.Text = "Deselecionar Todas las Opciones"
        Else
            btnSeleccionar.Text = "Selecionar Todas las Opciones"
        End If

        ' Order matters: periods first, because FiltraTrabajadores and SelFechaPago read
        ' cmbPeriodos.Text, and receipt paths before the date so Aceptar reflects the new period.
        FiltraPeriodos()
        FiltraTrabajadores()
        TomaValoresRecibos()
        SelFechaPago()

    End Sub

    ''' <summary>
    ''' The first letter of this combo drives both the worker query and the choice of receipt
    ''' columns, so both are refreshed.
    ''' </summary>
    Private Sub cmbInformacion_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbInformacion.SelectedIndexChanged
        If lContinua = True Then
            FiltraTrabajadores()
            TomaValoresRecibos()
        End If
    End Sub

End Class
