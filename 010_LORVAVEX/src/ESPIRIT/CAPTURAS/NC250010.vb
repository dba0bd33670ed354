' Windows Forms screen where the user picks a company, payroll type and open period, then a
' concept, then workers one by one, and records up to three amounts per worker for that concept.
' Catalogs load once at start. A company change flows into payroll types, open periods, the worker
' help list and the screen lock, and MostrarDatos reloads the grid of existing captures for the
' chosen concept and period. The LostFocus handlers of the concept and worker boxes do the
' validation and set up the capture boxes, Aceptar inserts and audits one capture, and Borrar
' audits and deletes the grid's current row. The flags bContinua and lContinua stop LostFocus and
' combo handlers from running while help dialogs are open or while the form is still loading.
Imports LORVAVEX.PROCNASA
Namespace ESPIRIT.CAPTURAS
Public Class NC250010

    ''' <summary>
    ''' Worker object rebuilt by LoadTrabajador for each accepted worker key; its blocked-period
    ''' table feeds ValidaFechaBloqueo.
    ''' </summary>
    Private mTRABAJADOR As CLS_TRABAJADOR
    ''' <summary>
    ''' Concept object created once at load and reused for every insert, status update and delete;
    ''' its Clave and Cap properties are overwritten on each Aceptar.
    ''' </summary>
    Private mCONCEPTO As CLS_CONCEPTO
    ''' <summary>
    ''' Full concept catalog, used to validate the typed key, fill description, captions and caps,
    ''' and feed the F4 help.
    ''' </summary>
    Dim dtCONCEPTOS As DataTable = New DataTable
    ''' <summary>
    ''' Second concept catalog; a key found here is refused before the full catalog is even
    ''' searched.
    ''' </summary>
    Dim dtCONCEPTOSPRE As DataTable = New DataTable
    Dim dtCOMPANIAS As DataTable = New DataTable
    ''' <summary>
    ''' Replaced on every worker LostFocus by a query for company, key and payroll type; Aceptar
    ''' takes the worker name from it for new grid rows.
    ''' </summary>
    Dim dtTRABAJADORES As DataTable = New DataTable
    Dim dtPERIODOS As DataTable = New DataTable
    Dim dtTIPONOMINA As DataTable = New DataTable
    ''' <summary>
    ''' Blocked periods of the current worker; stays Nothing until a worker is accepted, so the
    ''' period handler only uses it once _Cargado is True.
    ''' </summary>
    Dim dtBLOQUEOFECHAS As DataTable
    ''' <summary>
    ''' Cleared around help dialogs and warning boxes so the focus loss they cause does not run the
    ''' LostFocus validation.
    ''' </summary>
    Dim bContinua As Boolean = True
    ''' <summary>
    ''' False until Load finishes, so combo SelectedIndexChanged events raised while binding data
    ''' sources, and MostrarDatos, do nothing during start-up.
    ''' </summary>
    Dim lContinua As Boolean = False
    ''' <summary>
    ''' True once a worker has been validated; a period change then re-checks the blocked periods.
    ''' limpiacampos resets it.
    ''' </summary>
    Dim _Cargado As Boolean = False
    Private txtCurrent As System.Windows.Forms.TextBox
    Dim bCambio As Boolean = False
    Dim _descripcion As String
    Dim FiltroEmpresa, FiltroTipoNomina, FiltroPeriodo As String
    ''' <summary>
    ''' Upper limit for each capture box, read from the concept row; 0 means no limit in
    ''' ValidaTopeCaptura.
    ''' </summary>
    Dim _TopeCap1 As Double
    Dim _TopeCap2 As Double
    Dim _TopeCap3 As Double
    ''' <summary>
    ''' Profile key of the logged user; the value "999" zeroes all three caps when a concept is
    ''' loaded.
    ''' </summary>
    Dim _CvePerfil As String
    ''' <summary>
    ''' Company-wide worker list for the F4 and name helps, reloaded by filtraPeriodos.
    ''' </summary>
    Dim dtTRABAYUDA As DataTable


    Private Sub NC250010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            Dim CopyToTheRight As String
            CopyToTheRight = Global.LORVAVEX.My.Application.Info.Copyright.ToString().Trim
            Dim Mens As String = "20.3.21.1537"

            sbpMensaje.Text = Mens.Trim
            Me.Show()
            SetTableStyle_()
            ' Runs while lContinua is still False, so the combo handlers fired by data binding
            ' stay idle and the loading steps run only through explicit calls.
            SetCatalogosGenerales()
            ' Worker key and Accept stay off until a concept is validated; Label7 is shown later
            ' only for a concept with no capture captions.
            txtClave.Enabled = False
            btnAceptar.Enabled = False
            Label7.Visible = False
            mCONCEPTO = New CLS_CONCEPTO
            ' From here on the combo handlers and MostrarDatos react to changes.
            lContinua = True
        Catch ex As Exception
            MessageBox.Show("NC510010_Load : " + ex.Message)
        End Try
    End Sub

    Private Sub NC250010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter behaves like Tab; F1 and F3 hand the active control to ayudaF1_ and Nota_.
        If e.KeyCode = Keys.Enter Then
            Call ProcessTabKey(True)
        ElseIf e.KeyCode = Keys.F1 Then
            ayudaF1_(Me.ActiveControl)
        ElseIf e.KeyCode = Keys.F3 Then
            Nota_(Me.ActiveControl)
        End If
    End Sub

    Private Sub txtConcepto_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtConcepto.KeyDown
        ' The help dialog takes focus, so bContinua is cleared to keep txtConcepto_LostFocus from
        ' validating the partial text in between.
        If e.KeyCode = Keys.F4 Then
            bContinua = False
            Call ayudaConceptos_()
            bContinua = True
        End If
    End Sub

    Private Sub txtConcepto_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtConcepto.DoubleClick
        bContinua = False
        Call ayudaConceptos_()
        bContinua = True
    End Sub

    Private Sub txtConcepto_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtConcepto.GotFocus
        staBar.Panels(1).Text = "<F4> Ayuda de conceptos"
        txtCurrent = CType(sender, System.Windows.Forms.TextBox)
    End Sub


    ''' <summary>
    ''' With a non-empty key and bContinua set, hides all capture fields, refuses keys in the second
    ''' catalog or missing from the first, refuses three specific keys with their own messages, and
    ''' otherwise loads description, captions and caps, locks the concept box, unlocks the worker
    ''' key and reloads the grid.
    ''' </summary>
    Private Sub txtConcepto_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtConcepto.LostFocus
        Try
            If txtConcepto.Text.Trim <> String.Empty Then
                If bContinua Then
                    staBar.Panels(1).Text = ""
                    lblCap1.Visible = False
                    lblCap2.Visible = False
                    lblCap3.Visible = False
                    txtCap1.Visible = False
                    txtCap2.Visible = False
                    txtCap3.Visible = False
                    lblConcepto.Text = ""
                    If txtConcepto.Text.Trim <> String.Empty Then
                        ' This catalog is checked first, so a key present in both catalogs is
                        ' refused here.
                        If dtCONCEPTOSPRE.Select("CLAVE_CONCEPTO='" + txtConcepto.Text.Trim + "'").Length > 0 Then
                            MessageBox.Show("Captura de concepto de Tipo SALDO no permitida en esta pantalla.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            txtConcepto.Enabled = True
                            txtConcepto.Focus()
                        Else
                            Dim Rows() As DataRow = dtCONCEPTOS.Select("CLAVE_CONCEPTO='" + txtConcepto.Text.Trim + "'")
                            If Rows.Length > 0 Then

                                ' Compared as trimmed text, so " 10 " matches the first case while
                                ' "010" falls to Case Else.
                                Select Case txtConcepto.Text.Trim
                                    Case "10"
                                        MessageBox.Show("Captura de Tiempo Extra no permitida en esta pantalla.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                        txtConcepto.Enabled = True
                                        txtConcepto.Focus()
                                    Case "17"
                                        MessageBox.Show("Captura de Festivo Trabajado no permitida en esta pantalla.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                        txtConcepto.Enabled = True
                                        txtConcepto.Focus()
                                    Case "18"
                                        MessageBox.Show("Captura de Descanso Trabajado no permitida en esta pantalla.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                        txtConcepto.Enabled = True
                                        txtConcepto.Focus()
                                    Case Else
                                        Dim dr As DataRow
                                        dr = Rows(0)
                                        ' The box is rewritten with the catalog's trimmed key.
                                        txtConcepto.Text = IIf(Not IsDBNull(dr("CLAVE_CONCEPTO")), Trim(CStr(dr("CLAVE_CONCEPTO"))), "")
                                        lblConcepto.Text = IIf(Not IsDBNull(dr("descripcion")), Trim(CStr(dr("descripcion"))), "")
                                        lblCap1.Text = ""
                                        lblCap2.Text = ""
                                        lblCap3.Text = ""
                                        txtCap1.Text = "0"
                                        txtCap2.Text = "0"
                                        txtCap3.Text = "0"

                                        ' The caption text becomes a Double on assignment, e.g.
                                        ' "150.00" gives a cap of 150; a DBNull column yields 0,
                                        ' which means no cap.
                                        _TopeCap1 = IIf(Not IsDBNull(dr("TopeCap1")), Trim(CStr(dr("TopeCap1"))), 0)
                                        _TopeCap2 = IIf(Not IsDBNull(dr("TopeCap2")), Trim(CStr(dr("TopeCap2"))), 0)
                                        _TopeCap3 = IIf(Not IsDBNull(dr("TopeCap3")), Trim(CStr(dr("TopeCap3"))), 0)

                                        ' Zeroed caps make ValidaTopeCaptura skip every limit
                                        ' check for this profile.
                                        If _CvePerfil = "999" Then
                                            _TopeCap1 = 0
                                            _TopeCap2 = 0
                                            _TopeCap3 = 0
                                        End If

                                        ' Making a caption visible fires lblCap1_VisibleChanged,
                                        ' which empties txtCap1, so the "0" written above does not
                                        ' survive for a captioned field.
                                        If Not IsDBNull(dr("texto_cap1")) Then
                                            lblCap1.Text = Trim(CStr(dr("texto_cap1")))
                                            lblCap1.Visible = True
                                        End If
                                        If Not IsDBNull(dr("texto_cap2")) Then
                                            lblCap2.Text = Trim(CStr(dr("texto_cap2")))
                                            lblCap2.Visible = True
                                        End If
                                        If Not IsDBNull(dr("texto_cap3")) Then
                                            lblCap3.Text = Trim(CStr(dr("texto_cap3")))
                                            lblCap3.Visible = True
                                        End If

                                        ' Each box is shown exactly when its caption is non-empty.
                                        txtCap1.Visible = IIf(lblCap1.Text.Trim <> String.Empty, True, False)
                                        txtCap2.Visible = IIf(lblCap2.Text.Trim <> String.Empty, True, False)
                                        txtCap3.Visible = IIf(lblCap3.Text.Trim <> String.Empty, True, False)

                                        ' Boxes stay disabled until a worker is accepted in
                                        ' txtClave_LostFocus.
                                        txtCap1.Enabled = False
                                        txtCap2.Enabled = False
                                        txtCap3.Enabled = False

                                        ' The concept is fixed from here; picking another one goes
                                        ' through limpiacampos via btnGrabar.
                                        txtConcepto.Enabled = False
                                        txtClave.Enabled = True
                                        btnAceptar.Enabled = False
                                        MostrarDatos()
                                        ' A concept with no captions has nothing to capture, so
                                        ' Label7 appears and worker entry stays off.
                                        If lblCap1.Text.Trim = String.Empty And lblCap2.Text.Trim = String.Empty And lblCap3.Text.Trim = String.Empty Then
                                            Label7.Visible = True
                                            txtClave.Enabled = False
                                            btnAceptar.Enabled = False
                                        End If

                                End Select
                            Else
                                MessageBox.Show("Clave del concepto no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                txtConcepto.Enabled = True
                                txtConcepto.Focus()
                            End If
                        End If

                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtConcepto_LostFocus : " + ex.Message)
        End Try
    End Sub


    Private Sub txtClave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
        ' F4 opens the worker help with validation suspended; Enter or Tab on an empty key warns
        ' and keeps focus there.
        If e.KeyCode = Keys.F4 Then
            bContinua = False
            Call ayudaTrabajadores_()
            bContinua = True
        ElseIf e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Tab Then
            If txtClave.Text.Trim = String.Empty Then
                bContinua = False
                MessageBox.Show("Indique Clave de Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                lblNombre.Text = ""
                btnAceptar.Enabled = False
                txtClave.Focus()
                bContinua = True
            End If
        End If
    End Sub

    Private Sub txtClave_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.DoubleClick
        bContinua = False
        Call ayudaTrabajadores_()
        bContinua = True
    End Sub
    Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus
        sbpMensaje.Text = "<F4>Busqueda por Nombre"
        txtCurrent = CType(sender, System.Windows.Forms.TextBox)
    End Sub

    ''' <summary>
    ''' For a non-empty key with bContinua set, queries the matching active worker; on a match shows
    ''' the name, enables capture, copies any existing amounts from the grid, loads the worker and
    ''' its blocked periods, then checks the current period. An unknown key clears the box and
    ''' refocuses it.
    ''' </summary>
    Private Sub txtClave_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.LostFocus
        Try
            If txtClave.Text.Trim <> String.Empty Then
                If bContinua Then
                    staBar.Panels(1).Text = ""

                    ' Reset to "0"; MarcaTrabajadorEnGrid_ overwrites them when the worker already
                    ' has a capture in the grid.
                    txtCap1.Text = "0"
                    txtCap2.Text = "0"
                    txtCap3.Text = "0"

                    If txtClave.Text.Trim <> String.Empty Then
                        ' Re-queried on each focus loss with the current company and payroll type,
                        ' so the check follows the combos' present values.
                        dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresActivosPorEmpresaVacacionesByNomina(gUSUARIO.Login, FiltroEmpresa.Trim, txtClave.Text.Trim, cmbTipoNomina.SelectedValue)
                        Dim rows() As DataRow = dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" + txtClave.Text.Trim + "'")
                        If rows.Length > 0 Then
                            Dim dr As DataRow
                            Dim NOMBRE As String
                            dr = rows(0)
                            NOMBRE = IIf(Not IsDBNull(dr("nombre_completo")), dr("nombre_completo"), "")
                            lblNombre.Text = NOMBRE
                            txtConcepto.Enabled = True
                            btnAceptar.Enabled = True
                            txtCap1.Enabled = True
                            txtCap2.Enabled = True
                            txtCap3.Enabled = True
                            ' Enables first, so the later ValidaFechaBloqueo can switch Accept and
                            ' the boxes off again for a blocked period.
                            Call MarcaTrabajadorEnGrid_(dr("CLAVE_TRABAJADOR"))

                            Call LoadTrabajador(txtClave.Text.Trim)

                            ' Reads the object LoadTrabajador just built, so these two calls must
                            ' stay in this order.
                            dtBLOQUEOFECHAS = mTRABAJADOR.GetFechasBloqueoCalendario

                            _Cargado = True
                            Call ValidaFechaBloqueo()
                        Else
                            MessageBox.Show("Clave del trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            txtClave.Text = ""
                            lblNombre.Text = ""
                            btnAceptar.Enabled = False
                            txtClave.Focus()
                        End If
                    Else
                        lblNombre.Text = ""
                        btnAceptar.Enabled = False
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_LostFocus : " + ex.Message)
        End Try
    End Sub


    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        ' Only resets the screen; captures are saved one worker at a time in btnAceptar_Click.
        Call limpiacampos()
    End Sub

    ''' <summary>
    ''' Returns the form to the state before a concept is chosen. Hiding a visible caption fires its
    ''' VisibleChanged handler, which empties and hides the matching box; lblCap1 goes first, so the
    ''' later handlers also hide their boxes.
    ''' </summary>
    Private Sub limpiacampos()
        txtConcepto.Enabled = True
        txtClave.Enabled = False
        btnAceptar.Enabled = False
        Label7.Visible = False
        txtClave.Text = ""
        lblNombre.Text = ""
        btnAceptar.Enabled = False

        dgDatos.DataSource = Nothing
        lblCap1.Visible = False
        lblCap2.Visible = False
        lblCap3.Visible = False
        ' Cleared so a period change no longer re-checks blocking for a worker that is gone.
        _Cargado = False
        txtConcepto.Text = ""
        lblConcepto.Text = ""
        ' With the concept emptied, MostrarDatos leaves the grid empty.
        MostrarDatos()
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        ' After confirmation, builds an audit text from the grid's current row, writes it, then
        ' calls ActualizaEstadoCalculadoByID and DeleteIncidencia with that row's ID and removes
        ' the row locally. The audit row is written before both data calls, so if either throws,
        ' the Catch shows the message and the local row stays.
        Try
            Dim mID As Double
            Dim dt As DataTable = CType(dgDatos.DataSource, DataTable)
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    Dim rl As DataRow
                    If MessageBox.Show("¿Desea borrar este registro?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        ' The row comes from the grid's CurrencyManager, i.e. the row under the
                        ' grid cursor.
                        rl = CType(CType(dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember), CurrencyManager).Current, System.Data.DataRowView).Row
                        ' ID is bound but hidden (width 0) in the grid.
                        mID = rl("ID")
                        _descripcion = "CAPTURA POR CONCEPTOS, Operacion: BORRAR, Empresa : " + cmbEmpresa.SelectedValue.ToString.Trim
                        _descripcion &= ", Trabajador : " & rl("CLAVE_TRABAJADOR").Trim & ", Concepto : " & txtConcepto.Text.Trim
                        _descripcion &= ", CAP1 = " & rl("CAP1")
                        _descripcion &= ", CAP2 = " & rl("CAP2")
                        _descripcion &= ", CAP3 = " & rl("CAP3")
                        _descripcion &= ", TOTAL = " & rl("TOTAL")
                        _descripcion += ", ID Borrado = " + CStr(mID)
                        _descripcion += ", PERIODO = " + cmbPeriodos.Text.Trim
                        Call CreaBitacora()
                        mCONCEPTO.ActualizaEstadoCalculadoByID(mID)
                        mCONCEPTO.DeleteIncidencia(mID, cmbEmpresa.SelectedValue.ToString.Trim, rl("CLAVE_TRABAJADOR").Trim, txtConcepto.Text.Trim)
                        dt.Rows.Remove(rl)
                        Call MostrarDatos()
                        txtClave.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " + ex.Message)
        End Try
    End Sub

    Private Sub btnImprimir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImprimir.Click
        Dim mREPORTE As RPT_INCIDENCIAS
        Try
            mREPORTE = New RPT_INCIDENCIAS
            ' Grouping parameter "C"; when a concept is entered the report is limited to captured
            ' rows of that concept, otherwise no selection formula is set.
            mREPORTE.SetParameterValue("@Agrupacion", "C")
            If txtConcepto.Text.Trim <> String.Empty Then
                mREPORTE.RecordSelectionFormula = "{dbTRABNOMI_ACT.capturado} and {dbTRABNOMI_ACT.CLAVE_CONCEPTO} = '" + txtConcepto.Text.Trim + "'"
            End If
            Dim Visor As CR_VISOR = New CR_VISOR()
            Call Visor.ReporteLogon(mREPORTE)
            Visor.crvVisor.ReportSource = mREPORTE

            Visor.ShowDialog()
            Visor.Dispose()
        Catch ex As Exception
            MessageBox.Show("btnImprimir_Click : " + ex.Message)
        Finally
            mREPORTE.Dispose()
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Closes the screen by disposing the form directly.
        Me.Dispose(True)
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' Checks the concept in the database, then the caps, then fills mCONCEPTO, inserts the
        ' capture for worker, company and period text, audits it, and updates the grid before a
        ' reload. Fields with an empty caption are stored as 0.
        Try
            If (Not CLS_CONCEPTO.ValidaExisteConcepto(txtConcepto.Text.Trim)) Then
                MessageBox.Show("Clave de Concepto no Existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            If ValidaTopeCaptura() Then

                With mCONCEPTO
                    .Clave = txtConcepto.Text.Trim
                    ' Val reads the leading number: "12.5" gives 12.5, "" gives 0, "1.2.3" gives
                    ' 1.2.
                    .Cap1 = IIf(lblCap1.Text = "", 0, Val(txtCap1.Text))
                    .Cap2 = IIf(lblCap2.Text = "", 0, Val(txtCap2.Text))
                    .Cap3 = IIf(lblCap3.Text = "", 0, Val(txtCap3.Text))
                    .Capturado = True
                End With

                Dim Resultado As Integer

                ' The returned Integer becomes the ID of a new grid row, which Borrar uses later.
                Resultado = mCONCEPTO.InsertIncidenciaPorEmpresa(txtClave.Text, FiltroEmpresa.Trim, cmbPeriodos.Text.Trim)

                _descripcion = "CAPTURA POR CONCEPTOS, Operacion: CAPTURA, Empresa : " + cmbEmpresa.SelectedValue.ToString.Trim
                _descripcion += ", Trabajador : " + txtClave.Text.Trim + ", Concepto : " + txtConcepto.Text.Trim
                _descripcion += ", CAP1 = " + CStr(IIf(lblCap1.Text = "", 0, Val(txtCap1.Text)))
                _descripcion += ", CAP2 = " + CStr(IIf(lblCap2.Text = "", 0, Val(txtCap2.Text)))
                _descripcion += ", CAP3 = " + CStr(IIf(lblCap3.Text = "", 0, Val(txtCap3.Text)))
                _descripcion += ", PERIODO = " + cmbPeriodos.Text.Trim
                Call CreaBitacora()

                Dim Dtx As DataTable = CType(dgDatos.DataSource, DataTable)
                ' The worker's existing grid row, if any; its stored values are only rewritten
                ' through Val here.
                Dim rows() As DataRow = Dtx.Select("CLAVE_TRABAJADOR='" + txtClave.Text + "'")
                Dim drx, drTrab As DataRow
                If rows.Length > 0 Then
                    drx = rows(0)
                    drx("cap1") = Val(drx("cap1"))
                    drx("cap2") = Val(drx("cap2"))
                    drx("cap3") = Val(drx("cap3"))
                    drx("Total") = Val(drx("total"))
                Else
                    ' New local row with Total 0 and the name taken from dtTRABAJADORES.
                    drx = Dtx.NewRow
                    drx("ID") = Resultado
                    drx("CLAVE_TRABAJADOR") = txtClave.Text.Trim
                    drx("cap1") = Val(txtCap1.Text)
                    drx("cap2") = Val(txtCap2.Text)
                    drx("cap3") = Val(txtCap3.Text)
                    drx("Total") = 0
                    rows = dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" + txtClave.Text.Trim + "'")
                    If rows.Length > 0 Then
                        drTrab = rows(0)
                        drx("nombre_completo") = drTrab("nombre_completo")
                    End If
                    Dtx.Rows.Add(drx)
                End If
                txtClave.Text = ""
                lblNombre.Text = ""
                txtCap1.Text = ""
                txtCap2.Text = ""
                txtCap3.Text = ""
                btnAceptar.Enabled = False
                ' Replaces the grid source with a fresh query for concept and period, so the local
                ' row changes above last only until this reload.
                Call MostrarDatos()
                ' Concept stays, ready for the next worker.
                txtClave.Focus()
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " + ex.Message)
        End Try
    End Sub

    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        ExportaDataGridToExcel(dgDatos)
    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        ' Forces column 0 of the current row and selects the whole row, so the grid acts as a row
        ' picker.
        Dim Ce As DataGridCell
        Ce.RowNumber = dgDatos.CurrentRowIndex
        Ce.ColumnNumber = 0
        dgDatos.CurrentCell = Ce
        dgDatos.Select(Ce.RowNumber)
    End Sub
    ''' <summary>
    ''' Shared by the three capture boxes and the worker key; a key SoloNumeros maps to 0 is
    ''' swallowed by setting Handled, e.g. typing "a".
    ''' </summary>
    Private Sub txtCap_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCap1.KeyPress, txtCap3.KeyPress, txtCap2.KeyPress, txtClave.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        KeyAscii = SoloNumeros(KeyAscii, CType(sender, System.Windows.Forms.TextBox).Text)
        If KeyAscii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub
    ''' <summary>
    ''' Returns the key code when allowed and 0 to reject: backspace (8) always passes, and any
    ''' other character passes only if InStr finds it in ".1234567890".
    ''' </summary>
    Public Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short
        If Keyascii = 8 Then
            SoloNumeros = Keyascii
        Else
            If InStr("." & "1234567890", Chr(Keyascii)) = 0 Then
                SoloNumeros = 0
            Else
                SoloNumeros = Keyascii
            End If
        End If
    End Function
    ''' <summary>
    ''' Showing or hiding the caption empties its box and gives the box the same visibility.
    ''' </summary>
    Private Sub lblCap1_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblCap1.VisibleChanged
        txtCap1.Text = ""
        txtCap1.Visible = lblCap1.Visible
    End Sub

    Private Sub lblCap2_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblCap2.VisibleChanged
        txtCap2.Text = ""
        txtCap2.Visible = lblCap1.Visible
    End Sub

    Private Sub lblCap3_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblCap3.VisibleChanged
        txtCap3.Text = ""
        txtCap3.Visible = lblCap1.Visible
    End Sub

    ''' <summary>
    ''' Loads the profile key, both concept catalogs and the user's companies; with at least one
    ''' company binds the combo, enables the screen and runs FiltraporEmpresa, otherwise disables
    ''' the screen.
    ''' </summary>
    Private Sub SetCatalogosGenerales()

        _CvePerfil = CLS_PARAMETROS.GetClavePerfilUsuario(gUSUARIO.Login.Trim)

        dtCONCEPTOS = CLS_CONCEPTO.GetCatalogoConceptosTabla()
        dtCONCEPTOSPRE = CLS_CONCEPTO.GetCatalogoConceptosPrestamosTabla()
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtCOMPANIAS Is Nothing Then
            If dtCOMPANIAS.Rows.Count > 0 Then
                cmbEmpresa.DataSource = dtCOMPANIAS
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                cmbEmpresa.SelectedIndex = 0
                Call HabilitaDesa(True)
                FiltraporEmpresa()
                ' Still inside Load with lContinua False, so this call leaves the grid as it is.
                Call MostrarDatos()
            Else
                Call HabilitaDesa(False)
            End If
        Else
            Call HabilitaDesa(False)
        End If

    End Sub

    ''' <summary>
    ''' Returns captures for company, concept and period text and sets print, export and delete by
    ''' row count; on an exception it shows the message and returns Nothing, which MostrarDatos
    ''' binds as an empty grid.
    ''' </summary>
    Private Function SetConceptosTrabajador_(ByVal ClaveConcepto As String) As DataTable
        Dim dt As New DataTable
        Try
            dt = CLS_CONCEPTO.GetCapturasNomina(FiltroEmpresa.Trim, ClaveConcepto.Trim, cmbPeriodos.Text.Trim)
            Call ValidaReg(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("SetConceptosTrabajador_ : " + ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Fills key and description only; validation runs in txtConcepto_LostFocus once focus leaves
    ''' with bContinua set again.
    ''' </summary>
    Private Sub ayudaConceptos_()
        Try
            Dim dr As DataRow
            dr = ayudaF4x_(dtCONCEPTOS, txtConcepto.Text.Trim, "Ayuda de conceptos", "CLAVE_CONCEPTO", "Clave", "descripcion", "Descripción", "", "", "", "")
            If Not dr Is Nothing Then
                txtConcepto.Text = dr("CLAVE_CONCEPTO")
                lblConcepto.Text = dr("descripcion")
            End If
        Catch ex As Exception
            MessageBox.Show("AyudaConceptos_: " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Picks from the company-wide help list; validation of the chosen key runs in
    ''' txtClave_LostFocus.
    ''' </summary>
    Private Sub ayudaTrabajadores_()
        Try
            Dim dr As DataRow
            Dim NOMBRE As String
            dr = ayudaF4x_(dtTRABAYUDA, txtClave.Text.Trim, "Ayuda de trabajadores", "CLAVE_TRABAJADOR", "Clave", "nombre_completo", "Nombre", "", "", "", "")
            If Not dr Is Nothing Then
                txtClave.Text = dr("CLAVE_TRABAJADOR")

                NOMBRE = IIf(Not IsDBNull(dr("nombre_completo")), Trim(CStr(dr("nombre_completo"))), "")
                lblNombre.Text = NOMBRE
            End If
        Catch ex As Exception
            MessageBox.Show("AyudaTrabajadores_ : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the worker's saved amounts into the boxes and moves the grid cursor to that worker's
    ''' row. The loop reads column 1 of the grid, which SetTableStyle_ maps to CLAVE_TRABAJADOR,
    ''' since column 0 is the hidden ID.
    ''' </summary>
    Private Sub MarcaTrabajadorEnGrid_(ByVal ClaveTrabajador As String)
        Try
            Dim X As Integer
            Dim dt As DataTable = CType(dgDatos.DataSource, DataTable)
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    Me.dgDatos.UnSelect(Me.dgDatos.CurrentRowIndex)
                    Dim rows() As DataRow = dt.Select("CLAVE_TRABAJADOR='" + ClaveTrabajador.Trim + "'")
                    If rows.Length > 0 Then
                        Dim dr As DataRow
                        dr = rows(0)
                        ' A DBNull amount shows as empty, which ValidaTopeCaptura later turns into
                        ' "0".
                        txtCap1.Text = IIf(Not IsDBNull(dr("cap1")), dr("cap1"), "")
                        txtCap2.Text = IIf(Not IsDBNull(dr("cap2")), dr("cap2"), "")
                        txtCap3.Text = IIf(Not IsDBNull(dr("cap3")), dr("cap3"), "")
                    End If

                    For X = 0 To dt.Rows.Count - 1
                        If ClaveTrabajador.Trim = dgDatos.Item(X, 1) Then
                            Me.dgDatos.CurrentRowIndex = X
                            Me.dgDatos.Select(X)
                            Exit For
                        End If
                    Next X
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("MarcaTrabajadorEnGrid_ : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the seven column styles to the grid's first table style, which must already exist;
    ''' otherwise the Catch shows the error. The column order is relied on by
    ''' MarcaTrabajadorEnGrid_.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            Dim ts As DataGridTableStyle
            Dim tcs As DataGridTextBoxColumn

            ts = dgDatos.TableStyles.Item(0)
            tcs = New DataGridTextBoxColumn
            tcs.MappingName = "ID"
            tcs.HeaderText = "Id"
            tcs.Alignment = HorizontalAlignment.Right
            ' Width 0 keeps ID bound for Borrar while hiding it.
            tcs.Width = 0
            ts.GridColumnStyles.Add(tcs)

            tcs = New DataGridTextBoxColumn
            tcs.MappingName = "CLAVE_TRABAJADOR"
            tcs.HeaderText = "Clave"
            tcs.Alignment = HorizontalAlignment.Left
            tcs.Width = 50
            tcs.NullText = ""
            ts.GridColumnStyles.Add(tcs)

            tcs = New DataGridTextBoxColumn
            tcs.MappingName = "nombre_completo"
            tcs.HeaderText = "Nombre"
            tcs.Alignment = HorizontalAlignment.Left
            tcs.Width = 405
            tcs.NullText = ""
            ts.GridColumnStyles.Add(tcs)

            tcs = New DataGridTextBoxColumn
            tcs.MappingName = "cap1"
            tcs.HeaderText = "Cap 1"
            ' E.g. 1234.5 shows as "1,234.50".
            tcs.Format = "##,##0.00"
            tcs.Alignment = HorizontalAlignment.Right
            tcs.Width = 70
            tcs.NullText = "0"
            ts.GridColumnStyles.Add(tcs)

            tcs = New DataGridTextBoxColumn
            tcs.MappingName = "cap2"
            tcs.HeaderText = "Cap 2"
            tcs.Format = "##,##0.00"
            tcs.Alignment = HorizontalAlignment.Right
            tcs.Width = 70
            tcs.NullText = "0"
            ts.GridColumnStyles.Add(tcs)

            tcs = New DataGridTextBoxColumn
            tcs.MappingName = "cap3"
            tcs.HeaderText = "Cap 3"
            tcs.Format = "##,##0.00"
            tcs.Alignment = HorizontalAlignment.Right
            tcs.Width = 65
            tcs.NullText = "0"
            ts.GridColumnStyles.Add(tcs)

            tcs = New DataGridTextBoxColumn
            tcs.MappingName = "total"
            tcs.HeaderText = "Total"
            tcs.Format = "##,##0.00"
            tcs.Alignment = HorizontalAlignment.Right
            tcs.Width = 70
            tcs.NullText = "0"
            ts.GridColumnStyles.Add(tcs)

            ' Read-only; amounts change only through the boxes and Aceptar.
            ts.ReadOnly = True
            ts.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " + ex.Message)
        End Try
    End Sub

    Private Sub ayudaTrabajadoresByNombre2_()
        ' Name search over dtTRABAYUDA with no start value; fills key and full name.
        Try
            Dim dr As DataRow
            dr = ayudaF4x_(dtTRABAYUDA, "", "Catálogo de Trabajadores", "nombre", "Nombre", "paterno", "Paterno", "materno", "Materno", "", "")
            If Not dr Is Nothing Then
                txtClave.Text = Trim(CStr(dr("CLAVE_TRABAJADOR")))
                lblNombre.Text = Trim(CStr(dr("nombre_completo")))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadorByNombre2_: " + ex.Message)
        End Try
    End Sub

    Private Sub ayudaTrabajadoresByNombre_()
        ' Same name search, but fills only the key.
        Try
            Dim dr As DataRow
            dr = ayudaF4x_(dtTRABAYUDA, "", "Catálogo de Trabajadores", "nombre", "Nombre", "paterno", "Paterno", "materno", "Materno", "", "")
            If Not dr Is Nothing Then
                txtClave.Text = Trim(CStr(dr("CLAVE_TRABAJADOR")))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " + ex.Message)
        End Try
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Ignored until Load has finished.
        If lContinua Then
            Call FiltraporEmpresa()
        End If
    End Sub

    ''' <summary>
    ''' Clears the screen and reloads payroll types for the company; with at least one, binds them,
    ''' reloads periods and applies the screen lock. With none, the previously bound types and
    ''' periods remain.
    ''' </summary>
    Private Sub FiltraporEmpresa()
        Call limpiacampos()
        FiltroEmpresa = cmbEmpresa.SelectedValue
        dtTIPONOMINA = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login, FiltroEmpresa.Trim)
        If Not dtTIPONOMINA Is Nothing Then
            If dtTIPONOMINA.Rows.Count > 0 Then
                cmbTipoNomina.DataSource = dtTIPONOMINA
                cmbTipoNomina.DisplayMember = "descripcion"
                cmbTipoNomina.ValueMember = "CLAVE_NOMINA"
                cmbTipoNomina.SelectedIndex = 0
                ' Called explicitly because during load the combo handler is idle and would not
                ' load periods.
                Call filtraPeriodos()
                Call TomaBloqueos()
            End If
        End If

    End Sub

    Private Sub filtraPeriodos()
        ' Reloads the worker help list and the open periods for company and payroll type, then
        ' selects the period named by PERIODO_ACTUAL of the first row, e.g. "05" moves the combo
        ' to the entry with key "05". An empty result leaves the combo as it was.
        Dim PA As String
        FiltroTipoNomina = cmbTipoNomina.SelectedValue
        dtTRABAYUDA = CLS_TRABAJADOR.GetTrabajadoresAyuda(gUSUARIO.Login, FiltroEmpresa.Trim)
        dtPERIODOS = CLS_PERIODO.GetFrecuenciasPeriodosAbiertos(FiltroEmpresa.Trim, FiltroTipoNomina)
        If Not dtPERIODOS Is Nothing Then
            If dtPERIODOS.Rows.Count > 0 Then
                PA = CStr(dtPERIODOS.Rows(0)("PERIODO_ACTUAL"))
                cmbPeriodos.DataSource = dtPERIODOS
                cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
                cmbPeriodos.ValueMember = "CLAVE_PERIODO"
                cmbPeriodos.SelectedIndex = 0
                ' Each selection change fires cmbPeriodos_SelectedIndexChanged, which reloads the
                ' grid once load is done.
                cmbPeriodos.SelectedValue = PA
            End If
        End If
    End Sub


    Private Sub CreaBitacora()
        ' Writes one audit row with date, time, login, executable path plus form name,
        ' _descripcion cut to its first 4000 characters, and machine name. Errors are shown, not
        ' rethrown, so the calling operation goes on.
        Try
            Dim mPARAMETROS As New CLS_PARAMETROS
            _descripcion = Mid(_descripcion, 1, 4000)
            mPARAMETROS.Bita_Fecha = Now.Date
            mPARAMETROS.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            mPARAMETROS.Bita_Usuario = gUSUARIO.Login.Trim
            mPARAMETROS.Bita_Ejecuta = Application.ExecutablePath + "   forma : " + Me.Name
            mPARAMETROS.Bita_Descripcion = _descripcion
            mPARAMETROS.Bita_NombrePc = Environ("COMPUTERNAME")
            mPARAMETROS.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " + ex.Message)
        End Try


    End Sub
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        ' Switches the main controls together; the worker key and Accept are not touched here.
        cmbEmpresa.Enabled = Valor
        txtConcepto.Enabled = Valor
        btnGrabar.Enabled = Valor
        btnImprimir.Enabled = Valor
        btnExportar.Enabled = Valor
        btnBorrar.Enabled = Valor
        cmbTipoNomina.Enabled = Valor
        cmbPeriodos.Enabled = Valor
    End Sub

    Private Sub cmbTipoNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoNomina.SelectedIndexChanged
        ' Reloads periods and worker help; the grid follows through the period combo's own change
        ' event.
        If lContinua Then
            Call filtraPeriodos()
        End If
    End Sub

    Private Sub cmbPeriodos_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPeriodos.SelectedIndexChanged
        If lContinua Then
            ' Grid follows the new period; with a worker loaded, the blocked-period check runs
            ' again for it.
            Call MostrarDatos()
            If _Cargado And lblNombre.Text.Trim <> String.Empty Then
                Call ValidaFechaBloqueo()
            End If
        End If
    End Sub

    Private Sub MostrarDatos()
        ' Grid shows captures of the entered concept, or nothing when the concept is empty; no
        ' effect before load completes.
        If lContinua Then
            If txtConcepto.Text.Trim <> String.Empty Then
                dgDatos.DataSource = SetConceptosTrabajador_(txtConcepto.Text.Trim)
            Else
                dgDatos.DataSource = Nothing
            End If

        End If
    End Sub

    Private Sub ValidaReg(ByVal dtv As DataTable)
        ' Print, export and delete are on only when the table has at least one row; Nothing counts
        ' as empty.
        Dim Valor As Boolean
        If Not dtv Is Nothing Then
            If dtv.Rows.Count > 0 Then
                Valor = True
            Else
                Valor = False
            End If
        Else
            Valor = False
        End If
        btnImprimir.Enabled = Valor
        btnExportar.Enabled = Valor
        btnBorrar.Enabled = Valor

    End Sub

    Private Sub LoadTrabajador(ByVal ClaveTrabajador As String)
        Try
            ' A fresh object per accepted key; LoadKardexBasico loads by Clave. A failure is shown
            ' but the new object stays in place.
            mTRABAJADOR = New CLS_TRABAJADOR
            mTRABAJADOR.Clave = ClaveTrabajador
            mTRABAJADOR.LoadKardexBasico()
        Catch ex As Exception
            MessageBox.Show("LoadTrabajador : " + ex.Message)
        End Try
    End Sub
    Private Sub ValidaFechaBloqueo()
        Dim Valor As Boolean
        ' Blocked when dtBLOQUEOFECHAS has a row whose periodo equals the period combo's text;
        ' Accept and the caption and capture boxes are then disabled, otherwise enabled.
        If dtBLOQUEOFECHAS.Select("periodo='" + cmbPeriodos.Text.Trim + "'").Length > 0 Then
            Valor = False
            MessageBox.Show("Periodo Bloqueado por Tipo de Nomina.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            Valor = True
        End If
        btnAceptar.Enabled = Valor
        lblCap1.Enabled = Valor
        lblCap2.Enabled = Valor
        lblCap3.Enabled = Valor
        txtCap1.Enabled = Valor
        txtCap2.Enabled = Valor
        txtCap3.Enabled = Valor

    End Sub

    Private Function ValidaTopeCaptura() As Boolean
        ' For each visible box, empty text becomes "0" and a non-zero cap rejects larger values:
        ' cap 40 rejects 45 and accepts 40, cap 0 accepts anything. All three boxes are checked,
        ' so several messages can appear.
        Dim Validacion As Boolean = True

        If txtCap1.Visible Then
            If txtCap1.Text.Trim = String.Empty Then
                txtCap1.Text = "0"
            End If
            If txtCap1.Text.Trim <> String.Empty Then
                If _TopeCap1 <> 0 Then
                    ' Text that CDbl cannot parse throws here, and the Catch in btnAceptar_Click
                    ' shows the message.
                    If CDbl(txtCap1.Text) > 0 And CDbl(txtCap1.Text) > _TopeCap1 Then
                        Validacion = False
                        MessageBox.Show("El valor capturado revasa el tope permitido.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        txtCap1.Focus()
                    End If
                End If

            Else
                MessageBox.Show("En CAP1 debe realizar captura", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Validacion = False
            End If
        End If

        If txtCap2.Visible Then
            If txtCap2.Text.Trim = String.Empty Then
                txtCap2.Text = "0"
            End If
            If txtCap2.Text.Trim <> String.Empty Then
                If _TopeCap2 <> 0 Then
                    If CDbl(txtCap2.Text) > 0 And CDbl(txtCap2.Text) > _TopeCap2 Then
                        Validacion = False
                        MessageBox.Show("El valor capturado revasa el tope permitido.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        txtCap2.Focus()
                    End If
                End If
            Else
                MessageBox.Show("En CAP2 debe realizar captura", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Validacion = False
            End If
        End If

        If txtCap3.Visible Then
            If txtCap3.Text.Trim = String.Empty Then
                txtCap3.Text = "0"
            End If
            If txtCap3.Text.Trim <> String.Empty Then
                If _TopeCap3 <> 0 Then
                    If CDbl(txtCap3.Text) > 0 And CDbl(txtCap3.Text) > _TopeCap3 Then
                        Validacion = False
                        MessageBox.Show("El valor capturado revasa el tope permitido.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        txtCap3.Focus()
                    End If
                End If

            Else
                MessageBox.Show("En CAP3 debe realizar captura", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Validacion = False
            End If
        End If

        Return Validacion
    End Function

    Private Sub TomaBloqueos()
        Dim bloqueo As Boolean
        ' Lock per company for this form's name. When locked, everything here goes off and a
        ' message is shown; when unlocked, the plain assignments turn their controls on.
        bloqueo = CLS_CATALOGOS.GetBloqueoByPantalla(FiltroEmpresa.Trim, "NC250010")
        txtConcepto.Enabled = Not bloqueo
        ' ANDed with the current state, so the lock can switch these off but never switches on one
        ' that was already off.
        txtClave.Enabled = txtClave.Enabled And Not bloqueo
        txtCap1.Enabled = txtCap1.Enabled And Not bloqueo
        txtCap2.Enabled = txtCap2.Enabled And Not bloqueo
        txtCap3.Enabled = txtCap3.Enabled And Not bloqueo
        btnAceptar.Enabled = btnAceptar.Enabled And Not bloqueo
        btnGrabar.Enabled = Not bloqueo
        btnImprimir.Enabled = Not bloqueo
        btnExportar.Enabled = Not bloqueo
        btnBorrar.Enabled = Not bloqueo
        cmbTipoNomina.Enabled = Not bloqueo
        cmbPeriodos.Enabled = Not bloqueo
        dgDatos.Enabled = Not bloqueo
        If bloqueo Then
            MessageBox.Show("Pantalla Bloqueada por el Administrador.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

End Class
End Namespace
