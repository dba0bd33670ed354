' Lets the user view and maintain one worker's pension movements inside a host form. On load, the
' grid's column styles are set up first. Then the worker object supplies a table, which is bound
' to the grid. Add, edit and delete each set an operation code (A, E or B) and an id; edit and
' delete first copy the selected row into the editor fields. Saving or deleting hands those fields
' to the worker object and then reloads the table, so the code and id must be set before
' ActualizaMovimientos runs.
Imports System.Data.SqlClient
Imports DevExpress.XtraGrid
Imports MinetraPresentation
Namespace ESPIRIT.CAPTURAS
Public Class CTRL_PENSIONES

    ''' <summary>
    ''' Worker supplied by the host; it both provides the movements table and receives every write.
    ''' </summary>
    Private mTRABAJADOR As CLS_TRABAJADOR
    ''' <summary>
    ''' Table currently bound to the grid; it is replaced, not merged, on every reload.
    ''' </summary>
    Private dtMOVIMIENTOS As DataTable
    ''' <summary>
    ''' Row ID sent with the write: 0 for an add, or the selected row's ID for edit and delete.
    ''' </summary>
    Private _idMov As Integer
    ''' <summary>
    ''' Operation code sent with the write; it is A, E or B depending on which button last set it.
    ''' </summary>
    Private _Operacion As String
    Private m_enable As Boolean
    Private _cveempresa As String

    Public Sub New(ByVal Trabajador As CLS_TRABAJADOR)
        MyBase.New()
        InitializeComponent()
        mTRABAJADOR = Trabajador
    End Sub

    ''' <summary>
    ''' Turns the five action buttons on or off together; the grid and the editor fields are left as
    ''' they are.
    ''' </summary>
    Public Property EnableControles() As Boolean
        Get
            Return m_enable
        End Get
        Set(ByVal Value As Boolean)
            m_enable = Value
            btnAgregar.Enabled = Value
            btnEditar.Enabled = Value
            btnBorrar.Enabled = Value
            btnGrabar.Enabled = Value
            btnCancelar.Enabled = Value
        End Set
    End Property

    Public Property CveEmpresa() As String
        Get
            Return _cveempresa
        End Get
        Set(ByVal Value As String)
            _cveempresa = Value
        End Set
    End Property

    Private Sub CTRL_PENSIONES_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Styles go in first, and the loaded table's name must match the style's mapping name for
        ' the columns to apply.
        Call SetTableStyle_()
        Call LoadMovimientosTrabajador()
    End Sub

    Private Sub txtSalario_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtValor.KeyPress
        Dim obj As TextBox
        obj = CType(sender, TextBox)
        Try
            ' Accepts digits, control keys such as backspace, the minus sign and one decimal
            ' point; for example, with 12.5 already typed, a second point is swallowed.
            If Not Char.IsNumber(e.KeyChar) And Not Char.IsControl(e.KeyChar) Then
                If e.KeyChar <> "." And e.KeyChar <> "-" Then
                    e.Handled = True
                ElseIf e.KeyChar = "." And InStr(obj.Text, ".") > 0 Then
                    e.Handled = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtSalario_KeyPress : " & ex.Message)
        End Try
    End Sub

    Private Sub txtSalario_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtValor.LostFocus
        Dim oTextBox As TextBox
        oTextBox = CType(sender, TextBox)
        ' A blank value becomes 0.00, which ValidaCampos still rejects because it parses to zero.
        If oTextBox.Text.Trim = String.Empty Then oTextBox.Text = "0.00"
    End Sub

    Private Sub btnEditar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        Try
            Dim dtActual As DataTable = CType(dgDatos.DataSource, DataTable)
            ' There is nothing to edit when the table has no rows, or when an empty load has left
            ' DataSource as Nothing.
            If dtActual Is Nothing OrElse dtActual.Rows.Count = 0 Then Exit Sub
            Call TomaValores()
            _Operacion = "E"

            ' The grid shrinks from 232 to 176 to make room for the editor panel; save and cancel
            ' restore 232.
            dgDatos.Height = 176
            pnlNuevo.Visible = True
            pnlBotones2.BringToFront()
            dtpInicio.Focus()
        Catch ex As Exception
            MessageBox.Show("btnEditar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnAgregar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAgregar.Click
        Dim dtMOV As DataTable
        Try
            dtMOV = CType(dgDatos.DataSource, DataTable)
            _Operacion = "A"
            _idMov = 0

            txtNumOficio.Text = ""

            ' New movements start on the second pension type and the first treatment; the two date
            ' pickers keep whatever they last held.
            cmbTipoPension.SelectedIndex = 1

            cmbTratamiento.SelectedIndex = 0

            txtValor.Text = "0.00"
            txtBeneficiario.Text = ""

            dgDatos.Height = 176
            pnlNuevo.Visible = True
            pnlBotones2.BringToFront()
            txtNumOficio.Focus()
        Catch ex As Exception
            MessageBox.Show("btnAgregar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Try
            Dim dtActual As DataTable = CType(dgDatos.DataSource, DataTable)
            If dtActual Is Nothing OrElse dtActual.Rows.Count = 0 Then Exit Sub
            ' Delete goes straight to the write with the selected row's values, skipping the
            ' editor panel and ValidaCampos.
            Call TomaValores()
            _Operacion = "B"
            Call ActualizaMovimientos()
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)
        End Try
    End Sub

    Private Function validaDatos(ByVal TipoMovimiento As String) As Boolean
        If TipoMovimiento.Trim = "A" Then
            If dtMOVIMIENTOS.Select("tipo_movimiento='A'").Length <= 1 Then
                MessageBox.Show("No es posible eliminar el movimiento de Alta.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
        End If
        Return True
    End Function

    Private Sub btnGrabar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        Try
            If Me.ValidaCampos() Then
                ' If the write throws, the steps below are skipped, so the panel stays open with
                ' the entered values and the catch shows the error.
                Call ActualizaMovimientos()
                pnlNuevo.Visible = False
                pnlBotones2.SendToBack()
                dgDatos.Height = 232
                dgDatos.Focus()
            End If
        Catch ex As Exception
            MessageBox.Show("btnGrabar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        pnlNuevo.Visible = False
        pnlBotones2.SendToBack()
        dgDatos.Height = 232
        dgDatos.Focus()
    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        ' Pins the current cell to column 0 of the current row and selects that row, so clicking
        ' any cell highlights the whole record read by TomaValores.
        Dim cell As New DataGridCell()
        cell.RowNumber = dgDatos.CurrentRowIndex
        cell.ColumnNumber = 0

        dgDatos.CurrentCell = cell
        dgDatos.Select(cell.RowNumber)
    End Sub

    Private Sub LoadMovimientosTrabajador()
        Try
            dtMOVIMIENTOS = mTRABAJADOR.GetMovimientosPensiones()
            dtMOVIMIENTOS.TableName = "MOVIMIENTOS"
            ' Stops the grid from offering a blank new row, so adds go through the editor panel
            ' only.
            dtMOVIMIENTOS.DefaultView.AllowNew = False

            ' An empty result disables and unbinds the grid, which makes edit and delete exit
            ' early.
            If dtMOVIMIENTOS.Rows.Count > 0 Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dtMOVIMIENTOS
                ' After every reload the first row becomes current, so the row selected before a
                ' save or delete is not kept.
                dgDatos.SendToRow(0)
                dgDatos.Select(0)
            Else
                dgDatos.Enabled = False
                dgDatos.DataSource = Nothing
            End If
        Catch ex As Exception
            MessageBox.Show("LoadMovimientosTrabajador : " & ex.Message)
        End Try
    End Sub

    Private Sub SetTableStyle_()
        Dim col As New DataGridTextBoxColumn
        Dim ts As DataGridTableStyle
        Try
            ' Relies on the designer having created a first table style; its mapping name ties it
            ' to the table named in LoadMovimientosTrabajador.
            ts = dgDatos.TableStyles.Item(0)
            ts.MappingName = "MOVIMIENTOS"

            col = New DataGridTextBoxColumn
            col.MappingName = "ID"
            col.HeaderText = "Id"
            col.Alignment = HorizontalAlignment.Left
            ' Width 0 hides ID while keeping it in the bound row for TomaValores.
            col.Width = 0 : ts.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "OFICIO"
            col.HeaderText = "Num. Oficio"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 80
            col.NullText = "" : ts.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "F_OTORGAMIENTO"
            col.HeaderText = "Otorgamiento"
            col.Alignment = HorizontalAlignment.Left
            col.Format = "dd/MM/yyyy"
            col.Width = 90
            col.NullText = "" : ts.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "F_INICIO"
            col.HeaderText = "Inicio"
            col.Alignment = HorizontalAlignment.Left
            col.Format = "dd/MM/yyyy"
            col.Width = 70
            col.NullText = "" : ts.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "TIPO"
            col.HeaderText = "Tipo"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 130
            col.NullText = "" : ts.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "TRATAMIENTO"
            col.HeaderText = "Tratamiento"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 140
            col.NullText = "" : ts.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "VALOR"
            col.HeaderText = "Valor "
            col.Alignment = HorizontalAlignment.Right
            col.Format = "#,##0.0000"
            col.Width = 50
            col.NullText = "" : ts.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "BENEFICIARIO"
            col.HeaderText = "Beneficiario"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 350
            col.NullText = "" : ts.GridColumnStyles.Add(col)

            ' Read-only cells keep all changes in the editor panel.
            ts.ReadOnly = True
            ts.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    Private Sub txtNumOficio_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNumOficio.KeyPress
        Dim obj As TextBox
        obj = CType(sender, TextBox)
        Try
            ' The office number accepts digits and control keys only, with no point or sign.
            If Not Char.IsNumber(e.KeyChar) And Not Char.IsControl(e.KeyChar) Then
                e.Handled = True
            End If
        Catch ex As Exception
            MessageBox.Show("txtNumOficio_KeyPress : " & ex.Message)
        End Try
    End Sub

    Private Sub TomaValores()
        Dim dt As DataTable
        Dim dr As DataRow
        Try
            dt = dgDatos.DataSource
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    ' The current row comes from the grid's binding manager, which follows the row
                    ' selected in dgDatos_CurrentCellChanged.
                    dr = CType(dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current, DataRowView).Row
                    _idMov = dr.Item("ID")
                    txtNumOficio.Text = dr.Item("OFICIO")
                    dtpFechaOtor.Value = dr.Item("F_OTORGAMIENTO")
                    dtpInicio.Value = dr.Item("F_INICIO")
                    ' Combos are matched by exact text; a value that is not among the items gives
                    ' -1 and leaves no selection.
                    cmbTipoPension.SelectedIndex = cmbTipoPension.FindStringExact(dr.Item("TIPO"))
                    cmbTratamiento.SelectedIndex = cmbTratamiento.FindStringExact(dr.Item("TRATAMIENTO"))
                    ' A null VALOR shows as 0.00. An exception on any column is only reported
                    ' here, so the caller still carries on with the fields filled so far.
                    txtValor.Text = IIf(Not IsDBNull(dr.Item("VALOR")), dr.Item("VALOR"), "0.00")
                    txtBeneficiario.Text = dr.Item("BENEFICIARIO")
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("TomaValores : " & ex.Message)
        End Try
    End Sub

    Private Sub ActualizaMovimientos()
        ' Combos are sent as their indexes, not their text, so the item order in each combo is
        ' what the worker object receives. Dates and trimmed texts are passed as entered.
        mTRABAJADOR.ActualizaMovimientoPensiones(_Operacion, _idMov, txtNumOficio.Text.Trim, dtpFechaOtor.Value, dtpInicio.Value, cmbTipoPension.SelectedIndex, cmbTratamiento.SelectedIndex, txtValor.Text.Trim, txtBeneficiario.Text.Trim)

        MessageBox.Show("Movimiento actualizado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' Reloading rebinds the grid so it shows the stored result of the write.
        Call LoadMovimientosTrabajador()
    End Sub

    Private Function ValidaCampos() As Boolean
        Dim valor As Double
        If txtNumOficio.Text.Trim = String.Empty Then
            MessageBox.Show("Indique Numero de Credito", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtNumOficio.Focus()
            Return False
        ElseIf Not Double.TryParse(txtValor.Text.Trim(), valor) OrElse valor = 0 Then
            MessageBox.Show("Indique Valor de la Pension", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtValor.Focus()
            Return False
        End If

        Return True
    End Function

End Class
End Namespace
