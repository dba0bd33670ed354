' Capture screen for payroll incidences, worked one worker at a time. The user picks a company, a
' payroll type and a period, then enters a worker key. After that, each concept key with up to
' three amounts is inserted through CLS_CONCEPTO and shown in a grid of that worker's captures for
' the period. Choosing a company cascades into payroll types, periods, the worker help table and a
' lock check for this screen. Validation runs in the LostFocus handlers and is gated by two flags:
' lContinua stays False until Load ends so that combo events raised during setup do nothing, and
' bContinua is dropped while a help dialog or warning holds focus. Each insert and each delete
' also writes an audit entry through CreaBitacora.
Namespace ESPIRIT.CAPTURAS
Public Class NC260010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Worker object created by LoadTrabajador once a key is accepted; its
    ''' GetFechasBloqueoCalendario supplies dtBLOQUEOFECHAS.
    ''' </summary>
    Dim mTRABAJADOR As CLS_TRABAJADOR
    Dim mCONCEPTO As CLS_CONCEPTO
    ''' <summary>
    ''' Concept catalog used to validate keys and to read cap texts and limits; dtCONCEPTOSPRE holds
    ''' keys that are refused on this screen with the SALDO message.
    ''' </summary>
    Dim dtCONCEPTOS As New DataTable
    Dim dtCONCEPTOSPRE As New DataTable
    Dim dtCOMPANIAS As New DataTable
    Dim dtTRABAJADORES As New DataTable
    Dim dtPERIODOS As New DataTable
    Dim dtTIPONOMINA As New DataTable
    ''' <summary>
    ''' Left unset until a worker is loaded, so ValidaFechaBloqueo may only run after
    ''' txtClave_LostFocus fills it, which is what _Cargado guards.
    ''' </summary>
    Dim dtBLOQUEOFECHAS As DataTable
    ''' <summary>
    ''' Set False around help dialogs and warnings so that the LostFocus they cause skips
    ''' validation; the next real focus loss then validates the chosen key.
    ''' </summary>
    Dim bContinua As Boolean = True
    ''' <summary>
    ''' Gates every combo-driven cascade and MostrarDatos; it becomes True only at the end of Load,
    ''' so combo changes made while filling the catalogs are ignored.
    ''' </summary>
    Dim lContinua As Boolean = False
    ''' <summary>
    ''' True once a worker has been accepted; period changes re-check blocked dates only while it is
    ''' set, and limpiacampos clears it.
    ''' </summary>
    Dim _Cargado As Boolean = False
    Dim txtCurrent As TextBox
    Dim bCambio As Boolean = False
    Dim FiltroEmpresa As String
    ''' <summary>
    ''' Audit text assembled by btnAceptar_Click and btnBorrar_Click and passed to CreaBitacora,
    ''' which cuts it to 4000 characters.
    ''' </summary>
    Dim _descripcion As String
    Dim FiltroTipoNomina As String
    ''' <summary>
    ''' Upper limits for the three amounts, read from the concept row; 0 means no limit, because
    ''' ValidaTopeCaptura skips the check when a limit is 0.
    ''' </summary>
    Dim _TopeCap1 As Double
    Dim _TopeCap2 As Double
    Dim _TopeCap3 As Double
    ''' <summary>
    ''' User profile key; when it equals "999", txtConcepto_LostFocus zeroes all three limits, so
    ''' that profile captures without caps.
    ''' </summary>
    Dim _CvePerfil As String
    ''' <summary>
    ''' Worker help table for the F4 dialogs, reloaded by filtraPeriodos for each company and set to
    ''' Nothing when the company has no payroll types.
    ''' </summary>
    Dim dtTRABAYUDA As DataTable

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

#Region "Eventos de la Forma"

    ''' <summary>
    ''' Form.Show runs before the catalogs load so the form is on screen while the queries run. The
    ''' table style is set before the grid gets data. lContinua is set last, so MostrarDatos calls
    ''' made during setup do nothing and the grid stays empty until a worker key is accepted.
    ''' </summary>
    Private Sub NC260010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim strCopyright As String = Global.LORVAVEX.My.Application.Info.Copyright.ToString.Trim
            Dim strVersion As String

            strVersion = "20.3.21.1537"
            sbpMensaje.Text = strVersion.Trim
            Me.Show()
            SetTableStyle_()
            SetCatalogosGenerales()
            ' Runs after SetCatalogosGenerales, so it overrides the enabling done by TomaBloqueos:
            ' concept entry and Accept stay off until txtClave_LostFocus accepts a worker.
            txtConcepto.Enabled = False
            btnAceptar.Enabled = False
            Label8.Visible = False

            mCONCEPTO = New CLS_CONCEPTO
            lContinua = True

        Catch ex As Exception
            MessageBox.Show("NC510010_Load : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Enter moves focus as Tab does; F1 and F3 hand the focused control to the PROCNASA helpers.
    ''' </summary>
    Private Sub NC260010_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        ElseIf e.KeyCode = Keys.F1 Then
            PROCNASA.Funciones.ayudaF1_(Me.ActiveControl)
        ElseIf e.KeyCode = Keys.F3 Then
            PROCNASA.Funciones.Nota_(Me.ActiveControl)
        End If

    End Sub

#Region " Datos Empresa "

    ''' <summary>
    ''' Validation is suspended while the F4 help is open, so the focus loss it causes does not
    ''' reject a half-typed key.
    ''' </summary>
    Private Sub txtConcepto_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtConcepto.KeyDown
        If e.KeyCode = Keys.F4 Then
            bContinua = False
            ayudaConceptos_()
            bContinua = True
        End If
    End Sub
    Private Sub txtConcepto_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtConcepto.DoubleClick
        bContinua = False
        ayudaConceptos_()
        bContinua = True

    End Sub
    Private Sub txtConcepto_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtConcepto.GotFocus
        staBar.Panels(1).Text = "<F4> Ayuda de conceptos"

        txtCurrent = CType(sender, TextBox)

    End Sub
    ''' <summary>
    ''' Validates the concept key and prepares the amount boxes. An empty box takes focus back. Keys
    ''' found in dtCONCEPTOSPRE are refused, then keys missing from dtCONCEPTOS, then keys 10, 17
    ''' and 18 with the overtime message. Any other key shows its description, limits and cap
    ''' labels, and each amount box is shown only when its label has text. For example, a row with
    ''' only texto_cap1 set shows txtCap1 alone, while a row with all three texts null shows Label8
    ''' and keeps Accept disabled.
    ''' </summary>
    Private Sub txtConcepto_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtConcepto.LostFocus
        Try
            If txtConcepto.Text.Trim <> String.Empty Then
                Dim dr As DataRow
                Dim drc() As DataRow

                If bContinua = True Then
                    staBar.Panels(1).Text = ""
                    ' Everything is reset before the lookup, so a rejected key leaves no amount
                    ' box shown and Accept off.
                    lblCap1.Visible = False
                    lblCap2.Visible = False
                    lblCap3.Visible = False
                    txtCap1.Visible = False
                    txtCap2.Visible = False
                    txtCap3.Visible = False
                    lblConcepto.Text = ""
                    btnAceptar.Enabled = False

                    If txtConcepto.Text.Trim <> String.Empty Then
                        drc = dtCONCEPTOSPRE.Select("CLAVE_CONCEPTO='" & txtConcepto.Text.Trim & "'")
                        If drc.Length > 0 Then
                            MessageBox.Show("Captura de concepto de Tipo SALDO no permitida en esta pantalla.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            txtConcepto.Enabled = True
                            txtConcepto.Focus()
                        Else
                            drc = dtCONCEPTOS.Select("CLAVE_CONCEPTO='" & txtConcepto.Text.Trim & "'")

                            If drc.Length > 0 Then
                                Select Case txtConcepto.Text.Trim
                                    Case "10"
                                        MessageBox.Show("Captura de Tiempo Extra no permitida en esta pantalla.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                        txtConcepto.Enabled = True
                                        txtConcepto.Focus()
                                    Case "17"
                                        MessageBox.Show("Captura de Tiempo Extra no permitida en esta pantalla.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                        txtConcepto.Enabled = True
                                        txtConcepto.Focus()
                                    Case "18"
                                        MessageBox.Show("Captura de Tiempo Extra no permitida en esta pantalla.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                        txtConcepto.Enabled = True
                                        txtConcepto.Focus()
                                    Case Else
                                        dr = drc(0)
                                        ' The box is rewritten with the catalog's trimmed key, so
                                        ' later lookups and inserts use the catalog form.
                                        txtConcepto.Text = IIf(Not IsDBNull(dr("CLAVE_CONCEPTO")) = True, Trim(dr("CLAVE_CONCEPTO")), "")
                                        lblConcepto.Text = IIf(Not IsDBNull(dr("descripcion")) = True, Trim(dr("descripcion")), "")
                                        lblCap1.Text = ""
                                        lblCap2.Text = ""
                                        lblCap3.Text = ""
                                        txtCap1.Text = "0"
                                        txtCap2.Text = "0"
                                        txtCap3.Text = "0"
                                        ' A null limit becomes 0 and is therefore treated as
                                        ' unlimited; a non-null value is trimmed and converted to
                                        ' Double on assignment.
                                        _TopeCap1 = IIf(Not IsDBNull(dr("TopeCap1")) = True, Trim(dr("TopeCap1")), 0)
                                        _TopeCap2 = IIf(Not IsDBNull(dr("TopeCap2")) = True, Trim(dr("TopeCap2")), 0)
                                        _TopeCap3 = IIf(Not IsDBNull(dr("TopeCap3")) = True, Trim(dr("TopeCap3")), 0)

                                        If _CvePerfil = "999" Then
                                            _TopeCap1 = 0
                                            _TopeCap2 = 0
                                            _TopeCap3 = 0
                                        End If

                                        ' Making a label visible fires its VisibleChanged handler,
                                        ' which clears the paired amount box, so the "0" written
                                        ' above is replaced by an empty text; ValidaTopeCaptura
                                        ' later turns an empty box back into "0".
                                        If Not IsDBNull(dr("texto_cap1")) = True Then
                                            lblCap1.Text = Trim(dr("texto_cap1"))
                                            lblCap1.Visible = True
                                        End If
                                        If Not IsDBNull(dr("texto_cap2")) = True Then
                                            lblCap2.Text = Trim(dr("texto_cap2"))
                                            lblCap2.Visible = True
                                        End If
                                        If Not IsDBNull(dr("texto_cap3")) = True Then
                                            lblCap3.Text = Trim(dr("texto_cap3"))
                                            lblCap3.Visible = True
                                        End If

                                        txtCap1.Visible = IIf(lblCap1.Text.Trim <> String.Empty, True, False)
                                        txtCap2.Visible = IIf(lblCap2.Text.Trim <> String.Empty, True, False)
                                        txtCap3.Visible = IIf(lblCap3.Text.Trim <> String.Empty, True, False)
                                        btnAceptar.Enabled = True
                                        ' Must run after the labels are shown, because the
                                        ' VisibleChanged handlers clear the amount boxes; this
                                        ' call then refills them from the concept's existing grid
                                        ' row, if there is one.
                                        MarcaConceptoEnGrid_(dr("CLAVE_CONCEPTO"))

                                        ' A concept with no capture text cannot be captured here.
                                        If lblCap1.Text.Trim = String.Empty And lblCap2.Text.Trim = String.Empty And lblCap3.Text.Trim = String.Empty Then
                                            Label8.Visible = True
                                            btnAceptar.Enabled = False
                                        End If
                                End Select
                            Else
                                MessageBox.Show("Clave del concepto no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                lblConcepto.Text = ""
                                btnAceptar.Enabled = False
                                txtConcepto.Focus()
                            End If
                        End If
                    Else
                        lblConcepto.Text = ""
                        btnAceptar.Enabled = False
                    End If
                End If
            Else
                txtConcepto.Focus()
            End If

        Catch ex As Exception
            MessageBox.Show("txtConcepto_LostFocus : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The F4 hint is written to sbpMensaje, not to staBar.Panels(1) as the concept box does.
    ''' </summary>
    Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus
        sbpMensaje.Text = "<F4>Busqueda por Nombre"
        txtCurrent = CType(sender, TextBox)
    End Sub
    ''' <summary>
    ''' Enter or Tab on an empty key warns and refocuses; bContinua is off meanwhile so the message
    ''' box's focus change does not trigger the LostFocus lookup.
    ''' </summary>
    Private Sub txtClave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
        If e.KeyCode = Keys.F4 Then
            bContinua = False
            ayudaTrabajadores_()
            bContinua = True
        ElseIf e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Tab Then
            If txtClave.Text.Trim = String.Empty Then
                bContinua = False
                MessageBox.Show("Indique Clave de Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                lblNombre.Text = ""
                btnAceptar.Enabled = False
                txtClave.Focus()
                bContinua = True
            End If
        End If
    End Sub
    Private Sub txtClave_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.DoubleClick
        bContinua = False
        ayudaTrabajadores_()
        bContinua = True
    End Sub
    ''' <summary>
    ''' Accepts a worker. Active workers for the company, key and payroll type are fetched, then the
    ''' exact key is selected. On a match, the key box is locked, concept entry is opened, the
    ''' captures grid is loaded, the worker and its blocked dates are loaded, and the period is
    ''' checked. An unknown key is cleared and refocused. An empty key does nothing here.
    ''' </summary>
    Private Sub txtClave_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.LostFocus
        Try
            Dim dr As DataRow
            Dim drc() As DataRow

            If bContinua = True Then
                staBar.Panels(1).Text = ""
                txtCap1.Text = "0"
                txtCap2.Text = "0"
                txtCap3.Text = "0"

                If txtClave.Text.Trim <> String.Empty Then
                    ' Queries the database on every accepted focus loss; the filtered result
                    ' replaces dtTRABAJADORES.
                    dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresActivosPorEmpresaVacacionesByNomina(gUSUARIO.Login, FiltroEmpresa.Trim, txtClave.Text.Trim, cmbTipoNomina.SelectedValue)
                    drc = dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & txtClave.Text.Trim & "'")
                    If drc.Length > 0 Then
                        Dim nombre As String

                        dr = drc(0)
                        nombre = IIf(Not IsDBNull(dr("nombre_completo")) = True, Trim(dr("nombre_completo")), "")
                        lblNombre.Text = nombre
                        txtClave.Enabled = False
                        txtClave.BackColor = Color.White
                        txtConcepto.Enabled = True
                        btnAceptar.Enabled = True
                        MostrarDatos()
                        ' LoadTrabajador must run before the next line because it creates
                        ' mTRABAJADOR.
                        LoadTrabajador(txtClave.Text.Trim)

                        dtBLOQUEOFECHAS = mTRABAJADOR.GetFechasBloqueoCalendario
                        ' Set before ValidaFechaBloqueo so later period changes keep re-checking
                        ' this worker's blocked dates.
                        _Cargado = True
                        ValidaFechaBloqueo()

                    Else
                        MessageBox.Show("Clave del trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        txtClave.Text = ""
                        txtClave.Enabled = True
                        txtClave.Focus()
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("txtClave_LostFocus : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only resets the form for a new worker; captures are already stored one by one in
    ''' btnAceptar_Click.
    ''' </summary>
    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        limpiacampos()
    End Sub
    ''' <summary>
    ''' Returns the form to the worker-entry state. Hiding the cap labels fires their VisibleChanged
    ''' handlers, which clear the amount boxes when the labels were visible. The closing
    ''' MostrarDatos reloads the grid with an empty worker key.
    ''' </summary>
    Private Sub limpiacampos()
        txtClave.Enabled = True
        Label8.Visible = False
        txtConcepto.Enabled = False
        btnAceptar.Enabled = False
        txtConcepto.Text = ""
        lblConcepto.Text = ""
        btnAceptar.Enabled = False
        dgDatos.DataSource = Nothing
        lblCap1.Visible = False
        lblCap2.Visible = False
        lblCap3.Visible = False
        _Cargado = False
        txtClave.Text = ""
        lblNombre.Text = ""
        MostrarDatos()

    End Sub

    ''' <summary>
    ''' Deletes the grid's current capture after confirmation, and does nothing on an empty grid.
    ''' The audit text is built from the row before it goes away. The state update by ID runs before
    ''' the delete, and then the local row is removed. MostrarDatos reloads the grid from the
    ''' database afterwards.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Try
            Dim ID As Double
            Dim dt As DataTable
            Dim dr As DataRow

            dt = dgDatos.DataSource
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    If MessageBox.Show("¿Desea borrar este registro?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                        ' Reads the row under the grid cursor through the binding manager; the
                        ' hidden ID column from SetTableStyle_ supplies its key.
                        dr = CType(dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current, DataRowView).Row
                        ID = dr("ID")
                        _descripcion = "CAPTURA POR TRABAJADOR, Operacion: BORRAR, Empresa : " & cmbEmpresa.SelectedValue.ToString.Trim
                        _descripcion &= ", Trabajador : " & txtClave.Text.Trim & ", Concepto : " & dr("CLAVE_CONCEPTO").Trim
                        _descripcion &= ", CAP1 = " & dr("CAP1")
                        _descripcion &= ", CAP2 = " & dr("CAP2")
                        _descripcion &= ", CAP3 = " & dr("CAP3")
                        _descripcion &= ", TOTAL = " & dr("TOTAL")

                        _descripcion &= ", ID Borrado = " & ID
                        _descripcion &= ", PERIODO = " & cmbPeriodos.Text.Trim
                        ' The audit entry is written before the delete, and CreaBitacora handles
                        ' its own errors, so a failed audit does not stop the delete.
                        CreaBitacora()

                        mCONCEPTO.ActualizaEstadoCalculadoByID(ID)
                        mCONCEPTO.DeleteIncidencia(ID, cmbEmpresa.SelectedValue.ToString.Trim, txtClave.Text.Trim, dr("CLAVE_CONCEPTO").Trim)
                        dt.Rows.Remove(dr)
                        MostrarDatos()
                        txtConcepto.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the incidences report grouped by "C"; when a worker key is present the record filter
    ''' narrows it to that worker, with single quotes doubled for the report formula.
    ''' </summary>
    Private Sub btnImprimir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImprimir.Click
        Dim oReport As RPT_INCIDENCIAS
        Try
            oReport = New RPT_INCIDENCIAS
            oReport.SetParameterValue("@Agrupacion", "C")
            If txtClave.Text.Trim <> String.Empty Then
                oReport.RecordSelectionFormula = "{dbTRABNOMI_ACT.capturado} and {dbTRABNOMI_ACT.CLAVE_TRABAJADOR} = '" & txtClave.Text.Trim.Replace("'", "''") & "'"
            End If
            Dim frm As New CR_VISOR
            frm.ReporteLogon(oReport)
            frm.crvVisor.ReportSource = oReport
            frm.ShowDialog()
            frm.Dispose()
        Catch ex As Exception
            MessageBox.Show("btnImprimir_Click : " & ex.Message)
        Finally
            oReport.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Disposing the form closes it.
    ''' </summary>
    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Dispose(True)
    End Sub
    ''' <summary>
    ''' Stores one capture. It checks that the concept still exists in the database, applies the
    ''' limits, fills mCONCEPTO and inserts it for the company and period, and audits the insert. It
    ''' then updates the grid and resets the concept fields for the next entry. An amount whose
    ''' label is empty is stored as 0. Val reads only the leading number, so "2.5x" is stored as 2.5
    ''' and an empty box as 0.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            If Not CLS_CONCEPTO.ValidaExisteConcepto(txtConcepto.Text.Trim) Then
                MessageBox.Show("Clave de Concepto no Existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Exit Sub
            End If

            If ValidaTopeCaptura() Then
                With mCONCEPTO
                    .Clave = txtConcepto.Text.Trim
                    .Cap1 = IIf(lblCap1.Text = "", 0, Val(txtCap1.Text))
                    .Cap2 = IIf(lblCap2.Text = "", 0, Val(txtCap2.Text))
                    .Cap3 = IIf(lblCap3.Text = "", 0, Val(txtCap3.Text))
                    .Capturado = True
                    ' The returned id becomes the ID of a new grid row, which later lets
                    ' btnBorrar_Click delete it.
                    Dim id As Integer = mCONCEPTO.InsertIncidenciaPorEmpresa(txtClave.Text, FiltroEmpresa.Trim, cmbPeriodos.Text.Trim)
                    _descripcion = "CAPTURA POR TRABAJADOR, Operacion: CAPTURA, Empresa : " & cmbEmpresa.SelectedValue.ToString.Trim
                    _descripcion &= ", Trabajador : " & txtClave.Text.Trim & ", Concepto : " & txtConcepto.Text.Trim
                    _descripcion &= ", CAP1 = " & IIf(lblCap1.Text = "", 0, Val(txtCap1.Text))
                    _descripcion &= ", CAP2 = " & IIf(lblCap2.Text = "", 0, Val(txtCap2.Text))
                    _descripcion &= ", CAP3 = " & IIf(lblCap3.Text = "", 0, Val(txtCap3.Text))

                    _descripcion &= ", PERIODO = " & cmbPeriodos.Text.Trim

                    CreaBitacora()


                    Dim dt As DataTable = dgDatos.DataSource
                    Dim drc() As DataRow = dt.Select("CLAVE_CONCEPTO='" & txtConcepto.Text.Trim & "'")
                    Dim dr As DataRow

                    ' An existing row keeps its own values, only passed through Val; a new row
                    ' takes the typed amounts and Total 0. The MostrarDatos call below then
                    ' reloads what the database holds.
                    If drc.Length > 0 Then
                        dr = drc(0)

                        dr("cap1") = Val(dr("cap1"))
                        dr("cap2") = Val(dr("cap2"))
                        dr("cap3") = Val(dr("cap3"))
                        dr("Total") = Val(dr("total"))
                    Else
                        dr = dt.NewRow
                        dr("ID") = id
                        dr("CLAVE_CONCEPTO") = txtConcepto.Text.Trim
                        dr("descripcion") = lblConcepto.Text.Trim
                        dr("cap1") = Val(txtCap1.Text)
                        dr("cap2") = Val(txtCap2.Text)
                        dr("cap3") = Val(txtCap3.Text)
                        dr("Total") = 0
                        dt.Rows.Add(dr)
                    End If

                    txtConcepto.Text = ""
                    lblConcepto.Text = ""
                    lblCap1.Text = ""
                    lblCap2.Text = ""
                    lblCap3.Text = ""
                    txtCap1.Text = ""
                    txtCap2.Text = ""
                    txtCap3.Text = ""
                    btnAceptar.Enabled = False
                    txtCap1.Visible = False
                    txtCap2.Visible = False
                    txtCap3.Visible = False
                    MostrarDatos()
                    txtConcepto.Focus()
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        End Try
    End Sub
    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        ExportaDataGridToExcel(dgDatos)
    End Sub
    ''' <summary>
    ''' Forces the current cell to column 0 and selects the whole row, so a click on any cell
    ''' highlights the complete capture.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim dgCelda As New DataGridCell

        dgCelda.RowNumber = dgDatos.CurrentRowIndex
        dgCelda.ColumnNumber = 0
        dgDatos.CurrentCell = dgCelda
        dgDatos.Select(dgCelda.RowNumber)
    End Sub

    ''' <summary>
    ''' Shared key filter for the amount boxes and the worker key: only digits, the period and
    ''' backspace get through. For example, 'a' has code 97, SoloNumeros returns 0, and the key is
    ''' marked handled and dropped.
    ''' </summary>
    Private Sub txtCap_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCap1.KeyPress, txtCap2.KeyPress, txtCap3.KeyPress, txtClave.KeyPress
        Dim bCheck As Short
        Dim txt As TextBox = CType(sender, TextBox)
        bCheck = Asc(e.KeyChar)
        bCheck = SoloNumeros(bCheck, txt.Text)
        If bCheck = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub
    ''' <summary>
    ''' Returns 0 to reject a key and the key code to accept it; code 8 is backspace, which is
    ''' always accepted so the user can delete.
    ''' </summary>
    Public Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short
        If Keyascii = 8 Then Return CShort(Keyascii)
        If InStr(".1234567890", Chr(CInt(Keyascii))) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = Keyascii
        End If
    End Function
#End Region

    ''' <summary>
    ''' Clearing here runs on every visibility change, so showing or hiding a cap label always
    ''' empties its amount box; when shown, the box also takes focus.
    ''' </summary>
    Private Sub lblCap1_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblCap1.VisibleChanged

        txtCap1.Text = ""
        txtCap1.Visible = lblCap1.Visible

        If txtCap1.Visible Then
            txtCap1.Focus()
        End If

    End Sub
    ''' <summary>
    ''' Clears txtCap2 each time the label's visibility changes, and sets the box's visibility from
    ''' lblCap1.
    ''' </summary>
    Private Sub lblCap2_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblCap2.VisibleChanged
        txtCap2.Text = ""
        txtCap2.Visible = lblCap1.Visible

    End Sub
    Private Sub lblCap3_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblCap3.VisibleChanged
        txtCap3.Text = ""
        txtCap3.Visible = lblCap1.Visible
    End Sub

#End Region

#Region "Procedimientos y Funciones"

    ''' <summary>
    ''' Loads the user's profile, the concept catalogs and the companies allowed for the user. With
    ''' no company, every input is disabled.
    ''' </summary>
    Private Sub SetCatalogosGenerales()
        _CvePerfil = CLS_PARAMETROS.GetClavePerfilUsuario(gUSUARIO.Login.Trim)
        dtCONCEPTOS = CLS_CONCEPTO.GetCatalogoConceptosTabla()
        dtCONCEPTOSPRE = CLS_CONCEPTO.GetCatalogoConceptosPrestamosTabla()
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' The SelectedIndexChanged raised here is ignored because lContinua is still False
            ' during Load, so FiltraporEmpresa is called explicitly below.
            cmbEmpresa.SelectedIndex = 0

            HabilitaDesa(True)
            FiltraporEmpresa()
            MostrarDatos()

        Else
            HabilitaDesa(False)
        End If


    End Sub
    ''' <summary>
    ''' Fetches the worker's captures for the company and the period shown in the combo, and enables
    ''' print, export and delete according to the row count. On an exception it shows the error and
    ''' returns Nothing, which leaves the grid without data.
    ''' </summary>
    Private Function SetTrabajadorConceptos_(ByVal ClaveTrabajador As String) As DataTable
        Dim dt As New DataTable
        Try
            dt = CLS_CONCEPTO.GetCapturasNominaByTrabajador(FiltroEmpresa.Trim, cmbPeriodos.Text.Trim, ClaveTrabajador.Trim)

            ValidaReg(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("SetConceptosTrabajador_ : " & ex.Message)
        End Try
    End Function


#Region "Ayudas a Catalogos"

    ''' <summary>
    ''' Opens the concept help over the full catalog; when it returns Nothing the key and
    ''' description stay as they were.
    ''' </summary>
    Private Sub ayudaConceptos_()
        Try
            Dim dr As DataRow

            dr = PROCNASA.Funciones.ayudaF4x_(dtCONCEPTOS, txtConcepto.Text.Trim, "Ayuda de conceptos", "CLAVE_CONCEPTO", "Clave", "descripcion", "Descripción", "", "", "", "")
            If Not dr Is Nothing Then
                txtConcepto.Text = dr("CLAVE_CONCEPTO")
                lblConcepto.Text = dr("descripcion")
            End If
        Catch ex As Exception
            MessageBox.Show("AyudaConceptos_: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the worker help over dtTRABAYUDA and fills the key and name from the chosen row; the
    ''' full check still happens in txtClave_LostFocus.
    ''' </summary>
    Private Sub ayudaTrabajadores_()
        Try
            Dim dr As DataRow
            dr = PROCNASA.Funciones.ayudaF4x_(dtTRABAYUDA, txtClave.Text.Trim, "Ayuda de trabajadores", "CLAVE_TRABAJADOR", "Clave", "nombre_completo", "Nombre", "", "", "", "")
            If Not dr Is Nothing Then
                Dim Nombre As String
                txtClave.Text = dr("CLAVE_TRABAJADOR")
                Nombre = IIf(Not IsDBNull(dr("nombre_completo")) = True, Trim(dr("nombre_completo")), "")
                lblNombre.Text = Nombre
            End If
        Catch ex As Exception
            MessageBox.Show("AyudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Pre-fills the amount boxes from the concept's row in the grid and moves the grid cursor to
    ''' that row. Column 1 of the grid is CLAVE_CONCEPTO because SetTableStyle_ adds ID first. When
    ''' the concept is absent, the amounts stay as they were and no row is left selected.
    ''' </summary>
    Private Sub MarcaConceptoEnGrid_(ByVal ClaveConcepto As String)
        Try
            Dim dt As DataTable
            Dim i As Integer
            Dim drc() As DataRow
            Dim dr As DataRow

            dt = dgDatos.DataSource
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    dgDatos.UnSelect(dgDatos.CurrentRowIndex)
                    drc = dt.Select("CLAVE_CONCEPTO='" & ClaveConcepto.Trim & "'")
                    If drc.Length > 0 Then
                        dr = drc(0)
                        txtCap1.Text = IIf(Not IsDBNull(dr("cap1")) = True, dr("cap1"), "0")
                        txtCap2.Text = IIf(Not IsDBNull(dr("cap2")) = True, dr("cap2"), "0")
                        txtCap3.Text = IIf(Not IsDBNull(dr("cap3")) = True, dr("cap3"), "0")
                    End If
                    For i = 0 To dt.Rows.Count - 1
                        If ClaveConcepto.Trim = dgDatos.Item(i, 1) Then
                            dgDatos.CurrentRowIndex = i
                            dgDatos.Select(i)
                            Exit For
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("MarcaConceptoEnGrid_ : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "DataGrid Trabajadores"

    ''' <summary>
    ''' Adds columns to the grid's first designer table style, so at least one style must exist. The
    ''' column order matters: ID sits at index 0 with width 0, hidden yet still bound for deletes,
    ''' and the concept key sits at index 1 for MarcaConceptoEnGrid_. The amount format shows 1234.5
    ''' as "1,234.50", and null amounts display as "0".
    ''' </summary>
    Private Sub SetTableStyle_()
        Dim DGcolumnA As New DataGridTextBoxColumn

        Try
            Dim DGTableStyle As DataGridTableStyle = dgDatos.TableStyles(0)

            DGcolumnA = New DataGridTextBoxColumn
            With DGcolumnA
                .MappingName = "ID"
                .HeaderText = "Id"
                .Alignment = HorizontalAlignment.Right
                .Width = 0
            End With
            DGTableStyle.GridColumnStyles.Add(DGcolumnA)

            DGcolumnA = New DataGridTextBoxColumn
            With DGcolumnA
                .MappingName = "CLAVE_CONCEPTO"
                .HeaderText = "Clave"
                .Alignment = HorizontalAlignment.Left
                .Width = 50
                .NullText = ""
            End With
            DGTableStyle.GridColumnStyles.Add(DGcolumnA)

            DGcolumnA = New DataGridTextBoxColumn
            With DGcolumnA
                .MappingName = "descripcion"
                .HeaderText = "Descripción"
                .Alignment = HorizontalAlignment.Left
                .Width = 405
                .NullText = ""
            End With
            DGTableStyle.GridColumnStyles.Add(DGcolumnA)

            DGcolumnA = New DataGridTextBoxColumn
            With DGcolumnA
                .MappingName = "cap1"
                .HeaderText = "Cap 1"
                .Format = "##,##0.00"
                .Alignment = HorizontalAlignment.Right
                .Width = 70
                .NullText = "0"
            End With
            DGTableStyle.GridColumnStyles.Add(DGcolumnA)

            DGcolumnA = New DataGridTextBoxColumn
            With DGcolumnA
                .MappingName = "cap2"
                .HeaderText = "Cap 2"
                .Format = "##,##0.00"
                .Alignment = HorizontalAlignment.Right
                .Width = 70
                .NullText = "0"
            End With
            DGTableStyle.GridColumnStyles.Add(DGcolumnA)

            DGcolumnA = New DataGridTextBoxColumn
            With DGcolumnA
                .MappingName = "cap3"
                .HeaderText = "Cap 3"
                .Format = "##,##0.00"
                .Alignment = HorizontalAlignment.Right
                .Width = 65
                .NullText = "0"
            End With
            DGTableStyle.GridColumnStyles.Add(DGcolumnA)

            DGcolumnA = New DataGridTextBoxColumn
            With DGcolumnA
                .MappingName = "total"
                .HeaderText = "Total"
                .Format = "##,##0.00"
                .Alignment = HorizontalAlignment.Right
                .Width = 70
                .NullText = "0"
            End With
            DGTableStyle.GridColumnStyles.Add(DGcolumnA)

            DGTableStyle.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the worker catalog with an empty filter and sets only the key, leaving the name to the
    ''' LostFocus lookup.
    ''' </summary>
    Private Sub ayudaTrabajadoresByNombre_()
        Try
            Dim dr As DataRow

            dr = PROCNASA.Funciones.ayudaF4x_(dtTRABAYUDA, "", "Catálogo de Trabajadores", "CLAVE_TRABAJADOR", "Clave", "nombre_completo", "Nombre", "", "", "", "")
            If Not dr Is Nothing Then
                txtClave.Text = Trim(dr("CLAVE_TRABAJADOR"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Resets the form and reloads everything that depends on the company: payroll types, then
    ''' periods and the worker help table through filtraPeriodos, then the screen lock.
    ''' </summary>
    Private Sub FiltraporEmpresa()
        limpiacampos()
        FiltroEmpresa = cmbEmpresa.SelectedValue
        dtTIPONOMINA = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login, FiltroEmpresa.Trim)

        If Not dtTIPONOMINA Is Nothing AndAlso dtTIPONOMINA.Rows.Count > 0 Then
                cmbTipoNomina.DataSource = dtTIPONOMINA
                cmbTipoNomina.DisplayMember = "descripcion"
                cmbTipoNomina.ValueMember = "CLAVE_NOMINA"
                cmbTipoNomina.SelectedIndex = 0
                filtraPeriodos()
                ' Runs after the combos are filled, so a screen lock overrides everything
                ' limpiacampos and the bindings just enabled. If the company has no payroll types,
                ' its periods are cleared and only the company selector stays enabled.
                TomaBloqueos()
        Else
            ' lContinua is cleared while the combos are emptied so their SelectedIndexChanged
            ' handlers do not run filtraPeriodos or MostrarDatos, and is then restored to its
            ' prior value.
            Dim bSigue As Boolean = lContinua
            lContinua = False
            cmbTipoNomina.DataSource = Nothing
            cmbPeriodos.DataSource = Nothing
            lContinua = bSigue
            dtTRABAYUDA = Nothing
            HabilitaDesa(False)
            cmbEmpresa.Enabled = True
        End If

    End Sub
    ''' <summary>
    ''' Loads the worker help table and the open periods for the company and payroll type, then
    ''' selects the period named in PERIODO_ACTUAL of the first row. For example, rows P01, P02 and
    ''' P03 with PERIODO_ACTUAL "P02" select P02 after first pointing at P01. When no period rows
    ''' come back the combo is left as it was.
    ''' </summary>
    Private Sub filtraPeriodos()
        FiltroTipoNomina = cmbTipoNomina.SelectedValue

        dtTRABAYUDA = CLS_TRABAJADOR.GetTrabajadoresAyuda(gUSUARIO.Login, FiltroEmpresa.Trim)

        dtPERIODOS = CLS_PERIODO.GetFrecuenciasPeriodosAbiertos(FiltroEmpresa.Trim, FiltroTipoNomina)
        If Not dtPERIODOS Is Nothing Then
            If dtPERIODOS.Rows.Count > 0 Then
                Dim Actual As String = dtPERIODOS.Rows(0).Item("PERIODO_ACTUAL")
                cmbPeriodos.DataSource = dtPERIODOS
                cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
                cmbPeriodos.ValueMember = "CLAVE_PERIODO"
                cmbPeriodos.SelectedIndex = 0
                cmbPeriodos.SelectedValue = Actual
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ignored during Load; afterwards each company change rebuilds the dependent combos.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then
            FiltraporEmpresa()
        End If
    End Sub
    ''' <summary>
    ''' Writes one audit row with date, time as HH:mm:ss, user, executable path plus form name,
    ''' machine name and the description cut to 4000 characters. Errors are shown, not rethrown, so
    ''' the calling operation carries on.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim oBitacora As New CLS_PARAMETROS
            _descripcion = Mid(_descripcion, 1, 4000)
            oBitacora.Bita_Fecha = Now.Date
            oBitacora.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            oBitacora.Bita_Usuario = gUSUARIO.Login.Trim
            oBitacora.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            oBitacora.Bita_Descripcion = _descripcion
            oBitacora.Bita_NombrePc = Environ("COMPUTERNAME")
            oBitacora.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Turns all entry controls on or off together; the grid is not included.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        txtClave.Enabled = Valor
        txtConcepto.Enabled = Valor
        txtCap1.Enabled = Valor
        txtCap2.Enabled = Valor
        txtCap3.Enabled = Valor
        btnAceptar.Enabled = Valor
        btnGrabar.Enabled = Valor
        btnImprimir.Enabled = Valor
        btnExportar.Enabled = Valor
        btnBorrar.Enabled = Valor
        cmbTipoNomina.Enabled = Valor
        cmbPeriodos.Enabled = Valor
    End Sub

    Private Sub cmbTipoNomina_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTipoNomina.SelectedIndexChanged
        If lContinua Then
            filtraPeriodos()
        End If
    End Sub

    ''' <summary>
    ''' Reloads the worker's captures for the new period; the block check runs only once a worker is
    ''' loaded, because dtBLOQUEOFECHAS exists only then.
    ''' </summary>
    Private Sub cmbPeriodos_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPeriodos.SelectedIndexChanged
        If lContinua Then
            MostrarDatos()
            If _Cargado Then ValidaFechaBloqueo()
        End If
    End Sub

    ''' <summary>
    ''' Skipped while lContinua is False; an empty worker key is passed through as is.
    ''' </summary>
    Private Sub MostrarDatos()
        If lContinua Then
            dgDatos.DataSource = SetTrabajadorConceptos_(txtClave.Text.Trim)
        End If
    End Sub

    ''' <summary>
    ''' Print, export and delete are enabled only when the captures table has rows; a Nothing table
    ''' counts as empty.
    ''' </summary>
    Private Sub ValidaReg(ByVal dtv As DataTable)

        Dim Valor As Boolean

        If Not dtv Is Nothing AndAlso dtv.Rows.Count > 0 Then
            Valor = True
        Else
            Valor = False
        End If

        btnImprimir.Enabled = Valor
        btnExportar.Enabled = Valor
        btnBorrar.Enabled = Valor

    End Sub

    ''' <summary>
    ''' Creates a fresh worker object for the key and loads its basic record; errors are shown and
    ''' the object is kept.
    ''' </summary>
    Private Sub LoadTrabajador(ByVal ClaveTrabajador As String)
        Try
            mTRABAJADOR = New CLS_TRABAJADOR
            mTRABAJADOR.Clave = ClaveTrabajador
            mTRABAJADOR.LoadKardexBasico()
        Catch ex As Exception
            MessageBox.Show("LoadTrabajador : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Compares the period shown in the combo with the worker's blocked periods. On a match, for
    ''' example when "P05" is listed, concept entry, amounts and Accept are disabled with a message;
    ''' otherwise the same controls are re-enabled.
    ''' </summary>
    Private Sub ValidaFechaBloqueo()
        Dim Valor As Boolean
        If dtBLOQUEOFECHAS.Select("periodo='" & cmbPeriodos.Text.Trim & "'").Length > 0 Then
            Valor = False
            MessageBox.Show("Periodo Bloqueado por Tipo de Nomina.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Else
            Valor = True
        End If

        btnAceptar.Enabled = Valor
        Label3.Enabled = Valor
        lblCap1.Enabled = Valor
        lblCap2.Enabled = Valor
        lblCap3.Enabled = Valor
        txtCap1.Enabled = Valor
        txtCap2.Enabled = Valor
        txtCap3.Enabled = Valor
        txtConcepto.Enabled = Valor

    End Sub

    ''' <summary>
    ''' Checks only visible amount boxes, turning an empty box into "0" first. A limit of 0 skips
    ''' the check. Otherwise any positive amount above the limit fails; the text is converted to a
    ''' number for the comparison. For example, with _TopeCap1 = 8, a value of "10" fails and "8"
    ''' passes. All three boxes are checked, so several messages can appear, and focus ends on the
    ''' last failing box.
    ''' </summary>
    Private Function ValidaTopeCaptura() As Boolean
        Dim bResult As Boolean = True

        If txtCap1.Visible = True Then
            If txtCap1.Text.Trim = vbNullString Then txtCap1.Text = "0"
            If txtCap1.Text.Trim <> vbNullString Then
                If _TopeCap1 <> 0 Then
                    If txtCap1.Text > 0 And txtCap1.Text > _TopeCap1 Then
                        bResult = False
                        MessageBox.Show("El valor capturado revasa el tope permitido.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                        txtCap1.Focus()
                    End If
                End If
            Else
                MessageBox.Show("En CAP1 debe realizar captura", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                bResult = False
            End If
        End If

        If txtCap2.Visible = True Then
            If txtCap2.Text.Trim = vbNullString Then txtCap2.Text = "0"
            If txtCap2.Text.Trim <> vbNullString Then
                If _TopeCap2 <> 0 Then
                    If txtCap2.Text > 0 And txtCap2.Text > _TopeCap2 Then
                        bResult = False
                        MessageBox.Show("El valor capturado revasa el tope permitido.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                        txtCap2.Focus()
                    End If
                End If
            Else
                MessageBox.Show("En CAP2 debe realizar captura", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                bResult = False
            End If
        End If

        If txtCap3.Visible = True Then
            If txtCap3.Text.Trim = vbNullString Then txtCap3.Text = "0"
            If txtCap3.Text.Trim <> vbNullString Then
                If _TopeCap3 <> 0 Then
                    If txtCap3.Text > 0 And txtCap3.Text > _TopeCap3 Then
                        bResult = False
                        MessageBox.Show("El valor capturado revasa el tope permitido.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                        txtCap3.Focus()
                    End If
                End If
            Else
                MessageBox.Show("En CAP3 debe realizar captura", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                bResult = False
            End If
        End If

        Return bResult

    End Function

    ''' <summary>
    ''' Reads the lock flag for this screen and company and disables every input and the grid when
    ''' it is set. The company combo is left alone, so the user can still switch to another company.
    ''' </summary>
    Private Sub TomaBloqueos()
        Dim lBloqueo As Boolean

        lBloqueo = CLS_CATALOGOS.GetBloqueoByPantalla(FiltroEmpresa.Trim, "NC260010")
        txtConcepto.Enabled = Not lBloqueo
        txtClave.Enabled = Not lBloqueo
        txtCap1.Enabled = Not lBloqueo
        txtCap2.Enabled = Not lBloqueo
        txtCap3.Enabled = Not lBloqueo
        btnAceptar.Enabled = Not lBloqueo
        btnGrabar.Enabled = Not lBloqueo
        btnImprimir.Enabled = Not lBloqueo
        btnExportar.Enabled = Not lBloqueo
        btnBorrar.Enabled = Not lBloqueo
        cmbTipoNomina.Enabled = Not lBloqueo
        cmbPeriodos.Enabled = Not lBloqueo
        dgDatos.Enabled = Not lBloqueo

        If lBloqueo = True Then
            MessageBox.Show("Pantalla Bloqueada por el Administrador.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub
#End Region


End Class
End Namespace
