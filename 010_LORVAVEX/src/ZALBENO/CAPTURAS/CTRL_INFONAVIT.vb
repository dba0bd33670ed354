' A user control that shows one worker's housing-credit movements in a read-only grid and lets the
' user start a credit, add a movement, edit or delete through an inline entry panel. Button
' handlers copy the selected grid row into the panel, set a one-letter operation code and build
' the list of allowed movement types. Save or delete sends that code and the panel values to the
' worker object. Each write then logs an audit entry, reloads the grid, refreshes the
' current-movement properties and raises ActualizaABCInfonavit. The worker passed to the
' constructor must be usable by Load, which reads the movements from it.
Imports CrystalDecisions.CrystalReports.Engine

Namespace ZALBENO.CAPTURAS
Public Class CTRL_INFONAVIT

    ''' <summary>
    ''' Raised only after ActualizaMovimientos finishes without an exception, so the host sees the
    ''' grid already reloaded and the USR properties refreshed.
    ''' </summary>
    Public Event ActualizaABCInfonavit(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Worker given to the constructor; every read and write of movements goes through it.
    ''' </summary>
    Dim mTRABAJADOR As CLS_TRABAJADOR

    ''' <summary>
    ''' Movements shown in the grid; its TableName is set to "MOVIMIENTOS" so it matches the table
    ''' style built in SetTableStyle_.
    ''' </summary>
    Dim dtMOVIMIENTOS As DataTable
    ''' <summary>
    ''' Result of GetMovimientoActualInfonavit, filtered by the worker's key in TomaValorActual.
    ''' </summary>
    Dim dtMOVIMIENTOACTUAL As DataTable

    ''' <summary>
    ''' ID of the selected movement for edit or delete; add and new set it to 0 before writing.
    ''' </summary>
    Dim _idMov As Integer
    ''' <summary>
    ''' Operation code sent to the worker: btnNuevo sets "N", btnAgregar "A", btnEditar "E",
    ''' btnBorrar "B"; CargaTipoMovimientos also uses it to decide which movement types to offer.
    ''' </summary>
    Dim _Operacion As String
    Dim m_enable As Boolean

    ''' <summary>
    ''' These six fields are filled by TomaValorActual after each write and are read by the host
    ''' through the USR properties.
    ''' </summary>
    Dim _NumCredUSR As String
    Dim _ValorUSR As String
    Dim _FechaOtorUSR As String
    Dim _FechaInicioUSR As String
    Dim _TipoCreditoUSR As Integer
    Dim _TipoMovimientoUSR As Integer

    Public Sub New(Trabajador As CLS_TRABAJADOR)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        mTRABAJADOR = Trabajador
    End Sub

    ''' <summary>
    ''' The setter switches five buttons but not btnNuevo, and a later LoadMovimientosTrabajador
    ''' sets Agregar, Editar and Borrar again from the row count, which can override a False set
    ''' here.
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

    Public Property NumCredUSR() As String
        Get
            Return _NumCredUSR
        End Get
        Set(ByVal Value As String)
            _NumCredUSR = Value
        End Set
    End Property

    Public Property ValorUSR() As String
        Get
            Return _ValorUSR
        End Get
        Set(ByVal Value As String)
            _ValorUSR = Value
        End Set
    End Property

    Public Property FechaOtorUSR() As String
        Get
            Return _FechaOtorUSR
        End Get
        Set(ByVal Value As String)
            _FechaOtorUSR = Value
        End Set
    End Property

    Public Property FechaInicioUSR() As String
        Get
            Return _FechaInicioUSR
        End Get
        Set(ByVal Value As String)
            _FechaInicioUSR = Value
        End Set
    End Property

    Public Property TipoCreditoUSR() As Integer
        Get
            Return _TipoCreditoUSR
        End Get
        Set(ByVal Value As Integer)
            _TipoCreditoUSR = Value
        End Set
    End Property

    Public Property TipoMovimientoUSR() As Integer
        Get
            Return _TipoMovimientoUSR
        End Get
        Set(ByVal Value As Integer)
            _TipoMovimientoUSR = Value
        End Set
    End Property

    Private Sub CTRL_INFONAVIT_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The table style is mapped before the data is bound, so the columns use it as soon as the
        ' DataSource is assigned.
        SetTableStyle_()
        LoadMovimientosTrabajador()
    End Sub

    ''' <summary>
    ''' Lets through digits, control keys such as backspace, the point and the minus sign; a second
    ''' point is blocked, so with "12.5" in the box another "." is ignored.
    ''' </summary>
    Private Sub txtSalario_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtValor.KeyPress
        Dim txtNumero As TextBox
        txtNumero = sender
        Try
            If Not Char.IsNumber(e.KeyChar) And Not Char.IsControl(e.KeyChar) Then
                If e.KeyChar <> "." And e.KeyChar <> "-" Then
                    e.Handled = True
                ElseIf e.KeyChar = "." And InStr(txtNumero.Text, ".") > 0 Then
                    e.Handled = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtSalario_KeyPress : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' An empty box becomes "0.00", so the CDbl calls in ValidaCampos and ActualizaMovimientos get
    ''' a number.
    ''' </summary>
    Private Sub txtSalario_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtValor.LostFocus
        Dim txtNumero As TextBox
        txtNumero = sender
        If txtNumero.Text.Trim = String.Empty Then
            txtNumero.Text = "0.00"
        End If
    End Sub

    ''' <summary>
    ''' If TomaValores throws, it has already shown its message and the exception lands in the catch
    ''' here, so the panel is not opened.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        Try
            TomaValores()
            _Operacion = "E"
            CargaTipoMovimientos(_Operacion)
            ' The grid shrinks to 176 while the panel is open and goes back to 232 when save or
            ' cancel closes it.
            dgDatos.Height = 176
            pnlNuevo.Visible = True
            pnlBotones2.BringToFront()
            dtpInicio.Focus()
        Catch ex As Exception
            MessageBox.Show("btnEditar_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the credit number and dates of the selected row but resets type, movement date and
    ''' value, so the new movement is written against the same credit.
    ''' </summary>
    Private Sub btnAgregar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgregar.Click
        Try
            Dim dtTemp As DataTable
            dtTemp = dgDatos.DataSource

            _Operacion = "A"
            TomaValores2()
            CargaTipoMovimientos(_Operacion)
            _idMov = 0
            cmbTipoCredito.SelectedIndex = 1
            dtpMovimiento.Value = Date.Now
            cmbTipoMovimiento.SelectedIndex = 0
            txtValor.Text = "0.00"
            dgDatos.Height = 176
            pnlNuevo.Visible = True
            pnlBotones2.BringToFront()
            txtNumCred.Focus()
        Catch ex As Exception
            MessageBox.Show("btnAgregar_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes at once, with no panel and no confirmation, using the values TomaValores just
    ''' loaded. The type code sent is the first character of the current cmbTipoMovimiento text,
    ''' which comes from the list CargaTipoMovimientos built last.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Try
            TomaValores()
            _Operacion = "B"
            ActualizaMovimientos()
            RaiseEvent ActualizaABCInfonavit(sender, New System.EventArgs)
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False only for type "A" when the table holds at most one row whose tipo_movimiento
    ''' is 'A'; with two such rows it returns True.
    ''' </summary>
    Private Function validaDatos(ByVal TipoMovimiento As String) As Boolean
        If TipoMovimiento.Trim = "A" Then
            If dtMOVIMIENTOS.Select("tipo_movimiento='A'").Length <= 1 Then
                MessageBox.Show("No es posible eliminar el movimiento de Alta.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
        End If

        Return True
    End Function

    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        Try
            ' If ActualizaMovimientos throws, the catch shows the message and the lines that close
            ' the panel are skipped, so the user can correct the values and retry.
            If ValidaCampos() = True Then
                ActualizaMovimientos()
                RaiseEvent ActualizaABCInfonavit(sender, New System.EventArgs)
                pnlNuevo.Visible = False
                pnlBotones2.SendToBack()
                dgDatos.Height = 232
                dgDatos.Focus()
            End If
        Catch ex As Exception
            MessageBox.Show("btnGrabar_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Closes the panel without writing; the panel controls keep what was typed.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        pnlNuevo.Visible = False
        pnlBotones2.SendToBack()
        dgDatos.Height = 232
        dgDatos.Focus()
    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        ' Forces column 0 and selects the whole row, so clicking any cell highlights the row that
        ' TomaValores will read.
        With dgDatos
            Dim dgCell As DataGridCell
            dgCell.RowNumber = .CurrentRowIndex
            dgCell.ColumnNumber = 0
            .CurrentCell = dgCell
            .Select(dgCell.RowNumber)
        End With
    End Sub

    ''' <summary>
    ''' With zero rows the grid is unbound and disabled, and Add, Edit and Delete are turned off,
    ''' which leaves btnNuevo as the only way to enter data.
    ''' </summary>
    Private Sub LoadMovimientosTrabajador()
        Try
            dtMOVIMIENTOS = mTRABAJADOR.GetMovimientosInfonavit()
            dtMOVIMIENTOS.TableName = "MOVIMIENTOS"
            ' Stops the grid from showing an extra blank row for new entries.
            dtMOVIMIENTOS.DefaultView.AllowNew = False

            If dtMOVIMIENTOS.Rows.Count > 0 Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dtMOVIMIENTOS
                dgDatos.SendToRow(0)
                dgDatos.Select(0)

                btnAgregar.Enabled = True
                btnEditar.Enabled = True
                btnBorrar.Enabled = True
            Else
                dgDatos.Enabled = False
                dgDatos.DataSource = Nothing

                btnAgregar.Enabled = False
                btnEditar.Enabled = False
                btnBorrar.Enabled = False
            End If

        Catch ex As Exception
            MessageBox.Show("LoadMovimientosTrabajador : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Changes the first style already present in dgDatos.TableStyles; if there is none, the
    ''' indexer throws and the catch only shows the message.
    ''' </summary>
    Private Sub SetTableStyle_()
        Dim col As DataGridTextBoxColumn = New DataGridTextBoxColumn
        Try
            Dim tsMovs As DataGridTableStyle = dgDatos.TableStyles(0)

            tsMovs.MappingName = "MOVIMIENTOS"

            col = New DataGridTextBoxColumn
            col.MappingName = "ID"
            col.HeaderText = "Id"
            col.Alignment = HorizontalAlignment.Left
            ' Width 0 keeps ID in the style but hides it from the user.
            col.Width = 0
            tsMovs.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "NUM_CREDITO"
            col.HeaderText = "Num. Credito"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 80
            col.NullText = ""
            tsMovs.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "FECHA_MOV"
            col.HeaderText = "Movimiento"
            col.Alignment = HorizontalAlignment.Left
            col.Format = "dd/MM/yyyy"
            col.Width = 80
            col.NullText = ""
            tsMovs.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "DES_TIPO"
            col.HeaderText = "Tipo Credito"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 110
            col.NullText = ""
            tsMovs.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "DES_MOV"
            col.HeaderText = "Tipo Movimiento"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 157
            col.NullText = ""
            tsMovs.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "VALOR"
            col.HeaderText = "Valor "
            col.Alignment = HorizontalAlignment.Right
            ' Shows four decimals with thousands separators, so 1234.5 is displayed as
            ' "1,234.5000".
            col.Format = "#,##0.0000"
            col.Width = 57
            col.NullText = ""
            tsMovs.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "FECHA_OTOR"
            col.HeaderText = "Otorgamiento"
            col.Alignment = HorizontalAlignment.Left
            col.Format = "dd/MM/yyyy"
            col.Width = 85
            col.NullText = ""
            tsMovs.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "FECHA_INICIO"
            col.HeaderText = "Inicio"
            col.Alignment = HorizontalAlignment.Left
            col.Format = "dd/MM/yyyy"
            col.Width = 66
            col.NullText = ""
            tsMovs.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "TIPO_CRED"
            col.HeaderText = "TIPO_CRED"
            col.Alignment = HorizontalAlignment.Left
            ' TIPO_CRED and TIPO_MOV are hidden like ID; TomaValores reads them from the row, not
            ' from the grid cells.
            col.Width = 0
            tsMovs.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "TIPO_MOV"
            col.HeaderText = "TIPO_MOV"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 0
            tsMovs.GridColumnStyles.Add(col)

            col = New DataGridTextBoxColumn
            col.MappingName = "ACTIVO"
            col.HeaderText = "Activo"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 40
            col.NullText = ""
            tsMovs.GridColumnStyles.Add(col)

            ' Read-only, so the data changes only through the panel and ActualizaMovimientos.
            tsMovs.ReadOnly = True
            tsMovs.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only digits and control keys are accepted.
    ''' </summary>
    Private Sub txtNumCred_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNumCred.KeyPress
        Dim txtNumero As TextBox
        txtNumero = sender
        Try
            If Not Char.IsNumber(e.KeyChar) And Not Char.IsControl(e.KeyChar) Then
                e.Handled = True
            End If
        Catch ex As Exception
            MessageBox.Show("txtNumCred_KeyPress : " & ex.Message)
        End Try
    End Sub

    Private Sub TomaValores()
        Try
            Dim dt As DataTable = dgDatos.DataSource
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                ' Current of the grid's currency manager gives the DataRowView the grid is
                ' positioned on, so the row read is the one shown even after the view is sorted.
                Dim drowView As DataRowView = dgDatos.BindingContext.Item(dgDatos.DataSource, dgDatos.DataMember).Current
                Dim drowselect As DataRow = drowView.Row

                _idMov = drowselect("ID")
                txtNumCred.Text = drowselect("NUM_CREDITO")
                dtpFechaOtor.Value = drowselect("FECHA_OTOR")
                dtpInicio.Value = drowselect("FECHA_INICIO")
                ' TIPO_CRED must lie within 0 to 4, the five credit types. Any other value throws
                ' here; the message box appears and the error is passed on, so the edit or delete
                ' does not go ahead.
                cmbTipoCredito.SelectedIndex = drowselect("TIPO_CRED")
                dtpMovimiento.Value = drowselect("FECHA_MOV")
                ' Finds the first item starting with the code and a dash, for example TIPO_MOV 3
                ' matches "3-Mod. Tipo Credito"; if the current list has no such item, the
                ' selection stays as it was.
                Dim nTipoMov As Integer = cmbTipoMovimiento.FindString(drowselect("TIPO_MOV").ToString() & "-")
                If nTipoMov >= 0 Then cmbTipoMovimiento.SelectedIndex = nTipoMov
                ' A null VALOR shows as "0.00".
                txtValor.Text = IIf(Not IsDBNull(drowselect("VALOR")), drowselect("VALOR"), "0.00")
            End If
        Catch ex As Exception
            MessageBox.Show("btnEditar_Click : " & ex.Message)
            ' Rethrows after the message so btnEditar_Click and btnBorrar_Click stop before
            ' opening the panel or writing.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Copies only the credit number and dates for an add; errors are shown but not passed on, so
    ''' the add goes ahead with whatever the fields held.
    ''' </summary>
    Private Sub TomaValores2()
        Try
            Dim dt As DataTable = dgDatos.DataSource
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                Dim drowView As DataRowView = dgDatos.BindingContext.Item(dgDatos.DataSource, dgDatos.DataMember).Current
                Dim drowselect As DataRow = drowView.Row

                txtNumCred.Text = drowselect("NUM_CREDITO")
                dtpFechaOtor.Value = drowselect("FECHA_OTOR")
                dtpInicio.Value = drowselect("FECHA_INICIO")
            End If
        Catch ex As Exception
            MessageBox.Show("btnEditar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub ActualizaMovimientos()
        ' The credit type is sent as the combo index and the movement type as the first character
        ' of the combo text, for example "4-Mod. Valor Descuento" sends 4. The value goes through
        ' CDbl, and the method has no catch, so a failure here reaches the caller's catch.
        mTRABAJADOR.ActualizaMovimientoInfonavit(_Operacion, _idMov, txtNumCred.Text.Trim(), dtpFechaOtor.Value, dtpInicio.Value, cmbTipoCredito.SelectedIndex, dtpMovimiento.Value, CInt(Mid(cmbTipoMovimiento.Text.Trim, 1, 1)), CDbl(txtValor.Text.Trim))
        MessageBox.Show("Movimiento actualizado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        ' The audit text reads the panel controls, which the reload that follows does not change.
        CreaBitacora()
        LoadMovimientosTrabajador()
        TomaValorActual()
        ' Passes the global user, a fixed description and the number 500 to the shared log
        ' routine.
        LORVAVEX.PROCNASA.Funciones.push_bitacora_(gUSUARIO, "Modificacion Movimiento Afiliatorio ", 500)

    End Sub

    ''' <summary>
    ''' Builds a comma-separated description of the panel values and inserts it through
    ''' CLS_PARAMETROS; a failure is only shown and does not undo the write.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim oParam As New CLS_PARAMETROS
            Dim sDescrip As String

            sDescrip = "ABC TRABAJADORES - Credito Infonavit, "

            sDescrip &= ", Clave Trabajador : " & mTRABAJADOR.Clave.Trim
            sDescrip &= ", Numero Credito : " & txtNumCred.Text.Trim
            sDescrip &= ", Fecha de Otorgamiento : " & dtpFechaOtor.Value.ToShortDateString
            sDescrip &= ", Fecha Inicio Retension : " & dtpInicio.Value.ToShortDateString
            sDescrip &= ", Tipo Credito : " & cmbTipoCredito.Text.Trim
            sDescrip &= ", Tipo Movimiento : " & cmbTipoMovimiento.Text.Trim
            sDescrip &= ", Valor : " & txtValor.Text.Trim
            sDescrip &= ", Fecha Movimiento : " & dtpMovimiento.Value.ToShortDateString

            ' Cut to at most 4000 characters.
            sDescrip = Mid(sDescrip, 1, 4000)

            oParam.Bita_Fecha = Now.Date
            ' Time as a 24-hour string such as "14:05:09".
            oParam.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            oParam.Bita_Usuario = gUSUARIO.Login.Trim
            oParam.Bita_Ejecuta = Windows.Forms.Application.ExecutablePath & "   forma : " & Me.Name
            oParam.Bita_Descripcion = sDescrip
            ' Machine name from the COMPUTERNAME environment variable.
            oParam.Bita_NombrePc = Environ("COMPUTERNAME")

            oParam.InsertBitacoraUsuarios()


        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' When the table has rows but none match the worker, the fields keep their earlier values;
    ''' only a Nothing or empty table resets them to defaults. _TipoMovimientoUSR is 0 in both
    ''' branches.
    ''' </summary>
    Private Sub TomaValorActual()
        dtMOVIMIENTOACTUAL = mTRABAJADOR.GetMovimientoActualInfonavit
        If Not dtMOVIMIENTOACTUAL Is Nothing AndAlso dtMOVIMIENTOACTUAL.Rows.Count > 0 Then
            Dim foundRows() As DataRow
            ' Single quotes in the key are doubled for the filter syntax, so a key O'5 becomes
            ' 'O''5'.
            foundRows = dtMOVIMIENTOACTUAL.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")

            If foundRows.Length > 0 Then
                _NumCredUSR = foundRows(0)("NUM_CRED")
                _FechaOtorUSR = foundRows(0)("FEC_OTOR")
                _FechaInicioUSR = foundRows(0)("FEC_INICIO")
                _TipoCreditoUSR = foundRows(0)("TIP_CRED")
                _TipoMovimientoUSR = 0
                _ValorUSR = foundRows(0)("VALOR")
            End If
        Else
            _NumCredUSR = ""
            _FechaOtorUSR = Now.Date.ToString
            _FechaInicioUSR = Now.Date.ToString
            _TipoCreditoUSR = 0
            _TipoMovimientoUSR = 0
            _ValorUSR = "0.00"
        End If
    End Sub

    ''' <summary>
    ''' A credit number is always required. A nonzero value is required unless the movement type
    ''' code is 1, so "1-Suspension" with 0.00 passes while "4-Mod. Valor Descuento" with 0.00 is
    ''' rejected.
    ''' </summary>
    Private Function ValidaCampos() As Boolean
        If txtNumCred.Text.Trim = String.Empty Then
            MessageBox.Show("Indique Numero de Credito", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtNumCred.Focus()
            Return False
        End If

        If CDbl(Mid(cmbTipoMovimiento.Text.Trim, 1, 1)) <> 1 And (txtValor.Text.Trim.Trim = String.Empty Or CDbl(txtValor.Text.Trim.Trim) = 0) Then
            MessageBox.Show("Indique Valor del Credito", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtValor.Focus()
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' "N" offers only type 0. "A" and "E" look at ACTIVO of the selected row: "NO" offers only 2,
    ''' anything else offers 1, 3, 4 and 5; an empty grid offers 0. Any other code leaves the list
    ''' empty, so selecting index 0 throws and the catch shows the message.
    ''' </summary>
    Private Sub CargaTipoMovimientos(ByVal Ope As String)
        Try
            cmbTipoMovimiento.Items.Clear()

            If Ope = "N" Then
                cmbTipoMovimiento.Items.Add("0-Inicio de Credito")
            End If

            If Ope = "A" Or Ope = "E" Then
                Dim dt As DataTable = dgDatos.DataSource

                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    Dim drowView As DataRowView = dgDatos.BindingContext.Item(dgDatos.DataSource, dgDatos.DataMember).Current
                    Dim drowselect As DataRow = drowView.Row

                    If drowselect("ACTIVO") = "NO" Then
                        cmbTipoMovimiento.Items.Add("2-Reinicio")
                    Else
                        cmbTipoMovimiento.Items.Add("1-Suspension")
                        cmbTipoMovimiento.Items.Add("3-Mod. Tipo Credito")
                        cmbTipoMovimiento.Items.Add("4-Mod. Valor Descuento")
                        cmbTipoMovimiento.Items.Add("5-Mod. Num. Credito")
                    End If
                Else
                    cmbTipoMovimiento.Items.Add("0-Inicio de Credito")
                End If
            End If

            cmbTipoMovimiento.SelectedIndex = 0

        Catch ex As Exception
            MessageBox.Show("CargaTipoMovimientos : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Starts a credit from scratch with every field reset to today or blank and only type 0
    ''' offered; this path works even when the grid is empty.
    ''' </summary>
    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        Try
            _Operacion = "N"
            CargaTipoMovimientos(_Operacion)

            _idMov = 0
            txtNumCred.Text = ""
            cmbTipoCredito.SelectedIndex = 1
            dtpMovimiento.Value = Date.Now
            dtpFechaOtor.Value = Date.Now
            dtpInicio.Value = Date.Now
            cmbTipoMovimiento.SelectedIndex = 0
            txtValor.Text = "0.00"
            dgDatos.Height = 176
            pnlNuevo.Visible = True
            pnlBotones2.BringToFront()
            txtNumCred.Focus()
        Catch ex As Exception
            MessageBox.Show("btnAgregar_Click : " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
