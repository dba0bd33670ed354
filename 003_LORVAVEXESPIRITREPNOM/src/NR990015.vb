' A form that selects a company, exercise, payroll type, period and set of branches, then either
' loads receipt UUIDs from ReciboNet project databases into a temporary relation table or queries
' UUIDs, showing the outcome in an NR990016 dialog. Loading runs SetCatalogosGenerales_, which
' calls FiltraPorEmpresa, which in turn runs FiltraPeriodos and then ValidaCalculo. The lContinua
' flag keeps the change handlers from refiltering until that first load has finished. btnAceptar
' dispatches on the cmbOperacion index: 0 synchronizes "TIMBRADOS", 1 runs Consultar, and 2
' synchronizes "CANCELADOS". Checked branches are passed as a parenthesized list of quoted keys.
Imports MinetraLogic.REPNOM_BUSSINESS
Imports LORVAVEX.PROCNASA.VB
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.ZALBENO.REPNOM.CLS_CATALOGOS
Imports LORVAVEX.ESPIRIT.REPRH.CLS_PERIODO
Imports LORVAVEX.ESPIRIT
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Public Class NR990015
    Dim da As PROCNASA.DataAccess.DataHelper
    Dim row As DataRow
    Dim lCancelar As Boolean = False

    Dim dt As DataTable
    Dim dtPERIODOS As DataTable
    Dim dtCOMPANIAS2 As DataTable
    Dim dtSUCURSALES As DataTable
    ''' <summary>
    ''' Selected company key, set by FiltraPorEmpresa and read by FiltraPeriodos, ValidaCalculo,
    ''' Poliza, Consultar and Sincronizar, so FiltraPorEmpresa must run before any of them.
    ''' </summary>
    Dim FiltroEmpresa As String
    ''' <summary>
    ''' Stays False while the combos are first bound, so their SelectedIndexChanged handlers do
    ''' nothing during load; it becomes True only after a company list with rows has been fully
    ''' filtered.
    ''' </summary>
    Dim lContinua As Boolean = False

    Dim dtEJERCICIOS As DataTable
    Public cmbOpcionSeleccionada As String = ""
    Private Sub NR990015_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales_()
    End Sub

    ''' <summary>
    ''' Sets default selections and binds the companies allowed for the logged-in user; with no
    ''' companies the inputs are disabled and lContinua stays False, so later combo changes never
    ''' refilter.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()
        ' Index 0 is the receipt type for which ValidaCalculo checks pending calculations and for
        ' which the settlement panel stays hidden.
        cmbRecibos.SelectedIndex = 0
        dtpFechaIni.Value = Now.Date
        dtpFechaFin.Value = Now.Date

        cmbOperacion.SelectedIndex = 0
        cmbUUID.SelectedIndex = 0

        dtCOMPANIAS2 = GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim())

        If Not dtCOMPANIAS2 Is Nothing AndAlso dtCOMPANIAS2.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS2
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"

            ' FiltraPorEmpresa reads SelectedValue, so a company must be selected before it is
            ' called.
            cmbEmpresa.SelectedIndex = 0

            HabilitaDesa(True)
            FiltraPorEmpresa()
            lContinua = True
        Else
            HabilitaDesa(False)
        End If
    End Sub
    ''' <summary>
    ''' Order matters: exercises and payroll types are bound before FiltraPeriodos reads their
    ''' selected values, and ValidaCalculo runs last because it reads the period text that
    ''' FiltraPeriodos sets.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        FiltroEmpresa = cmbEmpresa.SelectedValue

        'Ejercicios
        dtEJERCICIOS = GetEjerciciosAcumuladosEmpresa(FiltroEmpresa.Trim())

        cmbEjercicio.DataSource = dtEJERCICIOS
        cmbEjercicio.DisplayMember = "ejercicio"
        cmbEjercicio.ValueMember = "ejercicio"

        'SUCURSALES
        dtSUCURSALES = GetCatalogoSucursalesUUID(gUSUARIO.Login, FiltroEmpresa)
        ' Branch keys come from CLAVE_SUCURSAL, which later code reads through SelectedValue; the
        ' same table is searched again in Sincronizar for the project id.
        infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        'Tipos de RN Sucursal
        cmbNomina.DataSource = GetCatalogoTiposNominaPfl(gUSUARIO.Login, FiltroEmpresa)
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"

        ' The profile is expected to return at least one payroll type, since index 0 must exist
        ' for this assignment.
        cmbNomina.SelectedIndex = 0

        ' Every branch starts checked, so operations cover all branches unless the user unchecks
        ' some.
        CheckListItems_(chkSucursales)

        'Filtro de Recibo
        FiltraPeriodos()

        'VALIDAMOS PARA QUE NO SINCRONICE SI NO EXISTE UN CALCULO GENERAL
        ValidaCalculo()
    End Sub
    ''' <summary>
    ''' Reloads the closed, stamped periods for the current company, payroll type and exercise, and
    ''' enables the period combo and btnAceptar only when some exist.
    ''' </summary>
    Private Sub FiltraPeriodos()

        dtPERIODOS = Nothing
        ' Clearing the binding first means an empty result leaves the combo empty instead of still
        ' showing the previous selection's periods.
        cmbPeriodos.DataSource = Nothing

        dtPERIODOS = GetFrecuenciasPeriodosCerradosTimbradoByEjercicio(FiltroEmpresa.Trim(), cmbNomina.SelectedValue, cmbEjercicio.SelectedValue)


        cmbPeriodos.Enabled = IIf(dtPERIODOS IsNot Nothing AndAlso dtPERIODOS.Rows.Count > 0, True, False)
        btnAceptar.Enabled = IIf(dtPERIODOS IsNot Nothing AndAlso dtPERIODOS.Rows.Count > 0, True, False)


        If dtPERIODOS IsNot Nothing AndAlso dtPERIODOS.Rows.Count > 0 Then
            cmbPeriodos.DataSource = dtPERIODOS
            ' No ValueMember is set, so the rest of the form uses cmbPeriodos.Text as the period
            ' key.
            cmbPeriodos.DisplayMember = "PERIODO"

            cmbPeriodos.SelectedIndex = 0

        End If
    End Sub

    ''' <summary>
    ''' Applies only to receipt type index 0: a False result from GetCalculoPendienteByPeriodo
    ''' disables btnAceptar and shows the error, while True re-enables it. Other receipt types keep
    ''' whatever state FiltraPeriodos set.
    ''' </summary>
    Private Sub ValidaCalculo()

        If cmbRecibos.SelectedIndex = 0 Then
            If GetCalculoPendienteByPeriodo(cmbNomina.SelectedValue, cmbPeriodos.Text.Trim(), FiltroEmpresa.Trim()) = False Then
                btnAceptar.Enabled = False
                MessageBox.Show("En este periodo existen conceptos sin calcular" & vbNewLine &
                                "debe realizar un calculo general o individual", "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            Else
                btnAceptar.Enabled = True
            End If
        End If
    End Sub


    Private Sub NR990015_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control the same way Tab does.
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    Private Sub btnAceptar_Click_1(sender As Object, e As EventArgs) Handles btnAceptar.Click
        ' Disabled while the operation runs so a second click cannot start it again; it is
        ' re-enabled afterwards whatever the outcome.
        btnAceptar.Enabled = False
        If cmbOperacion.SelectedIndex = 0 Then
            Sincronizar("TIMBRADOS")
        ElseIf cmbOperacion.SelectedIndex = 1 Then
            Consultar()
        ElseIf cmbOperacion.SelectedIndex = 2 Then
            Sincronizar("CANCELADOS")
        End If
        btnAceptar.Enabled = True
    End Sub

    ''' <summary>
    ''' Builds the branch list, sends the policy number and date with the filters to PolizaUUID, and
    ''' for type "F" keeps only rows whose FECHA_APLICACION falls within the picker range before
    ''' showing them.
    ''' </summary>
    Private Sub Poliza()

        ' The receipt type is the first character of the combo text; the code compares it with "N"
        ' and "F".
        Dim Tipo As String = Mid(cmbRecibos.Text.Trim(), 1, 1)
        Dim Nomina As String = cmbNomina.SelectedValue

        Dim drs As DataRow
        Dim dtUUID As DataTable
        Dim fi As DateTime
        Dim ff As DateTime

        Dim Sucursal As String = "("

        Dim objBll As New CLS_CATALOGOS

        Dim CI As System.Windows.Forms.CheckedListBox.CheckedItemCollection
        CI = chkSucursales.CheckedItems

        Dim intCounter As Int32
        Dim Valor As String
        If CI.Count > 0 Then
            For intCounter = 0 To CI.Count - 1 Step 1
                ' Selecting each checked item makes SelectedValue return that item's
                ' CLAVE_SUCURSAL; this also moves the list's selection to the last checked item.
                chkSucursales.SelectedItem = CI.Item(intCounter)
                Valor = chkSucursales.SelectedValue.ToString.Trim()
                Sucursal = Sucursal & "'" & Valor.Trim & "',"
            Next
            ' Drops the trailing comma: with "01" and "02" checked, "('01','02'," (11 characters)
            ' is cut to 10 characters and closed to "('01','02')".
            Sucursal = Mid(Sucursal, 1, Len(Sucursal.Trim) - 1) & ")"

            'Valores para la Poliza
            objBll.NumPoliza = txtNumPoliza.Text.Trim
            objBll.FecPoliza = dtpPoliza.Value
            ' The UUID filter is passed as the combo index, not its text.
            objBll.Consulta = cmbUUID.SelectedIndex

            objBll.Tipo = Tipo.Trim
            objBll.Empresa = FiltroEmpresa.Trim
            objBll.Sucursal = Sucursal.Trim
            objBll.Tiponomina = Nomina.Trim
            objBll.Periodo = cmbPeriodos.Text.Trim

            dtUUID = objBll.PolizaUUID()

            If Tipo.Trim = "F" Then

                fi = dtpFechaIni.Value
                ff = dtpFechaFin.Value

                For Each drs In dtUUID.Rows
                    'Comparamos si el UUID Esta entre el de Consulta de Recibos para Canceladas
                    objBll.Fecha = drs.Item("FECHA_APLICACION")

                    If Tipo.Trim = "F" Then
                        If objBll.Fecha < fi Or objBll.Fecha > ff Then
                            ' Delete only marks the row; AcceptChanges below removes the marked
                            ' rows before the table reaches the dialog.
                            drs.Delete()
                        End If
                    End If
                Next
                dtUUID.AcceptChanges()
            End If

        End If


        ' When no branch is checked, dtUUID is never assigned and the dialog receives Nothing.
        Dim frm As New NR990016
        frm.Tipo = Tipo.Trim
        frm.Operacion = cmbOperacion.SelectedIndex
        frm.Dtmovs = dtUUID
        frm.ShowDialog()
        frm.Dispose()

    End Sub


    ''' <summary>
    ''' Same branch-list construction as Poliza, but it calls ConsultaUUID and sends a date range
    ''' only for non-"N" types.
    ''' </summary>
    Private Sub Consultar()

        Dim Tipo As String = Mid(cmbRecibos.Text.Trim(), 1, 1)
        Dim Nomina As String = cmbNomina.SelectedValue

        Dim dtUUID As DataTable

        Dim Sucursal As String = "("

        Dim objBll As New CLS_CATALOGOS

        Dim CI As System.Windows.Forms.CheckedListBox.CheckedItemCollection
        CI = chkSucursales.CheckedItems

        Dim intCounter As Int32
        Dim Valor As String
        If CI.Count > 0 Then
            For intCounter = 0 To CI.Count - 1 Step 1
                chkSucursales.SelectedItem = CI.Item(intCounter)
                Valor = chkSucursales.SelectedValue.ToString.Trim()
                Sucursal = Sucursal & "'" & Valor.Trim & "',"
            Next
            Sucursal = Mid(Sucursal, 1, Len(Sucursal.Trim) - 1) & ")"

            'Valores para la Consulta
            objBll.Consulta = cmbUUID.SelectedIndex
            objBll.Tipo = Tipo.Trim
            objBll.Empresa = FiltroEmpresa.Trim

            objBll.Sucursal = Sucursal.Trim
            objBll.Tiponomina = Nomina.Trim
            objBll.Periodo = cmbPeriodos.Text.Trim

            ' For type "N" the current time is sent for both bounds, so the period selects the
            ' rows; for other types the pickers give the range.
            objBll.Fecha_I = IIf(Tipo.Trim = "N", Date.Now, dtpFechaIni.Value)
            objBll.Fecha_F = IIf(Tipo.Trim = "N", Date.Now, dtpFechaFin.Value)

            dtUUID = objBll.ConsultaUUID()
        End If

        Dim frm As New NR990016
        frm.Tipo = Tipo.Trim
        frm.Operacion = cmbOperacion.SelectedIndex
        frm.Dtmovs = dtUUID
        frm.ShowDialog()
        frm.Dispose()

    End Sub

    ''' <summary>
    ''' First issues operation "B" with blank fields. Then, for each checked branch, it finds the
    ''' branch's ReciboNet project, fetches that project's UUIDs and writes each row back with
    ''' operation "C".
    ''' </summary>
    Private Sub Sincronizar(ByVal UUIDOrigen As String)
        Dim Tipo As String = Mid(cmbRecibos.Text.Trim(), 1, 1)
        Dim Nomina As String = cmbNomina.SelectedValue

        Dim drs As DataRow
        Dim dtUUID As DataTable
        Dim drv() As DataRow
        Dim IDProyecto As Integer
        Dim DesProyecto As String
        Dim fi As DateTime
        Dim ff As DateTime

        Dim objBll As New CLS_CATALOGOS

        Dim CI As System.Windows.Forms.CheckedListBox.CheckedItemCollection
        CI = chkSucursales.CheckedItems

        Dim intCounter As Int32
        Dim Valor As String
        If CI.Count > 0 Then
            'Inicializamos la Carga Temporal
            Try
                ' An error here is only shown as a message; the branch loop still runs afterwards.
                objBll.Operacion = "B"
                objBll.Tipo = ""
                objBll.Empresa = ""
                objBll.Sucursal = ""
                objBll.Tiponomina = ""
                objBll.Periodo = ""
                objBll.Empleado = ""
                objBll.Uuid = ""
                objBll.Subtotal = 0
                objBll.Fecha = Now.Date
                objBll.FechaTimbrado = Now.Date
                objBll.FechaCancelado = Now.Date
                objBll.CargaTmpRelacionUUID()
            Catch ex As Exception
                MessageBox.Show("Inicializa Carga Temporal : " & ex.Message)
            End Try

            For intCounter = 0 To CI.Count - 1 Step 1
                chkSucursales.SelectedItem = CI.Item(intCounter)
                Valor = chkSucursales.SelectedValue.ToString.Trim()

                ' Looks the branch key up in the branch table to get its ReciboNet project id and
                ' description.
                drv = dtSUCURSALES.Select("CLAVE_SUCURSAL='" & Valor.Trim & "'")
                If drv.Length > 0 Then
                    IDProyecto = drv(0)("ID_RECIBONET")
                    DesProyecto = drv(0)("DES_SUCURSAL")
                End If
                ' A project id of 0 means the branch has no ReciboNet project, so it is reported
                ' and skipped.
                If IDProyecto = 0 Then
                    MessageBox.Show("La Sucursal " & DesProyecto & " no Tiene Proyecto ReciboNet Definido.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Continue For
                Else

                    fi = dtpFechaIni.Value
                    fi.ToString("yyyy-MM-dd")
                    ff = dtpFechaFin.Value
                    ff.ToString("yyyy-MM-dd")
                    ' Type "N" filters by payroll type and period; any other type sends
                    ' "FINIQUITO" for both, leaving the date range to select the rows.
                    If Tipo.Trim = "N" Then
                        dtUUID = GetUUIDRecibos(Tipo.Trim, FiltroEmpresa.Trim, Valor.Trim, Nomina.Trim, cmbPeriodos.Text.Trim, fi.ToString("yyyy-MM-dd"), ff.ToString("yyyy-MM-dd"), IDProyecto, UUIDOrigen.Trim)
                    Else
                        dtUUID = GetUUIDRecibos(Tipo.Trim, FiltroEmpresa.Trim, Valor.Trim, "FINIQUITO", "FINIQUITO", fi.ToString("yyyy-MM-dd"), ff.ToString("yyyy-MM-dd"), IDProyecto, UUIDOrigen.Trim)
                    End If

                    'Valores para la Carga Temporal
                    If Not dtUUID Is Nothing AndAlso dtUUID.Rows.Count > 0 Then
                        ' An exception stops the remaining rows of this branch only; the outer
                        ' loop continues with the next branch.
                        Try
                            For Each drs In dtUUID.Rows
                                objBll.Operacion = "C"
                                objBll.Tipo = Tipo.Trim
                                objBll.Empresa = drs("EMPRESA").trim
                                objBll.Sucursal = drs("SUCURSAL").trim
                                objBll.Tiponomina = drs("TIPONOMINA").trim
                                objBll.Periodo = drs("PERIODO").trim
                                objBll.Empleado = drs("EMPLEADO").trim
                                objBll.Uuid = drs("UUID").trim
                                objBll.Subtotal = drs("SUBTOTAL")
                                objBll.Fecha = drs("FECHA")
                                objBll.FechaTimbrado = drs("FECHATIMBRADO")
                                ' A null cancellation date is replaced by "01/01/1900" so that the
                                ' property always receives a date.
                                objBll.FechaCancelado = IIf(Not IsDBNull(drs("FECHACANCELADO")), drs("FECHACANCELADO"), "01/01/1900")
                                objBll.CargaTmpRelacionUUID()
                            Next
                        Catch ex As Exception
                            MessageBox.Show("Carga Temporal : " & ex.Message)
                        End Try

                    End If
                End If

            Next
        End If

        ' dtUUID holds whatever the last fetch assigned, so the dialog opens when that value is
        ' not Nothing. The loaded rows are not passed to it, since Dtmovs is set to Nothing.
        If Not dtUUID Is Nothing Then
            Dim frm As New NR990016
            frm.Tipo = Tipo.Trim
            frm.Operacion = cmbOperacion.SelectedIndex
            frm.Dtmovs = Nothing
            frm.ShowDialog()
            frm.Dispose()
        End If

    End Sub


    ''' <summary>
    ''' Finds the project whose Id matches IDProyecto in the deserialized project list and uses its
    ''' system connection string to read receipts from ReciboNet. It returns Nothing when the
    ''' project is not found, when its connection strings cannot be obtained (Existe stays False) or
    ''' when the query fails. Dates arrive as yyyy-MM-dd strings.
    ''' </summary>
    Public Function GetUUIDRecibos(ByVal Tipo As String, ByVal Empresa As String, ByVal Suc As String, ByVal TipoNom As String, ByVal Periodo As String,
                                   ByVal fi As String, ByVal ff As String, ByVal IDProyecto As Integer, ByVal UUIDOrigen As String) As DataTable

        Dim objControlador As New CONSOFT.CoreFoundation.Chk_Net.BusinessLayer.CLS_Project()
        Dim objProyect As List(Of CONSOFT.CoreFoundation.CHK_NET.EntityObjects.CLS_ProjectInfo) = objControlador.DeserializeProjects()

        Dim objConection As PROCNASA.Classes.CLS_Config99 = Nothing
        Dim Existe As Boolean = False
        For Each objSistema As CONSOFT.CoreFoundation.CHK_NET.EntityObjects.CLS_ProjectInfo In objProyect
            If objSistema.Id = IDProyecto Then
                Try
                    objConection = objControlador.GetConnectionStringsObject(objSistema)
                    Existe = True
                Catch ex As Exception
                    MessageBox.Show("ERROR en GetConnectionStrings. ", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
                Exit For
            End If
        Next

        If Existe = True Then
            Dim dtUUID As DataTable = Nothing
            Try
                Dim uClienteReciboNet As LORVAVEX.ESPIRIT.BusinessLayer.CLS_ReciboBAL
                uClienteReciboNet = New LORVAVEX.ESPIRIT.BusinessLayer.CLS_ReciboBAL
                uClienteReciboNet.ConnectionString = objConection.SystemConnectionString

                ' The status filter follows cmbOperacion: index 0 sends "TIMBRADOS" and any other
                ' index sends "CANCELADAS".
                dtUUID = uClienteReciboNet.GetRecibosTimbrados(Tipo.Trim, Empresa.Trim, Suc.Trim, TipoNom.Trim, Periodo.Trim, fi, ff, IIf(cmbOperacion.SelectedIndex = 0, "TIMBRADOS", "CANCELADAS"))
                uClienteReciboNet = Nothing
            Catch ex As Exception
                MessageBox.Show("Error del ID " & IDProyecto & "al establecer conexion con ReciboNet.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            Return dtUUID
        Else
            MessageBox.Show("El ID " & IDProyecto & " de ReciboNet no Existe en Lista de Proyectos.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Binds a table to a checked list using the given display and value column names; no value is
    ''' returned.
    ''' </summary>
    Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, display As String, value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function

    ''' <summary>
    ''' After loading, a payroll change refilters periods; ValidaCalculo runs only when periods were
    ''' found, so no pending-calculation warning appears for an empty period list.
    ''' </summary>
    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        If lContinua = True Then
            FiltraPeriodos()
            If btnAceptar.Enabled Then ValidaCalculo()
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccion2.Click
        If sender Is Me.btnSeleccion2 Then
            selecdeselec(chkSucursales, btnSeleccion2, 1)
        End If
    End Sub

    ''' <summary>
    ''' Toggles on the first letter of the caption. If the caption starts with "S", or nothing is
    ''' checked, all items are checked and "S" becomes "Des" (for example "Seleccionar" becomes
    ''' "Deseleccionar"); otherwise all items are unchecked and "Des" reverts to "S".
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        Dim texto As String = Mid(boton.Text, 1, 1)

        If chkList.CheckedItems.Count = 0 Or texto = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

    ''' <summary>
    ''' Checks every item by index, setting both the check state and the checked flag.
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

    Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        sbpMensaje.Text = "<F4> Buscar Trabajadores"
    End Sub

    Private Sub txtClave_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        sbpMensaje.Text = ""
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua = True Then
            FiltraPorEmpresa()
        End If
    End Sub

    ''' <summary>
    ''' Toggles the main inputs together; the exercise, receipt type, operation and branch list
    ''' controls are not included.
    ''' </summary>
    Private Sub HabilitaDesa(Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        dtpFechaIni.Enabled = Valor
        dtpFechaFin.Enabled = Valor
        cmbNomina.Enabled = Valor
        cmbPeriodos.Enabled = Valor
        btnSeleccion2.Enabled = Valor
        btnAceptar.Enabled = Valor
    End Sub

    Private Sub cmbRecibos_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbRecibos.SelectedIndexChanged
        ' The settlement panel is shown for any receipt type other than index 0.
        pnlFiniquitos.Visible = IIf(cmbRecibos.SelectedIndex = 0, False, True)
        pnlFiniquitos.BringToFront()
    End Sub

    ''' <summary>
    ''' The UUID filter combo appears only for Consultar, which reads its index; operation 2 leaves
    ''' the policy panel's visibility unchanged.
    ''' </summary>
    Private Sub cmbOperacion_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbOperacion.SelectedIndexChanged
        If cmbOperacion.SelectedIndex = 0 Then
            Label7.Visible = False
            cmbUUID.Visible = False
            pnlPoliza.Visible = False

        ElseIf cmbOperacion.SelectedIndex = 1 Then
            Label7.Visible = True
            cmbUUID.Visible = True
            pnlPoliza.Visible = False
        ElseIf cmbOperacion.SelectedIndex = 2 Then
            Label7.Visible = False
            cmbUUID.Visible = False

        End If
    End Sub

    ''' <summary>
    ''' An exercise change reloads periods for the new year and revalidates under the same
    ''' conditions as a payroll change.
    ''' </summary>
    Private Sub cmbEjercicio_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEjercicio.SelectedIndexChanged
        If lContinua = True Then
            FiltraPeriodos()
            If btnAceptar.Enabled Then ValidaCalculo()
        End If
    End Sub
End Class
