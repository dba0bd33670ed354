' The form builds payroll or settlement receipts for a filtered set of workers and either shows
' them as one Crystal Reports document or writes one PDF per worker, optionally emailing each PDF.
' On load it fills the receipt layout and company lists, and FiltraPorEmpresa then refreshes that
' company's catalogs and runs FiltraPeriodos, FiltraTrabajadores and SelFechaPago in turn.
' FiltraTrabajadores turns the grouping checklist and the combo choices into two SQL filter
' strings and fills dtgTrab2 with every matching worker, while dtgTrab1 starts empty; the move
' buttons shift rows between the two grids. The lContinua flag keeps most change handlers idle
' until the first company load is done. Generation converts the saved filter to report column
' names and calls the stored procedures P0 (clear, then insert workers) and P1 (build data) before
' it loads the layout stored in _RECIBO_ORIGINAL.
Option Strict Off
Option Explicit On 

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.PROCNASA.DataAccess
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.ESPIRIT.REPNOM.Repnom_invert
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Text


Public Class NR850019
    Dim da As LORVAVEX.PROCNASA.DataAccess.DataHelper
    ''' <summary>
    ''' Scratch table shared by infoLstconceptos and SelFechaPago; each call replaces whatever the
    ''' last one left here.
    ''' </summary>
    Dim dt As DataTable
    Dim row As DataRow
    Dim dtPERIODOS As DataTable
    Dim dtCOMPANIAS As DataTable
    Dim dtCOMPANIAS2 As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtTIPOTRABAJADOR As DataTable
    Dim dtDEPARTAMENTOS As DataTable
    Dim dtCENTROCOSTO As DataTable
    Dim dtPUESTO As DataTable
    Dim dtDIVISIONES As DataTable
    Dim dtCATRECIBOS As DataTable
    Dim dtSUPERVISORES As DataTable
    ''' <summary>
    ''' Tracks whether the checklist is fully checked, so btnSeleccionar can flip it; each rebind of
    ''' the checklist sets it back to True.
    ''' </summary>
    Dim lSeleccionado As Boolean = False
    ''' <summary>
    ''' Stays False until the first FiltraPorEmpresa finishes in Load, so the combo change handlers
    ''' do no filtering while Load fills and selects controls.
    ''' </summary>
    Dim lContinua As Boolean = False
    Dim NomTabla As String
    ''' <summary>
    ''' Snapshot of CadenaFiltro as FiltraTrabajadores left it; GeneralPorPantalla and
    ''' IndividualPorPDF start from this copy because they rewrite CadenaFiltro.
    ''' </summary>
    Dim CadenaFiltroOriginal As String
    Dim CadenaFiltro As String
    ''' <summary>
    ''' Second filter, on the importe and cancelada columns, passed separately to
    ''' GetTrabajadoresByPeriodoCatRec.
    ''' </summary>
    Dim CadenaFiltro2 As String
    Dim DTRecibos As DataTable
    ''' <summary>
    ''' Rows from DTRecibos whose txt30 is not empty; only the first is used.
    ''' </summary>
    Dim rows() As DataRow
    ''' <summary>
    ''' Path of the report file, taken from txt30; an empty value makes FiltraTrabajadores skip the
    ''' worker query, and the generators check that the file exists.
    ''' </summary>
    Dim _RECIBO_ORIGINAL As String
    Dim _RECIBO_COPIA As String
    ''' <summary>
    ''' Key of the company chosen in cmbEmpresa, set by FiltraPorEmpresa; the period, worker,
    ''' pay-date and calculation lookups all depend on it.
    ''' </summary>
    Dim FiltroEmpresa As String
    Private _Operacion_Origen As String
    ''' <summary>
    ''' Must be set before the form loads: Load reads it to choose between "NOMINA" (value "N") and
    ''' "FINIQUITO" (any other value, including Nothing).
    ''' </summary>
    Public Property Operacion_Origen() As String
        Get
            Return _Operacion_Origen
        End Get
        Set(ByVal value As String)
            _Operacion_Origen = value
        End Set
    End Property
    Private _tipreporte As String
    Private _CVE_RECIBO_ As String
    ''' <summary>
    ''' Holds INFORMACION from the receipt catalog, with "0", "1" and "2" turned into "N", "P" and
    ''' "S"; any other value is kept as read.
    ''' </summary>
    Private _INFO_RECIBO_ As String
    ''' <summary>
    ''' Default output folder for the PDFs, copied into txtRuta by Load.
    ''' </summary>
    Dim MiRuta As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)

    ' Variables de Configuracion Email
    Dim dtCUENTASEMAIL As DataTable
    ''' <summary>
    ''' Filled by CargaConfigEmail from the first dbCONFIG99 row with a non-empty SmtpServer; it
    ''' stays empty until that runs.
    ''' </summary>
    Dim SmtpServer As String = String.Empty ' Nombre de Host del Servidor SMTP
    Dim SmtpPort As String = String.Empty ' Puerto SMTP 
    Dim SmtpLogin As String = String.Empty ' Usuario de la Cuenta del Servicio Smtp
    Dim SmtpPass As String = String.Empty ' Password del Usuario de Servicio Smtp
    Dim SmtpSSL As Boolean ' Indica si El Servidor Tiene una Conexion SSL
    Dim AdminEmail As String = String.Empty ' Correo Electronico del Administrador de la Nomina

    ' Variables de Envio de Correos a Trabajadores
    Dim _nombre As String
    Dim _correo As String
    ''' <summary>
    ''' Set to an empty string before the PDF loop, so every email is sent with an empty body.
    ''' </summary>
    Dim _Mensaje As String
    Dim _Subject As String

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Styles the grids, picks the report type from Operacion_Origen, sets every combo to its first
    ''' entry and, only if receipt layouts and allowed companies exist, enables the inputs and runs
    ''' FiltraPorEmpresa. lContinua becomes True only after that first run, so the SelectedIndex and
    ''' DataSource assignments made during Load do not reach FiltraTrabajadores through the
    ''' handlers.
    ''' </summary>
    Private Sub NR850019_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The grid styles must exist before FiltraTrabajadores binds tables, or the grids would
        ' use default columns.
        Call SetTableStyle1_()
        Call SetTableStyle2_()
        If Operacion_Origen = "N" Then
            _tipreporte = "NOMINA"
            Label4.Text = "RECIBOS DE NOMINA"
            pnlFiniquitos.Visible = False
        Else
            _tipreporte = "FINIQUITO"
            Label4.Text = "RECIBOS DE FINIQUITOS"
            pnlFiniquitos.Visible = True
        End If
        cmbEstadoFin.SelectedIndex = 0
        cmbTipoRecibo.SelectedIndex = 0
        cmbPersonal.SelectedIndex = 0
        cmbNominaCancelada.SelectedIndex = 0
        cmbMostrarDatos.SelectedIndex = 0
        ' cmbModo's handler does not check lContinua, so this runs at once and hides the path
        ' controls for mode 0.
        cmbModo.SelectedIndex = 0
        Label19.Visible = False
        pbarPDF.Visible = False
        txtRuta.Text = MiRuta.Trim
        ' The "*" argument asks for the full receipt catalog; when it is empty, no company is
        ' loaded and every input stays disabled.
        dtCATRECIBOS = CLS_CATALOGOS.GetCatalogoRecibos("*")
        If Not dtCATRECIBOS Is Nothing AndAlso dtCATRECIBOS.Rows.Count > 0 Then
            cmbCatRecibos.DataSource = dtCATRECIBOS
            cmbCatRecibos.DisplayMember = "txt29"
            cmbCatRecibos.ValueMember = "cve40"
            cmbCatRecibos.SelectedIndex = 0

            ' Companies are limited to those allowed for the logged-in user's profile.
            dtCOMPANIAS2 = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

            If Not dtCOMPANIAS2 Is Nothing AndAlso dtCOMPANIAS2.Rows.Count > 0 Then
                cmbEmpresa.Enabled = True
                cmbEmpresa.DataSource = dtCOMPANIAS2
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                cmbEmpresa.SelectedIndex = 0
                ' Inputs are enabled before FiltraPorEmpresa so that it can reset the combos and
                ' checklist.
                habilitades(True)
                FiltraPorEmpresa()
                lContinua = True
            Else
                habilitades(False)
            End If


        Else
            habilitades(False)
            MessageBox.Show("No Existen Recibos Configurados.", "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' Enables or disables all selection and action controls together; btnCancelar and cmbModo are
    ''' not in the list, so they stay usable.
    ''' </summary>
    Private Sub habilitades(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        cmbNomina.Enabled = Valor
        cmbPeriodos.Enabled = Valor
        dtpFechaPago.Enabled = Valor
        cmbPersonal.Enabled = Valor
        cmbAgrupacion.Enabled = Valor
        btnSeleccionar.Enabled = Valor
        cmbTipoRecibo.Enabled = Valor
        cmbTipoPago.Enabled = Valor
        cmbNominaCancelada.Enabled = Valor
        chkVerSaldos.Enabled = Valor
        chkValesEspecie.Enabled = Valor
        cmbMostrarDatos.Enabled = Valor
        txtClave.Enabled = Valor
        btnCargaTodos.Enabled = Valor
        btnCargaUno.Enabled = Valor
        btnQuitaUno.Enabled = Valor
        btnQuitaTodos.Enabled = Valor
        btnAceptar.Enabled = Valor
        cmbCatRecibos.Enabled = Valor
        lstconceptos.Enabled = Valor
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' Mode 0 shows all receipts on screen; every other mode writes one PDF per worker, and
        ' mode 2 also emails them inside IndividualPorPDF.
        If cmbModo.SelectedIndex = 0 Then
            GeneralPorPantalla()
        Else
            IndividualPorPDF()
        End If
    End Sub


    Private Sub NR850019_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter acts like Tab and moves focus to the next control in tab order.
            ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Rebinds the checklist to the catalog for the chosen grouping (0 companies, 1 branches, 2
    ''' departments, 3 cost centres, 4 divisions, 5 positions, 6 worker types, 7 supervisors),
    ''' checks every item and refilters the workers once loading is over.
    ''' </summary>
    Private Sub cmbAgrupacion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAgrupacion.SelectedIndexChanged
        Dim i As Integer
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
            ElseIf cmbAgrupacion.SelectedIndex = 7 Then
                infoLstconceptos2(lstconceptos, dtSUPERVISORES, "Nombre", "clave_trabajador")
            End If
            ' A new grouping always starts fully checked, so the next press of btnSeleccionar
            ' clears the list.
            lSeleccionado = True
            btnSeleccionar.Text = "Selecionar Todas las Opciones"
            For i = 0 To lstconceptos.Items.Count - 1
                lstconceptos.SetItemChecked(i, lSeleccionado)
            Next i
            If lSeleccionado = True Then
                btnSeleccionar.Text = "Deselecionar Todas las Opciones"
            Else
                btnSeleccionar.Text = "Selecionar Todas las Opciones"
            End If
            If lContinua = True Then
                FiltraTrabajadores()
            End If
        End If
    End Sub

    Private Sub btnSeleccionar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccionar.Click
        Dim i As Integer
        ' Flips the shared check-all state, applies it to every item and refilters at once,
        ' whatever the lContinua flag is.
        lSeleccionado = Not lSeleccionado
        For i = 0 To lstconceptos.Items.Count - 1
            lstconceptos.SetItemChecked(i, lSeleccionado)
        Next i
        If lSeleccionado = True Then
            btnSeleccionar.Text = "Deselecionar Todas las Opciones"
        Else
            btnSeleccionar.Text = "Selecionar Todas las Opciones"
        End If
        FiltraTrabajadores()
    End Sub

    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.GotFocus, btnSeleccionar.GotFocus, lstconceptos.GotFocus, cmbAgrupacion.GotFocus, cmbTipoPago.GotFocus

        If sender Is cmbAgrupacion Then
            sbpMensaje.Text = "Seleccione una Opción"
        ElseIf sender Is lstconceptos Then
            sbpMensaje.Text = "Seleccione una o varias Opciones"
        ElseIf sender Is btnSeleccionar Then
            sbpMensaje.Text = "Seleccionar o Deseleccionar todas las opciones"
        ElseIf sender Is cmbTipoPago Then
            sbpMensaje.Text = "Seleccione el Tipo de Pago a Consultar"
        ElseIf sender Is btnAceptar Then
            ' The string cadenaAyuda builds here is thrown away; the call only moves the checklist
            ' selection through the checked items.
            cadenaAyuda("", "", "(", ")", 1)
            sbpMensaje.Text = ""

        End If
    End Sub

    ''' <summary>
    ''' Returns False and moves focus to btnSeleccionar when nothing is checked; opcion 0 shows the
    ''' query message and any other value shows the employee-help message.
    ''' </summary>
    Private Function validaCampos_(ByVal opcion As Integer) As Boolean
        Dim lDato As Boolean
        If lstconceptos.CheckedItems.Count <= 0 Then
            btnSeleccionar.Focus()
            If opcion = 0 Then
                MessageBox.Show("Seleccione Concepto(s) a consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                MessageBox.Show("Necesita seleccionar un Concepto(s) para la ayuda de Empleados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            lDato = False
        Else
            lDato = True
        End If
        Return lDato
    End Function

    Function infoLstconceptos(ByVal clave As String, ByVal descripcion As String, ByVal tabla As String)
        ' The column and table names are joined straight into the SQL, so callers must pass real
        ' identifiers; the columns are aliased Clave and Descripcion to match the binding below.
        dt = SqlHelper.ExecuteDatatable("select " & clave & " as Clave, " & descripcion & " as Descripcion from " & tabla, gCONFIG.CONN_STRING_BOOK)
        lstconceptos.DataSource = dt
        lstconceptos.DisplayMember = "Descripcion"
        lstconceptos.ValueMember = "Clave"
    End Function

    Function infoLstconceptos2(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        ' The DataSource is set before the display and value members, so the members are resolved
        ' against the new table.
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function

    ''' <summary>
    ''' Builds "campo in (…)" from the checked items. Each item is made the selected one so its
    ''' SelectedValue can be read, which leaves the list's selection on the last checked item, and
    ''' quotes are doubled. The trailing comma is cut and " And " is appended for the caller to
    ''' remove.
    ''' </summary>
    Function armaCadenaSQL(ByVal campo As String, ByVal charini As String, ByVal charfin As String) As String
        Dim cadena As String
        Dim i As Integer

        cadena = campo & " in " & charini
        For i = 0 To lstconceptos.CheckedItems.Count - 1
            lstconceptos.SelectedItem = lstconceptos.CheckedItems.Item(i)
            cadena = cadena & "'" & lstconceptos.SelectedValue.ToString.Trim.Replace("'", "''") & "',"
        Next i
        ' With no checked items this cuts the opening character instead of a comma, because
        ' nothing was appended.
        cadena = Mid(cadena, 1, Len(cadena) - 1)
        cadena = cadena & charfin & " And "
        Return cadena
    End Function

    ''' <summary>
    ''' Picks the dbENC77 column for the current grouping (indices 0 to 5 only) and strips the
    ''' trailing " And " from armaCadenaSQL. Example: campo dbENC77.cve340, char3 "(", char4 ")",
    ''' items A and B give "dbENC77.cve340 in ('A','B') And ", and cutting 5 characters leaves
    ''' "dbENC77.cve340 in ('A','B')".
    ''' </summary>
    Function cadenaAyuda(ByVal char1 As String, ByVal char2 As String, ByVal char3 As String, ByVal char4 As String, ByVal opcion As Integer) As String
        Dim cadena As String, campo As String, campo2 As String


        If cmbAgrupacion.SelectedIndex = 0 Then
            campo = "dbENC77.cve340"
            campo2 = ""
        ElseIf cmbAgrupacion.SelectedIndex = 1 Then
            campo = "dbENC77.cve111"
            campo2 = ""
        ElseIf cmbAgrupacion.SelectedIndex = 2 Then
            campo = "dbENC77.cve109"
            campo2 = ""
        ElseIf cmbAgrupacion.SelectedIndex = 3 Then
            campo = "dbENC77.cve342"
            campo2 = ""
        ElseIf cmbAgrupacion.SelectedIndex = 4 Then
            campo = "dbENC77.cve110"
            campo2 = ""
        ElseIf cmbAgrupacion.SelectedIndex = 5 Then
            campo = "dbENC77.cve329"
            campo2 = ""
        End If
        ' opcion 1 uses campo; any other value uses campo2, which every branch above sets to an
        ' empty string.
        If opcion = 1 Then
            cadena = armaCadenaSQL(char1 & campo & char2, char3, char4)
        Else
            cadena = armaCadenaSQL(char1 & campo2 & char2, char3, char4)
        End If
        cadena = Mid(cadena, 1, Len(cadena) - 5)
        Return cadena
    End Function

    Private Sub cmbEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Once loading is over, a company change reloads every company catalog and, through
        ' FiltraPorEmpresa, the periods, workers and pay date.
        If lContinua Then FiltraPorEmpresa()
    End Sub
    ''' <summary>
    ''' The date range goes to the worker query as dtpdel and dtpAl, so leaving either picker
    ''' refreshes the list.
    ''' </summary>
    Private Sub dtpdel_LostFocus(sender As Object, e As EventArgs) Handles dtpdel.LostFocus, dtpAl.LostFocus
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub
    Private Sub cmbEstadoFin_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEstadoFin.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' Periods are reloaded first because FiltraTrabajadores and SelFechaPago both read
    ''' cmbPeriodos.Text.
    ''' </summary>
    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        If lContinua Then
            FiltraPeriodos()
            FiltraTrabajadores()
            SelFechaPago()
        End If
    End Sub

    Private Sub cmbPeriodos_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPeriodos.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
            SelFechaPago()
        End If
    End Sub


    Private Sub cmbTipoPago_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoPago.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    Private Sub cmbTipoRecibo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoRecibo.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    Private Sub cmbPersonal_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPersonal.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    Private Sub cmbNominaCancelada_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNominaCancelada.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' Unlike the combo handlers, this one does not check lContinua, so the worker list is rebuilt
    ''' each time focus leaves the checklist.
    ''' </summary>
    Private Sub lstconceptos_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstconceptos.LostFocus
        FiltraTrabajadores()
    End Sub

    Private Sub FiltraPeriodos()

        ' Needs FiltroEmpresa, so it may only run after FiltraPorEmpresa has set it.
        dtPERIODOS = CLS_PERIODO.GetPeriodosByTipoNominaEmpresa(cmbNomina.SelectedValue, FiltroEmpresa.Trim)
        cmbPeriodos.DataSource = dtPERIODOS
        ' Only DisplayMember is set, so cmbPeriodos.Text carries CLAVE_PERIODO; the rest of the
        ' form reads the period from Text, not from SelectedValue.
        cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
        ' With no periods, the list is left without a selection.
        If cmbPeriodos.Items.Count > 0 Then cmbPeriodos.SelectedIndex = 0

    End Sub
    ''' <summary>
    ''' Clears both grids, reloads the receipt settings and, when a report path exists, builds the
    ''' filters and fills dtgTrab2 with every matching worker and dtgTrab1 with an empty copy of its
    ''' schema. When no path is configured the grids stay empty and the count stays at 0.
    ''' </summary>
    Private Sub FiltraTrabajadores()
        Dim TablaSeleccionados As DataTable = Nothing
        Dim TablaTodos As DataTable = Nothing
        dtgTrab1.DataSource = TablaSeleccionados
        dtgTrab2.DataSource = TablaTodos
        Label3.Text = "Empleados: 0"
        btnAceptar.Enabled = True
        'si no hay recibo configurado para la empresa el boton queda desactivado
        Call TomaValoresCatalogoRecibos()
        If _RECIBO_ORIGINAL.Trim <> "" Then
            Dim CampoAgrupacion As String

            ' The order of grouping indices must match cmbAgrupacion and the table order in
            ' cmbAgrupacion_SelectedIndexChanged; index 4 filters on the division key DV.CLAVE and
            ' index 7 on u.clave_jefe.
            If cmbAgrupacion.SelectedIndex = 0 Then
                CampoAgrupacion = "T.cve340"
            ElseIf cmbAgrupacion.SelectedIndex = 1 Then
                CampoAgrupacion = "T.cve111"
            ElseIf cmbAgrupacion.SelectedIndex = 2 Then
                CampoAgrupacion = "T.cve109"
            ElseIf cmbAgrupacion.SelectedIndex = 3 Then
                CampoAgrupacion = "T.cve342"
            ElseIf cmbAgrupacion.SelectedIndex = 4 Then
                CampoAgrupacion = "DV.CLAVE"
            ElseIf cmbAgrupacion.SelectedIndex = 5 Then
                CampoAgrupacion = "T.cve110"
            ElseIf cmbAgrupacion.SelectedIndex = 6 Then
                CampoAgrupacion = "T.cve329"
            ElseIf cmbAgrupacion.SelectedIndex = 7 Then
                CampoAgrupacion = "u.clave_jefe"
            End If

            ' Example: grouping 1 with keys 01 and 02 checked gives "(T.cve111 in ('01','02'))";
            ' the comma is added only between items, so nothing needs trimming.
            If lstconceptos.CheckedItems.Count > 0 Then
                Dim i As Integer
                Dim clave As String

                CadenaFiltro = "(" + CampoAgrupacion + " in ("
                For i = 0 To lstconceptos.CheckedItems.Count - 1
                    lstconceptos.SelectedItem = lstconceptos.CheckedItems.Item(i)
                    clave = lstconceptos.SelectedValue.ToString.Trim
                    CadenaFiltro = CadenaFiltro & "'" & clave.Replace("'", "''") & "'"
                    If i < lstconceptos.CheckedItems.Count - 1 Then
                        CadenaFiltro = CadenaFiltro & ","
                    End If
                Next
                CadenaFiltro = CadenaFiltro & "))"
            Else
                ' With nothing checked, the list holds just an empty key, so the SQL stays valid
                ' but matches only rows whose key is empty.
                CadenaFiltro = "(" + CampoAgrupacion + " in (''))"
            End If
            If cmbTipoPago.SelectedIndex = 0 Then
                CadenaFiltro = CadenaFiltro & " AND (N.cve118 <> 'TODOS')"
            Else
                CadenaFiltro = CadenaFiltro & " AND (N.cve118 = '" & cmbTipoPago.Text.Trim.Replace("'", "''") & "')"
            End If

            ' The T.cve343 clause is added only for payroll: index 0 means 'SI', 1 means 'NO' and
            ' 2 adds nothing. Settlements never get it.
            If Operacion_Origen = "N" Then
                If cmbPersonal.SelectedIndex = 0 Then
                    CadenaFiltro = CadenaFiltro & " AND (T.cve343 = 'SI') "
                ElseIf cmbPersonal.SelectedIndex = 1 Then
                    CadenaFiltro = CadenaFiltro & " AND (T.cve343 = 'NO') "
                ElseIf cmbPersonal.SelectedIndex = 2 Then
                    CadenaFiltro = CadenaFiltro & " "
                End If
            End If
            ' Saved before the amount filter is built; CadenaFiltro2 goes to the query as its own
            ' argument.
            CadenaFiltroOriginal = CadenaFiltro
            ' Index 0 accepts any non-null importe, 1 positive, 2 zero and 3 negative values. The
            ' cancellation clause is added only for indices 0 ('NO') and 1 ('SI').
            If cmbTipoRecibo.SelectedIndex = 0 Then
                CadenaFiltro2 = " ((importe <> 0) or (importe = 0))"
            ElseIf cmbTipoRecibo.SelectedIndex = 1 Then
                CadenaFiltro2 = " (importe > 0) "
            ElseIf cmbTipoRecibo.SelectedIndex = 2 Then
                CadenaFiltro2 = " (importe = 0) "
            ElseIf cmbTipoRecibo.SelectedIndex = 3 Then
                CadenaFiltro2 = " (importe < 0) "
            End If
            If cmbNominaCancelada.SelectedIndex = 0 Then
                CadenaFiltro2 = CadenaFiltro2 & " and (cancelada = 'NO') "
            ElseIf cmbNominaCancelada.SelectedIndex = 1 Then
                CadenaFiltro2 = CadenaFiltro2 & " and (cancelada = 'SI') "
            End If

            ' Company, payroll type, period, date range, settlement state and the receipt
            ' information code all narrow the result along with both filter strings.
            TablaTodos = CLS_CATALOGOS.GetTrabajadoresByPeriodoCatRec(cmbPeriodos.Text.Trim, CadenaFiltro, CadenaFiltro2, Operacion_Origen.Trim, cmbEstadoFin.SelectedIndex, dtpdel.Value, dtpAl.Value, FiltroEmpresa.Trim, cmbNomina.SelectedValue, _INFO_RECIBO_.Trim)

            TablaTodos.DefaultView.Sort = "CLAVE_TRABAJADOR"
            TablaTodos.DefaultView.AllowNew = False
            ' DataTable.Clone copies only the columns, so dtgTrab1 starts empty while dtgTrab2
            ' holds every worker; the generators print dtgTrab2.
            TablaSeleccionados = TablaTodos.Clone
            TablaSeleccionados.DefaultView.Sort = "CLAVE_TRABAJADOR"
            TablaSeleccionados.DefaultView.AllowNew = False

            'Estas señalaciones me hacen aparecer todos los trabajadores

            dtgTrab1.DataSource = TablaSeleccionados
            dtgTrab2.DataSource = TablaTodos
            ' The count shown is the list to be printed, which at this point is every matching
            ' worker.
            Label3.Text = "Empleados: " & TablaTodos.Rows.Count

            If Not TablaTodos Is Nothing AndAlso TablaTodos.Rows.Count > 0 Then
                btnAceptar.Enabled = True
            End If

            ' Only payroll runs are checked for pending calculations; a settlement run leaves the
            ' button as set above.
            If Operacion_Origen = "N" Then
                Call ValidaCalculo()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Adds a single read-only CLAVE_TRABAJADOR column to the table style already at index 0 of
    ''' dtgTrab1; if no style is there, the error is only shown in a message box.
    ''' </summary>
    Private Sub SetTableStyle1_()
        Dim ts1 As DataGridTableStyle
        Dim ColTS1 As DataGridTextBoxColumn
        Try
            ts1 = dtgTrab1.TableStyles.Item(0)

            ColTS1 = New DataGridTextBoxColumn
            ColTS1.MappingName = "CLAVE_TRABAJADOR"
            ColTS1.HeaderText = "Trabajador"
            ColTS1.Alignment = HorizontalAlignment.Left
            ColTS1.Width = 92
            ColTS1.NullText = ""
            ts1.GridColumnStyles.Add(ColTS1)

            ts1.ReadOnly = True
            ts1.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle1_ : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Same single-column setup for dtgTrab2, so both grids show workers in the same way.
    ''' </summary>
    Private Sub SetTableStyle2_()
        Dim ts1 As DataGridTableStyle
        Dim ColTS1 As DataGridTextBoxColumn
        Try
            ts1 = dtgTrab2.TableStyles.Item(0)

            ColTS1 = New DataGridTextBoxColumn
            ColTS1.MappingName = "CLAVE_TRABAJADOR"
            ColTS1.HeaderText = "Trabajador"
            ColTS1.Alignment = HorizontalAlignment.Left
            ColTS1.Width = 92
            ColTS1.NullText = ""
            ts1.GridColumnStyles.Add(ColTS1)

            ts1.ReadOnly = True
            ts1.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the row under dtgTrab1's cursor into dtgTrab2, the list to print.
    ''' </summary>
    Private Sub btnCargaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaUno.Click
        Dim RowFrom As DataRow
        Dim dtFrom As DataTable
        Dim dtTo As DataTable

        Try
            dtFrom = CType(dtgTrab1.DataSource, DataTable)
            dtTo = CType(dtgTrab2.DataSource, DataTable)
            If Not dtFrom Is Nothing AndAlso dtFrom.Rows.Count > 0 Then
                'Get the current selected row
                RowFrom = CType(dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember).Current, DataRowView).Row
                'Para agregar filas a la nueva Tabla.
                dtTo.ImportRow(RowFrom)
                'Para eliminar filas a la Tabla Origen.
                dtFrom.Rows.Remove(RowFrom)
                'Para limpiar los Filtros.
                dtFrom.DefaultView.RowFilter = ""
            End If

            ' Clearing the box fires txtClave_TextChanged, which sets a "like '%'" filter that
            ' still matches every key.
            txtClave.Text = ""
            ' The count is taken from dtgTrab2, the list that will be printed.
            Label3.Text = "Empleados: " & dtTo.Rows.Count

        Catch ex As Exception
            MessageBox.Show("btnCargaUno_Click : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Moves the current row of dtgTrab2 back to dtgTrab1 and updates the count of workers left to
    ''' print.
    ''' </summary>
    Private Sub btnQuitaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaUno.Click
        Dim RowFrom As DataRow
        Dim dtFrom As DataTable
        Dim dtTo As DataTable

        Try
            dtFrom = CType(dtgTrab1.DataSource, DataTable)
            dtTo = CType(dtgTrab2.DataSource, DataTable)
            If Not dtTo Is Nothing AndAlso dtTo.Rows.Count > 0 Then
                'Get the current selected row
                RowFrom = CType(dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember).Current, DataRowView).Row
                'Para agregar filas a la Tabla Origen.
                dtFrom.ImportRow(RowFrom)
                'Para eliminar filas a la Tabla Destino.
                dtTo.Rows.Remove(RowFrom)
            End If

            Label3.Text = "Empleados: " & dtTo.Rows.Count

        Catch ex As Exception
            MessageBox.Show("btnQuitaUno_Click : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The loop count is fixed from dtgTrab2's row count at the start; each pass moves the current
    ''' row, and after each Remove the cursor falls on another remaining row. Example: 3 rows take 3
    ''' passes and leave dtgTrab2 empty.
    ''' </summary>
    Private Sub btnQuitaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaTodos.Click
        Dim RowFrom As DataRow
        Dim dtFrom As DataTable
        Dim dtTo As DataTable
        Dim i As Integer

        Try
            dtFrom = CType(dtgTrab1.DataSource, DataTable)
            dtTo = CType(dtgTrab2.DataSource, DataTable)

            For i = 1 To dtTo.Rows.Count
                ' The check inside the loop guards passes that find the table already empty.
                If Not dtTo Is Nothing AndAlso dtTo.Rows.Count > 0 Then
                    'Get the current selected row
                    RowFrom = CType(dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember).Current, DataRowView).Row
                    'Para agregar filas a la Tabla Origen.
                    dtFrom.ImportRow(RowFrom)
                    'Para eliminar filas a la Tabla Destino.
                    dtTo.Rows.Remove(RowFrom)
                End If
            Next

            Label3.Text = "Empleados: " & dtTo.Rows.Count

        Catch ex As Exception
            MessageBox.Show("btnQuitaTodos_Click : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Moves every row of dtgTrab1 into dtgTrab2 one cursor row at a time, using the same
    ''' fixed-count loop as btnQuitaTodos_Click.
    ''' </summary>
    Private Sub btnCargaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaTodos.Click
        Dim RowFrom As DataRow
        Dim dtFrom As DataTable
        Dim dtTo As DataTable
        Dim i As Integer

        Try
            dtFrom = CType(dtgTrab1.DataSource, DataTable)
            dtTo = CType(dtgTrab2.DataSource, DataTable)

            For i = 1 To dtFrom.Rows.Count
                If Not dtFrom Is Nothing AndAlso dtFrom.Rows.Count > 0 Then
                    'Get the current selected row
                    RowFrom = CType(dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember).Current, DataRowView).Row
                    'Para agregar filas a la nueva Tabla.
                    dtTo.ImportRow(RowFrom)
                    'Para eliminar filas a la Tabla Origen.
                    dtFrom.Rows.Remove(RowFrom)
                    'Para limpiar los Filtros.
                    dtFrom.DefaultView.RowFilter = ""
                End If
            Next

            Label3.Text = "Empleados: " & dtTo.Rows.Count

        Catch ex As Exception
            MessageBox.Show("btnCargaUno_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Filters dtgTrab1 to keys that begin with the typed text (typing 12 keeps 120, 1234 and so
    ''' on) and selects the first match so btnCargaUno can take it. If no table is bound yet, the
    ''' error goes to a message box.
    ''' </summary>
    Private Sub txtClave_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
        Dim dt1 As DataTable
        Try
            dt1 = CType(dtgTrab1.DataSource, DataTable)
            dt1.DefaultView.RowFilter = "CLAVE_TRABAJADOR like '" & txtClave.Text & "%'"
            If dt1.DefaultView.Count > 0 Then
                dtgTrab1.Select(0)
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_TextChanged : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the pay date for the company, payroll type and period from the dbENC46/dbDET46 join,
    ''' doubling quotes in each value.
    ''' </summary>
    Private Sub SelFechaPago()

        dt = SqlHelper.ExecuteDatatable("SELECT D.FECHA_PAGO FROM dbENC46 E INNER JOIN dbDET46 D ON E.NUM_DOC = D.NUM_DOC WHERE (E.CLAVE_EMPRESA = '" & FiltroEmpresa.Trim.Replace("'", "''") & "') AND (E.cve63 = '" & cmbNomina.SelectedValue.ToString.Replace("'", "''") & "') AND (D.cve64 = '" & cmbPeriodos.Text.Trim.Replace("'", "''") & "')", gCONFIG.CONN_STRING_BOOK)

        ' The first payment-date row of the period for this company and payroll type is used; with
        ' none, the date is left as it is.
        If dt.Rows.Count > 0 Then dtpFechaPago.Value = dt.Rows(0)("FECHA_PAGO")

    End Sub

    Private Sub ValidaCalculo()
        ' A False result is treated as pending calculations: the button is disabled until the user
        ' calculates again, even if FiltraTrabajadores enabled it.
        If Not CLS_CATALOGOS.GetCalculoPendienteByPeriodo(cmbNomina.SelectedValue, cmbPeriodos.Text.Trim, FiltroEmpresa.Trim) Then
            btnAceptar.Enabled = False
            MessageBox.Show("En este periodo existen conceptos sin calcular" & Chr(13) & Chr(10) & "debe realizar un calculo general o individual", "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Else
            btnAceptar.Enabled = True
        End If
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        ' Disposing the form also closes it.
        Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Resets the receipt fields, then fills them from the first row of the chosen layout that has
    ''' a non-empty txt30. When no row is found the fields stay empty, so FiltraTrabajadores skips
    ''' the worker query and btnAceptar is disabled.
    ''' </summary>
    Private Sub TomaValoresCatalogoRecibos()
        '------------------------------------------------------------------------
        _RECIBO_ORIGINAL = ""
        _CVE_RECIBO_ = ""
        _INFO_RECIBO_ = ""
        ' The lookup is keyed on cmbCatRecibos.SelectedValue, the cve40 of the chosen layout.
        DTRecibos = CLS_CATALOGOS.GetCatalogoRecibos(cmbCatRecibos.SelectedValue)
        'Datos varios creando los recibos
        rows = DTRecibos.Select("txt30 <> ''")

        If rows.Length > 0 Then
            _RECIBO_ORIGINAL = Trim(rows(0)("txt30"))
            _CVE_RECIBO_ = Trim(rows(0)("cve40"))
            _INFO_RECIBO_ = Trim(rows(0)("INFORMACION"))
            If _INFO_RECIBO_ = "0" Then
                _INFO_RECIBO_ = "N"
            ElseIf _INFO_RECIBO_ = "1" Then
                _INFO_RECIBO_ = "P"
            ElseIf _INFO_RECIBO_ = "2" Then
                _INFO_RECIBO_ = "S"
            End If
            ' The Select above only drops rows where txt30 is exactly empty, so a value of spaces
            ' gets here and is caught once trimmed.
            If _RECIBO_ORIGINAL.Trim = "" Then
                MessageBox.Show("No existe ruta de recibo configurado", "Recibos", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                btnAceptar.Enabled = False
            Else
                btnAceptar.Enabled = True
            End If
        Else
            MessageBox.Show("No existen recibos configurados", "Recibos", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            btnAceptar.Enabled = False
        End If
        '------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Reloads every catalog for the chosen company, rebinds the payroll types, payment types and
    ''' company checklist, checks every item, then refreshes periods, workers and pay date in that
    ''' order. When lContinua is already True, the DataSource and SelectedIndex assignments also
    ''' fire their handlers, so filtering can run more than once per company change.
    ''' </summary>
    Private Sub FiltraPorEmpresa()

        FiltroEmpresa = cmbEmpresa.SelectedValue
        dtCOMPANIAS = CLS_CATALOGOS.GetCatEmpresas(FiltroEmpresa.Trim)
        ' Branch, department, position, worker type and payroll type lists are limited by the
        ' user's profile; cost centres, divisions and supervisors are read by company only.
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim, "")
        dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        dtDIVISIONES = CLS_CATALOGOS.GetCatDivisiones(FiltroEmpresa.Trim, "")
        dtSUPERVISORES = CLS_CATALOGOS.GetRelojSupervisores(FiltroEmpresa)
        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login, FiltroEmpresa)
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0
        cmbTipoPago.DataSource = CLS_CATALOGOS.GetCatalogoTiposPago2()
        cmbTipoPago.DisplayMember = "descripcion"
        cmbTipoPago.ValueMember = "descripcion"
        ' Setting grouping index 0 is followed by an explicit bind to the company list, because
        ' the handler does not fire when the index is already 0.
        cmbAgrupacion.SelectedIndex = 0
        cmbTipoPago.SelectedIndex = 0
        infoLstconceptos2(lstconceptos, dtCOMPANIAS, "txt204", "cve153")
        Dim i As Integer
        lSeleccionado = True
        For i = 0 To lstconceptos.Items.Count - 1
            lstconceptos.SetItemChecked(i, lSeleccionado)
        Next i
        If lSeleccionado = True Then
            btnSeleccionar.Text = "Deselecionar Todas las Opciones"
        Else
            btnSeleccionar.Text = "Selecionar Todas las Opciones"
        End If
        ' Periods come first, because the worker query and the pay-date query both read the period
        ' that this selects.
        FiltraPeriodos()
        FiltraTrabajadores()
        SelFechaPago()
    End Sub

    ''' <summary>
    ''' The folder dialog opens at the current path; the chosen path goes through mod_path_ and is
    ''' cut to 255 characters.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles btnRuta.Click
        Dim rutita As String
        Folder1.SelectedPath = txtRuta.Text.Trim
        If Folder1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            rutita = Folder1.SelectedPath
            txtRuta.Text = Mid(LORVAVEX.PROCNASA.Funciones.mod_path_(rutita), 1, 255)
        End If
    End Sub

    ''' <summary>
    ''' A different layout can point to another report file and information code, so the receipt
    ''' settings and worker list are rebuilt.
    ''' </summary>
    Private Sub cmbCatRecibos_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbCatRecibos.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the report data for every worker in dtgTrab2 and shows the layout in the viewer.
    ''' The P0 procedure is called once with operation C and then once per worker with operation I,
    ''' and P1 is then called once with all the options. This needs FiltraTrabajadores to have run,
    ''' since it depends on CadenaFiltroOriginal and _RECIBO_ORIGINAL.
    ''' </summary>
    Private Sub GeneralPorPantalla()
        Dim rptDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim frmVisor As CR_VISOR
        Dim sqlCONN As SqlConnection
        Dim sqlCmd As SqlCommand
        Dim Trabajador As String
        Dim AgrupacionRep As String
        Dim VerSaldos As String
        Dim VerValesEsp As String
        Dim CveNomina As String

        Try
            If validaCampos_(0) = True Then
                'Datos que se mandan por paramatro al pdf.
                AgrupacionRep = cmbAgrupacion.Text.Trim
                VerSaldos = IIf(chkVerSaldos.Checked = True, "S", "N")
                VerValesEsp = IIf(chkValesEspecie.Checked = True, "S", "N")

                btnAceptar.Enabled = False
                btnCancelar.Enabled = False

                'Limpiar Tabla de Colaboradores Seleccionados
                'Cargar Tabla de Colaboradores Seleccionados

                CadenaFiltro = CadenaFiltroOriginal
                CadenaFiltro = CadenaFiltro.Replace("T.cve340", "CLAVE_COMPANIA")
                CadenaFiltro = CadenaFiltro.Replace("T.cve111", "CLAVE_SUCURSAL")
                CadenaFiltro = CadenaFiltro.Replace("T.cve329", "CLAVE_FACTOR")
                CadenaFiltro = CadenaFiltro.Replace("T.cve109", "CLAVE_DEPTO")
                CadenaFiltro = CadenaFiltro.Replace("T.cve342", "CLAVE_CENTRO")
                CadenaFiltro = CadenaFiltro.Replace("T.cve110", "CLAVE_PUESTO")
                CadenaFiltro = CadenaFiltro.Replace("DV.CLAVE", "CLAVE_DIVISION")
                CadenaFiltro = CadenaFiltro.Replace("u.clave_jefe", "CLAVE_SUPERVISOR")
                CadenaFiltro = CadenaFiltro.Replace("N.cve118", "/")
                ' This relies on FiltraTrabajadores always placing the N.cve118 clause directly
                ' after the grouping clause; without a slash, InStr returns 0 and Mid gets a
                ' negative length.
                CadenaFiltro = Mid(CadenaFiltro, 1, InStr(CadenaFiltro, "/") - 6)


                sqlCONN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                sqlCONN.Open()
                sqlCmd = New SqlCommand
                sqlCmd.Connection = sqlCONN
                ' CommandTimeout is in seconds, so long data builds are allowed to finish.
                sqlCmd.CommandTimeout = 30000
                sqlCmd.CommandType = CommandType.StoredProcedure
                sqlCmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP0_"
                ' Operation C with an empty worker key runs first for this user, before any worker
                ' is added.
                sqlCmd.Parameters.Add("@operacion", "C")
                sqlCmd.Parameters.Add("@clave_trabajador", "")
                sqlCmd.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
                sqlCmd.ExecuteNonQuery()
                sqlCmd.Parameters.Clear()


                For Each x As DataRow In CType(dtgTrab2.DataSource, DataTable).Rows
                    Trabajador = x.Item("CLAVE_TRABAJADOR")

                    sqlCmd.CommandType = CommandType.StoredProcedure
                    sqlCmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP0_"
                    sqlCmd.Parameters.Add("@operacion", "I")
                    sqlCmd.Parameters.Add("@clave_trabajador", Trabajador)
                    sqlCmd.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
                    sqlCmd.ExecuteNonQuery()
                    sqlCmd.Parameters.Clear()
                Next

                sqlCONN.Close()
                sqlCmd.Dispose()
                sqlCONN.Dispose()


                CveNomina = cmbNomina.SelectedValue
                sqlCONN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                sqlCONN.Open()
                sqlCmd = New SqlCommand
                sqlCmd.Connection = sqlCONN
                sqlCmd.CommandTimeout = 30000

                sqlCmd.CommandType = CommandType.StoredProcedure
                sqlCmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP1_"
                ' P1 receives the raw combo indices for @FIN_ACTIVO, @VEREMPSUC and @VERIMPORTES,
                ' so the item order in those combos must match what the procedure expects.
                sqlCmd.Parameters.Add("@periodo", cmbPeriodos.Text.Trim)
                sqlCmd.Parameters.Add("@TIPREPORTE", _tipreporte.Trim)
                sqlCmd.Parameters.Add("@FECHAPAGO", dtpFechaPago.Value)
                sqlCmd.Parameters.Add("@NOMINACAN", "* NOMINA CALCULADA *")

                sqlCmd.Parameters.Add("@VERSALDOS", VerSaldos.Trim)
                sqlCmd.Parameters.Add("@VALESESPECIE", VerValesEsp.Trim)
                sqlCmd.Parameters.Add("@AGRUPACION", AgrupacionRep.Trim)

                sqlCmd.Parameters.Add("@FORMATO", "R") 'Detallado R = REPORTE

                sqlCmd.Parameters.Add("@OPERACION_ORIGEN", Operacion_Origen.Trim)
                sqlCmd.Parameters.Add("@FIN_ACTIVO", cmbEstadoFin.SelectedIndex)
                sqlCmd.Parameters.Add("@FECHA_I", dtpdel.Value)
                sqlCmd.Parameters.Add("@FECHA_F", dtpAl.Value)

                sqlCmd.Parameters.Add("@VEREMPSUC", cmbMostrarDatos.SelectedIndex.ToString)
                sqlCmd.Parameters.Add("@FILTRORT", CadenaFiltro.Trim)
                sqlCmd.Parameters.Add("@CVEEMPRESA", FiltroEmpresa.Trim)

                sqlCmd.Parameters.Add("@VERIMPORTES", cmbTipoRecibo.SelectedIndex)
                sqlCmd.Parameters.Add("@TIPONOMINA", CveNomina.Trim)
                sqlCmd.Parameters.Add("@TIPOINFORMACION", _INFO_RECIBO_.Trim)

                sqlCmd.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
                sqlCmd.Parameters.Add("@CVEGRUPO", "*")
                sqlCmd.ExecuteNonQuery()
                sqlCmd.Parameters.Clear()

                sqlCONN.Close()
                sqlCmd.Dispose()
                sqlCONN.Dispose()

                Cursor.Current = Cursors.WaitCursor
                rptDocument = New CrystalDecisions.CrystalReports.Engine.ReportDocument
                frmVisor = New CR_VISOR

                If System.IO.File.Exists(_RECIBO_ORIGINAL) Then
                    ' The layout is opened as a temporary copy; its two parameters are set and
                    ' ReporteLogon is called before the viewer gets the document.
                    rptDocument.Load(_RECIBO_ORIGINAL, OpenReportMethod.OpenReportByTempCopy)
                    rptDocument.SetParameterValue("@CampoAgrupacion", cmbAgrupacion.Text.Trim)
                    rptDocument.SetParameterValue("@USUARIO", gUSUARIO.Login.Trim)
                    frmVisor.ReporteLogon(rptDocument)
                    frmVisor.crvVisor.ReportSource = rptDocument
                    ' ShowDialog blocks until the viewer closes; the Finally block then disposes
                    ' the viewer and document and turns the buttons back on.
                    frmVisor.ShowDialog()
                Else
                    MessageBox.Show("No Existe el reporte : " & _RECIBO_ORIGINAL.Trim, "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("GeneralPorPantalla : " & ex.Message)
        Finally
            If Not frmVisor Is Nothing Then frmVisor.Dispose()
            If Not rptDocument Is Nothing Then rptDocument.Dispose()
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
            If Not sqlCONN Is Nothing Then sqlCONN.Close()
            If Not sqlCmd Is Nothing Then sqlCmd.Dispose()
            If Not sqlCONN Is Nothing Then sqlCONN.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Writes one PDF per worker in dtgTrab2 to the folder in txtRuta, named
    ''' company_period_worker.pdf, and in mode 2 emails each file to the worker's first registered
    ''' address. For each worker, P0 is cleared and then given that worker alone before P1 runs, so
    ''' each export holds a single receipt.
    ''' </summary>
    Private Sub IndividualPorPDF()
        Dim rptDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim frmVisor As CR_VISOR

        Dim sqlCONN As SqlConnection
        Dim sqlCmd As SqlCommand

        Dim Trabajador As String
        Dim AgrupacionRep As String
        Dim VerSaldos As String
        Dim VerValesEsp As String
        Dim CveNomina As String

        ' Archivo PDF
        Dim Ruta As String = txtRuta.Text.Trim
        Dim MiPDF As String, RutaPdf As String
        Dim ds_trabajador As DataTable = DirectCast(dtgTrab2.DataSource, DataTable)


        ' Barra de Progreso
        Dim conta As Integer = 0

        Dim p As CLS_PERIODO
        Dim lContinue As Boolean = True
        Try
            If validaCampos_(0) = True Then
                Label19.Visible = True
                pbarPDF.Visible = True
                pbarPDF.Minimum = 0
                ' The progress bar counts one step per worker in dtgTrab2.
                pbarPDF.Maximum = ds_trabajador.Rows.Count

                p = New CLS_PERIODO
                ' The period record supplies the start and end dates used in the email subject.
                p = CLS_PERIODO.GetPeriodoByClaveEmpresa(cmbPeriodos.Text.Trim, FiltroEmpresa.Trim)

                If cmbModo.SelectedIndex = 2 Then
                    ' In email mode, missing SMTP settings stop the run before any file is
                    ' written; in the other PDF modes lContinue stays True.
                    lContinue = CargaConfigEmail()


                End If
                If lContinue = True Then
                    _Mensaje = ""
                    _Subject = "Recibo Pago de Nomina Del " & p.FechaInicial.ToShortDateString & " al " & p.FechaFinal.ToShortDateString

                    ' The output folder is created if it is missing, so the export does not fail
                    ' on a new path.
                    If Not IO.Directory.Exists(Ruta) Then
                        IO.Directory.CreateDirectory(Ruta)
                    End If

                    'Datos que se mandan por paramatro al pdf.
                    AgrupacionRep = cmbAgrupacion.Text.Trim
                    VerSaldos = IIf(chkVerSaldos.Checked = True, "S", "N")
                    VerValesEsp = IIf(chkValesEspecie.Checked = True, "S", "N")

                    btnAceptar.Enabled = False
                    btnCancelar.Enabled = False

                    'Limpiar Tabla de Colaboradores Seleccionados
                    'Cargar Tabla de Colaboradores Seleccionados

                    CadenaFiltro = CadenaFiltroOriginal
                    CadenaFiltro = CadenaFiltro.Replace("T.cve340", "CLAVE_COMPANIA")
                    CadenaFiltro = CadenaFiltro.Replace("T.cve111", "CLAVE_SUCURSAL")
                    CadenaFiltro = CadenaFiltro.Replace("T.cve329", "CLAVE_FACTOR")
                    CadenaFiltro = CadenaFiltro.Replace("T.cve109", "CLAVE_DEPTO")
                    CadenaFiltro = CadenaFiltro.Replace("T.cve342", "CLAVE_CENTRO")
                    CadenaFiltro = CadenaFiltro.Replace("T.cve110", "CLAVE_PUESTO")
                    CadenaFiltro = CadenaFiltro.Replace("DV.CLAVE", "CLAVE_DIVISION")
                    CadenaFiltro = CadenaFiltro.Replace("u.clave_jefe", "CLAVE_SUPERVISOR")
                    CadenaFiltro = CadenaFiltro.Replace("N.cve118", "/")
                    ' Same rewrite as in GeneralPorPantalla: only the grouping clause, renamed to
                    ' report columns, reaches @FILTRORT.
                    CadenaFiltro = Mid(CadenaFiltro, 1, InStr(CadenaFiltro, "/") - 6)

                    sqlCONN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                    sqlCONN.Open()
                    sqlCmd = New SqlCommand
                    sqlCmd.Connection = sqlCONN
                    sqlCmd.CommandTimeout = 30000

                    CveNomina = cmbNomina.SelectedValue

                    ' The report file is checked once before the loop; if it is missing, no PDFs
                    ' are made and one message is shown.
                    If System.IO.File.Exists(_RECIBO_ORIGINAL) Then
                        For Each x As DataRow In CType(dtgTrab2.DataSource, DataTable).Rows
                            Trabajador = x.Item("CLAVE_TRABAJADOR")
                            conta += 1
                            ' Example: company 01, period 15 and worker 00042 give 01_15_00042.pdf
                            ' inside the chosen folder.
                            MiPDF = FiltroEmpresa.Trim & "_" & cmbPeriodos.Text.Trim & "_" & Trabajador.Trim & ".pdf"
                            Label19.Text = "Generando: " & MiPDF
                            pbarPDF.Value = conta
                            ' DoEvents lets the label and progress bar repaint while the loop
                            ' keeps the UI thread busy.
                            Application.DoEvents()
                            RutaPdf = Ruta.Trim + "\" + MiPDF.Trim

                            sqlCmd.CommandType = CommandType.StoredProcedure
                            sqlCmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP0_"
                            ' Clearing and then inserting a single worker before P1 limits the
                            ' built data to that worker.
                            sqlCmd.Parameters.Add("@operacion", "C")
                            sqlCmd.Parameters.Add("@clave_trabajador", "")
                            sqlCmd.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
                            sqlCmd.ExecuteNonQuery()
                            sqlCmd.Parameters.Clear()


                            sqlCmd.CommandType = CommandType.StoredProcedure
                            sqlCmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP0_"
                            sqlCmd.Parameters.Add("@operacion", "I")
                            sqlCmd.Parameters.Add("@clave_trabajador", Trabajador)
                            sqlCmd.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
                            sqlCmd.ExecuteNonQuery()
                            sqlCmd.Parameters.Clear()


                            ' CommandType is still StoredProcedure from the P0 calls, so only the
                            ' name and parameters change.
                            sqlCmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP1_"
                            sqlCmd.Parameters.Add("@periodo", cmbPeriodos.Text.Trim)
                            sqlCmd.Parameters.Add("@TIPREPORTE", _tipreporte.Trim)
                            sqlCmd.Parameters.Add("@FECHAPAGO", dtpFechaPago.Value)
                            sqlCmd.Parameters.Add("@NOMINACAN", "* NOMINA CALCULADA *")

                            sqlCmd.Parameters.Add("@VERSALDOS", VerSaldos.Trim)
                            sqlCmd.Parameters.Add("@VALESESPECIE", VerValesEsp.Trim)
                            sqlCmd.Parameters.Add("@AGRUPACION", AgrupacionRep.Trim)

                            sqlCmd.Parameters.Add("@FORMATO", "R") 'Detallado R = REPORTE

                            sqlCmd.Parameters.Add("@OPERACION_ORIGEN", Operacion_Origen.Trim)
                            sqlCmd.Parameters.Add("@FIN_ACTIVO", cmbEstadoFin.SelectedIndex)
                            sqlCmd.Parameters.Add("@FECHA_I", dtpdel.Value)
                            sqlCmd.Parameters.Add("@FECHA_F", dtpAl.Value)

                            sqlCmd.Parameters.Add("@VEREMPSUC", cmbMostrarDatos.SelectedIndex.ToString)
                            sqlCmd.Parameters.Add("@FILTRORT", CadenaFiltro.Trim)
                            sqlCmd.Parameters.Add("@CVEEMPRESA", FiltroEmpresa.Trim)

                            sqlCmd.Parameters.Add("@VERIMPORTES", cmbTipoRecibo.SelectedIndex)
                            sqlCmd.Parameters.Add("@TIPONOMINA", CveNomina.Trim)
                            sqlCmd.Parameters.Add("@TIPOINFORMACION", _INFO_RECIBO_.Trim)

                            sqlCmd.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
                            sqlCmd.Parameters.Add("@CVEGRUPO", "*")
                            sqlCmd.ExecuteNonQuery()
                            sqlCmd.Parameters.Clear()

                            Cursor.Current = Cursors.WaitCursor
                            rptDocument = New CrystalDecisions.CrystalReports.Engine.ReportDocument
                            frmVisor = New CR_VISOR

                            rptDocument.Load(_RECIBO_ORIGINAL, OpenReportMethod.OpenReportByTempCopy)
                            rptDocument.SetParameterValue("@CampoAgrupacion", cmbAgrupacion.Text.Trim)
                            rptDocument.SetParameterValue("@USUARIO", gUSUARIO.Login.Trim)
                            frmVisor.ReporteLogon(rptDocument)
                            frmVisor.crvVisor.ReportSource = rptDocument

                            ' Any older file with the same name is deleted first, so the export
                            ' always writes a fresh file.
                            If IO.File.Exists(RutaPdf) Then
                                IO.File.Delete(RutaPdf)
                            End If
                            CLS_CrystalReports.ExportReportToPdf(rptDocument, RutaPdf)

                            If cmbModo.SelectedIndex = 2 Then


                                dtCUENTASEMAIL = CLS_TRABAJADOR.GetCuentasCorreoByTrabajador_(Trabajador.Trim)


                                If Not dtCUENTASEMAIL Is Nothing AndAlso dtCUENTASEMAIL.Rows.Count > 0 Then
                                    ' Only the first email row is used, and only when its address
                                    ' is not empty; otherwise the PDF is kept and no mail is sent.
                                    If dtCUENTASEMAIL.Rows(0)("CORREO_ELECTRONICO") <> String.Empty Then
                                        _nombre = dtCUENTASEMAIL.Rows(0)("NOMBRE")
                                        _correo = dtCUENTASEMAIL.Rows(0)("CORREO_ELECTRONICO")

                                        Dim correo As New MailMessage()
                                        Dim smtp As New SmtpClient()
                                        Dim adjunto As AttachmentBase = New Attachment(RutaPdf)

                                        smtp.Credentials = New System.Net.NetworkCredential(SmtpLogin.Trim, SmtpPass.Trim)
                                        smtp.Host = SmtpServer.Trim
                                        ' Under Option Strict Off, the port string is converted to
                                        ' an integer here; a non-numeric value throws and ends the
                                        ' loop through the outer Catch.
                                        smtp.Port = SmtpPort.Trim
                                        smtp.EnableSsl = SmtpSSL
                                        correo.To.Add(_correo)
                                        ' The sender is the administrator address from dbCONFIG99,
                                        ' with the fixed display name "Administrador Nomina".
                                        correo.From = New System.Net.Mail.MailAddress(AdminEmail, "Administrador Nomina", System.Text.Encoding.UTF8)
                                        correo.Subject = _Subject.Trim
                                        correo.SubjectEncoding = System.Text.Encoding.UTF8
                                        correo.Body = _Mensaje.Trim
                                        correo.Attachments.Add(adjunto)
                                        correo.BodyEncoding = System.Text.Encoding.UTF8
                                        correo.Priority = System.Net.Mail.MailPriority.Normal
                                        correo.IsBodyHtml = False

                                        ' Only SMTP errors are caught per worker, so one failed
                                        ' send is reported and the loop goes on to the next
                                        ' worker.
                                        Try
                                            smtp.Send(correo)
                                        Catch ex As SmtpException
                                            MessageBox.Show("No se envio correo de trabajador : " & Trabajador.Trim, "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                        End Try

                                        correo.Dispose()
                                        smtp.Dispose()
                                    End If
                                End If
                            End If
                            ' The document and viewer are closed and disposed on every pass, so
                            ' each worker uses a fresh report instance.
                            rptDocument.Close()
                            frmVisor.Close()
                            rptDocument.Dispose()
                            frmVisor.Dispose()
                        Next
                    Else
                        MessageBox.Show("No Existe el reporte : " & _RECIBO_ORIGINAL.Trim, "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If

                    sqlCONN.Close()
                    sqlCmd.Dispose()
                    sqlCONN.Dispose()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("IndividualPorPDF : " & ex.Message)
        Finally
            ' This message is in Finally, so it appears however the run ended, including when
            ' validation or SMTP setup stopped it.
            MessageBox.Show("Recibos PDF Generados." & Chr(13) & Chr(10) & Ruta.Trim, "Recibos PDF", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
            Label19.Visible = False
            pbarPDF.Visible = False
        End Try
    End Sub


    ''' <summary>
    ''' The output-path label, box and button show for every mode except 0, the on-screen mode.
    ''' </summary>
    Private Sub cmbModo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbModo.SelectedIndexChanged
        Label20.Visible = IIf(cmbModo.SelectedIndex = 0, False, True)
        txtRuta.Visible = IIf(cmbModo.SelectedIndex = 0, False, True)
        btnRuta.Visible = IIf(cmbModo.SelectedIndex = 0, False, True)
    End Sub

    ''' <summary>
    ''' Reads dbCONFIG99 through EstuderConnectionString and copies the first row with a non-empty
    ''' SmtpServer into the SMTP fields, then returns False with a message if the server, port,
    ''' login, password or admin address is still blank. SmtpSSL is not checked. If an exception
    ''' occurs, the function shows it and returns the default Boolean, False.
    ''' </summary>
    Private Function CargaConfigEmail() As Boolean
        Dim dt_Config As New DataTable
        Dim fblnCargar As Boolean = True
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Try
            Dim sql As String = "SELECT * FROM dbCONFIG99"
            cn = New SqlConnection(gCONFIG.EstuderConnectionString)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.Text
            cm.CommandText = sql
            da = New SqlDataAdapter(cm)
            da.Fill(dt_Config)
            If Not dt_Config Is Nothing AndAlso dt_Config.Rows.Count > 0 Then
                Dim rows() As DataRow = dt_Config.Select("SmtpServer <> ''")
                ' When no row qualifies, the fields keep whatever an earlier call or their initial
                ' empty values left, and the blank check below decides the result.
                If rows.Length > 0 Then
                    SmtpServer = rows(0)("SmtpServer")
                    SmtpPort = rows(0)("SmtpPort")
                    SmtpLogin = rows(0)("SmtpLogin")
                    SmtpPass = rows(0)("SmtpPass")
                    SmtpSSL = rows(0)("SmtpSSL")
                    AdminEmail = rows(0)("AdminEmail")
                End If
            End If
            cn.Close()
            cm.Dispose()
            dt_Config.Dispose()
            da.Dispose()
            cn.Dispose()

            If SmtpServer.Trim = String.Empty Or SmtpPort.Trim = String.Empty Or SmtpLogin.Trim = String.Empty Or SmtpPass.Trim = String.Empty Or AdminEmail.Trim = String.Empty Then
                fblnCargar = False
                MessageBox.Show("No esta Configurado Correctamente el Servicio SMTP.", "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            Return fblnCargar
        Catch ex As Exception
            MessageBox.Show("CargaConfigEmail : " & ex.Message)
        Finally
            cn.Close()
            cm.Dispose()
            dt_Config.Dispose()
            da.Dispose()
            cn.Dispose()
        End Try
    End Function

End Class
