' A user control that shows one worker's affiliation movements in a read-only grid and lets the
' user add, edit or delete them through an inline panel. It reads and writes every record through
' the CLS_TRABAJADOR passed to the constructor. On load it styles the grid and then fills
' dtMOVIMIENTOS. btnAgregar and btnEditar set _nuevo, _Operacion and lblTipo.Tag, and btnGrabar
' reads them to choose between insert, replace and update. Before each CreaBitacora call, the
' caller builds the log text in _descripcion. Deletes and plain updates patch the in-memory table,
' while inserts and replacements reload it.
Namespace ESPIRIT.CAPTURAS
Public Class CTRL_AFILIATORIOS
    Inherits System.Windows.Forms.UserControl

    'Variables Miembro
    Private m_enable As Boolean

    ''' <summary>
    ''' Worker received in the constructor. Every handler and method here calls it without a null
    ''' check, so it must be set before Load runs.
    ''' </summary>
    Private mTRABAJADOR As CLS_TRABAJADOR
    ''' <summary>
    ''' Grid source, replaced on each LoadMovimientosTrabajador. validaDatos counts "A" rows in it,
    ''' and a plain update in btnGrabar patches its rows in place.
    ''' </summary>
    Dim dtMOVIMIENTOS As DataTable

    ''' <summary>
    ''' Set True only by btnAgregar and False by Load and btnEditar. btnGrabar uses it to choose the
    ''' insert branch or the update branch.
    ''' </summary>
    Private _nuevo As Boolean
    ''' <summary>
    ''' Holds "NUEVO", "EDITAR" or "BORRAR". It is only written into the log description text.
    ''' </summary>
    Private _Operacion As String
    ''' <summary>
    ''' Log text that each caller builds just before CreaBitacora. CreaBitacora cuts it to 4000
    ''' characters.
    ''' </summary>
    Private _descripcion As String
    ''' <summary>
    ''' Movement type written to the log. It comes from cmbTipo while that combo is enabled (new
    ''' mode) and from lblTipo otherwise (edit mode).
    ''' </summary>
    Private _tipo As String

    ''' <summary>
    ''' Backing store for CLAVE_EMPRESA, read only by that property.
    ''' </summary>
    Private _CLAVE_EMPRESA As String

    ''' <summary>
    ''' Constructor de la clase
    ''' </summary>
    ''' <param name="Trabajador"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Trabajador As CLS_TRABAJADOR)
        ' InitializeComponent must run before any control is touched. The worker is stored
        ' afterwards and first used in the Load handler.
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent()
        mTRABAJADOR = Trabajador
    End Sub

    ''' <summary>
    ''' Propiedad que habilita o deshabilita los controles
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property EnableControles() As Boolean
        Get
            Return m_enable
        End Get
        Set(ByVal Value As Boolean)
            ' The getter returns this stored flag, not the buttons' real Enabled state, so
            ' enabling a button directly elsewhere is not reflected here.
            m_enable = Value

            ' All five action buttons follow the same flag, including Grabar and Cancelar on the
            ' edit panel.
            btnAgregar.Enabled = Value
            btnEditar.Enabled = Value
            btnBorrar.Enabled = Value

            btnGrabar.Enabled = Value
            btnCancelar.Enabled = Value
        End Set

    End Property
    Public Property CLAVE_EMPRESA() As String
        Get
            Return _CLAVE_EMPRESA
        End Get
        Set(ByVal Value As String)
            _CLAVE_EMPRESA = Value
        End Set

    End Property

    Private Sub CTRL_AFILIATORIOS_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The style must exist before the table is bound. Its MappingName "MOVIMIENTOS" matches
        ' the TableName that LoadMovimientosTrabajador sets, so the custom columns apply.
        SetTableStyle_()

        LoadMovimientosTrabajador()
        _nuevo = False
    End Sub

#Region " EVENTOS DE CONTROL "
    ''' <summary>
    ''' Filters keystrokes for the four salary boxes: digits and control keys such as Backspace
    ''' pass, and so do "." and "-". Everything else is swallowed by setting Handled.
    ''' </summary>
    Private Sub txtSalario_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtInfonavit.KeyPress, txtIntegrado.KeyPress, txtVariable.KeyPress, txtDiario.KeyPress
        Dim oTxt As TextBox = CType(sender, TextBox)
        Try
            ' "-" is accepted anywhere and any number of times. Only "." has a count check.
            If Not Char.IsNumber(e.KeyChar) And Not Char.IsControl(e.KeyChar) Then
                'Si no es un punto o un signo menos
                If e.KeyChar <> "." And e.KeyChar <> "-" Then
                    ' Rejects a second decimal point. For example, typing "." into "12.5" is
                    ' swallowed, while typing it into "125" gives "125.".
                    e.Handled = True
                ElseIf e.KeyChar = "." And InStr(oTxt.Text, ".") > 0 Then
                    'Se trata de meterme un segundo punto
                    e.Handled = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtSalario_KeyPress : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' A blank or whitespace-only salary box becomes "0.00" when it loses focus, so the box never
    ''' stays empty.
    ''' </summary>
    Private Sub txtSalario_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInfonavit.LostFocus, txtIntegrado.LostFocus, txtVariable.LostFocus, txtDiario.LostFocus
        Dim oTxt As TextBox = CType(sender, TextBox)
        If oTxt.Text.Trim = String.Empty Then
            oTxt.Text = "0.00"
        End If
    End Sub

    ''' <summary>
    ''' Opens the panel in edit mode for the grid's current row. The date stays editable, while the
    ''' type is frozen by hiding cmbTipo behind lblTipo. lblTipo.Tag keeps the row's ID for
    ''' btnGrabar. If the grid is empty, the panel opens with whatever values the controls already
    ''' held.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        Dim dt As DataTable
        Dim dr As DataRow
        Dim vRow As DataRowView

        Try
            _Operacion = "EDITAR"
            _nuevo = False

            dt = CType(dgDatos.DataSource, DataTable)

            dtpFecha.Enabled = True

            cmbTipo.Enabled = False
            cmbTipo.SendToBack()
            lblTipo.BringToFront()

            If (dt IsNot Nothing) AndAlso (dt.Rows.Count > 0) Then
                ' The current row is taken from the grid's currency manager. Because the grid is
                ' bound to a DataTable, that current item is a DataRowView over its DefaultView.
                vRow = CType(dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current, Data.DataRowView)
                dr = vRow.Row
                ' btnGrabar reads this Tag back as IDAnterior to tell the edited record apart from
                ' another one on the same date.
                lblTipo.Tag = dr("ID")
                ' CDate throws on a DBNull date. In that case the Catch shows a message and the
                ' panel never becomes visible, because the Visible line is never reached.
                dtpFecha.Value = CDate(dr("fecha_movimiento"))

                dtpImss.Value = CDate(dr("fecha_imss"))

                lblTipo.Text = CStr(dr("tipo_movimiento"))
                ' IIf evaluates both arguments before choosing, and DBNull falls back to a
                ' literal. A numeric value is converted implicitly, so a salary of 123.5 shows as
                ' "123.5", not "123.50".
                lblDescripcion.Text = IIf(Not IsDBNull(dr.Item("descripcion")), dr.Item("descripcion"), "")
                txtDiario.Text = IIf(Not IsDBNull(dr.Item("salario_diario")), dr.Item("salario_diario"), "0.00")

                txtIntegrado.Text = IIf(Not IsDBNull(dr.Item("salario_integrado")), dr.Item("salario_integrado"), "0.00")
                txtVariable.Text = IIf(Not IsDBNull(dr.Item("salario_variable")), dr.Item("salario_variable"), "0.00")
                txtInfonavit.Text = IIf(Not IsDBNull(dr.Item("salario_infonavit")), dr.Item("salario_infonavit"), "0.00")

                ' txtFecha only mirrors the date as text. txtFecha_GotFocus sends focus on to
                ' dtpImss, so this box is never typed into.
                txtFecha.Text = dtpFecha.Value.ToShortDateString
                lblTipo.Text = lblTipo.Text.Trim


            End If
            ' Shrinks the grid from 232 to 176 to make room for the panel. btnGrabar and
            ' btnCancelar restore 232.
            dgDatos.Height = 176
            pnlNuevo.Visible = True
            pnlBotones2.BringToFront()
            dtpImss.Focus()
        Catch ex As Exception
            MessageBox.Show("btnEditar_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the panel in new mode. The date and type are both editable, the salaries are reset to
    ''' "0.00", and Tag is 0 because no stored record is being edited yet.
    ''' </summary>
    Private Sub btnAgregar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAgregar.Click
        Dim dt As DataTable

        Try
            _Operacion = "NUEVO"
            _nuevo = True

            dt = CType(dgDatos.DataSource, DataTable)

            dtpFecha.Enabled = True
            dtpFecha.BringToFront()
            txtFecha.SendToBack()

            cmbTipo.Enabled = True
            cmbTipo.BringToFront()

            lblTipo.SendToBack()
            lblTipo.Text = ""
            lblTipo.Tag = 0  ' Inicializar ID a Cero

            lblDescripcion.Text = ""
            ' Throws if cmbTipo has no items. The Catch then reports it and the panel stays
            ' hidden.
            cmbTipo.SelectedIndex = 0
            txtDiario.Text = "0.00"
            txtIntegrado.Text = "0.00"
            txtVariable.Text = "0.00"
            txtInfonavit.Text = "0.00"

            txtFecha.Text = dtpFecha.Value.ToShortDateString
            lblTipo.Text = lblTipo.Text.Trim

            dgDatos.Height = 176
            pnlNuevo.Visible = True
            pnlBotones2.BringToFront()
            dtpFecha.Focus()
        Catch ex As Exception
            MessageBox.Show("btnAgregar_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the current row after a Yes/No prompt whose default button is No. The order of steps
    ''' matters. validaDatos runs first, then the log entry, then the stored delete, then removal
    ''' from the bound table. If DeleteMovimientoAfiliatorio throws, the log entry already exists
    ''' and the row stays in the grid.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Dim dt As DataTable
        Dim dr As DataRow
        Dim vRow As DataRowView
        Dim ID As Double
        Dim Fecha As Date
        Dim Tipo As String
        Dim dres As DialogResult


        Try
            _Operacion = "BORRAR"
            dt = CType(dgDatos.DataSource, DataTable)
            If (dt IsNot Nothing) AndAlso (dt.Rows.Count > 0) Then
                dres = MessageBox.Show("¿Desea borrar el movimiento?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                If dres = Windows.Forms.DialogResult.Yes Then
                    vRow = CType(dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current, Data.DataRowView)
                    dr = vRow.Row

                    ' The stored delete is keyed by both the ID and the movement date read from
                    ' the row.
                    ID = CDbl(dr("ID"))
                    Fecha = CDate(dr("fecha_movimiento"))
                    Tipo = CStr(dr("tipo_movimiento"))
                    ' Only an "A" movement can be refused; any other type goes straight to the log
                    ' and delete.
                    If validaDatos(Tipo) Then
                        ' CREA BITACORA --
                        _descripcion = "ABC TRABAJADORES, Opcion: CORRECCION AFILIATORIOS, Trabajador : " & mTRABAJADOR.Clave.Trim
                        _descripcion &= ", Operacion : " & _Operacion.Trim & ", Empresa : " & mTRABAJADOR.ClaveCompania.Trim
                        _descripcion &= ", ID Borrado : " & ID & ", Fecha : " & Fecha.ToShortDateString & ", Tipo : " & Tipo.Trim
                        _descripcion &= ", Sueldo Diario : " & dr("salario_diario") & ", Sueldo Variable : " & dr("salario_variable") & ", Sueldo Integrado : " & dr("salario_integrado")
                        CreaBitacora()
                        ' ------------------

                        mTRABAJADOR.DeleteMovimientoAfiliatorio(ID, Fecha)
                        ' remove row from table
                        dt.Rows.Remove(dr)
                    End If
                    '' set focus to grid
                    dgDatos.Focus()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False only when deleting an "A" movement would leave none. The Select count includes
    ''' the row about to be deleted, so with one "A" row the count is 1 and the delete is refused.
    ''' With two "A" rows the count is 2 and the delete is allowed.
    ''' </summary>
    Private Function validaDatos(ByVal TipoMovimiento As String) As Boolean
        Dim Valido As Boolean = True
        If TipoMovimiento.Trim = "A" Then
            Dim drs() As DataRow = dtMOVIMIENTOS.Select("tipo_movimiento='A'")
            If drs.Length <= 1 Then
                MessageBox.Show("No es posible eliminar el movimiento de Alta.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Valido = False
            End If
        End If
        Return Valido
    End Function

    ''' <summary>
    ''' Saves the panel. In new mode, it looks for a stored movement on the chosen date: if one
    ''' exists it offers to overwrite it, otherwise it inserts. In edit mode, it offers to replace a
    ''' different record already on the target date; otherwise it updates in place. Answering No
    ''' returns early, leaving the panel open and skipping the user log push, so the user can pick
    ''' another date.
    ''' </summary>
    Private Sub btnGrabar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        Dim IDAnterior As Integer
        Dim drs() As DataRow
        Dim dr As DataRow
        Dim ID As Integer
        Try
            If (_nuevo = True) Then

                ' Returns a DataRow for an existing movement on that date, or Nothing. Its "id"
                ' column is the record that would be overwritten.
                dr = mTRABAJADOR.GetExisteMovimientoAfilByFecha(dtpFecha.Value)
                If dr IsNot Nothing Then
                    'Existe pregunta por remplazo
                    ID = CInt(dr("id"))
                    If MessageBox.Show("Ya existe REGISTRO con fecha " & Format(dtpFecha.Value, "dd/MM/yyyy") & " . ¿Desea remplazar el registro?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                        ' This overwrite uses Double.Parse, while the insert below uses Val. For
                        ' "12.5x", Double.Parse throws (the Catch shows it and nothing is saved),
                        ' but Val returns 12.5 and stops at the first non-numeric character.
                        mTRABAJADOR.UpdateMovimientoAfiliatorio(ID, dtpFecha.Value, dtpImss.Value, cmbTipo.Text, Double.Parse(txtDiario.Text), Double.Parse(txtVariable.Text), Double.Parse(txtIntegrado.Text), Double.Parse(txtInfonavit.Text), "", "")
                        'CREA BITACORA ---
                        _tipo = IIf(cmbTipo.Enabled, cmbTipo.Text.Trim, lblTipo.Text.Trim)
                        _descripcion = "ABC TRABAJADORES, Opcion: CORRECCION AFILIATORIOS, Trabajador : " & mTRABAJADOR.Clave.Trim
                        _descripcion &= ", Operacion : " & _Operacion.Trim & ", Empresa : " & mTRABAJADOR.ClaveCompania.Trim
                        _descripcion &= ", Fecha : " & dtpFecha.Value.ToShortDateString.Trim & ", Fecha IMSS : " & dtpImss.Value.ToShortDateString.Trim
                        _descripcion &= ", Sueldo Diario : " & txtDiario.Text.Trim & ", Sueldo Variable : " & txtVariable.Text.Trim
                        _descripcion &= ", Sueldo Integrado : " & txtIntegrado.Text.Trim & ", Sueldo Infonavit : " & txtInfonavit.Text.Trim
                        _descripcion &= ", Tipo : " & _tipo & ", ID Editado : " & ID
                        _descripcion &= ", Reemplazo : SI"
                        CreaBitacora()
                        '------------------
                        MessageBox.Show("Movimiento reemplazado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        ' Rebuilds dtMOVIMIENTOS from the worker, so the overwritten row shows its
                        ' new values.
                        LoadMovimientosTrabajador()
                    Else
                        Return
                    End If
                Else
                    'Inserta el movimiento nuevo
                    mTRABAJADOR.InsertMovimientoAfiliatorio(mTRABAJADOR.ClaveCompania.Trim, dtpFecha.Value, dtpImss.Value, cmbTipo.Text, Val(txtDiario.Text), Val(txtVariable.Text), Val(txtIntegrado.Text), Val(txtInfonavit.Text), "", "", "")
                    'CREA BITACORA ---
                    _tipo = IIf(cmbTipo.Enabled, cmbTipo.Text.Trim, lblTipo.Text.Trim)
                    _descripcion = "ABC TRABAJADORES, Opcion: CORRECCION AFILIATORIOS, Trabajador : " & mTRABAJADOR.Clave.Trim
                    _descripcion &= ", Operacion : " & _Operacion.Trim & ", Empresa : " & mTRABAJADOR.ClaveCompania.Trim
                    _descripcion &= ", Fecha : " & dtpFecha.Value.ToShortDateString.Trim & ", Fecha IMSS : " & dtpImss.Value.ToShortDateString.Trim
                    _descripcion &= ", Sueldo Diario : " & txtDiario.Text.Trim & ", Sueldo Variable : " & txtVariable.Text.Trim
                    _descripcion &= ", Sueldo Integrado : " & txtIntegrado.Text.Trim & ", Sueldo Infonavit : " & txtInfonavit.Text.Trim
                    _descripcion &= ", Tipo : " & _tipo
                    CreaBitacora()
                    '------------------
                    MessageBox.Show("Movimiento insertado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    LoadMovimientosTrabajador()
                End If
            Else
                'UPDATE

                dr = mTRABAJADOR.GetExisteMovimientoAfilByFecha(dtpFecha.Value)
                ' CInt of the Tag set in btnEditar, meaning the ID of the record being edited.
                IDAnterior = CInt(lblTipo.Tag)

                ' 0 stands for no record on the target date. Stored IDs are compared as greater
                ' than 0 below.
                ID = 0
                If dr IsNot Nothing Then
                    ID = CInt(dr("id"))
                End If

                ' Prompts only when another record occupies the target date. For example, editing
                ' ID 7 and moving it to a date held by ID 9 gives ID=9, so the user is asked.
                ' Keeping the same date makes the lookup return 7 itself, so it is a plain update.
                ' A free date gives ID=0, also a plain update.
                If (IDAnterior <> ID) And ID > 0 Then
                    If MessageBox.Show("Ya existe REGISTRO con fecha " & Format(dtpFecha.Value, "dd/MM/yyyy") & " . ¿Desea remplazar el registro?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                        ' The other record is deleted before the update, so only the edited record
                        ' keeps that date.
                        mTRABAJADOR.DeleteMovimientoAfiliatorio(ID, dtpFecha.Value)
                        ' The type comes from lblTipo, because cmbTipo is disabled in edit mode
                        ' and the type cannot change.
                        mTRABAJADOR.UpdateMovimientoAfiliatorio(IDAnterior, dtpFecha.Value, dtpImss.Value, lblTipo.Text, Double.Parse(txtDiario.Text), Double.Parse(txtVariable.Text), Double.Parse(txtIntegrado.Text), Double.Parse(txtInfonavit.Text), "", "")
                        'CREA BITACORA ---
                        _tipo = IIf(cmbTipo.Enabled, cmbTipo.Text.Trim, lblTipo.Text.Trim)
                        _descripcion = "ABC TRABAJADORES, Opcion: CORRECCION AFILIATORIOS, Trabajador : " & mTRABAJADOR.Clave.Trim
                        _descripcion &= ", Operacion : " & _Operacion.Trim & ", Empresa : " & mTRABAJADOR.ClaveCompania.Trim
                        _descripcion &= ", Fecha : " & dtpFecha.Value.ToShortDateString.Trim & ", Fecha IMSS : " & dtpImss.Value.ToShortDateString.Trim
                        _descripcion &= ", Sueldo Diario : " & txtDiario.Text.Trim & ", Sueldo Variable : " & txtVariable.Text.Trim
                        _descripcion &= ", Sueldo Integrado : " & txtIntegrado.Text.Trim & ", Sueldo Infonavit : " & txtInfonavit.Text.Trim
                        ' The log names the edited ID from the Tag. The deleted record's ID is not
                        ' included in the text.
                        _descripcion &= ", Tipo : " & _tipo & ", ID Editado : " & lblTipo.Tag
                        _descripcion &= ", Reemplazo : SI"
                        CreaBitacora()
                        '------------------
                        MessageBox.Show("Movimiento reemplazado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        LoadMovimientosTrabajador()
                    Else
                        Return
                    End If
                Else
                    'UPDATE
                    mTRABAJADOR.UpdateMovimientoAfiliatorio(IDAnterior, dtpFecha.Value, dtpImss.Value, lblTipo.Text, Double.Parse(txtDiario.Text), Double.Parse(txtVariable.Text), Double.Parse(txtIntegrado.Text), Double.Parse(txtInfonavit.Text), "", "")
                    'CREA BITACORA ---
                    _tipo = IIf(cmbTipo.Enabled, cmbTipo.Text.Trim, lblTipo.Text.Trim)
                    _descripcion = "ABC TRABAJADORES, Opcion: CORRECCION AFILIATORIOS, Trabajador : " & mTRABAJADOR.Clave.Trim
                    _descripcion &= ", Operacion : " & _Operacion.Trim & ", Empresa : " & mTRABAJADOR.ClaveCompania.Trim
                    _descripcion &= ", Fecha : " & dtpFecha.Value.ToShortDateString.Trim & ", Fecha IMSS : " & dtpImss.Value.ToShortDateString.Trim
                    _descripcion &= ", Sueldo Diario : " & txtDiario.Text.Trim & ", Sueldo Variable : " & txtVariable.Text.Trim
                    _descripcion &= ", Sueldo Integrado : " & txtIntegrado.Text.Trim & ", Sueldo Infonavit : " & txtInfonavit.Text.Trim
                    _descripcion &= ", Tipo : " & _tipo & ", ID Editado : " & lblTipo.Tag
                    CreaBitacora()
                    '------------------
                    MessageBox.Show("Movimiento actualizado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    ' Actualiza el datatable
                    drs = dtMOVIMIENTOS.Select("ID=" & IDAnterior.ToString)
                    If drs.Length > 0 Then
                        drs(0)("fecha_movimiento") = dtpFecha.Value
                        drs(0)("fecha_imss") = dtpImss.Value
                        drs(0)("salario_diario") = Double.Parse(txtDiario.Text)
                        drs(0)("salario_variable") = Double.Parse(txtVariable.Text)
                        drs(0)("salario_integrado") = Double.Parse(txtIntegrado.Text)
                        drs(0)("salario_infonavit") = Double.Parse(txtInfonavit.Text)
                    End If
                End If
            End If

            'Se modifica al trabajador, se crea la bitacora de usuario
            LORVAVEX.PROCNASA.Funciones.push_bitacora_(gUSUARIO, "Modificacion Movimiento Afiliatorio ", 500)

            ' Hides the panel and restores the grid height, the same steps btnCancelar takes.
            pnlNuevo.Visible = False
            pnlBotones2.SendToBack()
            dgDatos.Height = 232

            dgDatos.Focus()
        Catch ex As Exception
            MessageBox.Show("btnGrabar_Click : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Discards the panel without saving anything; nothing is written before btnGrabar. _nuevo and
    ''' _Operacion keep their values until the next Agregar or Editar.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        pnlNuevo.Visible = False
        pnlBotones2.SendToBack()
        dgDatos.Height = 232
        dgDatos.Focus()
    End Sub

    ''' <summary>
    ''' Moves the current cell to column 0 of the same row and highlights the whole row, so clicking
    ''' any cell selects the entire movement.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        ' DataGridCell is a structure, so the variable is usable without New.
        Dim dg As DataGridCell

        dg.RowNumber = dgDatos.CurrentRowIndex
        dg.ColumnNumber = 0
        dgDatos.CurrentCell = dg
        dgDatos.Select(dg.RowNumber)
    End Sub

    Private Sub txtFecha_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFecha.GotFocus
        ' Redirects focus so the display-only date text is skipped.
        dtpImss.Focus()
    End Sub

    Private Sub txtSalario_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInfonavit.GotFocus, txtIntegrado.GotFocus, txtVariable.GotFocus, txtDiario.GotFocus
    End Sub
#End Region

#Region " M E T O D O S "

    ''' <summary>
    ''' Loads a fresh table from the worker on each call. The name "MOVIMIENTOS" must match the
    ''' style's MappingName, and AllowNew False hides the grid's blank append row. If the worker
    ''' call throws, the message is shown and the previous table stays bound.
    ''' </summary>
    Private Sub LoadMovimientosTrabajador()
        Try
            dtMOVIMIENTOS = mTRABAJADOR.GetMovimientosAfiliatorios
            dtMOVIMIENTOS.TableName = "MOVIMIENTOS"
            dtMOVIMIENTOS.DefaultView.AllowNew = False

            dgDatos.DataSource = dtMOVIMIENTOS

            If dtMOVIMIENTOS.Rows.Count > 0 Then
                ' Positions on and highlights the first row only when there is one.
                dgDatos.SendToRow(0)
                dgDatos.Select(0)
            End If

        Catch ex As Exception
            MessageBox.Show("LoadMovimientosTrabajador : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the grid's columns on the first table style, which must already exist. Otherwise
    ''' Item(0) throws, the Catch reports it, and the grid shows its default columns. The columns
    ''' are appended to any the style already has.
    ''' </summary>
    Private Sub SetTableStyle_()
        Dim ts As DataGridTableStyle
        Dim tb1 As DataGridTextBoxColumn = New DataGridTextBoxColumn()

        Try
            ' The style's MappingName must equal dtMOVIMIENTOS.TableName for these columns to be
            ' used.
            ts = dgDatos.TableStyles.Item(0)
            ts.MappingName = "MOVIMIENTOS"

            'ID
            tb1 = New DataGridTextBoxColumn()
            tb1.MappingName = "ID"
            tb1.HeaderText = "Id"
            tb1.Alignment = HorizontalAlignment.Right
            ' Width 0 hides the ID while keeping it in the bound rows that btnEditar and btnBorrar
            ' read.
            tb1.Width = 0
            ts.GridColumnStyles.Add(tb1)

            'FECHA_MOVIMIENTO
            tb1 = New DataGridTextBoxColumn()
            tb1.MappingName = "fecha_movimiento"
            tb1.HeaderText = "Fecha"
            tb1.Alignment = HorizontalAlignment.Center
            ' Dates always show day first. For example, 5 March shows as 05/03/yyyy whatever the
            ' culture.
            tb1.Format = "dd/MM/yyyy"
            tb1.Width = 70
            tb1.NullText = ""
            ts.GridColumnStyles.Add(tb1)

            'FECHA_IMSS
            tb1 = New DataGridTextBoxColumn()
            tb1.MappingName = "fecha_imss"
            tb1.HeaderText = "F. Imss"
            tb1.Alignment = HorizontalAlignment.Center
            tb1.Format = "dd/MM/yyyy"
            tb1.Width = 70
            tb1.NullText = ""
            ts.GridColumnStyles.Add(tb1)

            'TIPO_MOVIMIENTO
            tb1 = New DataGridTextBoxColumn()
            tb1.MappingName = "tipo_movimiento"
            tb1.HeaderText = "Mov"
            tb1.Alignment = HorizontalAlignment.Center
            tb1.Width = 30
            tb1.NullText = ""
            ts.GridColumnStyles.Add(tb1)

            'DESCRIPCION_BAJA
            tb1 = New DataGridTextBoxColumn()
            tb1.MappingName = "descripcion"
            tb1.HeaderText = "Baja"
            tb1.Alignment = HorizontalAlignment.Left
            tb1.Width = 178
            tb1.NullText = ""
            ts.GridColumnStyles.Add(tb1)

            'CLASIFICACION
            tb1 = New DataGridTextBoxColumn()
            tb1.MappingName = "clasificacion"
            tb1.HeaderText = "Clasificacion"
            tb1.Alignment = HorizontalAlignment.Left
            tb1.Width = 178
            tb1.NullText = ""
            ts.GridColumnStyles.Add(tb1)

            'SALARIO DIARIO
            tb1 = New DataGridTextBoxColumn()
            tb1.MappingName = "salario_diario"
            tb1.HeaderText = "S. Diario"
            tb1.Alignment = HorizontalAlignment.Right
            ' 1234.5 shows as "1,234.50". Group and decimal symbols follow the current culture.
            tb1.Format = "#,###,##0.00"
            tb1.Width = 70
            tb1.NullText = ""
            ts.GridColumnStyles.Add(tb1)

            'SALARIO VARIABLE
            tb1 = New DataGridTextBoxColumn()
            tb1.MappingName = "salario_variable"
            tb1.HeaderText = "S. Variable"
            tb1.Alignment = HorizontalAlignment.Right
            tb1.Format = "#,###,##0.00"
            tb1.Width = 70
            tb1.NullText = ""
            ts.GridColumnStyles.Add(tb1)

            'SALARIO INTEGRADO
            tb1 = New DataGridTextBoxColumn()
            tb1.MappingName = "salario_integrado"
            tb1.HeaderText = "S. Integrado"
            tb1.Alignment = HorizontalAlignment.Right
            tb1.Format = "#,###,##0.00"
            tb1.Width = 70
            tb1.NullText = ""
            ts.GridColumnStyles.Add(tb1)

            'SALARIO INFONAVIT
            tb1 = New DataGridTextBoxColumn()
            tb1.MappingName = "salario_infonavit"
            tb1.HeaderText = "S. Infonavit"
            tb1.Alignment = HorizontalAlignment.Right
            tb1.Format = "#,###,##0.00"
            tb1.Width = 70
            tb1.NullText = ""
            ts.GridColumnStyles.Add(tb1)

            tb1 = New DataGridTextBoxColumn()
            tb1.MappingName = "tipo_sueldo"
            tb1.HeaderText = "Tipo Sueldo"
            tb1.Alignment = HorizontalAlignment.Left
            tb1.Width = 80
            tb1.NullText = ""
            ts.GridColumnStyles.Add(tb1)


            tb1 = New DataGridTextBoxColumn()
            tb1.MappingName = "reg_pat"
            tb1.HeaderText = "Registro Patronal"
            tb1.Alignment = HorizontalAlignment.Left
            tb1.Width = 110
            tb1.NullText = ""
            ts.GridColumnStyles.Add(tb1)

            tb1 = New DataGridTextBoxColumn()
            tb1.MappingName = "GEN_IDSE"
            tb1.HeaderText = "GEN IDSE"
            tb1.Alignment = HorizontalAlignment.Left
            tb1.Width = 80
            tb1.NullText = ""
            ts.GridColumnStyles.Add(tb1)

            tb1 = New DataGridTextBoxColumn()
            tb1.MappingName = "LOTE"
            tb1.HeaderText = "Lote IDSE"
            tb1.Alignment = HorizontalAlignment.Left
            tb1.Width = 80
            tb1.NullText = ""
            ts.GridColumnStyles.Add(tb1)

            tb1 = New DataGridTextBoxColumn()
            tb1.MappingName = "FECHA_LOTE"
            tb1.HeaderText = "Fecha IDSE"
            tb1.Alignment = HorizontalAlignment.Left
            tb1.Width = 120
            tb1.NullText = ""
            ts.GridColumnStyles.Add(tb1)

            ' The grid cannot be edited directly, so every change goes through the panel and
            ' btnGrabar.
            ts.ReadOnly = True
            ts.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one user-log record from _descripcion, stamped with the date, the 24-hour time, the
    ''' login, the executable path with this control's name, and the machine name. Errors only show
    ''' a message and do not stop the caller, so a delete or save still proceeds after a failed log
    ''' write.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim Parametros As New CLS_PARAMETROS

            ' Mid is 1-based and returns the whole text when it is shorter. A 5000-character
            ' description keeps its first 4000 characters, while a 300-character one is unchanged.
            _descripcion = Mid(_descripcion, 1, 4000)

            ' CREA BITACORA DE USUARIO --------
            Parametros.Bita_Fecha = Now.Date
            ' "HH" gives 24-hour time, so 3:05 pm is stored as "15:05:07" with seconds.
            Parametros.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            Parametros.Bita_Usuario = gUSUARIO.Login.Trim
            Parametros.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            Parametros.Bita_Descripcion = _descripcion
            ' Machine name taken from the COMPUTERNAME environment variable.
            Parametros.Bita_NombrePc = Environ("COMPUTERNAME")
            Parametros.InsertBitacoraUsuarios()
            ' ---------------------------------
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
End Namespace
