' A form that lets the user narrow a list of workers for one payroll period and then prints a
' Crystal report for them. Changes to the combos and to the checked list call FiltraTrabajadores.
' It rebuilds the filter strings CadenaFiltro and CadenaFiltro2, loads the matching workers into
' dtgTrab2 (the set that will be printed) and leaves dtgTrab1 empty, to hold workers moved out
' with the transfer buttons. The lstconceptos options, the filter column and the column names
' substituted in btnAceptar_Click all depend on cmbAgrupacion's index 0 to 5, so those mappings
' must be kept in step. On accept, each row of dtgTrab2 goes to a stored procedure, a second
' procedure receives the period, the options and the rewritten filter, and the report opens in a
' modal viewer.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess
Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine

Public Class NR850015
    Private da As DataHelper
    ''' <summary>
    ''' Shared scratch table, overwritten by infoLstconceptos and by SelFechaPago. The list box
    ''' keeps its own reference to the table it was bound to, so reusing the field does not unbind
    ''' it.
    ''' </summary>
    Private dt As DataTable
    Private row As DataRow
    ''' <summary>
    ''' Periods of the selected payroll type, bound to cmbPeriodos. The period key is later read
    ''' back from cmbPeriodos.Text.
    ''' </summary>
    Private dtPERIODOS As DataTable

    ''' <summary>
    ''' lContinua stays False during Load so the SelectedIndexChanged events raised while the combos
    ''' are bound and preset skip the database refreshes. Load therefore reads the payment date of
    ''' the first period itself.
    ''' </summary>
    Dim lSeleccionado As Boolean = False
    ''' <summary>
    ''' Set True only once, near the end of Load, and never reset. The cmbAgrupacion, cmbNomina,
    ''' cmbPeriodos, cmbTipoPago, cmbTipoRecibo, cmbPersonal and cmbNominaCancelada handlers all
    ''' test it.
    ''' </summary>
    Dim lContinua As Boolean = False
    Private NomTabla As String
    ''' <summary>
    ''' Worker filter in the form "(T.col in (...)) AND (N.cve118 ...) AND (T.cve343 ...)".
    ''' FiltraTrabajadores builds it and btnAceptar_Click rewrites its first clause for the report
    ''' procedure.
    ''' </summary>
    Private CadenaFiltro As String
    ''' <summary>
    ''' Filter on importe and cancelada, passed only to GetTrabajadoresByPeriodo.
    ''' </summary>
    Private CadenaFiltro2 As String


    ''' <summary>
    ''' The order matters: grid styles first, then combo presets and data binding with lContinua
    ''' still False, then the explicit calls that the suppressed handlers would otherwise have made.
    ''' </summary>
    Private Sub NR850015_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetTableStyle1_()
        SetTableStyle2_()

        cmbTipoRecibo.SelectedIndex = 0
        cmbPersonal.SelectedIndex = 0
        cmbNominaCancelada.SelectedIndex = 0
        cmbMostrarDatos.SelectedIndex = 0

        ' Binding the data source can raise cmbNomina's SelectedIndexChanged, but with lContinua
        ' False the handler skips FiltraPeriodos, so Load calls it itself further down.
        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNomina()
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0

        cmbTipoPago.DataSource = CLS_CATALOGOS.GetCatalogoTiposPago2()
        cmbTipoPago.DisplayMember = "descripcion"
        cmbTipoPago.ValueMember = "descripcion"
        ' Presetting cmbAgrupacion can run its handler, which loads the company list; the explicit
        ' infoLstconceptos call below loads it either way.
        cmbAgrupacion.SelectedIndex = 0
        cmbTipoPago.SelectedIndex = 0
        cmbForma.SelectedIndex = 0

        infoLstconceptos("cve153", "txt204", "dbENC102")
        ' Every grouping option starts checked, so the first worker list covers all of them.
        lSeleccionado = True

        For i As Integer = 0 To lstconceptos.Items.Count - 1
            lstconceptos.SetItemChecked(i, lSeleccionado)
        Next

        If lSeleccionado Then
            btnSeleccionar.Text = "Deselecionar Todas las Opciones"
        Else
            btnSeleccionar.Text = "Selecionar Todas las Opciones"
        End If


        ' Runs before lContinua becomes True, so selecting the first period does not yet trigger
        ' the worker refresh.
        FiltraPeriodos()

        lContinua = True
        ' Both calls need cmbPeriodos to already hold a period, which FiltraPeriodos has just
        ' selected.
        FiltraTrabajadores()
        SelFechaPago()
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim repcon As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Try
            Dim Rsp As ReportDocument
            Dim strcve340 As String
            Dim strAgrupacion As String
            Dim strVerSaldos As String
            Dim strValesEspecie As String

            ' Proceeds only when at least one grouping option is checked; otherwise validaCampos_
            ' warns and moves focus to btnSeleccionar.
            If validaCampos_(0) = True Then
                strAgrupacion = cmbAgrupacion.Text.Trim
                strVerSaldos = IIf(chkVerSaldos.Checked = True, "S", "N")
                strValesEspecie = IIf(chkValesEspecie.Checked = True, "S", "N")

                ' Disabled while the procedures run and the viewer is open; the Finally block
                ' enables both again, including after an error.
                btnAceptar.Enabled = False
                btnCancelar.Enabled = False


                Dim strFiltro As String = CadenaFiltro
                ' Only the first clause of CadenaFiltro survives here, renamed to the column names
                ' the procedure expects.
                strFiltro = strFiltro.Replace("T.cve340", "CLAVE_COMPANIA")
                strFiltro = strFiltro.Replace("T.cve111", "CLAVE_SUCURSAL")
                strFiltro = strFiltro.Replace("T.cve329", "CLAVE_FACTOR")
                strFiltro = strFiltro.Replace("T.cve109", "CLAVE_DEPTO")
                strFiltro = strFiltro.Replace("T.cve342", "CLAVE_CENTRO")
                strFiltro = strFiltro.Replace("T.cve110", "CLAVE_PUESTO")
                strFiltro = strFiltro.Replace("N.cve118", "/")
                strFiltro = Mid(strFiltro, 1, InStr(strFiltro, "/") - 6)


                ' A dedicated connection on CONN_STRING_SIST; the Finally block closes and
                ' disposes it together with the command.
                repcon = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                repcon.Open()

                cmd = New SqlCommand
                cmd.Connection = repcon
                ' SqlCommand.CommandTimeout is in seconds.
                cmd.CommandTimeout = 30000

                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP0_"
                ' Called once with operation "C" and an empty worker key before the per-worker "I"
                ' calls below.
                cmd.Parameters.Add("@operacion", "C")
                cmd.Parameters.Add("@clave_trabajador", "")
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()

                ' Only rows still in the table bound to dtgTrab2 are sent, so workers moved back
                ' to dtgTrab1 are left out of the report.
                For Each Dr As DataRow In CType(dtgTrab2.DataSource, DataTable).Rows
                    strcve340 = Dr.Item("CLAVE_TRABAJADOR")

                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP0_"
                    cmd.Parameters.Add("@operacion", "I")
                    cmd.Parameters.Add("@clave_trabajador", strcve340)
                    cmd.ExecuteNonQuery()
                    cmd.Parameters.Clear()
                Next

                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP1_"
                ' The period key comes from the combo text and the payment date from dtpFechaPago;
                ' the remaining parameters are fixed values for this form.
                cmd.Parameters.Add("@periodo", cmbPeriodos.Text.Trim)                  '-- PERIODO
                cmd.Parameters.Add("@TIPREPORTE", "NOMINA")
                cmd.Parameters.Add("@FECHAPAGO", dtpFechaPago.Value)                    '-- FECHA DE PAGO
                cmd.Parameters.Add("@NOMINACAN", "* NOMINA CALCULADA *")
                cmd.Parameters.Add("@VERSALDOS", strVerSaldos.Trim)                     '-- VER SALDOS
                cmd.Parameters.Add("@VALESESPECIE", strValesEspecie.Trim)               '-- VALES EN ESPECIE
                cmd.Parameters.Add("@AGRUPACION", strAgrupacion.Trim)                   '-- AGRUPACION
                cmd.Parameters.Add("@FORMATO", "R")
                cmd.Parameters.Add("@OPERACION_ORIGEN", "N")
                cmd.Parameters.Add("@FIN_ACTIVO", 1)
                ' Both date bounds are today's date.
                cmd.Parameters.Add("@FECHA_I", Now.Date)
                cmd.Parameters.Add("@FECHA_F", Now.Date)
                ' Passes only the first character of the cmbMostrarDatos text.
                cmd.Parameters.Add("@VEREMPSUC", Mid(cmbMostrarDatos.Text.Trim, 1, 1))
                cmd.Parameters.Add("@FILTRORT", strFiltro.Trim)                         '-- EMPLEADOS
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()

                Cursor.Current = Cursors.WaitCursor
                ' cmbForma index 0 selects NR850016_R; any other index selects NR850015_R2.
                If cmbForma.SelectedIndex = 0 Then
                    Rsp = New LORVAVEX.NR850016_R
                Else
                    Rsp = New LORVAVEX.NR850015_R2
                End If

                ' Gives the report the grouping caption the user chose, e.g. the text of
                ' cmbAgrupacion's current item.
                Rsp.SetParameterValue("@CampoAgrupacion", cmbAgrupacion.Text.Trim)

                Dim f As CR_VISOR = New CR_VISOR
                ' The logon is applied before the document is assigned to the viewer.
                f.ReporteLogon(Rsp)
                f.crvVisor.ReportSource = Rsp
                ' ShowDialog blocks until the viewer closes, so the form and the report document
                ' are disposed only after the user has finished with it.
                f.ShowDialog()
                f.Dispose()
                Rsp.Close()
                Rsp.Dispose()
            End If

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " + ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
            If repcon IsNot Nothing Then repcon.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If repcon IsNot Nothing Then repcon.Dispose()
        End Try
    End Sub

    Private Sub NR850015_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control in tab order, as Tab does.
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Reloads lstconceptos from the table that matches the grouping index, checks every option
    ''' and, once Load has finished, refreshes the workers.
    ''' </summary>
    Private Sub cmbAgrupacion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAgrupacion.SelectedIndexChanged
        If sender Is cmbAgrupacion Then
            If cmbAgrupacion.SelectedIndex = 0 Then ' COMPAŇIA
                infoLstconceptos("cve153", "txt204", "dbENC102")
            ElseIf cmbAgrupacion.SelectedIndex = 1 Then ' SUCURSAL
                infoLstconceptos("cve16", "txt12", "dbENC7")
            ElseIf cmbAgrupacion.SelectedIndex = 2 Then ' DEPARTAMENTO
                infoLstconceptos("cve3", "txt2", "dbENC2")
            ElseIf cmbAgrupacion.SelectedIndex = 3 Then ' CENTRO COSTOS
                infoLstconceptos("cve1", "txt1", "dbENC1")
            ElseIf cmbAgrupacion.SelectedIndex = 4 Then ' PUESTO CONCEPTO
                infoLstconceptos("cve10", "txt6", "dbENC5")
            ElseIf cmbAgrupacion.SelectedIndex = 5 Then ' TIPO TRABAJADOR
                infoLstconceptos("cve6", "txt4", "dbENC4")
            End If

            ' Rebinding the list drops the previous checks, so the new grouping starts with every
            ' option checked and the caption offers to deselect.
            lSeleccionado = True
            btnSeleccionar.Text = "Selecionar Todas las Opciones"
            For i As Integer = 0 To lstconceptos.Items.Count - 1
                lstconceptos.SetItemChecked(i, lSeleccionado)
            Next

            If lSeleccionado Then
                btnSeleccionar.Text = "Deselecionar Todas las Opciones"
            Else
                btnSeleccionar.Text = "Selecionar Todas las Opciones"
            End If

            ' Skipped during Load, which refreshes the workers itself.
            If lContinua = True Then
                FiltraTrabajadores()
            End If
        End If
    End Sub

    ''' <summary>
    ''' lSeleccionado flips between checking and unchecking every option, and the caption offers the
    ''' opposite action; the worker list is refreshed afterwards.
    ''' </summary>
    Private Sub btnSeleccionar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccionar.Click
        lSeleccionado = Not lSeleccionado
        For i As Integer = 0 To lstconceptos.Items.Count - 1
            lstconceptos.SetItemChecked(i, lSeleccionado)
        Next

        If lSeleccionado Then
            btnSeleccionar.Text = "Deselecionar Todas las Opciones"
        Else
            btnSeleccionar.Text = "Selecionar Todas las Opciones"
        End If
        FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' Shows a hint in the status bar for the focused control.
    ''' </summary>
    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) _
                                            Handles cmbAgrupacion.GotFocus, lstconceptos.GotFocus, _
                                            btnSeleccionar.GotFocus, cmbTipoPago.GotFocus, btnAceptar.GotFocus


        If sender Is cmbAgrupacion Then
            sbpMensaje.Text = "Seleccione una Opción"
        ElseIf sender Is lstconceptos Then
            sbpMensaje.Text = "Seleccione una o varias Opciones"
        ElseIf sender Is btnSeleccionar Then
            sbpMensaje.Text = "Seleccionar o Deseleccionar todas las opciones"
        ElseIf sender Is cmbTipoPago Then
            sbpMensaje.Text = "Seleccione el Tipo de Pago a Consultar"
        ElseIf sender Is btnAceptar Then
            cadenaAyuda("", "", "(", ")", 1)
            sbpMensaje.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' opcion selects the wording of the warning: 0 for the report and any other value for the
    ''' worker help. Both cases return False and move focus to btnSeleccionar.
    ''' </summary>
    Private Function validaCampos_(ByVal opcion As Integer) As Boolean
        If (Me.lstconceptos.CheckedItems.Count <= 0) Then
            Me.btnSeleccionar.Focus()
            If opcion = 0 Then
                MessageBox.Show("Seleccione Concepto(s) a consultar", "Presione el botón para continuar", _
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                MessageBox.Show("Necesita seleccionar un Concepto(s) para la ayuda de Empleados", "Presione el botón para continuar", _
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Loads two columns from the given table, aliased Clave and Descripcion, so the list shows the
    ''' description and yields the key as SelectedValue.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clave As String, ByVal descripcion As String, ByVal tabla As String)
        dt = SqlHelper.ExecuteDatatable("select " & clave & " as Clave, " & descripcion & " as Descripcion from " & tabla, gCONFIG.CONN_STRING_BOOK)
        lstconceptos.DataSource = dt      'Los datos retornados a un dataTable
        lstconceptos.DisplayMember = "Descripcion"
        lstconceptos.ValueMember = "Clave"
    End Function

    ''' <summary>
    ''' Example: with campo "dbENC77.cve340", "(" and ")" and the options '01' and '02' checked, it
    ''' returns "dbENC77.cve340 in ('01','02') And ".
    ''' </summary>
    Public Function armaCadenaSQL(ByVal campo As String, ByVal charini As String, ByVal charfin As String) As String
        Dim n As Integer, codigo As String, arma As String = campo & " in " & charini

        With lstconceptos.CheckedItems
            For n = 0 To .Count - 1
                ' A checked item is the bound row; selecting it makes SelectedValue return its
                ' Clave. As a side effect, the list's selection ends on the last checked item.
                lstconceptos.SelectedItem = .Item(n)
                arma &= "'" & lstconceptos.SelectedValue.ToString.Trim.Replace("'", "''") & "',"
            Next
        End With
        ' Removes the trailing comma left by the loop.
        arma = Mid(arma, 1, Len(arma) - 1)
        arma &= charfin & " And "
        Return arma
    End Function

    ''' <summary>
    ''' Picks the dbENC77 column for the current grouping index, builds the IN list through
    ''' armaCadenaSQL and removes its trailing " And ". opcion 1 uses the key column.
    ''' </summary>
    Public Function cadenaAyuda(ByVal char1 As String, ByVal char2 As String, _
                                ByVal char3 As String, ByVal char4 As String, _
                                ByVal opcion As Integer) As String
        Dim nIndex As Integer, tipoconcepto As Integer, arma As String
        Dim campocve As String, campotxt As String
        'Arma la cadena para un filtro SQL
        If cmbAgrupacion.SelectedIndex = 0 Then ' COMPAŇIA
            campocve = "dbENC77.cve340"
            campotxt = ""
        ElseIf cmbAgrupacion.SelectedIndex = 1 Then ' SUCURSAL
            campocve = "dbENC77.cve111"
            campotxt = ""
        ElseIf cmbAgrupacion.SelectedIndex = 2 Then ' DEPARTAMENTO
            campocve = "dbENC77.cve109"
            campotxt = ""
        ElseIf cmbAgrupacion.SelectedIndex = 3 Then ' CENTRO COSTOS
            campocve = "dbENC77.cve342"
            campotxt = ""
        ElseIf cmbAgrupacion.SelectedIndex = 4 Then ' PUESTO CONCEPTO
            campocve = "dbENC77.cve110"
            campotxt = ""
        ElseIf cmbAgrupacion.SelectedIndex = 5 Then ' TIPO TRABAJADOR
            campocve = "dbENC77.cve329"
            campotxt = ""
        End If

        If opcion = 1 Then
            arma = armaCadenaSQL(char1 + campocve + char2, char3, char4)
        Else
            arma = armaCadenaSQL(char1 + campotxt + char2, char3, char4)
        End If
        ' " And " is five characters, so "dbENC77.cve340 in ('01') And " becomes "dbENC77.cve340
        ' in ('01')".
        arma = Mid(arma, 1, Len(arma) - 5)

        Return arma
    End Function

    ''' <summary>
    ''' After Load, a new payroll type reloads its periods. Selecting the first period then raises
    ''' cmbPeriodos' handler, which refreshes the workers and the payment date.
    ''' </summary>
    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        If lContinua = True Then
            FiltraPeriodos()
        End If
    End Sub

    ''' <summary>
    ''' A new period changes both the worker list and the payment date.
    ''' </summary>
    Private Sub cmbPeriodos_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPeriodos.SelectedIndexChanged
        If lContinua = True Then
            FiltraTrabajadores()
            SelFechaPago()
        End If
    End Sub

    ''' <summary>
    ''' The payment-type filter lives in CadenaFiltro, so the workers are fetched again.
    ''' </summary>
    Private Sub cmbTipoPago_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoPago.SelectedIndexChanged
        If lContinua = True Then
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' The receipt-type choice lives in CadenaFiltro2 and requires a new fetch.
    ''' </summary>
    Private Sub cmbTipoRecibo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoRecibo.SelectedIndexChanged
        If lContinua = True Then
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' The cmbPersonal choice adds or removes the T.cve343 clause in CadenaFiltro.
    ''' </summary>
    Private Sub cmbPersonal_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPersonal.SelectedIndexChanged
        If lContinua = True Then
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' The cancelled-payroll choice adds a cancelada clause to CadenaFiltro2.
    ''' </summary>
    Private Sub cmbNominaCancelada_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNominaCancelada.SelectedIndexChanged
        If lContinua = True Then
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' Option checks take effect only when the list loses focus, or through btnSeleccionar and
    ''' cmbAgrupacion. Checking alone does not refresh the workers.
    ''' </summary>
    Private Sub lstconceptos_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstconceptos.LostFocus
        FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' Fetches the periods of the selected payroll type and binds them by CLAVE_PERIODO.
    ''' </summary>
    Private Sub FiltraPeriodos()
        dtPERIODOS = CLS_PERIODO.GetPeriodosByTipoNomina(cmbNomina.SelectedValue)

        cmbPeriodos.DataSource = dtPERIODOS
        cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
        ' With no periods, nothing is selected and cmbPeriodos.Text stays empty for the later
        ' queries.
        If cmbPeriodos.Items.Count > 0 Then cmbPeriodos.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Rebuilds both filter strings from the current controls, fetches the matching workers for the
    ''' period and resets both grids, which discards any earlier manual moves.
    ''' </summary>
    Private Sub FiltraTrabajadores()
        Dim dtV As DataTable
        Dim dt As DataTable

        Dim strAgrupador As String

        If cmbAgrupacion.SelectedIndex = 0 Then ' COMPAŇIA
            strAgrupador = "T.cve340"
        ElseIf cmbAgrupacion.SelectedIndex = 1 Then ' SUCURSAL
            strAgrupador = "T.cve111"
        ElseIf cmbAgrupacion.SelectedIndex = 2 Then ' DEPARTAMENTO
            strAgrupador = "T.cve109"
        ElseIf cmbAgrupacion.SelectedIndex = 3 Then ' CENTRO COSTOS
            strAgrupador = "T.cve342"
        ElseIf cmbAgrupacion.SelectedIndex = 4 Then ' PUESTO CONCEPTO
            strAgrupador = "T.cve110"
        ElseIf cmbAgrupacion.SelectedIndex = 5 Then ' TIPO TRABAJADOR
            strAgrupador = "T.cve329"
        End If

        Dim cic As CheckedListBox.CheckedItemCollection
        cic = lstconceptos.CheckedItems

        If cic.Count > 0 Then
            CadenaFiltro = "(" & strAgrupador & " in ("
            Dim nValue1 As Integer
            Dim varValue1 As String
            For nValue1 = 0 To cic.Count - 1
                lstconceptos.SelectedItem = cic.Item(nValue1)
                varValue1 = lstconceptos.SelectedValue.ToString.Trim
                ' Single quotes inside a key are doubled so they stay inside the SQL literal.
                CadenaFiltro &= "'" & varValue1.Replace("'", "''") & "'"
                If nValue1 < cic.Count - 1 Then
                    CadenaFiltro &= ","
                End If
            Next

            CadenaFiltro &= "))"
        Else
            ' With nothing checked, the list holds only the empty string, so only workers whose
            ' key in that column is empty can match.
            CadenaFiltro = "(" & strAgrupador & " in ('')" & ")"
        End If



        If cmbTipoPago.SelectedIndex = 0 Then
            CadenaFiltro &= " AND (N.cve118 <> 'TODOS')"
        Else
            CadenaFiltro &= " AND (N.cve118 = '" & cmbTipoPago.Text.Trim.Replace("'", "''") & "')"
        End If

        ' cmbPersonal index 2 adds no clause, so both T.cve343 values pass.
        If cmbPersonal.SelectedIndex = 0 Then
            CadenaFiltro &= " AND (T.cve343 = 'SI') "
        ElseIf cmbPersonal.SelectedIndex = 1 Then
            CadenaFiltro &= " AND (T.cve343 = 'NO') "
        ElseIf cmbPersonal.SelectedIndex = 2 Then
            CadenaFiltro &= " "
        End If

        ' Index 0 accepts any non-null importe, index 1 only non-zero and index 2 only zero.
        If cmbTipoRecibo.SelectedIndex = 0 Then
            CadenaFiltro2 = " ((importe <> 0) or (importe = 0))"
        ElseIf cmbTipoRecibo.SelectedIndex = 1 Then
            CadenaFiltro2 = " (importe <> 0) "
        ElseIf cmbTipoRecibo.SelectedIndex = 2 Then
            CadenaFiltro2 = " (importe = 0) "
        End If

        ' Any index other than 0 or 1 adds no cancelada clause.
        If cmbNominaCancelada.SelectedIndex = 0 Then
            CadenaFiltro2 &= " and (cancelada = 'NO') "
        ElseIf cmbNominaCancelada.SelectedIndex = 1 Then
            CadenaFiltro2 &= " and (cancelada = 'SI') "
        End If

        dtV = CLS_CATALOGOS.GetTrabajadoresByPeriodo(cmbPeriodos.Text.Trim, CadenaFiltro, CadenaFiltro2, "N", 0, Now.Date, Now.Date, "", "", "N")
        dtV.DefaultView.Sort = "CLAVE_TRABAJADOR"
        dtV.DefaultView.AllowNew = False

        ' Clone copies the columns but no rows, so dtgTrab1 starts empty while every fetched
        ' worker sits in dtgTrab2. Both tables share one schema, which lets ImportRow move rows
        ' between them.
        dt = dtV.Clone
        dt.DefaultView.Sort = "CLAVE_TRABAJADOR"
        dt.DefaultView.AllowNew = False

        dtgTrab1.DataSource = dt
        dtgTrab2.DataSource = dtV
        Label3.Text = "Empleados: " & dtV.Rows.Count
        ' Runs after every refresh, so the warning can appear again each time a filter changes on
        ' the same period.
        ValidaCalculo()
    End Sub

    ''' <summary>
    ''' Both grids show only CLAVE_TRABAJADOR, 92 pixels wide and read-only. They rely on a first
    ''' table style being present in TableStyles, and if it is missing the message box reports the
    ''' error.
    ''' </summary>
    Private Sub SetTableStyle1_()
        Try
            Dim TextCol As DataGridTextBoxColumn
            Dim tStyle As DataGridTableStyle = dtgTrab1.TableStyles(0)

            TextCol = New DataGridTextBoxColumn
            With TextCol
                .MappingName = "CLAVE_TRABAJADOR"
                .HeaderText = "Trabajador"
                .Alignment = HorizontalAlignment.Left
                .Width = 92
                .NullText = ""
            End With
            tStyle.GridColumnStyles.Add(TextCol)

            tStyle.ReadOnly = True
            tStyle.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle1_ : " + ex.Message)
        End Try
    End Sub

    Private Sub SetTableStyle2_()
        Try
            Dim TextCol As DataGridTextBoxColumn
            Dim tStyle As DataGridTableStyle = dtgTrab2.TableStyles(0)

            TextCol = New DataGridTextBoxColumn
            With TextCol
                .MappingName = "CLAVE_TRABAJADOR"
                .HeaderText = "Trabajador"
                .Alignment = HorizontalAlignment.Left
                .Width = 92
                .NullText = ""
            End With
            tStyle.GridColumnStyles.Add(TextCol)

            tStyle.ReadOnly = True
            tStyle.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the current row of dtgTrab1 into dtgTrab2. The row is copied into the other table
    ''' before it is removed from its own.
    ''' </summary>
    Private Sub btnCargaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaUno.Click
        Try
            Dim dt_Listado As DataTable
            Dim dt_ListadoA As DataTable
            Dim Contador As Integer
            Dim row As DataRow

            dt_Listado = CType(dtgTrab1.DataSource, DataTable)
            dt_ListadoA = CType(dtgTrab2.DataSource, DataTable)

            If dt_Listado IsNot Nothing Then
                If dt_Listado.Rows.Count > 0 Then
                    row = CType(Me.dtgTrab1.BindingContext.Item(dtgTrab1.DataSource, dtgTrab1.DataMember).Current, DataRowView).Row  'obtener valores seleccionados
                    dt_ListadoA.ImportRow(row)
                    dt_Listado.Rows.Remove(row)

                    ' Clears any txtClave filter so the whole available list shows again.
                    dt_Listado.DefaultView.RowFilter = ""
                End If
            End If

            ' Clearing the text raises txtClave_TextChanged, which sets the filter to "like '%'"
            ' and so matches every key.
            txtClave.Text = ""
            Label3.Text = "Empleados: " & dt_ListadoA.Rows.Count
        Catch ex As Exception
            MessageBox.Show("btnCargaUno_Click : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The reverse move: the current row of dtgTrab2 goes back to dtgTrab1, and the label shows the
    ''' new count for dtgTrab2.
    ''' </summary>
    Private Sub btnQuitaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaUno.Click
        Try
            Dim dt_Listado As DataTable
            Dim dt_ListadoA As DataTable
            Dim Contador As Integer
            Dim row As DataRow

            dt_Listado = CType(dtgTrab1.DataSource, DataTable)
            dt_ListadoA = CType(dtgTrab2.DataSource, DataTable)

            If dt_ListadoA IsNot Nothing Then
                If dt_ListadoA.Rows.Count > 0 Then
                    row = CType(Me.dtgTrab1.BindingContext.Item(dtgTrab2.DataSource, dtgTrab2.DataMember).Current, DataRowView).Row  'obtener valores seleccionados
                    dt_Listado.ImportRow(row)
                    dt_ListadoA.Rows.Remove(row)
                End If
            End If

            Label3.Text = "Empleados: " & dt_ListadoA.Rows.Count
        Catch ex As Exception
            MessageBox.Show("btnQuitaUno_Click : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves every row of dtgTrab2 back to dtgTrab1, one current row at a time.
    ''' </summary>
    Private Sub btnQuitaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaTodos.Click
        Try
            Dim dt_Listado As DataTable
            Dim dt_ListadoA As DataTable
            Dim Contador As Integer
            Dim row As DataRow

            dt_Listado = CType(dtgTrab1.DataSource, DataTable)
            dt_ListadoA = CType(dtgTrab2.DataSource, DataTable)

            ' The upper bound is evaluated once, so 3 rows give 3 passes. Each removal makes
            ' another row current, and the next pass moves that one.
            For Contador = 1 To dt_ListadoA.Rows.Count
                If dt_ListadoA IsNot Nothing Then
                    If dt_ListadoA.Rows.Count > 0 Then
                        row = CType(Me.dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember).Current, DataRowView).Row  'obtener valores seleccionados
                        dt_Listado.ImportRow(row)
                        dt_ListadoA.Rows.Remove(row)
                    End If
                End If
            Next
            Label3.Text = "Empleados: " & dt_ListadoA.Rows.Count
        Catch ex As Exception
            MessageBox.Show("btnQuitaTodos_Click : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves every row of dtgTrab1 into dtgTrab2, one current row at a time.
    ''' </summary>
    Private Sub btnCargaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaTodos.Click
        Try
            Dim dt_Listado As DataTable
            Dim dt_ListadoA As DataTable
            Dim Contador As Integer
            Dim row As DataRow

            dt_Listado = CType(dtgTrab1.DataSource, DataTable)
            dt_ListadoA = CType(dtgTrab2.DataSource, DataTable)

            For Contador = 1 To dt_Listado.Rows.Count
                If dt_Listado IsNot Nothing Then
                    If dt_Listado.Rows.Count > 0 Then
                        row = CType(Me.dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember).Current, DataRowView).Row 'obtener valores seleccionados
                        dt_ListadoA.ImportRow(row)
                        dt_Listado.Rows.Remove(row)

                        ' After the first move the filter is cleared, so later passes take the
                        ' current row from the full list. The pass count comes from Rows.Count,
                        ' which ignores the filter.
                        dt_Listado.DefaultView.RowFilter = ""
                    End If
                End If
            Next

            Label3.Text = "Empleados: " & dt_ListadoA.Rows.Count
        Catch ex As Exception
            MessageBox.Show("btnCargaUno_Click : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Filters dtgTrab1 to keys that start with the typed text, e.g. "12" matches "120" and "1234".
    ''' </summary>
    Private Sub txtClave_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
        Try
            Dim dt_Listado As DataTable
            dt_Listado = CType(dtgTrab1.DataSource, DataTable)
            dt_Listado.DefaultView.RowFilter = "CLAVE_TRABAJADOR like '" & Me.txtClave.Text & "%'"
            If dt_Listado.DefaultView.Count > 0 Then
                ' Selects the first visible row so that btnCargaUno moves that worker.
                Me.dtgTrab1.Select(0)
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_TextChanged : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the payment date of the period shown in cmbPeriodos from the first row returned and
    ''' puts it into dtpFechaPago, where btnAceptar_Click reads it.
    ''' </summary>
    Private Sub SelFechaPago()

        dt = SqlHelper.ExecuteDatatable("select fha65 as fecha_pago from dbDET46 where (cve64 = '" & cmbPeriodos.Text.Trim.Replace("'", "''") & "')", gCONFIG.CONN_STRING_BOOK)
        dtpFechaPago.Value = CDate(dt.Rows(0).Item("FECHA_PAGO"))

    End Sub

    ''' <summary>
    ''' Enables btnAceptar only when GetCalculoPendienteByPeriodo returns True for the payroll type
    ''' and period. On False it disables the button and shows a stop message.
    ''' </summary>
    Private Sub ValidaCalculo()
        Dim bEstatus As Boolean = CLS_CATALOGOS.GetCalculoPendienteByPeriodo(cmbNomina.SelectedValue, cmbPeriodos.Text.Trim, "")

        If bEstatus = False Then
            btnAceptar.Enabled = False
            MessageBox.Show("En este periodo existen conceptos sin calcular" & vbCrLf & _
                            "debe realizar un calculo general o individual", "Proceso Abortado", _
                            MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Else
            btnAceptar.Enabled = True
        End If
    End Sub

End Class
