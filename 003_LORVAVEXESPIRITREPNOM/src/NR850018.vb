' Builds and prints payroll or settlement receipts for a set of workers picked on screen. On load
' the form takes its mode from Operacion_Origen and fills the receipt catalog and the user's
' companies. FiltraPorEmpresa then reloads every grouping catalog, and FiltraTrabajadores builds
' an SQL filter string from the checked grouping values and the combo boxes and loads the matching
' workers into the second grid. The user moves workers between the two grids. btnAceptar writes
' the workers left in the second grid to an auxiliary table through a stored procedure, runs a
' second procedure that prepares the report data using the saved filter, and shows a Crystal
' report loaded from the configured file. The lContinua flag keeps the change handlers idle until
' the first company load has finished.
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.IO

Public Class NR850018
    Inherits System.Windows.Forms.Form

    Private da As DataHelper
    Private dt As DataTable
    Private row As DataRow
    ''' <summary>
    ''' Each catalog table below is reloaded by FiltraPorEmpresa for the selected company and bound
    ''' to lstconceptos by the grouping handler, so they all reflect the same company.
    ''' </summary>
    Private dtPERIODOS As DataTable
    Private dtCOMPANIAS As DataTable
    Private dtCOMPANIAS2 As DataTable
    Private dtSUCURSALES As DataTable
    Private dtTIPOTRABAJADOR As DataTable
    Private dtDEPARTAMENTOS As DataTable
    Private dtCENTROCOSTO As DataTable
    Private dtPUESTO As DataTable
    Private dtDIVISIONES As DataTable
    Private dtCATRECIBOS As DataTable
    Private dtSUPERVISORES As DataTable

    ''' <summary>
    ''' True when the last bulk action checked every entry in lstconceptos; btnSeleccionar flips it
    ''' and its caption follows it.
    ''' </summary>
    Private lSeleccionado As Boolean = False
    ''' <summary>
    ''' Stays False until the first successful FiltraPorEmpresa in the load handler, so the
    ''' SelectedIndexChanged handlers fired while combos are being bound and defaulted do not
    ''' refilter against half-loaded data.
    ''' </summary>
    Private lContinua As Boolean = False
    Dim NomTabla As String
    ''' <summary>
    ''' Filter built by FiltraTrabajadores with the T., DV., u. and N. column prefixes; btnAceptar
    ''' copies it into CadenaFiltro and rewrites it, so FiltraTrabajadores must have run before
    ''' printing.
    ''' </summary>
    Dim CadenaFiltroOriginal As String
    Dim CadenaFiltro As String
    ''' <summary>
    ''' Condition on importe and cancelada, passed to the worker query along with CadenaFiltro but
    ''' not to the report procedure.
    ''' </summary>
    Dim CadenaFiltro2 As String
    Dim DTRecibos As DataTable
    Dim rows() As DataRow
    ''' <summary>
    ''' Path of the report file, taken from txt30 of the selected receipt catalog row; an empty
    ''' value blocks filtering and printing.
    ''' </summary>
    Dim _RECIBO_ORIGINAL As String
    Dim _RECIBO_COPIA As String
    ''' <summary>
    ''' Key of the company selected in cmbEmpresa, passed to every catalog, period and worker query.
    ''' </summary>
    Dim FiltroEmpresa As String
    Dim _Operacion_Origen As String
    ''' <summary>
    ''' Must be set before the form loads: "N" gives payroll mode, and any other value, including
    ''' Nothing, gives settlement mode with the settlement panel shown.
    ''' </summary>
    Public Property Operacion_Origen() As String
        Get
            Return _Operacion_Origen
        End Get
        Set(ByVal value As String)
            _Operacion_Origen = value
        End Set
    End Property

    Dim _tipreporte As String
    Dim _CVE_RECIBO_ As String

    ''' <summary>
    ''' Information type from the INFORMACION column of the receipt catalog, mapped from "0", "1"
    ''' and "2" to "N", "P" and "S" by TomaValoresCatalogoRecibos.
    ''' </summary>
    Dim _INFO_RECIBO_ As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The grid column styles are added first so both grids show CLAVE_TRABAJADOR before any data
    ''' is bound.
    ''' </summary>
    Private Sub NR850018_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetTableStyle1_()
        SetTableStyle2_()

        If Operacion_Origen = "N" Then
            _tipreporte = "NOMINA"
            Me.Label4.Text = "RECIBOS DE NOMINA"
            Me.pnlFiniquitos.Visible = False
        Else
            _tipreporte = "FINIQUITO"
            Me.Label4.Text = "RECIBOS DE FINIQUITOS"
            Me.pnlFiniquitos.Visible = True
        End If

        ' Each option combo starts at its first entry; the filter builders read these
        ' SelectedIndex values, so the indexes must keep matching the branches there.
        cmbEstadoFin.SelectedIndex = 0
        cmbTipoRecibo.SelectedIndex = 0
        cmbPersonal.SelectedIndex = 0
        cmbNominaCancelada.SelectedIndex = 0
        cmbMostrarDatos.SelectedIndex = 0

        ' When the receipt catalog is empty the user's companies are never loaded, and the form
        ' stays disabled with an error.
        dtCATRECIBOS = CLS_CATALOGOS.GetCatalogoRecibos("*")

        If (Not dtCATRECIBOS Is Nothing) AndAlso dtCATRECIBOS.Rows.Count > 0 Then

            Me.cmbCatRecibos.DataSource = dtCATRECIBOS
            Me.cmbCatRecibos.DisplayMember = "txt29"
            Me.cmbCatRecibos.ValueMember = "cve40"
            Me.cmbCatRecibos.SelectedIndex = 0

            ' Only companies returned for the logged-in user are offered; if there are none, the
            ' form is disabled with no message.
            dtCOMPANIAS2 = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
            If (Not dtCOMPANIAS2 Is Nothing) AndAlso dtCOMPANIAS2.Rows.Count > 0 Then
                cmbEmpresa.Enabled = True
                Me.cmbEmpresa.DataSource = dtCOMPANIAS2
                Me.cmbEmpresa.DisplayMember = "nombre_compania"
                Me.cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                Me.cmbEmpresa.SelectedIndex = 0
                habilitades(True)
                ' lContinua is still False here, so the handlers raised while FiltraPorEmpresa
                ' sets combo indexes do nothing and FiltraPorEmpresa alone loads periods, workers
                ' and payment date; only afterwards do change handlers refilter.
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
    ''' Enables or disables every selection and action control at once; btnCancelar is not touched,
    ''' so the user can always close the form.
    ''' </summary>
    Private Sub habilitades(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor

        Me.cmbNomina.Enabled = Valor
        Me.cmbPeriodos.Enabled = Valor
        Me.dtpFechaPago.Enabled = Valor
        Me.cmbPersonal.Enabled = Valor
        Me.cmbAgrupacion.Enabled = Valor
        Me.btnSeleccionar.Enabled = Valor
        Me.cmbTipoRecibo.Enabled = Valor
        Me.cmbTipoPago.Enabled = Valor
        Me.cmbNominaCancelada.Enabled = Valor
        Me.chkVerSaldos.Enabled = Valor
        Me.chkValesEspecie.Enabled = Valor
        Me.cmbMostrarDatos.Enabled = Valor

        Me.txtClave.Enabled = Valor
        Me.btnCargaTodos.Enabled = Valor
        Me.btnCargaUno.Enabled = Valor
        Me.btnQuitaUno.Enabled = Valor
        Me.btnQuitaTodos.Enabled = Valor
        Me.btnAceptar.Enabled = Valor
        Me.cmbCatRecibos.Enabled = Valor
        Me.lstconceptos.Enabled = Valor

    End Sub
    ''' <summary>
    ''' The print path has three steps on two separate connections: reset and refill the user's
    ''' auxiliary worker table, run the procedure that prepares the report data, then load and show
    ''' the report.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim Rpt As ReportDocument
        Dim visor As CR_VISOR
        Dim conne As SqlConnection
        Dim comandi As SqlCommand
        Try
            Dim strAgrupacion As String
            Dim PagaImportesCero As String
            Dim PagaValesEspecie As String

            ' With option 0, an empty check list shows the "select concepts" message and nothing
            ' is printed.
            If validaCampos_(0) Then

                strAgrupacion = cmbAgrupacion.Text.Trim ' La denominación de cada agrupación
                ' The two check boxes become the "S"/"N" flags expected by the report procedure.
                PagaImportesCero = IIf(chkVerSaldos.Checked, "S", "N")
                PagaValesEspecie = IIf(chkValesEspecie.Checked, "S", "N")

                ' Both buttons are disabled while the procedures run and are re-enabled in the
                ' Finally block, whatever the outcome.
                Me.btnAceptar.Enabled = False
                Me.btnCancelar.Enabled = False

                ' Starts from the saved filter each time, so repeated prints do not apply the
                ' renames twice.
                CadenaFiltro = CadenaFiltroOriginal

                ' The prefixed column names used by the worker query become the column names used
                ' by the report procedure, for example "(T.cve111 in ('S01'))" becomes
                ' "(CLAVE_SUCURSAL in ('S01'))".
                CadenaFiltro = CadenaFiltro.Replace("T.cve340", "CLAVE_COMPANIA")
                CadenaFiltro = CadenaFiltro.Replace("T.cve111", "CLAVE_SUCURSAL")
                CadenaFiltro = CadenaFiltro.Replace("T.cve329", "CLAVE_FACTOR")
                CadenaFiltro = CadenaFiltro.Replace("T.cve109", "CLAVE_DEPTO")
                CadenaFiltro = CadenaFiltro.Replace("T.cve342", "CLAVE_CENTRO")
                CadenaFiltro = CadenaFiltro.Replace("T.cve110", "CLAVE_PUESTO")
                CadenaFiltro = CadenaFiltro.Replace("DV.CLAVE", "CLAVE_DIVISION")
                CadenaFiltro = CadenaFiltro.Replace("u.clave_jefe", "CLAVE_SUPERVISOR")

                ' The N.cve118 column is replaced by a "/" marker so the next step can find where
                ' the payment-type condition starts.
                CadenaFiltro = CadenaFiltro.Replace("N.cve118", "/")

                CadenaFiltro = Mid$(CadenaFiltro, 1, InStr(CadenaFiltro, "/") - 6)

                ''''''''''''''''''''''''''''''''''''''''''''''
                'LLeno la Nueva Tabla de Trabajadores
                ''''''''''''''''''''''''''''''''''''''''''''
                conne = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                conne.Open()
                comandi = New SqlCommand
                comandi.Connection = conne
                ' CommandTimeout is in seconds, so the long-running procedures are given a very
                ' large limit.
                comandi.CommandTimeout = 30000

                'Borro la tabla de Trabajadores Auxiliares
                comandi.CommandType = CommandType.StoredProcedure
                ' Operation "C" with an empty worker key empties the user's auxiliary worker table
                ' before it is refilled, so workers from an earlier print do not carry over.
                comandi.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP0_"
                comandi.Parameters.Add("@operacion", "C")
                comandi.Parameters.Add("@clave_trabajador", "")
                comandi.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
                comandi.ExecuteNonQuery()
                ' Parameters are cleared after each call because the same command object is
                ' reused, and adding the same names again would fail.
                comandi.Parameters.Clear()


                Dim clave_Trabajador As String

                'Lleno Trabajadores Auxiliares
                For Each fila As DataRow In CType(dtgTrab2.DataSource, DataTable).Rows
                    clave_Trabajador = CType(fila("CLAVE_TRABAJADOR"), String)

                    comandi.CommandType = CommandType.StoredProcedure
                    comandi.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP0_"
                    comandi.Parameters.Add("@operacion", "I")
                    comandi.Parameters.Add("@clave_trabajador", clave_Trabajador)
                    comandi.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
                    comandi.ExecuteNonQuery()
                    comandi.Parameters.Clear()
                Next

                conne.Close()
                comandi.Dispose()
                conne.Dispose()


                Dim _cveNom As String = cmbNomina.SelectedValue
                ''''''''''''''''''''''''''''''''''''''''''''''
                'Llamo al Store para Llenar la Tabla Temporal
                ''''''''''''''''''''''''''''''''''''''''''''''
                conne = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                conne.Open()
                comandi = New SqlCommand
                comandi.Connection = conne
                comandi.CommandTimeout = 30000
                comandi.CommandType = CommandType.StoredProcedure
                comandi.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP1_"

                ' The period, the date range, the company, the payroll type and the renamed
                ' grouping filter must match what FiltraTrabajadores used, otherwise the report
                ' data and the listed workers can differ.
                comandi.Parameters.Add("@periodo", cmbPeriodos.Text.Trim)
                comandi.Parameters.Add("@TIPREPORTE", _tipreporte.Trim)
                comandi.Parameters.Add("@FECHAPAGO", dtpFechaPago.Value)
                ' The canceled-payroll and group parameters are passed as fixed values here; the
                ' cancelada choice from cmbNominaCancelada only affects the on-screen worker list
                ' through CadenaFiltro2.
                comandi.Parameters.Add("@NOMINACAN", "* NOMINA CALCULADA *")
                comandi.Parameters.Add("@VERSALDOS", PagaImportesCero.Trim)
                comandi.Parameters.Add("@VALESESPECIE", PagaValesEspecie.Trim)
                comandi.Parameters.Add("@AGRUPACION", strAgrupacion.Trim)
                comandi.Parameters.Add("@FORMATO", "R")
                comandi.Parameters.Add("@OPERACION_ORIGEN", Operacion_Origen.Trim)
                ' The report procedure receives the SelectedIndex values of the end-status and
                ' receipt-type combos, not their text, so reordering their items changes what is
                ' sent.
                comandi.Parameters.Add("@FIN_ACTIVO", cmbEstadoFin.SelectedIndex)
                comandi.Parameters.Add("@FECHA_I", dtpdel.Value)
                comandi.Parameters.Add("@FECHA_F", dtpAl.Value)
                comandi.Parameters.Add("@VEREMPSUC", cmbMostrarDatos.SelectedIndex.ToString)
                comandi.Parameters.Add("@FILTRORT", CadenaFiltro.Trim)
                comandi.Parameters.Add("@CVEEMPRESA", FiltroEmpresa.Trim)
                comandi.Parameters.Add("@VERIMPORTES", cmbTipoRecibo.SelectedIndex)
                comandi.Parameters.Add("@TIPONOMINA", _cveNom.Trim)
                comandi.Parameters.Add("@TIPOINFORMACION", _INFO_RECIBO_.Trim)
                comandi.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
                comandi.Parameters.Add("@CVEGRUPO", "*")
                comandi.ExecuteNonQuery()
                comandi.Parameters.Clear()
                conne.Close()
                comandi.Dispose()
                conne.Dispose()


                Cursor.Current = Cursors.WaitCursor

                Rpt = New ReportDocument
                visor = New CR_VISOR

                'Si existe el reporte original
                If File.Exists(_RECIBO_ORIGINAL) Then

                    ' OpenReportByTempCopy loads a temporary copy of the report file, so the file
                    ' itself is not kept open while the viewer runs.
                    Rpt.Load(_RECIBO_ORIGINAL, CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)

                    ' The report receives the grouping name and the login, which match the values
                    ' sent to the report procedure.
                    Rpt.SetParameterValue("@CampoAgrupacion", cmbAgrupacion.Text.Trim)
                    Rpt.SetParameterValue("@USUARIO", gUSUARIO.Login.Trim)

                    ' The viewer form sets the database logon on the report before it is bound and
                    ' shown modally; the report is only released once the dialog closes.
                    visor.ReporteLogon(Rpt)
                    visor.crvVisor.ReportSource = Rpt


                    visor.ShowDialog()
                Else
                    ' A missing report file only shows this message; the stored procedures have
                    ' already run by this point.
                    MessageBox.Show("No Existe el reporte : " & _RECIBO_ORIGINAL.Trim, "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            ' The Finally block releases the viewer, the report and any connection or command left
            ' open if an exception interrupted the steps above.
            If visor IsNot Nothing Then visor.Dispose()
            If Rpt IsNot Nothing Then Rpt.Dispose()
            Cursor.Current = Cursors.Default
            Me.btnAceptar.Enabled = True
            Me.btnCancelar.Enabled = True

            If conne IsNot Nothing Then conne.Close()
            If comandi IsNot Nothing Then comandi.Dispose()
            If conne IsNot Nothing Then conne.Dispose()
        End Try

    End Sub

    Private Sub NR850018_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control as Tab would.
        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Rebinds lstconceptos to the catalog for the chosen grouping, using that catalog's display
    ''' and key columns, and then checks every entry, so a new grouping starts with all of its
    ''' values selected.
    ''' </summary>
    Private Sub cmbAgrupacion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAgrupacion.SelectedIndexChanged

        If sender Is Me.cmbAgrupacion Then
            If cmbAgrupacion.SelectedIndex = 0 Then ' Empresa 
                infoLstconceptos2(lstconceptos, dtCOMPANIAS, "txt204", "cve153")
            ElseIf cmbAgrupacion.SelectedIndex = 1 Then ' Sucursal
                infoLstconceptos2(lstconceptos, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")
            ElseIf cmbAgrupacion.SelectedIndex = 2 Then ' Departamentos
                infoLstconceptos2(lstconceptos, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            ElseIf cmbAgrupacion.SelectedIndex = 3 Then ' Centro Costo
                infoLstconceptos2(lstconceptos, dtCENTROCOSTO, "txt1", "cve1")
            ElseIf cmbAgrupacion.SelectedIndex = 4 Then ' Divisiones
                infoLstconceptos2(lstconceptos, dtDIVISIONES, "DESCRIPCION", "CLAVE")
            ElseIf cmbAgrupacion.SelectedIndex = 5 Then ' Puesto
                infoLstconceptos2(lstconceptos, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            ElseIf cmbAgrupacion.SelectedIndex = 6 Then ' Tipo Trabajador
                infoLstconceptos2(lstconceptos, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")
            ElseIf cmbAgrupacion.SelectedIndex = 7 Then ' Supervisor
                infoLstconceptos2(lstconceptos, dtSUPERVISORES, "Nombre", "clave_trabajador")
            End If

            ' Forcing lSeleccionado to True keeps btnSeleccionar in step with the list that has
            ' just been checked in full.
            lSeleccionado = True
            Me.btnSeleccionar.Text = "Selecionar Todas las Opciones"
            For i As Integer = 0 To lstconceptos.Items.Count - 1
                lstconceptos.SetItemChecked(i, lSeleccionado)
            Next
            If lSeleccionado = True Then
                Me.btnSeleccionar.Text = "Deselecionar Todas las Opciones"
            Else
                Me.btnSeleccionar.Text = "Selecionar Todas las Opciones"
            End If
            ' Refilters only after the load has finished; during load FiltraPorEmpresa does the
            ' filtering itself.
            If lContinua Then
                FiltraTrabajadores()
            End If

        End If
    End Sub

    Private Sub btnSeleccionar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccionar.Click
        ' Toggles between checking and unchecking every entry, then refilters so the worker grids
        ' follow the new selection.
        lSeleccionado = Not (lSeleccionado)
        For i As Integer = 0 To lstconceptos.Items.Count - 1
            lstconceptos.SetItemChecked(i, lSeleccionado)
        Next
        If lSeleccionado = True Then
            Me.btnSeleccionar.Text = "Deselecionar Todas las Opciones"
        Else
            Me.btnSeleccionar.Text = "Selecionar Todas las Opciones"
        End If
        FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' Shows a hint in the status bar for the control that took focus.
    ''' </summary>
    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAgrupacion.GotFocus, btnAceptar.GotFocus, btnSeleccionar.GotFocus, lstconceptos.GotFocus, cmbTipoPago.GotFocus

        If sender Is Me.cmbAgrupacion Then
            sbpMensaje.Text = "Seleccione una Opción"
        ElseIf sender Is Me.lstconceptos Then
            sbpMensaje.Text = "Seleccione una o varias Opciones"
        ElseIf sender Is Me.btnSeleccionar Then
            sbpMensaje.Text = "Seleccionar o Deseleccionar todas las opciones"
        ElseIf sender Is Me.cmbTipoPago Then
            sbpMensaje.Text = "Seleccione el Tipo de Pago a Consultar"
        ElseIf sender Is Me.btnAceptar Then
            ' The help string is built from the checked entries for its side effect on
            ' lstconceptos selection; the returned value is not used here.
            cadenaAyuda("", "", "(", ")", 1)
            sbpMensaje.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Returns False and moves focus to btnSeleccionar when nothing is checked; opcion 0 selects
    ''' the message used before printing, and any other value selects the message about employee
    ''' help.
    ''' </summary>
    Private Function validaCampos_(ByVal opcion As Integer) As Boolean
        If lstconceptos.CheckedItems.Count <= 0 Then
            btnSeleccionar.Focus()

            If opcion = 0 Then
                MessageBox.Show("Seleccione Concepto(s) a consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                MessageBox.Show("Necesita seleccionar un Concepto(s) para la ayuda de Empleados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Runs a query built from the given column and table names on the CONN_STRING_BOOK connection
    ''' and binds the result to lstconceptos with the aliases Clave and Descripcion; the names are
    ''' joined into the SQL text as they are given.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clave As String, ByVal descripcion As String, ByVal tabla As String)
        dt = SqlHelper.ExecuteDatatable("select " + clave + " as Clave, " + descripcion + " as Descripcion from " + tabla, gCONFIG.CONN_STRING_BOOK)
        lstconceptos.DataSource = dt
        lstconceptos.DisplayMember = "Descripcion"
        lstconceptos.ValueMember = "Clave"
    End Function

    ''' <summary>
    ''' DataSource is set before DisplayMember and ValueMember, so the list shows the new table's
    ''' columns as soon as the members are assigned.
    ''' </summary>
    Public Function infoLstconceptos2(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function

    ''' <summary>
    ''' Builds "campo in &lt;charini&gt;'v1','v2'&lt;charfin&gt; And " from the checked entries; the
    ''' last character is cut to drop the final comma. For campo "dbENC77.cve340", charini "(" and
    ''' charfin ")" with A and B checked the result is "dbENC77.cve340 in ('A','B') And ". Each
    ''' checked item is made the selected item in turn to read its value, so afterwards the list's
    ''' selection rests on the last checked entry.
    ''' </summary>
    Public Function armaCadenaSQL(ByVal campo As String, ByVal charini As String, ByVal charfin As String) As String
        Dim SQLString As String
        Dim col As CheckedListBox.CheckedItemCollection

        SQLString = campo & " in " & charini

        col = lstconceptos.CheckedItems

        For i As Integer = 0 To col.Count - 1
            lstconceptos.SelectedItem = col(i)
            SQLString = SQLString & "'" & lstconceptos.SelectedValue.ToString.Trim & "',"
        Next
        SQLString = Mid(SQLString, 1, Len(SQLString) - 1)
        SQLString = SQLString & charfin & " And "

        Return SQLString
    End Function

    ''' <summary>
    ''' Picks the column for the current grouping, wraps it in char1 and char2, and builds the IN
    ''' list through armaCadenaSQL. Groupings 6 and 7 have no branch, and no branch sets a name
    ''' column for opcion other than 1.
    ''' </summary>
    Public Function cadenaAyuda(ByVal char1 As String, ByVal char2 As String, ByVal char3 As String, ByVal char4 As String, ByVal opcion As Integer) As String
        Dim SQL As String

        Dim FILTRO_CVE As String
        Dim FILTRO_NOM As String

        If cmbAgrupacion.SelectedIndex = 0 Then
            FILTRO_CVE = "dbENC77.cve340"
            FILTRO_NOM = ""

        ElseIf cmbAgrupacion.SelectedIndex = 1 Then
            FILTRO_CVE = "dbENC77.cve111"
            FILTRO_NOM = ""

        ElseIf cmbAgrupacion.SelectedIndex = 2 Then
            FILTRO_CVE = "dbENC77.cve109"
            FILTRO_NOM = ""

        ElseIf cmbAgrupacion.SelectedIndex = 3 Then
            FILTRO_CVE = "dbENC77.cve342"
            FILTRO_NOM = ""

        ElseIf cmbAgrupacion.SelectedIndex = 4 Then
            FILTRO_CVE = "dbENC77.cve110"
            FILTRO_NOM = ""

        ElseIf cmbAgrupacion.SelectedIndex = 5 Then
            FILTRO_CVE = "dbENC77.cve329"
            FILTRO_NOM = ""

        End If

        If opcion = 1 Then
            SQL = armaCadenaSQL(char1 & FILTRO_CVE & char2, char3, char4)
        Else
            SQL = armaCadenaSQL(char1 & FILTRO_NOM & char2, char3, char4)
        End If


        ' Removes the trailing " And " (five characters) that armaCadenaSQL appends, so
        ' "dbENC77.cve340 in ('A','B') And " becomes "dbENC77.cve340 in ('A','B')".
        SQL = Mid(SQL, 1, Len(SQL) - 5)
        Return SQL
    End Function

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' A new company reloads every company-dependent catalog and list; during load lContinua is
        ' False and the load handler calls FiltraPorEmpresa directly.
        If lContinua Then
            FiltraPorEmpresa()
        End If
    End Sub
    ''' <summary>
    ''' Leaving either date picker refilters workers, since the date range is part of the worker
    ''' query.
    ''' </summary>
    Private Sub dtpdel_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpAl.LostFocus, dtpdel.LostFocus
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    Private Sub cmbEstadoFin_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEstadoFin.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        ' A new payroll type changes the available periods, so periods are reloaded first; the
        ' worker filter and the payment date both read cmbPeriodos.Text.
        If lContinua Then
            FiltraPeriodos()
            FiltraTrabajadores()
            SelFechaPago()
        End If
    End Sub

    Private Sub cmbPeriodos_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPeriodos.SelectedIndexChanged
        ' A new period changes both the workers listed and the payment date shown.
        If lContinua Then
            FiltraTrabajadores()
            SelFechaPago()
        End If
    End Sub

    Private Sub cmbTipoPago_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTipoPago.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    Private Sub cmbTipoRecibo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTipoRecibo.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    Private Sub cmbPersonal_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPersonal.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    Private Sub cmbNominaCancelada_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNominaCancelada.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other handlers this one is not guarded by lContinua, so leaving the list always
    ''' refilters, even before the load has finished.
    ''' </summary>
    Private Sub lstconceptos_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstconceptos.LostFocus
        FiltraTrabajadores()
    End Sub

    Private Sub FiltraPeriodos()
        ' Periods depend on both the payroll type and the company, and the list shows only their
        ' key.
        dtPERIODOS = CLS_PERIODO.GetPeriodosByTipoNominaEmpresa(cmbNomina.SelectedValue, FiltroEmpresa.Trim)
        cmbPeriodos.DataSource = dtPERIODOS
        cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
        ' With no periods, the list is left without a selection.
        If (Not dtPERIODOS Is Nothing) AndAlso dtPERIODOS.Rows.Count > 0 Then cmbPeriodos.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Resets both grids and the count, reloads the selected receipt configuration, and, only when
    ''' a report path exists, builds CadenaFiltro and CadenaFiltro2 from the on-screen choices,
    ''' loads the matching workers into the second grid and gives the first grid an empty copy with
    ''' the same columns. Every worker found therefore starts as selected for printing.
    ''' </summary>
    Private Sub FiltraTrabajadores()
        Dim dtaux As DataTable = Nothing
        Dim dt As DataTable = Nothing

        dtgTrab1.DataSource = dtaux
        dtgTrab2.DataSource = dt

        Label3.Text = "Empleados: " & "0"
        Me.btnAceptar.Enabled = True

        ' Must come first: it sets _RECIBO_ORIGINAL and _INFO_RECIBO_, which decide whether
        ' filtering happens at all and are passed to the worker query.
        TomaValoresCatalogoRecibos()

        If _RECIBO_ORIGINAL.Trim <> "" Then
            Dim i As Integer
            Dim FILTRO_CVE As String

            ' Each grouping index maps to the column its checked values are compared with; the
            ' order must match the branches in the grouping handler and the renames in btnAceptar.
            If cmbAgrupacion.SelectedIndex = 0 Then 'empresa
                FILTRO_CVE = "T.cve340"
            ElseIf cmbAgrupacion.SelectedIndex = 1 Then 'sucursal
                FILTRO_CVE = "T.cve111"
            ElseIf cmbAgrupacion.SelectedIndex = 2 Then 'agrup = Departamentos                
                FILTRO_CVE = "T.cve109"
            ElseIf cmbAgrupacion.SelectedIndex = 3 Then 'agrup = Centro Costos
                FILTRO_CVE = "T.cve342"
            ElseIf cmbAgrupacion.SelectedIndex = 4 Then 'agrup = Divisiones
                FILTRO_CVE = "DV.CLAVE"
            ElseIf cmbAgrupacion.SelectedIndex = 5 Then 'agrup = puestos
                FILTRO_CVE = "T.cve110"
            ElseIf cmbAgrupacion.SelectedIndex = 6 Then 'agrup = Tipo Trabajador
                FILTRO_CVE = "T.cve329"
            ElseIf cmbAgrupacion.SelectedIndex = 7 Then 'agrup = Supervisor
                FILTRO_CVE = "u.clave_jefe"
            End If

            Dim col As CheckedListBox.CheckedItemCollection
            col = lstconceptos.CheckedItems
            ' Checked values are quoted with single quotes doubled. For sucursal with S01 and S02
            ' checked the filter is "(T.cve111 in ('S01','S02'))"; with nothing checked it becomes
            ' "(T.cve111 in (''))", which still forms valid SQL.
            If col.Count > 0 Then
                CadenaFiltro = "(" & FILTRO_CVE & " in ("
                Dim valorSTR As String
                For i = 0 To col.Count - 1
                    ' Reading a checked item's value means selecting it first, so the list's
                    ' selection moves to the last checked entry.
                    lstconceptos.SelectedItem = col(i)
                    valorSTR = lstconceptos.SelectedValue.ToString.Trim.Replace("'", "''")
                    CadenaFiltro = CadenaFiltro & "'" & valorSTR & "'"
                    If i < col.Count - 1 Then CadenaFiltro = CadenaFiltro & ","
                Next
                CadenaFiltro = CadenaFiltro & "))"
            Else
                CadenaFiltro = "(" & FILTRO_CVE & " in ('')" & ")"
            End If


            ' The payment-type condition must directly follow the grouping condition, because
            ' btnAceptar cuts the filter at the " AND (" in front of N.cve118.
            If cmbTipoPago.SelectedIndex = 0 Then
                CadenaFiltro = CadenaFiltro & " AND (N.cve118 <> 'TODOS')"
            Else
                CadenaFiltro = CadenaFiltro & " AND (N.cve118 = '" & cmbTipoPago.Text.Trim.Replace("'", "''") & "')"
            End If


            If Operacion_Origen = "N" Then
                If cmbPersonal.SelectedIndex = 0 Then 'activo = si
                    CadenaFiltro = CadenaFiltro & " AND (T.cve343 = 'SI') "
                ElseIf cmbPersonal.SelectedIndex = 1 Then 'activo = no
                    CadenaFiltro = CadenaFiltro & " AND (T.cve343 = 'NO') "
                ElseIf cmbPersonal.SelectedIndex = 2 Then 'ambos
                    CadenaFiltro = CadenaFiltro & " "
                End If

            End If

            ' Saved here so btnAceptar reuses exactly the filter behind the workers on screen.
            CadenaFiltroOriginal = CadenaFiltro

            ' Index 0 matches every importe value, and 1, 2 and 3 keep positive, zero and negative
            ' amounts.
            If cmbTipoRecibo.SelectedIndex = 0 Then
                CadenaFiltro2 = " ((importe <> 0) or (importe = 0)) "
            ElseIf cmbTipoRecibo.SelectedIndex = 1 Then
                CadenaFiltro2 = " (importe > 0) "
            ElseIf cmbTipoRecibo.SelectedIndex = 2 Then
                CadenaFiltro2 = " (importe = 0) "
            ElseIf cmbTipoRecibo.SelectedIndex = 3 Then
                CadenaFiltro2 = " (importe < 0) "
            End If

            ' Only indexes 0 and 1 add a cancelada condition; any other index leaves it out.
            If cmbNominaCancelada.SelectedIndex = 0 Then
                CadenaFiltro2 = CadenaFiltro2 & " and (cancelada = 'NO') "
            ElseIf cmbNominaCancelada.SelectedIndex = 1 Then
                CadenaFiltro2 = CadenaFiltro2 & " and (cancelada = 'SI') "
            End If


            'Obtiene listado de trabajadores
            dt = CLS_CATALOGOS.GetTrabajadoresByPeriodoCatRec(cmbPeriodos.Text.Trim, CadenaFiltro, CadenaFiltro2, Operacion_Origen.Trim, cmbEstadoFin.SelectedIndex, dtpdel.Value, dtpAl.Value, FiltroEmpresa.Trim, cmbNomina.SelectedValue, _INFO_RECIBO_.Trim)
            dt.DefaultView.Sort = "CLAVE_TRABAJADOR"
            dt.DefaultView.AllowNew = False

            ' Clone copies the columns but no rows, so the first grid starts empty and rows can be
            ' moved between the two tables with matching columns.
            dtaux = dt.Clone
            dtaux.DefaultView.Sort = "CLAVE_TRABAJADOR"
            dtaux.DefaultView.AllowNew = False

            dtgTrab1.DataSource = dtaux
            dtgTrab2.DataSource = dt

            Label3.Text = "Empleados: " & dt.Rows.Count

            If (dt IsNot Nothing) AndAlso dt.Rows.Count > 0 Then
                btnAceptar.Enabled = True
            End If

            ' In payroll mode the period is also checked for calculation status, which can disable
            ' btnAceptar again.
            If Operacion_Origen = "N" Then
                ValidaCalculo()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Adds the single CLAVE_TRABAJADOR column to the first table style of the first grid and makes
    ''' it read-only without row headers; it expects the designer to have created that table style.
    ''' </summary>
    Private Sub SetTableStyle1_()
        Try
            Dim dgstyle As DataGridTableStyle
            Dim columna As DataGridTextBoxColumn

            dgstyle = dtgTrab1.TableStyles.Item(0)

            columna = New DataGridTextBoxColumn
            columna.MappingName = "CLAVE_TRABAJADOR"
            columna.HeaderText = "Trabajador"
            columna.Alignment = HorizontalAlignment.Left
            columna.Width = 92
            columna.NullText = ""
            dgstyle.GridColumnStyles.Add(columna)

            dgstyle.ReadOnly = True
            dgstyle.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle1_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same layout as SetTableStyle1_, applied to the second grid.
    ''' </summary>
    Private Sub SetTableStyle2_()
        Try
            Dim dgstyle As DataGridTableStyle
            Dim columna As DataGridTextBoxColumn

            dgstyle = dtgTrab2.TableStyles.Item(0)

            columna = New DataGridTextBoxColumn
            columna.MappingName = "CLAVE_TRABAJADOR"
            columna.HeaderText = "Trabajador"
            columna.Alignment = HorizontalAlignment.Left
            columna.Width = 92
            columna.NullText = ""
            dgstyle.GridColumnStyles.Add(columna)

            dgstyle.ReadOnly = True
            dgstyle.RowHeadersVisible = False

        Catch ex As Exception

            MessageBox.Show("SetTableStyle2_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the current row of the first grid to the second: ImportRow copies it into the other
    ''' table, then it is removed from its own table. The search text and the row filter are cleared
    ''' so the whole list shows again.
    ''' </summary>
    Private Sub btnCargaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaUno.Click
        Try
            Dim tablaUno As DataTable = dtgTrab1.DataSource
            Dim tablaDos As DataTable = dtgTrab2.DataSource
            Dim row As DataRow
            Dim bindingManager As BindingManagerBase

            If (Not tablaUno Is Nothing) AndAlso (tablaUno.Rows.Count > 0) Then
                bindingManager = Me.dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                row = CType(bindingManager.Current, DataRowView).Row
                tablaDos.ImportRow(row)
                tablaUno.Rows.Remove(row)
                tablaUno.DefaultView.RowFilter = ""
            End If

            txtClave.Text = ""

            Label3.Text = "Empleados: " & tablaDos.Rows.Count

        Catch ex As Exception
            MessageBox.Show("btnCargaUno_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the current row of the second grid back to the first. The count shown is always the
    ''' second grid's, that is the workers that will be printed.
    ''' </summary>
    Private Sub btnQuitaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaUno.Click
        Try

            Dim tablaUno As DataTable = dtgTrab1.DataSource
            Dim tablaDos As DataTable = dtgTrab2.DataSource
            Dim row As DataRow
            Dim bindingManager As BindingManagerBase

            If (Not tablaDos Is Nothing) AndAlso (tablaDos.Rows.Count > 0) Then
                bindingManager = Me.dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)
                row = CType(bindingManager.Current, DataRowView).Row
                tablaUno.ImportRow(row)
                tablaDos.Rows.Remove(row)
            End If

            Label3.Text = "Empleados: " & tablaDos.Rows.Count

        Catch ex As Exception
            MessageBox.Show("btnQuitaUno_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnQuitaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaTodos.Click
        Try

            Dim tablaUno As DataTable = dtgTrab1.DataSource
            Dim tablaDos As DataTable = dtgTrab2.DataSource
            Dim row As DataRow
            Dim bindingManager As BindingManagerBase

            ' The upper bound is evaluated once, so the loop runs as many times as there were rows
            ' at the start, each pass moving whichever row is current.
            For i As Integer = 1 To tablaDos.Rows.Count

                If (Not tablaDos Is Nothing) AndAlso (tablaDos.Rows.Count > 0) Then
                    bindingManager = Me.dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)
                    row = CType(bindingManager.Current, DataRowView).Row
                    tablaUno.ImportRow(row)
                    tablaDos.Rows.Remove(row)
                End If
            Next

            Label3.Text = "Empleados: " & tablaDos.Rows.Count

        Catch ex As Exception
            MessageBox.Show("btnQuitaTodos_Click : " & ex.Message)
        End Try

    End Sub

    Private Sub btnCargaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaTodos.Click
        Try
            Dim tablaUno As DataTable = dtgTrab1.DataSource
            Dim tablaDos As DataTable = dtgTrab2.DataSource
            Dim row As DataRow
            Dim bindingManager As BindingManagerBase

            ' Each pass moves the current row; clearing the row filter on the first pass makes
            ' rows hidden by the search text reachable too.
            For i As Integer = 1 To tablaUno.Rows.Count
                If (Not tablaUno Is Nothing) AndAlso (tablaUno.Rows.Count > 0) Then
                    bindingManager = Me.dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                    row = CType(bindingManager.Current, DataRowView).Row
                    tablaDos.ImportRow(row)
                    tablaUno.Rows.Remove(row)
                    tablaUno.DefaultView.RowFilter = ""
                End If
            Next

            Label3.Text = "Empleados: " & tablaDos.Rows.Count

        Catch ex As Exception
            MessageBox.Show("btnCargaUno_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Filters the first grid to keys starting with the typed text, with quotes doubled, and
    ''' selects the first visible row so btnCargaUno moves that match.
    ''' </summary>
    Private Sub txtClave_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
        Try
            Dim tablaUno As DataTable = dtgTrab1.DataSource

            tablaUno.DefaultView.RowFilter = "CLAVE_TRABAJADOR like '" & txtClave.Text.Replace("'", "''") & "%'"
            If tablaUno.DefaultView.Count > 0 Then
                Me.dtgTrab1.Select(0)
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_TextChanged : " & ex.Message)
        End Try
    End Sub

    Private Sub SelFechaPago()
        ' Reads the payment date of the period shown in cmbPeriodos from the CONN_STRING_BOOK
        ' database.
        dt = SqlHelper.ExecuteDatatable("select fha65 as fecha_pago from dbDET46 where (cve64 = '" & cmbPeriodos.Text.Trim.Replace("'", "''") & "')", gCONFIG.CONN_STRING_BOOK)
        ' DataRow column lookup ignores case, so the alias fecha_pago is found. If the period has
        ' no row, the payment date is left as it is.
        If dt.Rows.Count > 0 Then Me.dtpFechaPago.Value = dt.Rows(0)("FECHA_PAGO")
    End Sub

    ''' <summary>
    ''' When GetCalculoPendienteByPeriodo returns False for the payroll type, period and company,
    ''' printing is blocked with a message; otherwise btnAceptar is enabled.
    ''' </summary>
    Private Sub ValidaCalculo()
        If Not (CLS_CATALOGOS.GetCalculoPendienteByPeriodo(cmbNomina.SelectedValue, cmbPeriodos.Text.Trim, FiltroEmpresa.Trim)) Then
            btnAceptar.Enabled = False
            MessageBox.Show("En este periodo existen conceptos sin calcular" & vbNewLine & "debe realizar un calculo general o individual", "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        Else
            btnAceptar.Enabled = True
        End If
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Disposing the form closes it.
        Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Clears the receipt fields, then takes the first row of the selected receipt catalog entry
    ''' whose txt30 is not empty. Without such a row all three fields stay empty and
    ''' FiltraTrabajadores skips filtering.
    ''' </summary>
    Private Sub TomaValoresCatalogoRecibos()
        _RECIBO_ORIGINAL = ""
        _CVE_RECIBO_ = ""
        _INFO_RECIBO_ = ""

        DTRecibos = CLS_CATALOGOS.GetCatalogoRecibos(cmbCatRecibos.SelectedValue)

        rows = DTRecibos.Select("txt30 <> ''")

        If rows.Length > 0 Then
            _RECIBO_ORIGINAL = Trim(rows(0)("txt30"))
            _CVE_RECIBO_ = Trim(rows(0)("cve40"))
            _INFO_RECIBO_ = Trim(rows(0)("INFORMACION"))
            ' Catalog codes "0", "1" and "2" become "N", "P" and "S"; any other value is passed on
            ' unchanged.
            If (_INFO_RECIBO_ = "0") Then
                _INFO_RECIBO_ = "N"
            ElseIf (_INFO_RECIBO_ = "1") Then
                _INFO_RECIBO_ = "P"
            ElseIf (_INFO_RECIBO_ = "2") Then
                _INFO_RECIBO_ = "S"
            End If

            If _RECIBO_ORIGINAL.Trim = "" Then
                MessageBox.Show("No existe ruta de recibo configurado", "Recibos", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                btnAceptar.Enabled = False
            Else
                btnAceptar.Enabled = True
            End If
        Else
            MessageBox.Show("No existen recibos configurados", "Recibos", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            btnAceptar.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Reloads everything that depends on the company: the grouping catalogs, the payroll types and
    ''' payment types, then resets the grouping to company with all entries checked, and finally
    ''' loads periods, workers and the payment date in that order, because workers and date both
    ''' read the selected period.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        FiltroEmpresa = cmbEmpresa.SelectedValue


        'Volver a Cargar los catalogos
        dtCOMPANIAS = CLS_CATALOGOS.GetCatEmpresas(FiltroEmpresa.Trim)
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
        ' Once lContinua is True, setting these indexes can raise the change handlers, which
        ' refilter before the steps below repeat the work.
        cmbNomina.SelectedIndex = 0

        cmbTipoPago.DataSource = CLS_CATALOGOS.GetCatalogoTiposPago2()
        cmbTipoPago.DisplayMember = "descripcion"
        cmbTipoPago.ValueMember = "descripcion"

        cmbAgrupacion.SelectedIndex = 0
        cmbTipoPago.SelectedIndex = 0

        ' The grouping list is bound to the companies here as well, because setting the grouping
        ' index to 0 raises no change event when it is already 0.
        infoLstconceptos2(lstconceptos, dtCOMPANIAS, "txt204", "cve153")
        lSeleccionado = True

        For i As Integer = 0 To lstconceptos.Items.Count - 1
            lstconceptos.SetItemChecked(i, lSeleccionado)
        Next
        If lSeleccionado = True Then
            Me.btnSeleccionar.Text = "Deselecionar Todas las Opciones"
        Else
            Me.btnSeleccionar.Text = "Selecionar Todas las Opciones"
        End If

        FiltraPeriodos()
        FiltraTrabajadores()
        SelFechaPago()
    End Sub

    ''' <summary>
    ''' A different receipt configuration changes the report path and information type, so workers
    ''' are reloaded.
    ''' </summary>
    Private Sub cmbCatRecibos_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbCatRecibos.SelectedIndexChanged
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

End Class
