' Windows Forms screen for capturing and maintaining a worker's loans. The user picks a company
' and enters or searches a worker key. The form then loads the worker's data, catalog descriptions
' and loan rows into dgDatos, from which loans can be created, edited, deleted, paid down in a
' dialog, shown as an account statement or transferred. Save, update and delete each build an
' audit text in _descripcion and write it through CreaBitacora before calling the matching
' CLS_PRESTAMOS method, then reload the grid with SetConceptosTrabajador. Several flags are shared
' across handlers: lContinua mutes LostFocus validation during searches, lContinua2 keeps combo
' events idle until Load ends, and lNuevo decides whether the balance is recalculated live.
Imports LORVAVEX.PROCNASA.Funciones
Imports LORVAVEX.PROCNASA.Bitacora

Namespace ZALBENO.CAPTURAS
Public Class NC390011

#Region "variables generales"
    ''' <summary>
    ''' Worker currently loaded by LoadTrabajador_; its Activo flag decides which row buttons
    ''' CurrentCellChanged and SetConceptosTrabajador enable.
    ''' </summary>
    Private mTRABAJADOR As CLS_TRABAJADORc
    ''' <summary>
    ''' One instance reused for loading, inserting, updating, deleting and listing loans; callers
    ''' overwrite the properties they need before each call.
    ''' </summary>
    Private mPRESTAMOS As CLS_PRESTAMOS

    ''' <summary>
    ''' Worker catalog for the selected company; a typed worker key is accepted only if it appears
    ''' here.
    ''' </summary>
    Private dtTRABAJADORES As DataTable
    Private dtSUCURSALES As DataTable
    Private dtDEPTOS As DataTable
    Private dtPUESTOS As DataTable
    ''' <summary>
    ''' Concept catalog used by the concept key lookup and search; FiltraPorEmpresa loads the
    ''' general loan-concept list, and accepting a worker key replaces it with that worker's list.
    ''' </summary>
    Private dtCONCEPTOS As DataTable

    Private dtCOMPANIAS As DataTable
    ''' <summary>
    ''' Loan rows of the current worker bound to dgDatos; CurrentCellChanged does nothing while it
    ''' has no rows.
    ''' </summary>
    Private dtTRABAJADOR_CONCEPTOS As DataTable
    ''' <summary>
    ''' Set to False while an F4 or double-click search is open, so the LostFocus handlers do not
    ''' validate the key box when the search window takes focus.
    ''' </summary>
    Private lContinua As Boolean = True
    ''' <summary>
    ''' Stays False until Load ends, so SelectedIndexChanged events raised while binding cmbEmpresa
    ''' and cmbMostrar during startup do not reload data.
    ''' </summary>
    Private lContinua2 As Boolean = False
    ''' <summary>
    ''' True only in new-capture mode; rbs_CheckedChanged and txts_TextChanged recalculate lblSaldo
    ''' only then, so an edited loan keeps its stored balance.
    ''' </summary>
    Private lNuevo As Boolean

    ''' <summary>
    ''' Either "Monto" or "Porcentaje", set by the radio buttons and saved as TipoInteres.
    ''' </summary>
    Private _tipo_interes As String = "Monto"
    ''' <summary>
    ''' Taken from the concept's resta_saldo column; when True, ValidaCampos requires a nonzero
    ''' amount and a positive discount.
    ''' </summary>
    Private _SumaAbonos As Boolean
    ''' <summary>
    ''' Payroll type of the loaded worker, passed to the payment dialog.
    ''' </summary>
    Private _ClaveTipoNomina As String

    ''' <summary>
    ''' Audit text built by the save, update and delete handlers just before CreaBitacora stores it.
    ''' </summary>
    Private _descripcion As String
    Private _Operacion As String
    ''' <summary>
    ''' Key of the company chosen in cmbEmpresa; drives catalog loading, is stored on insert and is
    ''' passed to the transfer dialog.
    ''' </summary>
    Private FiltroEmpresa As String
#End Region

#Region "Eventos"
    ''' <summary>
    ''' Order matters: the grid style and cleared fields come first, then SetCatalogosGenerales
    ''' binds the company combo while lContinua2 is still False.
    ''' </summary>
    Private Sub NC390010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mTRABAJADOR = New CLS_TRABAJADORc
        mPRESTAMOS = New CLS_PRESTAMOS

        Me.dgDatos.Height = 296
        Me.pnlCaptura.Visible = False

        ' Column styles must exist before any data is bound, because grid column indexes used by
        ' the handlers come from the order in which they are added.
        SetTableStyle_()
        LimpiaCampos_()

        SetCatalogosGenerales()

        ' Set only now, so later company or filter changes made by the user reload data.
        lContinua2 = True
        ' SetCatalogosGenerales may have enabled the row buttons through HabilitaDesa, but no
        ' worker is loaded yet, so they are switched off again.
        HabilitaDesa2(False)

    End Sub

    Private Sub NC390010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter acts like Tab and moves focus to the next control.
        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        End If
    End Sub
    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' Clears the worker, the grid and the capture panel so another worker can be entered.
        LimpiaCampos_()
        HabilitaDesa2(False)
    End Sub

    ''' <summary>
    ''' Opens the capture panel for a new loan of the current worker; the grid shrinks to 104 to
    ''' make room for the panel, and the worker key is locked so the loan cannot move to another
    ''' worker mid-capture.
    ''' </summary>
    Private Sub btnNuevo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        _Operacion = "NUEVO"
        ' Zero marks a new loan; the value only appears in the audit text.
        id_prestamo = 0

        Me.dgDatos.Height = 104
        Me.pnlCaptura.Visible = True
        Me.pnlCaptura.BringToFront()
        Me.txtClaveConcepto.Focus()

        Me.txtClaveTrabajador.Enabled = False

        ' Turns on live balance recalculation while amounts are typed.
        lNuevo = True
    End Sub

    ''' <summary>
    ''' Loads the selected loan by its grid ID into the capture panel and switches the panel to
    ''' update mode.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        Try
            _Operacion = "EDITAR"
            ' Column 0 is the hidden ID column defined first in SetTableStyle_.
            id_prestamo = dgDatos.Item(dgDatos.CurrentRowIndex, 0)
            Dim estaus As String = dgDatos.Item(dgDatos.CurrentRowIndex, 5)

            With mPRESTAMOS
                .IDPrestamo = id_prestamo
                ' LoadPrestamo fills mPRESTAMOS from IDPrestamo; its properties are then copied
                ' into the panel.
                .LoadPrestamo()

                txtClaveConcepto.Text = .ClaveConcepto
                lblDescConcepto.Text = .NombreConcepto

                dtpFecha.Value = .Fecha
                ' FindStringExact returns -1 when the stored state is not in the list, which
                ' leaves the combo with no selection.
                cmbEstado.SelectedIndex = cmbEstado.FindStringExact(.Estado.Trim.ToUpper)
                txtMontoTotal.Text = Format(.Importe, "###,##0.00")

                ' Any stored type other than "Monto" selects the percentage option.
                If .TipoInteres = "Monto" Then
                    rbMonto.Checked = True
                Else
                    rbPorcentaje.Checked = True
                End If
                txtIntereses.Text = Format(.Interes, "###,##0.00")
                txtDescuento.Text = Format(.Descuento, "###,##0.00")
                ' Assigned after the amounts and radio buttons, because their change handlers can
                ' still recalculate the balance while lNuevo holds the previous mode; this line
                ' makes the stored balance win.
                lblSaldo.Text = Format(.Saldo, "###,##0.00")
                txtCheque.Text = .NumeroCheque
                txtDescripcion.Text = .Descripcion

            End With

            ' For concepts 54 and 54A, the state and the update button are enabled only when the
            ' edited loan is INACTIVO and the worker has no ACTIVO loan of the same concept.
            ' Example: editing an INACTIVO 54 while another 54 is ACTIVO gives resultado False, so
            ' both controls stay disabled.
            If txtClaveConcepto.Text.Trim = "54" Or txtClaveConcepto.Text.Trim = "54A" Then
                Dim resultado As Boolean = True
                'Vamos a validar si hay alguno activo, si unicamente esta seleccionado
                For Each row As DataRow In dtTRABAJADOR_CONCEPTOS.Select("CLAVE_CONCEPTO = '" & txtClaveConcepto.Text.Trim & "' AND (ESTADO = 'ACTIVO')")
                    ' Any matching active row is enough to block reactivation.
                    resultado = False
                Next
                ' A disabled cmbEstado also makes txtClaveConcepto_LostFocus skip concept
                ' validation.
                cmbEstado.Enabled = IIf(cmbEstado.Text.Trim = "INACTIVO" And resultado = True, True, False)
                btnActualizar.Enabled = IIf(cmbEstado.Text.Trim = "INACTIVO" And resultado = True, True, False)
            Else
                cmbEstado.Enabled = True
                btnActualizar.Enabled = True
            End If


            Me.dgDatos.Height = 104
            Me.pnlCaptura.Visible = True
            Me.pnlCaptura.BringToFront()
            Me.txtClaveConcepto.Focus()

            Me.txtClaveTrabajador.Enabled = False

            ' In edit mode only Actualizar is offered; LimpiaCamposConceptos_ later restores
            ' Guardar.
            Me.btnGuardar.Enabled = False
            Me.btnGuardar.Visible = False
            Me.btnActualizar.Visible = True

            ' Stops live balance recalculation so later edits to the amounts do not overwrite the
            ' stored balance.
            lNuevo = False
        Catch ex As Exception
            MessageBox.Show("btnEditar_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the payment dialog modally for the selected loan, passing the grid row's ID, concept
    ''' and date along with the worker's key, name and payroll type.
    ''' </summary>
    Private Sub btnAbono_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAbono.Click
        Dim oLog As NC390012
        Try
            oLog = New NC390012
            ' The form is disabled while the dialog is open and re-enabled in Finally whatever
            ' happens.
            Me.Enabled = False

            Dim id_pres As Integer = dgDatos.Item(dgDatos.CurrentRowIndex, 0)
            Dim clave_conc As String = dgDatos.Item(dgDatos.CurrentRowIndex, 1).trim
            Dim nom_conc As String = dgDatos.Item(dgDatos.CurrentRowIndex, 2).trim
            Dim fecha As Date = dgDatos.Item(dgDatos.CurrentRowIndex, 3)

            With oLog
                .IDPrestamo = id_pres
                .ClaveTrabajador = txtClaveTrabajador.Text.Trim
                .NombreTrabajador = lblNombre.Text.Trim

                .ClaveConcepto = clave_conc
                .NombreConcepto = nom_conc
                .FechaPrestamo = fecha
                .ClaveTipoNomina = _ClaveTipoNomina.Trim

                .ShowDialog()
            End With

        Catch ex As Exception
            MessageBox.Show("btnAbono_Click : " & ex.Message)
        Finally
            Me.Enabled = True
            ' The grid is reloaded after the dialog closes, since payments made there can change
            ' the loan's balance and state, and the button rules are then reapplied.
            SetConceptosTrabajador()
            CurrentCellChanged()
            ' oLog stays Nothing if the dialog could not be created, so it is disposed only when
            ' it exists.
            If Not oLog Is Nothing Then
                oLog.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Asks for confirmation, writes the audit entry from the selected grid row, then deletes the
    ''' loan by its ID and reloads the grid.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Try
            _Operacion = "BORRAR"
            If MessageBox.Show("¿Desea borrar el registro seleccionado?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Dim id_borrar As Integer = dgDatos.Item(dgDatos.CurrentRowIndex, 0)

                _descripcion = "CAPTURA DE PRESTAMOS, Operacion: " & _Operacion.Trim
                _descripcion = _descripcion + ", Trabajador : " + Me.txtClaveTrabajador.Text.Trim
                _descripcion = _descripcion + ", Concepto : " & dgDatos.Item(dgDatos.CurrentRowIndex, 1)
                _descripcion = _descripcion + ", Fecha = " & dgDatos.Item(dgDatos.CurrentRowIndex, 3)
                _descripcion = _descripcion + ", Estado = " & dgDatos.Item(dgDatos.CurrentRowIndex, 4)
                _descripcion = _descripcion + ", Monto Total = " & dgDatos.Item(dgDatos.CurrentRowIndex, 5)
                _descripcion = _descripcion + ", Tipo Interes = " & dgDatos.Item(dgDatos.CurrentRowIndex, 6)
                _descripcion = _descripcion + ", Intereses = " & dgDatos.Item(dgDatos.CurrentRowIndex, 7)
                _descripcion = _descripcion + ", Descuento = " & dgDatos.Item(dgDatos.CurrentRowIndex, 8)
                _descripcion = _descripcion + ", Saldo = " & dgDatos.Item(dgDatos.CurrentRowIndex, 9)
                _descripcion = _descripcion + ", Cheque = " & dgDatos.Item(dgDatos.CurrentRowIndex, 10)
                _descripcion = _descripcion + ", Descripcion = " & dgDatos.Item(dgDatos.CurrentRowIndex, 11)
                _descripcion = _descripcion + ", ID Borrado = " & id_borrar
                ' The audit entry is written before the delete call, so it exists even if the
                ' delete fails.
                CreaBitacora()

                With mPRESTAMOS
                    .IDPrestamo = id_borrar
                    .DeleteTrabajadorPrestamo()
                End With
                SetConceptosTrabajador()

            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnSalir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Disposing the form closes it.
        Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Validates the panel, writes the audit entry, inserts the loan for the current worker and
    ''' company, then reloads the grid and returns the panel to its hidden, cleared state.
    ''' </summary>
    Private Sub btnGuardar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGuardar.Click
        If ValidaCampos() Then
            _descripcion = "CAPTURA DE PRESTAMOS, Operacion: " & _Operacion.Trim
            _descripcion = _descripcion + ", Trabajador : " + Me.txtClaveTrabajador.Text.Trim + ", Concepto : " + Me.txtClaveConcepto.Text.Trim
            _descripcion = _descripcion + ", Fecha = " & Me.dtpFecha.Value.ToShortDateString
            _descripcion = _descripcion + ", Estado = " & Me.cmbEstado.Text.Trim
            _descripcion = _descripcion + ", Monto Total = " & Me.txtMontoTotal.Text.Trim
            _descripcion = _descripcion + ", Tipo Interes = " & Me._tipo_interes.Trim
            _descripcion = _descripcion + ", Intereses = " & Me.txtIntereses.Text.Trim
            _descripcion = _descripcion + ", Descuento = " & Me.txtDescuento.Text.Trim
            _descripcion = _descripcion + ", Saldo = " & Me.lblSaldo.Text.Trim
            _descripcion = _descripcion + ", Cheque = " & Me.txtCheque.Text.Trim
            _descripcion = _descripcion + ", Descripcion = " & Me.txtDescripcion.Text.Trim
            _descripcion = _descripcion + ", ID = " & Me.id_prestamo.ToString.Trim
            CreaBitacora()

            With mPRESTAMOS
                .ClaveTrabajador = Me.txtClaveTrabajador.Text.Trim
                .ClaveConcepto = Me.txtClaveConcepto.Text.Trim
                .Fecha = Me.dtpFecha.Value
                .Estado = Me.cmbEstado.Text.Trim
                .Importe = Me.txtMontoTotal.Text.Trim
                .TipoInteres = Me._tipo_interes
                .Interes = Me.txtIntereses.Text.Trim
                .Descuento = Me.txtDescuento.Text.Trim
                .Saldo = Me.lblSaldo.Text.Trim
                .NumeroCheque = Me.txtCheque.Text.Trim
                .Descripcion = Me.txtDescripcion.Text.Trim
                ' Only the insert path sets the company key; updates leave it as it is.
                .CveEmpresa = Me.FiltroEmpresa.Trim
                .InsertTrabajadorPrestamo()
            End With

            SetConceptosTrabajador()

            Me.pnlCaptura.SendToBack()
            Me.pnlCaptura.Visible = False
            Me.dgDatos.Height = 296
            Me.dgDatos.Focus()

            ' Clearing the panel also restores the Guardar button for the next capture.
            LimpiaCamposConceptos_()

            Me.txtClaveTrabajador.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Same sequence as Guardar but with an extra confirmation and an update call instead of an
    ''' insert.
    ''' </summary>
    Private Sub btnActualizar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnActualizar.Click
        If ValidaCampos() Then
            If MessageBox.Show("¿Desea Actualizar la Datos?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                _descripcion = "CAPTURA DE PRESTAMOS, Operacion: " & _Operacion.Trim
                _descripcion = _descripcion + ", Trabajador : " + Me.txtClaveTrabajador.Text.Trim + ", Concepto : " + Me.txtClaveConcepto.Text.Trim
                _descripcion = _descripcion + ", Fecha = " & Me.dtpFecha.Value.ToShortDateString
                _descripcion = _descripcion + ", Estado = " & Me.cmbEstado.Text.Trim
                _descripcion = _descripcion + ", Monto Total = " & Me.txtMontoTotal.Text.Trim
                _descripcion = _descripcion + ", Tipo Interes = " & Me._tipo_interes.Trim
                _descripcion = _descripcion + ", Intereses = " & Me.txtIntereses.Text.Trim
                _descripcion = _descripcion + ", Descuento = " & Me.txtDescuento.Text.Trim
                _descripcion = _descripcion + ", Saldo = " & Me.lblSaldo.Text.Trim
                _descripcion = _descripcion + ", Cheque = " & Me.txtCheque.Text.Trim
                _descripcion = _descripcion + ", Descripcion = " & Me.txtDescripcion.Text.Trim
                _descripcion = _descripcion + ", ID = " & Me.id_prestamo.ToString.Trim
                CreaBitacora()

                With mPRESTAMOS
                    .ClaveTrabajador = Me.txtClaveTrabajador.Text.Trim
                    .ClaveConcepto = Me.txtClaveConcepto.Text.Trim
                    .Fecha = Me.dtpFecha.Value
                    .Estado = Me.cmbEstado.Text.Trim
                    .Importe = Me.txtMontoTotal.Text.Trim
                    .TipoInteres = Me._tipo_interes
                    .Interes = Me.txtIntereses.Text.Trim
                    .Descuento = Me.txtDescuento.Text.Trim
                    .Saldo = Me.lblSaldo.Text.Trim
                    .NumeroCheque = Me.txtCheque.Text.Trim
                    .Descripcion = Me.txtDescripcion.Text.Trim
                    ' When the update reports failure, the handler stops with the panel still open
                    ' and the entered data intact; the audit entry has already been written by
                    ' then.
                    If Not .UpdateTrabajadorPrestamo() Then Exit Sub
                End With

                MessageBox.Show("Los datos se han actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                SetConceptosTrabajador()

                Me.pnlCaptura.SendToBack()
                Me.pnlCaptura.Visible = False
                Me.dgDatos.Height = 296
                Me.dgDatos.Focus()

                LimpiaCamposConceptos_()

                Me.txtClaveTrabajador.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Closes the capture panel without saving and unlocks the worker key.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.pnlCaptura.SendToBack()
        Me.pnlCaptura.Visible = False
        Me.dgDatos.Height = 296
        Me.dgDatos.Focus()

        LimpiaCamposConceptos_()

        Me.txtClaveTrabajador.Enabled = True
    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        CurrentCellChanged()
    End Sub
    ''' <summary>
    ''' Selects the whole current row and sets the Abono, Editar and Borrar buttons from the row's
    ''' concept and state and the worker's Activo flag. Column 1 holds the concept key and column 4
    ''' the state. For an inactive worker, Abono follows whether the row is ACTIVO; for an active
    ''' worker this method leaves Abono as it is.
    ''' </summary>
    Public Sub CurrentCellChanged()
        If dtTRABAJADOR_CONCEPTOS.Rows.Count > 0 Then
            Dim mCurrentCell As New DataGridCell()

            With mCurrentCell
                .RowNumber = dgDatos.CurrentRowIndex
            End With

            ' Setting a cell with only a row number and then calling Select highlights the full
            ' row.
            dgDatos.CurrentCell = mCurrentCell
            dgDatos.Select(mCurrentCell.RowNumber)

            Dim clave As String = dgDatos.Item(dgDatos.CurrentRowIndex, 1).trim
            Dim estatus As String = dgDatos.Item(dgDatos.CurrentRowIndex, 4).trim

            If mTRABAJADOR.Activo = False And estatus.Trim = "ACTIVO" Then
                btnAbono.Enabled = True
            ElseIf mTRABAJADOR.Activo = False And estatus.Trim <> "ACTIVO" Then
                btnAbono.Enabled = False
            End If

            ' An INACTIVO 54 or 54A loan can always be opened for editing, where btnEditar_Click
            ' decides whether it may be reactivated; it can never be deleted, and the early return
            ' skips the rules below.
            If (clave.Trim = "54" Or clave.Trim = "54A") And estatus.Trim = "INACTIVO" Then
                btnEditar.Enabled = True
                btnBorrar.Enabled = False
                Return
            ElseIf estatus.Trim = "SALDADO" Then
                If mTRABAJADOR.Activo = True Then
                    btnEditar.Enabled = False
                    btnBorrar.Enabled = False
                Else
                    btnEditar.Enabled = False
                    btnBorrar.Enabled = False
                End If
            Else
                ' Any other state is editable and deletable only for an active worker.
                If mTRABAJADOR.Activo = True Then
                    btnEditar.Enabled = True
                    btnBorrar.Enabled = True
                Else
                    btnEditar.Enabled = False
                    btnBorrar.Enabled = False
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Both key boxes show the same status bar hint for the F4 search.
    ''' </summary>
    Private Sub txtCampos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.GotFocus, txtClaveConcepto.GotFocus
        If sender Is txtClaveTrabajador Then
            Me.sbpMensaje.Text = "<F4> Busqueda por Nombre"
        ElseIf sender Is txtClaveConcepto Then
            Me.sbpMensaje.Text = "<F4> Busqueda por Nombre"
        End If
    End Sub
    ''' <summary>
    ''' F4 opens the name search for the box that has focus; lContinua is cleared around the search
    ''' so the LostFocus validation does not fire on the half-entered key.
    ''' </summary>
    Private Sub txtCampos_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveTrabajador.KeyDown, txtClaveConcepto.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            If sender Is txtClaveTrabajador Then
                ayudaTrabajadoresByNombre_()
            ElseIf sender Is txtClaveConcepto Then
                ayudaConceptosByNombre_()
            End If
            lContinua = True
        End If
    End Sub

    ''' <summary>
    ''' Double-click opens the same searches as F4.
    ''' </summary>
    Private Sub txtCampos_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.DoubleClick, txtClaveConcepto.DoubleClick
        lContinua = False
        If sender Is txtClaveTrabajador Then
            ayudaTrabajadoresByNombre_()
        ElseIf sender Is txtClaveConcepto Then
            ayudaConceptosByNombre_()
        End If
        lContinua = True
    End Sub

    ''' <summary>
    ''' Validates a typed worker key against the company's worker catalog when focus leaves the box,
    ''' unless a search is running or the box is empty.
    ''' </summary>
    Private Sub txtClaveTrabajador_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.LostFocus
        Try
            If lContinua Then
                If Me.txtClaveTrabajador.Text.Trim <> String.Empty Then
                    sbpMensaje.Text = ""
                    If dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & txtClaveTrabajador.Text.Trim & "'").Length > 0 Then
                        ' A known key loads the worker, shows the filter combo, loads the worker's
                        ' loans and replaces the concept catalog with the concepts available to
                        ' that worker.
                        LoadTrabajador_(txtClaveTrabajador.Text.Trim)
                        Me.VerMostrar()
                        SetConceptosTrabajador()
                        dtCONCEPTOS = CLS_CONCEPTO.GetCatalogoConceptosPrestamosTablaByTrabajador(txtClaveTrabajador.Text.Trim)
                    Else
                        ' An unknown key clears the key and the whole form, then sends focus back
                        ' to the key box.
                        MessageBox.Show("Clave del Trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        txtClaveTrabajador.Text = ""
                        txtClaveTrabajador.Focus()
                        LimpiaCampos_()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_LostFocus : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Validates the concept key against dtCONCEPTOS. This check runs only while cmbEstado is
    ''' enabled, so it is skipped for the locked 54/54A loans set up in btnEditar_Click.
    ''' </summary>
    Private Sub txtClaveConcepto_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveConcepto.LostFocus
        Try
            If lContinua Then
                If cmbEstado.Enabled Then
                    If Me.txtClaveConcepto.Text.Trim <> String.Empty Then
                        sbpMensaje.Text = ""
                        Dim rows() As DataRow = dtCONCEPTOS.Select("CLAVE_CONCEPTO ='" & txtClaveConcepto.Text.Trim & "'")
                        If rows.Length > 0 Then
                            Dim row As DataRow = rows(0)
                            ' The Tag keeps resta_saldo, or 0 when the column is null.
                            txtClaveConcepto.Tag = IIf(Not IsDBNull(row("resta_saldo")), row("resta_saldo"), 0)
                            lblDescConcepto.Text = IIf(Not IsDBNull(row("descripcion")), row("descripcion"), "")
                            Me._SumaAbonos = row("resta_saldo")
                        Else
                            MessageBox.Show("Clave de Concepto no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            txtClaveConcepto.Text = ""
                            lblDescConcepto.Text = ""
                            txtClaveConcepto.Focus()
                            ' An unknown concept also clears the rule flag, so ValidaCampos stops
                            ' requiring an amount and a discount.
                            Me._SumaAbonos = False
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClaveConcepto_LostFocus : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Passes each keystroke in the amount, interest and discount boxes through Numeros; a return
    ''' value of 0 marks the key as handled, which discards it.
    ''' </summary>
    Private Sub txtCampos_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMontoTotal.KeyPress, txtDescuento.KeyPress, txtIntereses.KeyPress
        Dim Keyascii As Short = CType(Asc(e.KeyChar), Short)
        Keyascii = CShort(Numeros(Keyascii, CType(sender, TextBox).Text, True))
        If Keyascii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub
    ''' <summary>
    ''' Stores the chosen interest type and, in new mode with both fields filled, recalculates the
    ''' balance. Example: amount 1000 and interest 50 give 1,050.00 as Monto; amount 1000 and
    ''' interest 5 give 1000 + 1000 * 5 / 100 = 1,050.00 as Porcentaje.
    ''' </summary>
    Private Sub rbs_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbMonto.CheckedChanged, rbPorcentaje.CheckedChanged
        If sender Is rbMonto Then
            Me._tipo_interes = "Monto"
            If Me.txtMontoTotal.Text.Trim <> String.Empty And Me.txtIntereses.Text.Trim <> String.Empty Then
                If Me.lNuevo = True Then
                    Me.lblSaldo.Text = Format((CDbl(Me.txtMontoTotal.Text.Trim) + CDbl(Me.txtIntereses.Text.Trim)), "###,##0.00")
                End If
            End If
        ElseIf sender Is rbPorcentaje Then
            Me._tipo_interes = "Porcentaje"
            If Me.txtMontoTotal.Text.Trim <> String.Empty And Me.txtIntereses.Text.Trim <> String.Empty Then
                If Me.lNuevo = True Then
                    Me.lblSaldo.Text = Format((CDbl(Me.txtMontoTotal.Text.Trim) + (CDbl(Me.txtMontoTotal.Text.Trim) * (CDbl(Me.txtIntereses.Text.Trim) / 100))), "###,##0.00")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Recalculates the balance in new mode whenever the amount or the interest changes, using the
    ''' same two formulas as the radio handler; if either box is empty the balance shows 0.00.
    ''' </summary>
    Private Sub txts_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMontoTotal.TextChanged, txtIntereses.TextChanged
        If Me.lNuevo = True Then
            If Me.rbMonto.Checked = True Then
                If Me.txtMontoTotal.Text.Trim <> String.Empty And Me.txtIntereses.Text.Trim <> String.Empty Then
                    Me.lblSaldo.Text = Format((CDbl(Me.txtMontoTotal.Text.Trim) + CDbl(Me.txtIntereses.Text.Trim)), "###,##0.00")
                Else
                    Me.lblSaldo.Text = "0.00"
                End If
            Else
                If Me.txtMontoTotal.Text.Trim <> String.Empty And Me.txtIntereses.Text.Trim <> String.Empty Then
                    Me.lblSaldo.Text = Format((CDbl(Me.txtMontoTotal.Text.Trim) + (CDbl(Me.txtMontoTotal.Text.Trim) * (CDbl(Me.txtIntereses.Text.Trim) / 100))), "###,##0.00")
                Else
                    Me.lblSaldo.Text = "0.00"
                End If
            End If
        End If
    End Sub

#End Region

#Region "Procedimientos Privados"

    ''' <summary>
    ''' Loads the companies available to the logged-in user. When there is at least one, it binds
    ''' them, selects the first, enables the header controls and loads that company's catalogs;
    ''' otherwise the header controls stay disabled.
    ''' </summary>
    Private Sub SetCatalogosGenerales()

        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0

            HabilitaDesa(True)

            ' Called explicitly because lContinua2 is still False during Load, which keeps the
            ' SelectedIndexChanged raised by the binding from doing it.
            FiltraPorEmpresa()
        Else
            HabilitaDesa(False)

        End If

    End Sub

    ''' <summary>
    ''' Reloads the current worker's loans, filtered by the cmbMostrar index, into dgDatos and
    ''' resets the row buttons; when no row remains, the grid is unbound and disabled.
    ''' </summary>
    Private Sub SetConceptosTrabajador()

        mPRESTAMOS.ClaveTrabajador = Me.txtClaveTrabajador.Text.Trim
        dtTRABAJADOR_CONCEPTOS = mPRESTAMOS.GetPrestamosByTrabajador(Me.txtClaveTrabajador.Text.Trim, Me.cmbMostrar.SelectedIndex)

        ' The view filter keeps only rows of the current worker; its Count decides whether the
        ' grid is shown.
        dtTRABAJADOR_CONCEPTOS.DefaultView.RowFilter = "CLAVE_TRABAJADOR = '" & mPRESTAMOS.ClaveTrabajador & "'"

        If dtTRABAJADOR_CONCEPTOS.DefaultView.Count > 0 Then
            dgDatos.Enabled = True
            dgDatos.DataSource = dtTRABAJADOR_CONCEPTOS
            HabilitaDesa2(True)
            ' Selects the first row so the button rules below apply to a real row.
            dgDatos.Select(0)

            ' For an active employee the first row's own rules decide Editar and Borrar; for an
            ' inactive employee every row action is disabled again; only the account statement
            ' stays available.
            If mTRABAJADOR.Activo = True Then
                CurrentCellChanged()
            Else
                HabilitaDesa2(False)
                btnEdoCta.Enabled = True
            End If

        Else
            HabilitaDesa2(False)
            dgDatos.Enabled = False
            dgDatos.DataSource = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Builds the grid's column styles. The order in which they are added gives the indexes read
    ''' with dgDatos.Item: 0 ID, 1 concept key, 2 concept name, 3 date, 4 state, 5 amount, 6
    ''' interest type, 7 interest, 8 discount, 9 paid, 10 balance, 11 check, 12 description.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            With tsConceptos
                Dim oColumn As DataGridTextBoxColumn

                oColumn = New DataGridTextBoxColumn
                With oColumn
                    .MappingName = "ID"
                    .HeaderText = "Id"
                    .Alignment = HorizontalAlignment.Left
                    ' Zero width hides the ID while keeping it as column 0 for the handlers.
                    .Width = 0
                    .NullText = ""
                End With
                .GridColumnStyles.Add(oColumn)

                oColumn = New DataGridTextBoxColumn
                With oColumn
                    .MappingName = "CLAVE_CONCEPTO"
                    .HeaderText = "Clave"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 50
                    .NullText = ""
                End With
                .GridColumnStyles.Add(oColumn)

                oColumn = New DataGridTextBoxColumn
                With oColumn
                    .MappingName = "nombre_concepto"
                    .HeaderText = "Concepto"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 220
                    .NullText = ""
                End With
                .GridColumnStyles.Add(oColumn)

                oColumn = New DataGridTextBoxColumn
                With oColumn
                    .MappingName = "fecha"
                    .HeaderText = "Fecha"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 70
                    .NullText = ""
                    ' Dates are shown as day/month/year.
                    .Format = "dd/MM/yyyy"
                End With
                .GridColumnStyles.Add(oColumn)

                oColumn = New DataGridTextBoxColumn
                With oColumn
                    .MappingName = "estado"
                    .HeaderText = "Estado"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 65
                    .NullText = ""
                End With
                .GridColumnStyles.Add(oColumn)

                oColumn = New DataGridTextBoxColumn
                With oColumn
                    .MappingName = "importe"
                    .HeaderText = "Importe"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 70
                    .NullText = ""
                    .Format = "###,##0.00"
                End With
                .GridColumnStyles.Add(oColumn)
                oColumn = New DataGridTextBoxColumn
                With oColumn
                    .MappingName = "tipo_interes"
                    .HeaderText = "Tipo"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 70
                    .NullText = ""
                End With
                .GridColumnStyles.Add(oColumn)
                oColumn = New DataGridTextBoxColumn
                With oColumn
                    .MappingName = "interes"
                    .HeaderText = "Intereses"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 70
                    .NullText = ""
                    .Format = "###,##0.00"
                End With
                .GridColumnStyles.Add(oColumn)
                oColumn = New DataGridTextBoxColumn
                With oColumn
                    .MappingName = "descuento"
                    .HeaderText = "Descuento"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 70
                    .NullText = ""
                    .Format = "###,##0.00"
                End With
                .GridColumnStyles.Add(oColumn)
                oColumn = New DataGridTextBoxColumn
                With oColumn
                    .MappingName = "ABONOS"
                    .HeaderText = "Abonado"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 70
                    .NullText = ""
                    .Format = "###,##0.00"
                End With
                .GridColumnStyles.Add(oColumn)
                oColumn = New DataGridTextBoxColumn
                With oColumn
                    .MappingName = "saldo"
                    .HeaderText = "Saldo"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 70
                    .NullText = ""
                    .Format = "###,##0.00"
                End With
                .GridColumnStyles.Add(oColumn)
                oColumn = New DataGridTextBoxColumn
                With oColumn
                    .MappingName = "numero_cheque"
                    .HeaderText = "Cheque"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 100
                    .NullText = ""
                End With
                .GridColumnStyles.Add(oColumn)
                oColumn = New DataGridTextBoxColumn
                With oColumn
                    .MappingName = "descripcion"
                    .HeaderText = "Descripcion"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 150
                    .NullText = ""
                End With
                .GridColumnStyles.Add(oColumn)

                ' The grid is display-only; all changes go through the capture panel.
                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the worker's basic and payroll data into the header labels, photo and status icons,
    ''' and enables Nuevo only for active workers.
    ''' </summary>
    Private Sub LoadTrabajador_(ByVal ClaveTrabajador As String)
        Try
            With mTRABAJADOR
                .Clave = ClaveTrabajador
                .LoadKardexBasico()
                .GetTrabajadorDatosNomina()
                lblNombre.Text = .Paterno.Trim & " " & .Materno.Trim & " " & .Nombre.Trim

                lblClaveSucursal.Text = .ClaveSucursal.Trim
                lblClaveDepto.Text = .ClaveDepartamento.Trim
                lblClavePuesto.Text = .ClavePuesto.Trim

                ' A FechaAlta equal to the Date default (midnight of the minimum date) counts as
                ' missing; then the alta label shows the ingreso date and the ingreso label stays
                ' blank.
                lblFechaAlta.Text = IIf(.FechaAlta = #12:00:00 AM#, .FechaIngreso.ToShortDateString, .FechaAlta)
                lblFechaIngreso.Text = IIf(.FechaAlta = #12:00:00 AM#, "", .FechaIngreso.ToShortDateString)

                lblTipoFactor.Text = .TipoFactor
                picFoto.Image = .GetFotografia

                picEstatusActivo.Visible = .Activo
                picEstatusInactivo.Visible = Not .Activo

                btnNuevo.Enabled = IIf(.Activo = True, True, False)
                ' Kept for the payment dialog opened by btnAbono_Click.
                Me._ClaveTipoNomina = .ClaveTipoNomina.Trim
            End With
            ' Runs after the labels are filled, since the lookups read the branch, department and
            ' position keys from them.
            SetDescripcionesFromCatalgos()
        Catch ex As Exception
            MessageBox.Show("LoadTrabajador_ : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Worker search seeded with the text already typed in the key box; a selected row writes its
    ''' key back into the box.
    ''' </summary>
    Private Sub ayudaTrabajadores_()
        Try
            Dim row As DataRow
            row = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtTRABAJADORES, Me.txtClaveTrabajador.Text, "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            If Not row Is Nothing Then Me.txtClaveTrabajador.Text = row.Item("CLAVE_TRABAJADOR")
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Worker search by name that always starts with an empty filter; the chosen key is trimmed
    ''' before it is written to the box.
    ''' </summary>
    Private Sub ayudaTrabajadoresByNombre_()
        Try
            'CAMBIA LA FORMA DE BUSCAR POR NOMBRE, PORQUE ME ESTABAN SALIENDO LOS DADOS DE BAJA
            Dim row As DataRow
            row = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            If Not row Is Nothing Then Me.txtClaveTrabajador.Text = Trim(row.Item("CLAVE_TRABAJADOR"))
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Concept search over dtCONCEPTOS; a selected row fills the key, the description and the
    ''' _SumaAbonos rule flag, doing the same work as the LostFocus lookup.
    ''' </summary>
    Private Sub ayudaConceptosByNombre_()
        Try
            Dim row As DataRow
            row = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtCONCEPTOS, "", "Catálogo de Conceptos", "descripcion", "Descripcion", "CLAVE_CONCEPTO", "Clave", "", "", "", "")
            If Not row Is Nothing Then
                Me.txtClaveConcepto.Text = Trim(row.Item("CLAVE_CONCEPTO"))
                Me.lblDescConcepto.Text = Trim(row.Item("descripcion"))
                Me._SumaAbonos = row.Item("resta_saldo")
            End If

        Catch ex As Exception
            MessageBox.Show("ayudaConceptosByNombre_ : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Looks up the names for the branch, department and position keys shown in the labels; a key
    ''' not found in its catalog leaves that name blank.
    ''' </summary>
    Private Sub SetDescripcionesFromCatalgos()
        Dim rows() As DataRow
        Dim Nsucursal As String = ""
        Dim Ndepto As String = ""
        Dim Npuesto As String = ""
        Try
            'buscamos el nombre de la sucursal, departamento y puesto
            rows = dtSUCURSALES.Select("CLAVE_SUCURSAL='" & lblClaveSucursal.Text.Trim & "'")
            If rows.Length > 0 Then Nsucursal = rows(0)("nombre_sucursal")

            rows = dtDEPTOS.Select("CLAVE_DEPTO='" & lblClaveDepto.Text.Trim & "'")
            If rows.Length > 0 Then Ndepto = rows(0)("nombre_depto")

            rows = dtPUESTOS.Select("CLAVE_PUESTO='" & lblClavePuesto.Text.Trim & "'")
            If rows.Length > 0 Then Npuesto = rows(0)("nombre_puesto")

            lblDescSucursal.Text = Nsucursal
            lblDescDepto.Text = Ndepto
            lblDescPuesto.Text = Npuesto

        Catch ex As Exception
            MessageBox.Show("SetDescripcionesFromCatalgoos : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Resets the worker section, unbinds the grid, clears the capture panel and hides the filter
    ''' combo until a worker is loaded.
    ''' </summary>
    Private Sub LimpiaCampos_()
        txtClaveTrabajador.Text = ""
        lblNombre.Text = ""
        lblClaveSucursal.Text = ""
        lblDescSucursal.Text = ""
        lblClaveDepto.Text = ""
        lblDescDepto.Text = ""
        lblClavePuesto.Text = ""
        lblDescPuesto.Text = ""
        lblFechaAlta.Text = ""
        lblFechaIngreso.Text = ""
        lblTipoFactor.Text = ""
        picFoto.Image = Nothing
        dgDatos.Enabled = False
        dgDatos.DataSource = Nothing
        LimpiaCamposConceptos_()

        txtClaveTrabajador.Focus()
        picEstatusActivo.Visible = False
        picEstatusInactivo.Visible = False

        InicializaMostrar()
    End Sub
    ''' <summary>
    ''' Restores the capture panel's defaults: today's date, first state, zero amounts, Monto
    ''' interest and Guardar in place of Actualizar.
    ''' </summary>
    Private Sub LimpiaCamposConceptos_()
        txtClaveConcepto.Text = ""
        lblDescConcepto.Text = ""
        dtpFecha.Value = Date.Now
        cmbEstado.SelectedIndex = 0
        txtCheque.Text = ""
        txtDescripcion.Text = ""
        txtMontoTotal.Text = "0.00"
        ' Checking the radio also sets _tipo_interes to "Monto" through rbs_CheckedChanged.
        rbMonto.Checked = True
        txtIntereses.Text = "0.00"
        txtDescuento.Text = "0.00"
        lblSaldo.Text = "0.00"

        btnGuardar.Enabled = True
        btnGuardar.Visible = True
        btnActualizar.Enabled = False
        btnActualizar.Visible = False

    End Sub

    ''' <summary>
    ''' Returns the key code if it is allowed in the text, or 0 to reject it. Backspace and digits
    ''' always pass, and other characters are rejected. When Monto is True, a point passes only if
    ''' the text has none yet. Example: typing "." into "12.5" returns 0.
    ''' </summary>
    Public Function Numeros(ByVal Keyascii As Short, ByVal texto As String, ByVal Monto As Boolean) As Short
        If Keyascii = 8 Then 'SI FUE BACKSPACE DEVUELVE EL MISMO
            Numeros = Keyascii
        Else
            ' SOLAMENTE PUEDEN SER LOS VALORES A CONTINUACION
            If InStr("1234567890", Chr(Keyascii)) = 0 Then
                Numeros = 0 'VACIO
            Else
                Numeros = Keyascii
            End If
            'si el campo es de monto, se permite un solo punto decimal
            If Monto Then
                Select Case Keyascii
                    Case Asc(".") 'PUNTO
                        If InStr(texto, ".") = 0 Then
                            Numeros = Keyascii
                        End If
                End Select
            End If
        End If
    End Function

    ''' <summary>
    ''' Checks the panel in a fixed order and stops at the first failure, showing a message and
    ''' focusing the field. The amount and discount are required only when _SumaAbonos is True.
    ''' Example: with _SumaAbonos False, amount 0.00 and discount 0.00 pass.
    ''' </summary>
    Public Function ValidaCampos() As Boolean
        If txtClaveConcepto.Text.Trim = String.Empty Then
            MessageBox.Show("Se necesita Capturar el Concepto", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.txtClaveConcepto.Focus()
            ValidaCampos = False
        ElseIf (Me.txtMontoTotal.Text = String.Empty Or Me.txtMontoTotal.Text.Trim = "0.00") And Me._SumaAbonos = True Then
            MessageBox.Show("Se necesita Capturar el Monto del Prestamo", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.txtMontoTotal.Focus()
            ValidaCampos = False
        ElseIf CDbl(txtMontoTotal.Text.Trim) < 0 Then
            MessageBox.Show("El Monto debe ser mayor que 0.00", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtMontoTotal.Focus()
            ValidaCampos = False
        ElseIf (Me.txtDescuento.Text = String.Empty Or Me.txtDescuento.Text.Trim = "0.00") And Me._SumaAbonos = True Then
            MessageBox.Show("Se necesita Capturar el Descuento", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.txtDescuento.Focus()
            ValidaCampos = False
        ElseIf CDbl(Me.txtDescuento.Text.Trim) <= 0 And Me._SumaAbonos = True Then
            MessageBox.Show("El Descuento debe ser mayor que 0.00", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.txtDescuento.Focus()
            ValidaCampos = False
        Else
            ValidaCampos = True
        End If
    End Function

    ''' <summary>
    ''' Writes one audit record with today's date, the time, the user login, the executable path
    ''' plus form name, the machine name and _descripcion. A failure here is only shown in a
    ''' message, and the caller goes on with its own operation.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim oParam As New CLS_PARAMETROS

            ' Caps the text at 4000 characters; Mid returns the whole string when it is shorter.
            _descripcion = Mid(_descripcion, 1, 4000)

            oParam.Bita_Fecha = Now.Date
            oParam.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            oParam.Bita_Usuario = gUSUARIO.Login.Trim
            oParam.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            oParam.Bita_Descripcion = _descripcion
            oParam.Bita_NombrePc = Environ("COMPUTERNAME")
            oParam.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the workers, branches, departments and positions for the selected company, and resets
    ''' the concept catalog to the general loan-concept list.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        FiltroEmpresa = cmbEmpresa.SelectedValue
        dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresTodosEmpresaPfl(Me.FiltroEmpresa.Trim)
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, Me.FiltroEmpresa.Trim)
        dtDEPTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, Me.FiltroEmpresa.Trim)
        dtPUESTOS = CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, Me.FiltroEmpresa.Trim)
        dtCONCEPTOS = CLS_CONCEPTO.GetCatalogoConceptosPrestamosTabla()

    End Sub

    ''' <summary>
    ''' Reloads the catalogs on a company change, once Load has finished.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua2 Then
            FiltraPorEmpresa()
        End If
    End Sub

    ''' <summary>
    ''' Reloads the loan list with the new filter once Load has finished, then reapplies the button
    ''' rules.
    ''' </summary>
    Private Sub cmbMostrar_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbMostrar.SelectedIndexChanged
        If lContinua2 Then
            SetConceptosTrabajador()
            Me.CurrentCellChanged()
        End If
    End Sub
    ''' <summary>
    ''' Index 1 is the default filter; the combo and its label stay hidden until VerMostrar runs
    ''' after a worker is loaded.
    ''' </summary>
    Private Sub InicializaMostrar()
        Me.cmbMostrar.SelectedIndex = 1
        Me.cmbMostrar.Visible = False
        Me.Label19.Visible = False

    End Sub
    Private Sub VerMostrar()
        Me.cmbMostrar.Visible = True
        Me.Label19.Visible = True
    End Sub

    ''' <summary>
    ''' Enables or disables the company and worker selection controls together with the row buttons.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        Me.txtClaveTrabajador.Enabled = Valor
        Me.cmbMostrar.Enabled = Valor
        Me.btnAceptar.Enabled = Valor
        Me.btnEditar.Enabled = Valor
        Me.btnAbono.Enabled = Valor
        Me.btnEdoCta.Enabled = Valor
        Me.btnBorrar.Enabled = Valor
    End Sub

    ''' <summary>
    ''' Enables or disables only the row buttons and the transfer button, leaving company and worker
    ''' selection alone.
    ''' </summary>
    Private Sub HabilitaDesa2(ByVal Valor As Boolean)
        Me.btnEditar.Enabled = Valor
        Me.btnAbono.Enabled = Valor
        Me.btnEdoCta.Enabled = Valor
        Me.btnBorrar.Enabled = Valor

        btnTransferirSaldos.Enabled = Valor
    End Sub
#End Region
    ''' <summary>
    ''' Zero for a new loan or the grid ID of the loan being edited; used in the audit text and as
    ''' the key for LoadPrestamo.
    ''' </summary>
    Dim id_prestamo As Integer

    ''' <summary>
    ''' Shows the account statement report for the selected loan in the report viewer dialog.
    ''' </summary>
    Private Sub btnEdoCta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdoCta.Click
        Dim rpt_est_cta As RPT_ESTADOCUENTA
        Dim vis As CR_VISOR
        Try
            ' This local ID from column 0 shadows the form-level id_prestamo, which is left
            ' unchanged.
            Dim id_prestamo As Integer = dgDatos.Item(dgDatos.CurrentRowIndex, 0)


            rpt_est_cta = New RPT_ESTADOCUENTA
            rpt_est_cta.SetParameterValue("@id", id_prestamo)

            vis = New CR_VISOR
            ' Logon information is applied to the report before the viewer receives it as its
            ' source.
            vis.ReporteLogon(rpt_est_cta)
            vis.crvVisor.ReportSource = rpt_est_cta
            vis.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("btnEdoCta_Click : " & ex.Message)
        Finally
            If Not vis Is Nothing Then
                vis.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Opens the balance transfer dialog with the current company, the current worker as
    ''' destination and the user login, then reloads the worker's loans after it closes.
    ''' </summary>
    Private Sub btnTransferirSaldos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTransferirSaldos.Click
        Dim formulario As New NC390013
        formulario.CveSinEmpresa = Me.FiltroEmpresa.Trim
        formulario.CveTrabDestino = Me.txtClaveTrabajador.Text.Trim
        formulario.usuario = gUSUARIO.Login.Trim
        formulario.ShowDialog()
        formulario.Dispose()

        SetConceptosTrabajador()
    End Sub
End Class
End Namespace
