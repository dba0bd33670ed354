' Shows the materials held in custody by one worker in a DataGrid and lets the user add, edit or
' delete those assignments, all through the CLS_TRABAJADOR passed to the constructor and filtered
' by FiltroEmpresa. On load the grid style is built, then the rows are fetched and the first row
' is selected. Add and Edit load the material catalog into the combo and reveal the entry panel.
' Save and Delete send the current _Operacion and _idMov to the worker object, then reload the
' grid. FiltroEmpresa must be set before the control loads, because every fetch calls Trim on it.
Namespace ZALBENO.CAPTURAS
Public Class CTRL_RESGUARDOS
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Every data read and write goes through this object, so it must not be Nothing.
    ''' </summary>
    Private mTRABAJADOR As CLS_TRABAJADOR
    Private dtMATERIALES As DataTable
    Private dtCATMATERIALES As DataTable
    ''' <summary>
    ''' Row id sent on save. It is 0 for a new assignment, or the id of the row read by TomaValores
    ''' for edit and delete.
    ''' </summary>
    Private _idMov As Integer
    ''' <summary>
    ''' One-letter operation code: "A" add, "E" edit, "B" delete. It is passed unchanged to the
    ''' worker object and also picks the catalog query.
    ''' </summary>
    Private _Operacion As String
    Private m_enable As Boolean

    Private _FILTRO_EMPRESA As String

    Public Sub New(ByVal Trabajador As CLS_TRABAJADOR)
        MyBase.New()
        InitializeComponent()
        mTRABAJADOR = Trabajador
    End Sub

    ''' <summary>
    ''' Turns all five action buttons on or off together. LoadMovimientosTrabajador and
    ''' cargaCatMateriales later override Editar, Borrar and Grabar based on the data, so this value
    ''' is not kept for them.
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

    Public Property FiltroEmpresa() As String
        Get
            Return _FILTRO_EMPRESA
        End Get
        Set(ByVal Value As String)
            _FILTRO_EMPRESA = Value
        End Set
    End Property


    ''' <summary>
    ''' The style must exist before data is bound, so that the table name "MOVIMIENTOS" maps to the
    ''' custom columns.
    ''' </summary>
    Private Sub CTRL_RESGUARDOS_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetTableStyle_()
        LoadMovimientosTrabajador()
    End Sub

    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        Try
            _Operacion = "E"

            ' The catalog is bound before TomaValores runs, so the combo already holds the row's
            ' clave when SelectedValue is assigned. In the reverse order the selection would not
            ' match any item.
            Call cargaCatMateriales(_Operacion)

            Call TomaValores()

            ' The grid is shortened from 195 to 174 to make room for the entry panel. Save and
            ' Cancel restore it.
            dgDatos.Height = 174

            pnlNuevo.Visible = True
            pnlBotones2.BringToFront()
        Catch ex As Exception
            MessageBox.Show("btnEditar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnAgregar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgregar.Click
        Try
            Dim dtble As DataTable
            dtble = dgDatos.DataSource

            _Operacion = "A"

            Call cargaCatMateriales(_Operacion)

            ' A zero id marks a new assignment. Otherwise the id left by an earlier edit or delete
            ' would be sent.
            _idMov = 0

            dgDatos.Height = 174

            pnlNuevo.Visible = True
            pnlBotones2.BringToFront()

        Catch ex As Exception
            MessageBox.Show("btnAgregar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Try
            ' Reads the id of the selected row before the operation is set. With no rows, _idMov
            ' keeps its previous value.
            Call TomaValores()

            _Operacion = "B"

            Call ActualizaMovimientos()

        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        Try

            ' ActualizaMovimientos has no handler of its own. If the write fails, the exception
            ' lands in this Catch, and the panel stays open with the entered values kept.
            Call ActualizaMovimientos()

            pnlNuevo.Visible = False
            pnlBotones2.SendToBack()

            dgDatos.Height = 195
            dgDatos.Focus()

        Catch ex As Exception
            MessageBox.Show("btnGrabar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        pnlNuevo.Visible = False
        pnlBotones2.SendToBack()

        dgDatos.Height = 195
        dgDatos.Focus()
    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        ' Whatever cell is clicked, focus moves to column 0 and the whole row is highlighted, so
        ' the grid behaves as a row picker.
        Dim xCelda As DataGridCell
        xCelda.RowNumber = dgDatos.CurrentRowIndex
        xCelda.ColumnNumber = 0
        dgDatos.CurrentCell = xCelda
        dgDatos.Select(xCelda.RowNumber)
    End Sub

    Private Sub LoadMovimientosTrabajador()
        Try

            ' The grid is replaced on every reload, so any selection is lost. After a save the
            ' first row is selected again.
            dtMATERIALES = mTRABAJADOR.GetMaterialResguardo(FiltroEmpresa.Trim)

            ' This name must equal the MappingName set in SetTableStyle_, or the grid falls back
            ' to default columns.
            dtMATERIALES.TableName = "MOVIMIENTOS"
            ' Stops the grid from showing a blank row for adding; new rows are only added through
            ' the panel.
            dtMATERIALES.DefaultView.AllowNew = False

            If dtMATERIALES.Rows.Count > 0 Then

                dgDatos.Enabled = True
                dgDatos.DataSource = dtMATERIALES
                dgDatos.SendToRow(0)
                dgDatos.Select(0)

                btnEditar.Enabled = True
                btnBorrar.Enabled = True

                ' Runs after row 0 is selected, so the total shown is the suma of that first row.
                TomaValores2()

            Else

                dgDatos.Enabled = False
                dgDatos.DataSource = Nothing
                btnEditar.Enabled = False
                btnBorrar.Enabled = False

            End If

        Catch ex As Exception
            MessageBox.Show("LoadMovimientosTrabajador : " & ex.Message)
        End Try
    End Sub

    Private Sub SetTableStyle_()
        Dim tc As New DataGridTextBoxColumn
        Try

            ' Relies on a table style already present at index 0. If none exists, the index throws
            ' and the error message is shown.
            Dim tsmov As DataGridTableStyle = dgDatos.TableStyles(0)
            tsmov.MappingName = "MOVIMIENTOS"

            tc = New DataGridTextBoxColumn
            tc.MappingName = "id"
            tc.HeaderText = "id"
            tc.Alignment = HorizontalAlignment.Left
            ' A width of 0 hides id while keeping it in the bound row, so TomaValores can still
            ' read it.
            tc.Width = 0
            tsmov.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "fecha"
            tc.HeaderText = "Fecha"
            tc.Alignment = HorizontalAlignment.Left
            tc.Format = "dd/MM/yyyy"
            tc.Width = 80
            tc.NullText = ""
            tsmov.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "clave"
            tc.HeaderText = "Clave"
            tc.Alignment = HorizontalAlignment.Left
            tc.Width = 67
            tc.NullText = ""
            tsmov.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "descripcion"
            tc.HeaderText = "Descripcion"
            tc.Alignment = HorizontalAlignment.Left
            tc.Width = 281
            tc.NullText = ""
            tsmov.GridColumnStyles.Add(tc)

            'col4
            tc = New DataGridTextBoxColumn
            tc.MappingName = "costo"
            tc.HeaderText = "Costo"
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 80
            tc.NullText = ""
            tc.Format = "###,##0.00"
            tsmov.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "unidades"
            tc.HeaderText = "Unidades   "
            tc.Alignment = HorizontalAlignment.Right
            tc.Format = "#,##0"
            tc.Width = 70
            tc.NullText = ""
            tsmov.GridColumnStyles.Add(tc)

            tc = New DataGridTextBoxColumn
            tc.MappingName = "importe"
            tc.HeaderText = "Importe"
            tc.Alignment = HorizontalAlignment.Right
            tc.Format = "#,###,##0.00"
            tc.Width = 80
            tc.NullText = ""
            tsmov.GridColumnStyles.Add(tc)


            tc = New DataGridTextBoxColumn
            ' Hidden like id. It is read only by TomaValores2 to fill lblTotal.
            tc.MappingName = "suma"
            tc.HeaderText = ""
            tc.Alignment = HorizontalAlignment.Right
            tc.Width = 0
            tc.NullText = ""
            tsmov.GridColumnStyles.Add(tc)


            tsmov.ReadOnly = True

            tsmov.RowHeadersVisible = False



        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    Private Sub TomaValores()
        Try
            Dim dtImpuestosFijos As DataTable
            dtImpuestosFijos = dgDatos.DataSource

            If Not (dtImpuestosFijos Is Nothing) Then
                If dtImpuestosFijos.Rows.Count > 0 Then
                    Dim drowImpuestosFijos As DataRow
                    ' The BindingContext Current gives the row under the grid cursor in its
                    ' current view order, not by row index.
                    drowImpuestosFijos = CType(Me.dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current, System.Data.DataRowView).Row

                    _idMov = drowImpuestosFijos("id")
                    cmbMateriales.SelectedValue = drowImpuestosFijos("clave")
                    dtpFechaAsignacion.Value = drowImpuestosFijos("fecha")
                    ' Each column is assigned directly, so a DBNull in any of them throws, and the
                    ' error is reported as a message.
                    txtUnidades.Text = drowImpuestosFijos("unidades")

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("TomaValores : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same current-row lookup as TomaValores, but fills only the total label. With no
    ''' data source or no rows, lblTotal keeps its old text.
    ''' </summary>
    Private Sub TomaValores2()
        Try
            Dim dtImpuestosFijos As DataTable
            dtImpuestosFijos = dgDatos.DataSource

            If Not (dtImpuestosFijos Is Nothing) Then
                If dtImpuestosFijos.Rows.Count > 0 Then
                    Dim drowImpuestosFijos As DataRow
                    drowImpuestosFijos = CType(Me.dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current, System.Data.DataRowView).Row

                    lblTotal.Text = Format(drowImpuestosFijos("suma"), "#,###,##0.00")
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("btnEditar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub ActualizaMovimientos()
        ' Delete sends an empty clave instead of the combo value, since the combo may not be
        ' loaded for a delete. Date and units are still sent, as read by TomaValores.
        If _Operacion = "B" Then
            mTRABAJADOR.ActualizaMovimientoMateriales(_Operacion, _idMov, "", dtpFechaAsignacion.Value, txtUnidades.Text, FiltroEmpresa.Trim)
        Else
            mTRABAJADOR.ActualizaMovimientoMateriales(_Operacion, _idMov, CStr(cmbMateriales.SelectedValue), dtpFechaAsignacion.Value, txtUnidades.Text, FiltroEmpresa.Trim)
        End If

        MessageBox.Show("Movimiento actualizado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        ' Reload shows the saved state and resets the selection to row 0.
        Call LoadMovimientosTrabajador()
    End Sub

    Private Sub txtUnidades_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtUnidades.KeyPress
        'valida solo digitos
        Dim txtbox As TextBox
        txtbox = CType(sender, TextBox)

        Try
            ' Keeps digits and control keys such as Backspace; any other key is swallowed. For
            ' example, typing "1a2" leaves "12".
            If Char.IsNumber(e.KeyChar) = False And Char.IsControl(e.KeyChar) = False Then
                e.Handled = True
            End If
        Catch ex As Exception
            MessageBox.Show("txtSalario_KeyPress : " & ex.Message)
        End Try
    End Sub

    Private Sub cargaCatMateriales(ByVal Operacion As String)

        ' The catalog query receives the operation code, so add and edit may list different
        ' materials.
        dtCATMATERIALES = mTRABAJADOR.GetCatalogoMaterialTrabajador(Operacion.Trim, FiltroEmpresa.Trim)

        If Not (dtCATMATERIALES Is Nothing) AndAlso dtCATMATERIALES.Rows.Count > 0 Then
            cmbMateriales.DataSource = dtCATMATERIALES
            cmbMateriales.DisplayMember = "nombre"
            cmbMateriales.ValueMember = "clave"
            ' Defaults the selection to the first item. For edit, TomaValores then replaces it
            ' with the row's clave.
            cmbMateriales.SelectedIndex = 0

            cmbMateriales.Enabled = True
            btnGrabar.Enabled = True

        Else

            ' With no catalog rows, Save is disabled, so nothing can be written without a
            ' material.
            cmbMateriales.DataSource = Nothing
            cmbMateriales.Enabled = False
            btnGrabar.Enabled = False

        End If

    End Sub

End Class

End Namespace
