' Records, edits, deletes and prints the incapacity records of a worker in a company picked from
' the user's company list. Load fills the company, rama, riesgo and secuela catalogs and the grid
' style. Leaving the worker key field looks the worker up in dtTRABAJADORES, loads the pay periods
' and reloads the grid with that worker's incapacities and clock absences. Saving checks the new
' date range against both tables, deletes the stored row first when _operacion is EDITAR, inserts
' the form values and writes an audit entry. FiltroEmpresa scopes every worker, period and
' incapacity query, so it must be set before any of them runs.
Imports MinetraPresentation

Namespace ESPIRIT.CAPTURAS
Public Class NC290010
    Inherits System.Windows.Forms.Form
    '------------------------------------------------------------------------------------------------------------------
    Private dtINCAPACIDADES As New DataTable
    Private dtTRABAJADORES As DataTable
    ''' <summary>
    ''' Clock absences of the current worker; btnGrabar_Click only uses the rows whose
    ''' tipo_ausentismo is 'V'.
    ''' </summary>
    Private dtVACACIONES As DataTable
    Private dtRAMAsIMSS As DataTable
    Private dtRIESGOS As DataTable
    Private dtSECUELAS As DataTable
    Private dtCOMPANIAS As DataTable
    ''' <summary>
    ''' Set False while the search dialog runs, so the LostFocus that the dialog causes on txtClave
    ''' does not validate a half-typed key.
    ''' </summary>
    Private lContinua As Boolean = True
    ''' <summary>
    ''' Stays False until Load ends, so the SelectedIndexChanged raised while cmbEmpresa is first
    ''' bound does not reload workers; SetCatalogosGenerales_ calls FiltraporEmpresa itself.
    ''' </summary>
    Private lContinua2 As Boolean = False
    '------------------------------------------------------------------------------------------------------------------
    Private _descripcion As String
    ''' <summary>
    ''' CLAVE_COMPANIA of the selected company, set by FiltraporEmpresa and trimmed wherever it is
    ''' used.
    ''' </summary>
    Private FiltroEmpresa As String
    ''' <summary>
    ''' tipo_nomina of the current worker; TomaPeriodos filters the pay periods by it.
    ''' </summary>
    Private _tiponomina As String
    '------------------------------------------------------------------------------------------------------------------
    Private _operacion As String
    '------------------------------------------------------------------------------------------------------------------
    Private Sub NC290010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Buttons start disabled; CambiaEstadoBotones, called from SetCatalogosGenerales_, then
        ' enables Nuevo, and while the grid is unbound it leaves Borrar, Imprimir and Editar off.
        Call HabilitaBotones(False)
        Me.pnlGrid.Visible = True
        Me.pnlBotones1.Visible = True
        Me.pnlGrid.BringToFront()
        '------------------------------------
        Call SetCatalogosGenerales_()
        Call SetTableStyle_()
        ' With a duration of 1 the final date equals the start date, because the end is start plus
        ' duration minus one day.
        lblFechaFinal.Text = dtpFechaInicio.Value.ToShortDateString
        txtDuracion.Text = "1"
        ' cmbControl's items are not bound here, so index 0 is the default classification.
        cmbControl.SelectedIndex = 0
        '------------------------------------
        lContinua2 = True
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Private Sub NC290010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control in tab order, as Tab would.
        If e.KeyCode = Keys.Enter Then Call Me.ProcessTabKey(True)
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Private Sub txtClave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
        ' F4 opens the name search with lContinua off, for the reason given at its declaration.
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ' The dialog only writes the key into txtClave; the lookup, period load and grid
            ' reload happen the next time txtClave loses focus with lContinua True.
            Call ayudaTrabajadoresByNombre_()
            lContinua = True
        End If
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Private Sub txtClave_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.DoubleClick
        lContinua = False
        Call ayudaTrabajadoresByNombre_()
        lContinua = True
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus
        sbpMensaje.Text = "<F4>Busqueda por Nombre"
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Private Sub txtClave_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.LostFocus
        Try
            ' Skipped while the search dialog is open.
            If lContinua Then
                staBar.Panels(1).Text = ""
                ' An empty key does nothing, so the previous worker's grid stays on screen.
                If Not txtClave.Text.Trim = String.Empty Then
                    Dim drTRABAJADOR As DataRow
                    Dim aryTRABAJADOR() As DataRow
                    Dim NOMBRE As String
                    Dim PATERNO As String
                    Dim MATERNO As String
                    Dim CLAVE As String
                    ' Single quotes are doubled so the key cannot break the DataTable filter, e.g.
                    ' A'1 becomes 'A''1'; the match is exact on the trimmed text.
                    aryTRABAJADOR = dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & txtClave.Text.Trim.Replace("'", "''") & "'")
                    If aryTRABAJADOR.Length > 0 Then
                        drTRABAJADOR = aryTRABAJADOR(0)
                        ' DBNull name parts become empty strings so the full name can be
                        ' concatenated without an exception.
                        NOMBRE = CStr(IIf(Not IsDBNull(drTRABAJADOR.Item("nombre")), Trim(drTRABAJADOR.Item("nombre")), ""))
                        PATERNO = CStr(IIf(Not IsDBNull(drTRABAJADOR.Item("paterno")), Trim(drTRABAJADOR.Item("paterno")), ""))
                        MATERNO = CStr(IIf(Not IsDBNull(drTRABAJADOR.Item("materno")), Trim(drTRABAJADOR.Item("materno")), ""))
                        CLAVE = CStr(IIf(Not IsDBNull(drTRABAJADOR.Item("CLAVE_TRABAJADOR")), Trim(drTRABAJADOR.Item("CLAVE_TRABAJADOR")), ""))
                        ' The trimmed stored key replaces the typed text, so later queries and
                        ' audit entries use the stored form.
                        txtClave.Text = CLAVE
                        lblNombre.Text = NOMBRE & " " & PATERNO & " " & MATERNO
                        ' Must be set before TomaPeriodos, which reads it.
                        _tiponomina = CStr(IIf(Not IsDBNull(drTRABAJADOR.Item("tipo_nomina")), Trim(drTRABAJADOR.Item("tipo_nomina")), ""))
                        Call TomaPeriodos()
                        ' Loads both the incapacities and the vacations that btnGrabar_Click
                        ' compares against, and sets the button states.
                        Call SetIncapacidadesTrabajador_(txtClave.Text)
                        btnNuevo.Focus()
                    Else
                        ' An unknown key is cleared and focus goes back, so the user cannot leave
                        ' the field with an invalid key.
                        MessageBox.Show("Clave del trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        txtClave.Text = ""
                        lblNombre.Text = ""
                        txtClave.Focus()
                    End If
                End If
            End If
            '.........................................
        Catch ex As Exception
            MessageBox.Show("txtClave_LostFocus : " + ex.Message)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Private Sub txtNumero_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNumero.KeyPress
        Dim MiTexto As TextBox = CType(sender, TextBox)
        Try
            ' Only one minus sign is allowed in the folio; every other character is accepted.
            If e.KeyChar = "-" And InStr(MiTexto.Text, "-") > 0 Then e.Handled = True
            '.........................................
        Catch ex As Exception
            MessageBox.Show("txtCap_KeyPress : " + ex.Message)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Private Sub txtDuracion_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDuracion.KeyPress
        Dim MiTexto As TextBox = CType(sender, TextBox)
        Try
            ' Only digits and control keys such as Backspace pass; pasted text is not filtered,
            ' which is why Val reads the number later.
            If Not Char.IsNumber(e.KeyChar) And Not Char.IsControl(e.KeyChar) Then e.Handled = True
            '.........................................
        Catch ex As Exception
            MessageBox.Show("txtCap_KeyPress : " + ex.Message)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Private Sub txtDuracion_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDuracion.LostFocus
        ' The range is inclusive: final date = start + (days - 1). Example: start on the 10th with
        ' 3 days gives the 12th; an empty field gives Val 0, so the day before the start.
        lblFechaFinal.Text = DateAdd(DateInterval.Day, Val(txtDuracion.Text) - 1, dtpFechaInicio.Value).ToShortDateString
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Private Sub dtpFechaInicio_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFechaInicio.ValueChanged
        ' Same formula as txtDuracion_LostFocus, so changing either the start or the duration
        ' keeps the label in step.
        lblFechaFinal.Text = DateAdd(DateInterval.Day, Val(txtDuracion.Text) - 1, dtpFechaInicio.Value).ToShortDateString
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        ' DataGridCell is a structure, so it can be filled without New.
        Dim MiCeldita As DataGridCell
        '...............................................................
        ' Mueve el cursor del dgrid siempre a la primer columna
        '...............................................................
        MiCeldita.RowNumber = dgDatos.CurrentRowIndex
        MiCeldita.ColumnNumber = 0
        dgDatos.CurrentCell = MiCeldita
        ' Keeping column 0, the hidden ID, as the current cell lets dgDatos.Item(row, 0) return
        ' the record ID elsewhere in the form.
        dgDatos.Select(MiCeldita.RowNumber)
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Private Sub btnGrabar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        Try
            ' validaDatos_ only requires the worker key and folio; dates and duration are taken as
            ' they are.
            If validaDatos_() Then
                Dim FechaInicial As String
                Dim FechaFinal As String
                Dim FiltroEmpleado As String
                Dim aryINCAPACIDADES() As DataRow
                Dim aryVACACIONES() As DataRow
                Dim drINCAPACIDADES As DataRow
                Dim MAUSENTISMO As CLS_AUSENTISMO
                Dim NumeroId As Integer
                Dim Anticipadas As String
                Dim Periodo As String
                '........................................................
                FechaInicial = dtpFechaInicio.Value.ToShortDateString
                FechaFinal = lblFechaFinal.Text
                ' A period is only stored when the anticipated box is checked; otherwise it is
                ' saved as empty.
                If chkAnticipadas.Checked Then
                    Anticipadas = "SI"
                    Periodo = cmbPeriodos.Text.Trim
                Else
                    Anticipadas = "NO"
                    Periodo = ""
                End If
                ' Two ranges overlap when the existing end is on or after the new start and the
                ' existing start is on or before the new end. Example: existing 01–05 and new
                ' 05–08 gives 05>=05 and 01<=08, so they overlap; a new range of 06–08 fails the
                ' first test and is accepted.
                FiltroEmpleado = "(fecha_final>='" & FechaInicial & "') AND (fecha_inicial<='" & FechaFinal & "')"
                ' When editing, the row being edited is left out so it is not compared with
                ' itself; its ID comes from the hidden column of the current grid row.
                If _operacion = "EDITAR" Then FiltroEmpleado &= " AND (ID <> " & CInt(dgDatos.Item(dgDatos.CurrentRowIndex, 0)) & ")"
                aryINCAPACIDADES = dtINCAPACIDADES.Select(FiltroEmpleado)
                '........................................................
                Dim cADENAvac As String = "(fecha_ausentismo >= '" & FechaInicial & "') AND (fecha_ausentismo <='" & FechaFinal & "') AND (tipo_ausentismo = 'V')"
                aryVACACIONES = dtVACACIONES.Select(cADENAvac)
                '.........................................................
                If aryINCAPACIDADES.Length > 0 Or aryVACACIONES.Length > 0 Then
                    If aryINCAPACIDADES.Length > 0 Then
                        drINCAPACIDADES = aryINCAPACIDADES(0)
                        MessageBox.Show("Incapacidad se empalma con otra incapacidad en fechas del " & Format(drINCAPACIDADES.Item("fecha_inicial"), "dd/MM/yyyy") & " al " & Format(drINCAPACIDADES.Item("fecha_final"), "dd/MM/yyyy"), "Presiona el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        dtpFechaInicio.Focus()
                    ElseIf aryVACACIONES.Length > 0 Then
                        ' The message shows the new range, not the date of the vacation.
                        MessageBox.Show("Incapacidad se empalma con vacaciones en fechas del " & FechaInicial & " al " & FechaFinal, "Presiona el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        dtpFechaInicio.Focus()
                    End If
                Else
                    MAUSENTISMO = New CLS_AUSENTISMO
                    ' Editing removes the stored row by its ID and then inserts the form values
                    ' through the same path as a new record.
                    If _operacion = "EDITAR" Then
                        NumeroId = dgDatos.Item(dgDatos.CurrentRowIndex, 0)
                        MAUSENTISMO.Id = NumeroId
                        MAUSENTISMO.ClaveEmpresa = FiltroEmpresa.Trim
                        MAUSENTISMO.DeleteIncapacidad()
                    End If
                    MAUSENTISMO.ClaveTrabajador = txtClave.Text
                    MAUSENTISMO.FolioIncapacidad = txtNumero.Text
                    MAUSENTISMO.FechaInicial = dtpFechaInicio.Value
                    ' The final date is parsed back from the label text in the current culture.
                    MAUSENTISMO.FechaFinal = CDate(lblFechaFinal.Text)
                    MAUSENTISMO.Duracion = CInt(Val(txtDuracion.Text))
                    MAUSENTISMO.RamaImss = CType(cmbRama.SelectedValue, String)
                    MAUSENTISMO.RiesgoTrabajo = cmbRiesgo.SelectedValue
                    MAUSENTISMO.Secuela = CType(cmbSecuela.SelectedValue, String)
                    ' The classification is stored as the item text of cmbControl.
                    MAUSENTISMO.Clasificacion = CType(cmbControl.SelectedItem, String)
                    MAUSENTISMO.Nota = txtNota.Text
                    MAUSENTISMO.ClaveEmpresa = FiltroEmpresa.Trim
                    MAUSENTISMO.Anticipadas = Anticipadas.Trim
                    MAUSENTISMO.Periodo = Periodo.Trim
                    MAUSENTISMO.InsertIncapacidad()
                    '--------------------------------------------------------------------------------------------------------------------------'
                    _descripcion = "INCAPACIDADES Operacion : " & _operacion.Trim
                    _descripcion &= ", Trabajador: " & txtClave.Text.Trim
                    _descripcion &= ", Empresa: " & FiltroEmpresa.Trim
                    _descripcion &= ", Folio: " & txtNumero.Text.Trim
                    _descripcion &= ", FInicio : " & dtpFechaInicio.Value.ToString.Trim
                    _descripcion &= ", FFinal : " & CDate(lblFechaFinal.Text)
                    _descripcion &= ", Duracion : " & Val(txtDuracion.Text)
                    _descripcion &= ", Rama IMSS : " & cmbRama.Text.Trim
                    _descripcion &= ", Riesgo Trabajo : " & cmbRiesgo.Text.Trim
                    _descripcion &= ", Secuela : " & cmbSecuela.Text.Trim
                    _descripcion &= ", Clasificacion : " & cmbControl.Text.Trim
                    _descripcion &= ", Anticipadas: " & Anticipadas.Trim
                    _descripcion &= ", Periodo: " & Periodo.Trim
                    Call CreaBitacora()
                    '--------------------------------------------------------------------------------------------------------------------------'
                    MessageBox.Show("Incapacidad ha sido registrada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' LimpiaCampos_ keeps the worker key, so the grid can be reloaded for the same
                    ' worker.
                    Call LimpiaCampos_()
                    Call SetIncapacidadesTrabajador_(txtClave.Text)
                End If
            End If
            '.........................................
        Catch ex As Exception
            MessageBox.Show("btnGrabar_Click : " + ex.Message)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Returns to the grid without clearing the entry fields or changing _operacion.
        Me.pnlGrid.Visible = True
        Me.pnlBotones1.Visible = True
        txtClave.Focus()
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Private Sub btnNuevo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        ' Hiding the grid and button panels shows the entry fields; NUEVO means btnGrabar_Click
        ' inserts without deleting first, and the fields are not cleared here.
        Me.pnlGrid.Visible = False
        Me.pnlBotones1.Visible = False
        _operacion = "NUEVO"
        ' The folio can only be typed for a new record; btnEditar_Click locks it.
        txtNumero.Enabled = True
        txtNumero.Focus()
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Private Sub btnCerrar_Click_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Disposing the form closes it.
        Call Dispose(True)
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Private Sub btnBorrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Dim NumeroId As Integer
        Dim MAUSENTISMO As CLS_AUSENTISMO
        ' Requires a loaded, non-empty incapacity table.
        If Not dtINCAPACIDADES Is Nothing AndAlso dtINCAPACIDADES.Rows.Count > 0 Then
            If MessageBox.Show("¿Desea borrar ésta incapacidad?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Try
                    _operacion = "BORRAR"
                    ' The ID comes from the hidden grid column, and the row from DefaultView at
                    ' the same index; they match because the grid shows the view sorted by
                    ' fecha_inicial and grid sorting is off.
                    NumeroId = dgDatos.Item(dgDatos.CurrentRowIndex, 0)
                    Dim drINCAPACIDAD As DataRow = dtINCAPACIDADES.DefaultView.Item(dgDatos.CurrentRowIndex).Row
                    '--------------------------------------------------------------------------------------------------------------------------
                    _descripcion = "INCAPACIDADES Operacion : Borrar"
                    _descripcion &= ", Trabajador: " & txtClave.Text.Trim
                    _descripcion &= ", Empresa: " & FiltroEmpresa.Trim
                    _descripcion &= ", Folio: " & drINCAPACIDAD.Item("numero_incapacidad")
                    _descripcion &= ", FInicio : " & drINCAPACIDAD.Item("fecha_inicial")
                    _descripcion &= ", FFinal : " & drINCAPACIDAD.Item("fecha_final")
                    _descripcion &= ", Duracion : " & drINCAPACIDAD.Item("duracion")
                    Call CreaBitacora()
                    '--------------------------------------------------------------------------------------------------------------------------
                    MAUSENTISMO = New CLS_AUSENTISMO
                    MAUSENTISMO.Id = NumeroId
                    MAUSENTISMO.ClaveEmpresa = FiltroEmpresa.Trim
                    MAUSENTISMO.DeleteIncapacidad()
                    ' Reloading after the last row is gone unbinds the grid and turns off Borrar,
                    ' Imprimir and Editar.
                    Call SetIncapacidadesTrabajador_(txtClave.Text)
                    '.........................................
                Catch ex As Exception
                    MessageBox.Show("btnBorrar_Click : " + ex.Message)
                End Try
            End If
        End If
        ' Focus returns to the key field in every case, including a No answer.
        txtClave.Focus()
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Private Sub LimpiaCampos_()
        ' The duration goes back to 1 while the label is emptied; setting the start date below can
        ' raise dtpFechaInicio_ValueChanged, which fills the label again.
        txtNumero.Text = ""
        txtDuracion.Text = "1"
        lblFechaFinal.Text = ""
        dtpFechaInicio.Value = Date.Now
        txtNota.Text = ""
        Me.pnlGrid.Visible = True
        Me.pnlBotones1.Visible = True
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Private Sub SetIncapacidadesTrabajador_(ByVal ClaveTrabajador As String)
        Try
            Dim MTRABAJADOR As New CLS_TRABAJADOR
            ' The old table is cleared and then replaced by a new one from CLS_AUSENTISMO, and the
            ' grid is rebound to it below.
            dtINCAPACIDADES.Clear()
            dtINCAPACIDADES = CLS_AUSENTISMO.GetIncapacidadesByTrabajadorEmpresa(ClaveTrabajador, FiltroEmpresa.Trim)
            ' Sorting by start date fixes the row order that both the grid and btnBorrar_Click's
            ' DefaultView index rely on.
            dtINCAPACIDADES.DefaultView.Sort = "fecha_inicial"
            ' Keeps the grid from showing an empty new-row line.
            dtINCAPACIDADES.DefaultView.AllowNew = False
            MTRABAJADOR.Clave = ClaveTrabajador
            dtVACACIONES = MTRABAJADOR.GetAusentismosReloj(FiltroEmpresa.Trim)
            ' When there are no records the grid is unbound, and CambiaEstadoBotones then disables
            ' the buttons that act on a row.
            If dtINCAPACIDADES.Rows.Count > 0 Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dtINCAPACIDADES
                dgDatos.Select(0)
            Else
                dgDatos.Enabled = False
                dgDatos.DataSource = Nothing
            End If
            Call CambiaEstadoBotones()
            ' Otra consulta is enabled once a worker has been loaded, even one with no records.
            btnOtraCon.Enabled = True
            '.........................................
        Catch ex As Exception
            MessageBox.Show("SetIncapacidadesTrabajador_ : " + ex.Message)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Private Function GetTrabajadores_() As Integer
        Try
            dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresTodosPorEmpresa(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
            Return 0
            '.........................................
        Catch ex As Exception
            MessageBox.Show("GetTrabajadores_ : " + ex.Message)
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------
    Private Function SetCatalogosGenerales_()
        Try
            dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
            If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
                txtClave.Enabled = True
                Call CambiaEstadoBotones()
                '.............................................
                Me.cmbEmpresa.Enabled = True
                Me.cmbEmpresa.DataSource = dtCOMPANIAS
                Me.cmbEmpresa.DisplayMember = "nombre_compania"
                Me.cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                ' The first company is selected while lContinua2 is still False, so the selection
                ' handler does nothing and FiltraporEmpresa is called directly next.
                cmbEmpresa.SelectedIndex = 0
                '
                FiltraporEmpresa()
                '.............................................
                dtRAMAsIMSS = CLS_CATALOGOS.GetCatalogoRamaImss()
                dtRAMAsIMSS.TableName = "RAMAS"
                dtRIESGOS = CLS_CATALOGOS.GetCatalogoRiesgosTrabajo()
                dtRIESGOS.TableName = "RIESGOS"
                dtSECUELAS = CLS_CATALOGOS.GetCatalogoSecuelasIncapacidad()
                dtSECUELAS.TableName = "SECUELAS"
                ' The three catalogs share one DataSet so the relations can link riesgos and
                ' secuelas to a rama by CLAVE_RAMA. By default these relations also create
                ' constraints, so duplicate CLAVE_RAMA values in RAMAS or child rows without a
                ' parent rama make Add throw, and the Catch shows the message.
                Dim Ds As New DataSet("TABLAS")
                Ds.Tables.Add(dtRAMAsIMSS)
                Ds.Tables.Add(dtRIESGOS)
                Ds.Tables.Add(dtSECUELAS)
                Ds.Relations.Add("RAMA_RIESGO", Ds.Tables("RAMAS").Columns("CLAVE_RAMA"), Ds.Tables("RIESGOS").Columns("CLAVE_RAMA"))
                Ds.Relations.Add("RAMA_SECUELA", Ds.Tables("RAMAS").Columns("CLAVE_RAMA"), Ds.Tables("SECUELAS").Columns("CLAVE_RAMA"))
                cmbRama.DisplayMember = "descripcion"
                cmbRama.ValueMember = "CLAVE_RAMA"
                ' DisplayMember and ValueMember are set before DataSource, so the first binding
                ' already uses them.
                cmbRama.DataSource = Ds.Tables("RAMAS")
                ' Riesgo and secuela only list the rows of the rama selected in cmbRama, through the
                ' relations (cmbRama_SelectedIndexChanged; Mono's combos follow no relation path).
                cmbRiesgo.DisplayMember = "descripcion"
                cmbRiesgo.ValueMember = "CLAVE_RIESGO"
                cmbSecuela.DisplayMember = "descripcion"
                cmbSecuela.ValueMember = "CLAVE_SECUELA"
                ' Called directly so riesgo and secuela are filled for the rama selected after
                ' binding.
                cmbRama_SelectedIndexChanged(cmbRama, EventArgs.Empty)
                '.............................................
            Else
                dgDatos.Enabled = False
                dgDatos.DataSource = Nothing
                txtClave.Enabled = False
                Me.cmbEmpresa.Enabled = False
                Call CambiaEstadoBotones()
                '.............................................
            End If
            '.........................................
        Catch ex As Exception
            MessageBox.Show("GetCatalogosGenerales_ : " + ex.Message)
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------
    Private Sub cmbRama_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbRama.SelectedIndexChanged
        ' SelectedItem is not a DataRowView before binding or when the list is empty, so nothing
        ' is rebound then.
        If TypeOf cmbRama.SelectedItem IsNot DataRowView Then Exit Sub
        ' CreateChildView returns only the related rows; a rama with CLAVE_RAMA X lists only the
        ' riesgos with CLAVE_RAMA X. Rebinding resets the child selection, so callers must set the
        ' rama before the riesgo or secuela.
        cmbRiesgo.DataSource = CType(cmbRama.SelectedItem, DataRowView).CreateChildView("RAMA_RIESGO")
        cmbSecuela.DataSource = CType(cmbRama.SelectedItem, DataRowView).CreateChildView("RAMA_SECUELA")
    End Sub
    ''' <summary>
    ''' Nuevo is always enabled; Borrar, Imprimir and Editar follow whether the grid has a data
    ''' source.
    ''' </summary>
    Private Sub CambiaEstadoBotones()
        btnNuevo.Enabled = True
        btnBorrar.Enabled = IIf(dgDatos.DataSource Is Nothing, False, True)
        btnImprimir.Enabled = IIf(dgDatos.DataSource Is Nothing, False, True)
        btnEditar.Enabled = IIf(dgDatos.DataSource Is Nothing, False, True)
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Private Sub HabilitaBotones(ByVal valor As Boolean)
        btnNuevo.Enabled = valor
        btnBorrar.Enabled = valor
        btnImprimir.Enabled = valor
        btnEditar.Enabled = valor
        btnOtraCon.Enabled = valor
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Private Sub ayudaTrabajadores_()
        Try
            Dim drTRABAJADOR As DataRow
            drTRABAJADOR = PROCNASA.Funciones.ayudaF4x_(dtTRABAJADORES, txtClave.Text.Trim, _
                "Ayuda de trabajadores", _
                "nombre_completo", _
                "Nombre", _
                "CLAVE_TRABAJADOR", _
                "Clave", "", "", "", "")
            ' Nothing is returned when no worker is chosen, and the fields are left unchanged.
            If Not drTRABAJADOR Is Nothing Then
                txtClave.Text = CType(drTRABAJADOR.Item("CLAVE_TRABAJADOR"), String)
                lblNombre.Text = Trim(CType(drTRABAJADOR.Item("nombre_completo"), String))
            End If
            '.........................................
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " + ex.Message)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Private Function validaDatos_() As Boolean
        ' The key is checked first, then the folio; the first empty field gets focus.
        If txtClave.Text.Trim = String.Empty Then
            MessageBox.Show("Indique clave de Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtClave.Focus()
            Return False
        ElseIf txtNumero.Text.Trim = String.Empty Then
            MessageBox.Show("Indique número de Incapacidad", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtNumero.Focus()
            Return False
        Else
            Return True
        End If
    End Function
    '------------------------------------------------------------------------------------------------------------------
    Private Sub SetTableStyle_()
        Dim dgtxtc As New DataGridTextBoxColumn
        Try
            ' Uses the first table style already on dgDatos; if there is none, the exception is
            ' caught and shown.
            Dim mTableStyle As DataGridTableStyle = dgDatos.TableStyles(0)
            '-------------------------------------------------------------------------------
            dgtxtc = New DataGridTextBoxColumn
            dgtxtc.MappingName = "ID"
            dgtxtc.HeaderText = "ID"
            ' Width 0 hides the ID but keeps it as column 0, which the grid handlers read through
            ' dgDatos.Item(row, 0).
            dgtxtc.Width = 0
            dgtxtc.NullText = ""
            mTableStyle.GridColumnStyles.Add(dgtxtc)
            '-------------------------------------------------------------------------------
            dgtxtc = New DataGridTextBoxColumn
            dgtxtc.MappingName = "fecha_inicial"
            dgtxtc.HeaderText = "F. Inicio"
            dgtxtc.Alignment = HorizontalAlignment.Center
            ' Dates display as dd/MM/yyyy whatever the culture.
            dgtxtc.Format = "dd/MM/yyyy"
            dgtxtc.Width = 80
            dgtxtc.NullText = ""
            mTableStyle.GridColumnStyles.Add(dgtxtc)
            '-------------------------------------------------------------------------------
            dgtxtc = New DataGridTextBoxColumn
            dgtxtc.MappingName = "fecha_final"
            dgtxtc.HeaderText = "F. Fin"
            dgtxtc.Alignment = HorizontalAlignment.Center
            dgtxtc.Format = "dd/MM/yyyy"
            dgtxtc.Width = 80
            dgtxtc.NullText = ""
            mTableStyle.GridColumnStyles.Add(dgtxtc)
            '-------------------------------------------------------------------------------
            dgtxtc = New DataGridTextBoxColumn
            dgtxtc.MappingName = "numero_incapacidad"
            dgtxtc.HeaderText = "Número"
            dgtxtc.Alignment = HorizontalAlignment.Center
            dgtxtc.Width = 65
            dgtxtc.NullText = ""
            mTableStyle.GridColumnStyles.Add(dgtxtc)
            '-------------------------------------------------------------------------------
            dgtxtc = New DataGridTextBoxColumn
            dgtxtc.MappingName = "duracion"
            dgtxtc.HeaderText = "Dias"
            dgtxtc.Alignment = HorizontalAlignment.Right
            dgtxtc.Width = 40
            dgtxtc.NullText = ""
            mTableStyle.GridColumnStyles.Add(dgtxtc)
            '-------------------------------------------------------------------------------
            dgtxtc = New DataGridTextBoxColumn
            dgtxtc.MappingName = "tipo"
            dgtxtc.HeaderText = "Rama"
            dgtxtc.Alignment = HorizontalAlignment.Center
            dgtxtc.Width = 50
            dgtxtc.NullText = ""
            mTableStyle.GridColumnStyles.Add(dgtxtc)
            '-------------------------------------------------------------------------------
            dgtxtc = New DataGridTextBoxColumn
            dgtxtc.MappingName = "DESC_RIESGO"
            dgtxtc.HeaderText = "Riesgo"
            dgtxtc.Alignment = HorizontalAlignment.Center
            dgtxtc.Width = 50
            dgtxtc.NullText = ""
            mTableStyle.GridColumnStyles.Add(dgtxtc)
            '-------------------------------------------------------------------------------
            dgtxtc = New DataGridTextBoxColumn
            dgtxtc.MappingName = "clasificacion"
            dgtxtc.HeaderText = "Clasificacion"
            dgtxtc.Alignment = HorizontalAlignment.Left
            dgtxtc.Width = 120
            dgtxtc.NullText = ""
            mTableStyle.GridColumnStyles.Add(dgtxtc)
            '-------------------------------------------------------------------------------
            dgtxtc = New DataGridTextBoxColumn
            dgtxtc.MappingName = "anticipadas"
            dgtxtc.HeaderText = "Anticipadas"
            dgtxtc.Alignment = HorizontalAlignment.Left
            dgtxtc.Width = 80
            dgtxtc.NullText = ""
            mTableStyle.GridColumnStyles.Add(dgtxtc)
            '-------------------------------------------------------------------------------
            dgtxtc = New DataGridTextBoxColumn
            dgtxtc.MappingName = "periodo"
            dgtxtc.HeaderText = "Periodo Aplica"
            dgtxtc.Alignment = HorizontalAlignment.Left
            dgtxtc.Width = 85
            dgtxtc.NullText = ""
            mTableStyle.GridColumnStyles.Add(dgtxtc)
            '-------------------------------------------------------------------------------
            mTableStyle.ReadOnly = True
            mTableStyle.AllowSorting = False
            mTableStyle.RowHeadersVisible = False
            mTableStyle.AllowSorting = False
            '.........................................
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " + ex.Message)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Private Sub ayudaTrabajadoresByNombre_()
        Try
            Dim drTRABAJADOR As DataRow
            ' An empty start text opens the full list; only the key is filled, and the lookup runs
            ' when txtClave loses focus.
            drTRABAJADOR = PROCNASA.Funciones.ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores", _
                "nombre_completo", _
                "Nombre", _
                "CLAVE_TRABAJADOR", _
                "Clave", "", "", "", "")
            If Not drTRABAJADOR Is Nothing Then
                txtClave.Text = Trim(CType(drTRABAJADOR.Item("CLAVE_TRABAJADOR"), String))
            End If
            '.........................................
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " + ex.Message)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Private Sub btnImprimir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnImprimir.Click
        Dim rpt As RPT_INCAP
        Try
            rpt = New RPT_INCAP
            ' The report is filtered by the worker key passed in @CLAVE.
            rpt.SetParameterValue("@CLAVE", txtClave.Text.Trim)
            '-----------------------------------------
            Dim f As New CR_VISOR
            ' The viewer logs the report on before showing it modally, and is disposed once it
            ' closes.
            f.ReporteLogon(rpt)
            f.crvVisor.ReportSource = rpt
            f.ShowDialog()
            f.Dispose()
            '.........................................
        Catch ex As Exception
            MessageBox.Show("btnImprimir_Click : " + ex.Message)
        Finally
            rpt.Dispose()
        End Try
    End Sub
    '----------
    Private Sub CreaBitacora()
        Try
            Dim MPARAMETROS As New CLS_PARAMETROS
            ' Mid keeps at most the first 4000 characters.
            _descripcion = Mid(_descripcion, 1, 4000)
            ' Date and time are stored separately, the time in 24-hour HH:mm:ss.
            MPARAMETROS.Bita_Fecha = Now.Date
            MPARAMETROS.Bita_Hora = Format(System.DateTime.Now, "HH:mm:ss")
            MPARAMETROS.Bita_Usuario = gUSUARIO.Login.Trim
            ' The executable path plus the form name records where the action came from.
            MPARAMETROS.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            MPARAMETROS.Bita_Descripcion = _descripcion
            ' Reads the COMPUTERNAME environment variable.
            MPARAMETROS.Bita_NombrePc = Environ("COMPUTERNAME")
            MPARAMETROS.InsertBitacoraUsuarios()
            '.........................................
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " + ex.Message)
        End Try
    End Sub
    '----------
    Private Sub FiltraporEmpresa()
        ' SelectedValue is CLAVE_COMPANIA because of ValueMember; it is converted to String on
        ' assignment.
        FiltroEmpresa = cmbEmpresa.SelectedValue
        ' Only the worker list is reloaded; the grid of a worker already shown is not cleared
        ' here.
        dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresTodosEmpresaPfl(FiltroEmpresa.Trim)
    End Sub
    '----------
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Ignored until Load has finished.
        If lContinua2 Then FiltraporEmpresa()
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub TomaPeriodos()
        Dim dtPERIODOS As DataTable
        ' Pay periods depend on both the company and the worker's payroll type.
        dtPERIODOS = CLS_PERIODO.GetFrecuenciasPeriodos(FiltroEmpresa.Trim, _tiponomina.Trim)
        If Not dtPERIODOS Is Nothing AndAlso dtPERIODOS.Rows.Count > 0 Then
            cmbPeriodos.Enabled = True
            cmbPeriodos.DataSource = dtPERIODOS
            cmbPeriodos.DisplayMember = "Periodo"
            cmbPeriodos.ValueMember = "Periodo"
            ' The first period is preselected so a value is there if anticipated is checked.
            cmbPeriodos.SelectedIndex = 0
        Else
            cmbPeriodos.Enabled = False
            cmbPeriodos.DataSource = Nothing
        End If
        ' Whatever happened above, the list is only usable while anticipated is checked; the
        ' binding stays in place.
        cmbPeriodos.Enabled = chkAnticipadas.Checked
    End Sub
    '----------
    Private Sub chkAnticipadas_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAnticipadas.CheckedChanged
        cmbPeriodos.Enabled = chkAnticipadas.Checked
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub btnOtraCon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOtraCon.Click
        ' Resets the form for another worker lookup; the row buttons are disabled, so
        ' dtINCAPACIDADES being left loaded does no harm.
        dgDatos.Enabled = False
        dgDatos.DataSource = Nothing
        txtClave.Text = ""
        lblNombre.Text = ""
        Call HabilitaBotones(False)
        btnOtraCon.Enabled = False
        txtClave.Focus()
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        Dim NumeroId As Integer
        Dim dTable As DataTable
        Dim drROW As DataRow
        '---------------------------------------------------------------------
        If Not dtINCAPACIDADES Is Nothing AndAlso dtINCAPACIDADES.Rows.Count > 0 Then
            NumeroId = dgDatos.Item(dgDatos.CurrentRowIndex, 0)
            _operacion = "EDITAR"
            txtNumero.Enabled = False
            Dim MAUSENTISMO As New CLS_AUSENTISMO
            ' The record is reloaded by ID because the grid does not carry the rama, riesgo,
            ' secuela or nota keys.
            dTable = MAUSENTISMO.GetIncapacidadesByID(NumeroId)
            If Not dTable Is Nothing AndAlso dTable.Rows.Count > 0 Then
                drROW = dTable.Rows(0)
                txtNumero.Text = CStr(drROW.Item("numero_incapacidad"))
                ' Setting the start date can recompute the label from the old duration; the
                ' duration and label are overwritten from the record right after, so the stored
                ' final date is shown.
                dtpFechaInicio.Value = CDate(drROW.Item("fecha_inicial"))
                txtDuracion.Text = CStr(drROW.Item("duracion"))
                lblFechaFinal.Text = CStr(drROW.Item("fecha_final"))
                ' The rama goes first because its SelectedIndexChanged rebinds the riesgo and
                ' secuela lists, which would otherwise lose the values set below.
                cmbRama.SelectedValue = drROW.Item("CLAVE_RAMA")
                cmbSecuela.SelectedValue = drROW.Item("CLAVE_SECUELA")
                txtNota.Text = CStr(drROW.Item("nota"))
                ' "SI" checks the box, and its CheckedChanged enables cmbPeriodos.
                chkAnticipadas.Checked = CBool(IIf(drROW.Item("anticipadas") = "SI", True, False))
                ' The period is selected by value; if it is not in the list, the selection does
                ' not move to it.
                cmbPeriodos.SelectedValue = drROW.Item("periodo")
                cmbRiesgo.SelectedValue = drROW.Item("CLAVE_RIESGO")
                ' The classification is stored upper-cased, so the item is found ignoring case.
                Dim iControl As Integer = cmbControl.FindStringExact(Convert.ToString(drROW.Item("clasificacion")))
                If iControl >= 0 Then cmbControl.SelectedIndex = iControl
                '
                pnlGrid.Visible = False
                pnlBotones1.Visible = False
                txtNumero.Focus()
            End If
        End If
    End Sub

End Class
End Namespace
