' Windows Forms dialog that records, edits and deletes payments (abonos) against one worker's
' loan. The caller sets the public properties before showing it. Load copies them into labels,
' builds the grid columns, loads the period catalog and shows the loan's payments. Nuevo and
' Editar open the capture panel, and Guardar, Actualizar and Borrar then call the shared
' CLS_PRESTAMOS instance. Each of those three first writes an audit entry through CreaBitacora and
' afterwards reloads the grid through SetConceptoAbonos.
Imports LORVAVEX.PROCNASA.Funciones
Imports LORVAVEX.PROCNASA.DataAccess

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC390012
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Created in Load and shared by every handler; between Editar and Actualizar it keeps the
    ''' IDAbono and values loaded by LoadAbono.
    ''' </summary>
    Private mPRESTAMOS As CLS_PRESTAMOS
    ''' <summary>
    ''' dtPERIODOS is loaded once in SetCatalogosGenerales for the F4 help; dtABONOS is fetched
    ''' again on every SetConceptoAbonos call and filtered to this loan.
    ''' </summary>
    Private dtABONOS As DataTable, dtPERIODOS As DataTable
    Dim lContinua As Boolean = True

    Dim da As DataHelper
    Dim dt As DataTable

    ''' <summary>
    ''' Audit text built by the Borrar, Guardar and Actualizar handlers just before calling
    ''' CreaBitacora, which truncates and stores it.
    ''' </summary>
    Dim _descripcion As String
    ''' <summary>
    ''' Set by the Nuevo, Editar and Borrar handlers and read only when the audit text is built.
    ''' </summary>
    Dim _Operacion As String
    ''' <summary>
    ''' Set by btnEditar_Click from the selected row and written into the Actualizar audit text.
    ''' </summary>
    Dim id_abono As Integer
    Dim _id_prestamo As Integer
    Dim _clave_trabajador As String
    Dim _nombre_trabajador As String
    Dim _clave_concepto As String
    Dim _nombre_concepto As String
    Dim _fecha_prestamo As DateTime
    ''' <summary>
    ''' Loan id that the payment grid is filtered by, and that is stored on every insert and update;
    ''' set it before the form loads.
    ''' </summary>
    Public Property IDPrestamo() As Integer
        Get
            Return _id_prestamo
        End Get

        Set(ByVal value As Integer)
            _id_prestamo = value
        End Set
    End Property
    Public Property ClaveTrabajador() As String
        Get
            Return _clave_trabajador
        End Get

        Set(ByVal value As String)
            _clave_trabajador = value
        End Set
    End Property

    Public Property NombreTrabajador() As String
        Get
            Return _nombre_trabajador
        End Get

        Set(ByVal value As String)
            _nombre_trabajador = value
        End Set
    End Property

    Public Property ClaveConcepto() As String
        Get
            Return _clave_concepto
        End Get

        Set(ByVal value As String)
            _clave_concepto = value
        End Set
    End Property

    Public Property NombreConcepto() As String
        Get
            Return _nombre_concepto
        End Get

        Set(ByVal value As String)
            _nombre_concepto = value
        End Set
    End Property


    Public Property FechaPrestamo() As DateTime
        Get
            Return _fecha_prestamo
        End Get

        Set(ByVal value As DateTime)
            _fecha_prestamo = value
        End Set
    End Property

    Dim _ClaveTipoNomina As String
    ''' <summary>
    ''' Load calls Trim on this value, so it must be set before the form is shown.
    ''' </summary>
    Public Property ClaveTipoNomina() As String
        Get
            Return _ClaveTipoNomina
        End Get

        Set(ByVal value As String)
            _ClaveTipoNomina = value
        End Set
    End Property


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Copies the caller's properties into the header labels, hides the capture panel with the grid
    ''' at full height, builds the column style and resets the inputs, then loads the data.
    ''' </summary>
    Private Sub NC390012_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        mPRESTAMOS = New CLS_PRESTAMOS

        lblClave.Text = _clave_trabajador
        lblNombres.Text = _nombre_trabajador
        lblConcepto.Text = _clave_concepto
        lblDescConcepto.Text = _nombre_concepto
        lblFechaPrestamo.Text = _fecha_prestamo.ToShortDateString
        lblTipoNomina.Text = _ClaveTipoNomina.Trim

        dgDatos.Height = 264
        pnlCaptura.Visible = False
        SetTableStyle_()
        LimpiaCampos_()

        ' Must run after lblClave is filled, because the period catalog is requested by the worker
        ' key read from that label.
        SetCatalogosGenerales()
    End Sub

    Private Sub NC390012_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Makes Enter move focus to the next control, as Tab does.
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        _Operacion = "NUEVO"
        ' The grid is 104 high while the capture panel is shown and 264 when it is hidden; every
        ' handler that opens or closes the panel switches between these two heights.
        dgDatos.Height = 104
        pnlCaptura.Visible = True
        pnlCaptura.BringToFront()
        txtPeriodo.Focus()
    End Sub

    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click

        Try
            _Operacion = "EDITAR"

            ' Column 0 is the hidden ID column defined first in SetTableStyle_; CurrentCellChanged
            ' keeps the current cell on that column.
            id_abono = dgDatos.Item(dgDatos.CurrentRowIndex, 0)
            With mPRESTAMOS
                .IDAbono = id_abono
                .LoadAbono()
                txtPeriodo.Text = .ClavePeriodo
                ' Replaces the header's payroll type with the one stored on this payment, so an
                ' update saves the payment's own type unless the F4 help changes it.
                lblTipoNomina.Text = .TipoNomina
                dtpFecha.Value = .Fecha
                txtAbono.Text = Format(.Abono, "###,##0.00")
                txtDescripcion.Text = .Descripcion
            End With

            dgDatos.Height = 104
            pnlCaptura.Visible = True
            pnlCaptura.BringToFront()
            txtPeriodo.Focus()
            ' Switches the button pair into edit mode; LimpiaCampos_ switches it back to insert
            ' mode.
            btnGuardar.Enabled = False
            btnGuardar.Visible = False
            btnActualizar.Enabled = True
            btnActualizar.Visible = True
        Catch ex As Exception
            MessageBox.Show("btnEditar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Try
            _Operacion = "BORRAR"

            If MessageBox.Show("¿Desea borrar el registro seleccionado?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ' The remaining column indexes follow the order built in SetTableStyle_: 2 fecha,
                ' 3 CLAVE_PERIODO, 5 abono, 6 descripcion.
                Dim id_borrado As Integer = dgDatos.Item(dgDatos.CurrentRowIndex, 0)
                _descripcion = "CAPTURA DE PRESTAMOS-ABONOS, Operacion: " & _Operacion.Trim
                _descripcion &= ", Trabajador : " & lblClave.Text.Trim
                _descripcion &= ", Concepto : " & lblConcepto.Text.Trim
                _descripcion &= ", Fecha Prestamo = " & lblFechaPrestamo.Text.Trim
                _descripcion &= ", Fecha Abono = " & dgDatos.Item(dgDatos.CurrentRowIndex, 2)
                _descripcion &= ", Periodo = " & dgDatos.Item(dgDatos.CurrentRowIndex, 3)
                _descripcion &= ", Abono = " & dgDatos.Item(dgDatos.CurrentRowIndex, 5)
                _descripcion &= ", Descripcion = " & dgDatos.Item(dgDatos.CurrentRowIndex, 6)
                _descripcion &= ", ID Prestamo = " & _id_prestamo
                _descripcion &= ", ID Borrado = " & id_borrado
                ' The audit entry is written before the delete. CreaBitacora reports its own
                ' errors and returns, so the delete still runs if logging fails.
                CreaBitacora()
                With mPRESTAMOS
                    .IDAbono = id_borrado
                    .DeleteTrabajadorAbono()
                    ' Reloads the grid so the deleted row, the count and the total disappear; if
                    ' no payments remain, the grid and its buttons are disabled.
                    SetConceptoAbonos()
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Closes the form. btnSalir is also the CancelButton, so Esc reaches this
        ' handler.
        Close()
        ' When the form is shown with ShowDialog, Close only hides it and disposal is left to the
        ' caller; otherwise the form is disposed here.
        If Not Modal Then Dispose(True)
    End Sub

    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click
        ' Nothing is logged or saved until every check in ValidaCampos passes; on failure the
        ' panel stays open with focus on the bad field.
        If (ValidaCampos()) Then
            _descripcion = "CAPTURA DE PRESTAMOS-ABONOS, Operacion: " & _Operacion.Trim
            _descripcion &= ", Trabajador : " & lblClave.Text.Trim
            _descripcion &= ", Concepto : " & lblConcepto.Text.Trim
            _descripcion &= ", Fecha Prestamo = " & lblFechaPrestamo.Text.Trim
            _descripcion &= ", Fecha Abono = " & dtpFecha.Value.ToShortDateString
            _descripcion &= ", Periodo = " & txtPeriodo.Text.Trim
            _descripcion &= ", Abono = " & txtAbono.Text.Trim
            _descripcion &= ", Descripcion = " & txtDescripcion.Text.Trim
            _descripcion &= ", ID Prestamo = " & _id_prestamo
            CreaBitacora()

            With mPRESTAMOS
                .IDPrestamo = _id_prestamo
                .Fecha = dtpFecha.Value
                .ClavePeriodo = txtPeriodo.Text.Trim
                ' The payroll type comes from the label, which is filled by the header, by
                ' LoadAbono or by the period help.
                .TipoNomina = lblTipoNomina.Text.Trim
                .Abono = txtAbono.Text.Trim
                .Descripcion = txtDescripcion.Text.Trim
                ' Marks rows entered through this form; CurrentCellChanged enables Editar and
                ' Borrar only for rows whose hidden column 7 holds this value.
                .TipoMovimiento = "M"
                .InsertTrabajadorAbono()
                SetConceptoAbonos()
            End With

            ' Closes the panel in the same steps as btnCancelar_Click, then clears the inputs for
            ' the next capture.
            pnlCaptura.SendToBack()
            pnlCaptura.Visible = False
            dgDatos.Height = 264
            dgDatos.Focus()
            LimpiaCampos_()

        End If
    End Sub

    Private Sub btnActualizar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnActualizar.Click
        If (ValidaCampos()) Then
            If (MessageBox.Show("¿Desea Actualizar la Datos?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes) Then
                _descripcion = "CAPTURA DE PRESTAMOS-ABONOS, Operacion: " & _Operacion.Trim
                _descripcion &= ", Trabajador : " & lblClave.Text.Trim
                _descripcion &= ", Concepto : " & lblConcepto.Text.Trim
                _descripcion &= ", Fecha Prestamo = " & lblFechaPrestamo.Text.Trim
                _descripcion &= ", Fecha Abono = " & dtpFecha.Value.ToShortDateString
                _descripcion &= ", Periodo = " & txtPeriodo.Text.Trim
                _descripcion &= ", Abono = " & txtAbono.Text.Trim
                _descripcion &= ", Descripcion = " & txtDescripcion.Text.Trim
                _descripcion &= ", ID Prestamo = " & _id_prestamo
                _descripcion &= ", ID Abono = " & id_abono
                CreaBitacora()
                ' IDAbono is not set in this block; the value set in btnEditar_Click is still on
                ' mPRESTAMOS when UpdateTrabajadorAbono runs.
                With mPRESTAMOS
                    .IDPrestamo = _id_prestamo
                    .Fecha = dtpFecha.Value
                    .ClavePeriodo = txtPeriodo.Text.Trim
                    .TipoNomina = lblTipoNomina.Text.Trim
                    .Abono = txtAbono.Text.Trim
                    .Descripcion = txtDescripcion.Text.Trim
                    .UpdateTrabajadorAbono()
                    MessageBox.Show("Los datos se han actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    SetConceptoAbonos()
                End With

                pnlCaptura.SendToBack()
                pnlCaptura.Visible = False
                dgDatos.Height = 264
                dgDatos.Focus()
                LimpiaCampos_()
            End If
        End If
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        pnlCaptura.SendToBack()
        pnlCaptura.Visible = False
        dgDatos.Height = 264
        dgDatos.Focus()
        LimpiaCampos_()
    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        CurrentCellChanged()
    End Sub

    ''' <summary>
    ''' Moves the current cell to column 0 and selects the whole row, so reads of column 0 return
    ''' the row's id. It then enables edit and delete only for "M" rows.
    ''' </summary>
    Private Sub CurrentCellChanged()
        Dim cell As DataGridCell
        cell.RowNumber = dgDatos.CurrentRowIndex
        cell.ColumnNumber = 0
        dgDatos.CurrentCell = cell
        dgDatos.Select(cell.RowNumber)

        ' Column 7 is the hidden tipo_movimiento column; any other value, such as a non-"M"
        ' movement, leaves the row read-only in this form.
        If (dgDatos.Item(dgDatos.CurrentRowIndex, 7).trim = "M") Then
            btnEditar.Enabled = True
            btnBorrar.Enabled = True
        Else
            btnEditar.Enabled = False
            btnBorrar.Enabled = False
        End If
    End Sub

    Private Sub txtPeriodo_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPeriodo.GotFocus
        sbpMensaje.Text = "<F4> Ayuda Periodos"
    End Sub

    Private Sub txtPeriodo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPeriodo.KeyDown
        If (e.KeyCode = Keys.F4) Then
            ' Cleared while the period help is open and restored to True when it returns; the
            ' DoubleClick handler does the same.
            lContinua = False
            Call ayudaPeriodos_()
            lContinua = True

        End If
    End Sub
    Private Sub txtPeriodo_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPeriodo.DoubleClick
        lContinua = False
        Call ayudaPeriodos_()
        lContinua = True

    End Sub

    ''' <summary>
    ''' Filters keystrokes for the period and amount boxes. A zero from Numeros marks the key as
    ''' handled, so it never reaches the text box.
    ''' </summary>
    Private Sub txts_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPeriodo.KeyPress, txtAbono.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        Dim lMonto As Boolean
        If sender Is txtPeriodo Then
            lMonto = False
        ElseIf sender Is txtAbono Then
            lMonto = True
        End If
        ' For txtPeriodo, lMonto is False, so only digits, minus and backspace get through;
        ' txtAbono also accepts a single decimal point.
        KeyAscii = Numeros(KeyAscii, CType(sender, TextBox).Text, lMonto)
        If KeyAscii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

#Region "CATALOGOS"

    Private Sub SetCatalogosGenerales()
        dtPERIODOS = mPRESTAMOS.GetCatalogoPeriodos(lblClave.Text.Trim)
        SetConceptoAbonos()
    End Sub

    Private Sub SetConceptoAbonos()
        dtABONOS = mPRESTAMOS.GetAbonosTrabajadores
        ' Shows only this loan's payments; the id is compared as quoted text.
        dtABONOS.DefaultView.RowFilter = "ID_PRESTAMO = '" & _id_prestamo & "'"
        If (dtABONOS.DefaultView.Count > 0) Then
            dgDatos.Enabled = True
            dgDatos.DataSource = dtABONOS

            '-------Totaliza los abonos realizados a cada prestamo-------' 
            dt = SqlHelper.ExecuteDatatable("select SUM(ABONO) as abono from dbTRABPRESTAMO_ABONO" & " where id_prestamo = '" & _id_prestamo & "'", gCONFIG.CONN_STRING_BOOK)

            ' With no result row both labels show 0.00; otherwise they show the view's row count
            ' (for example 3 shows as "3") and the summed amount formatted with two decimals.
            If (dt.Rows.Count = 0) Then
                lblAbonos.Text = "0.00"
                lblTotalAbono.Text = "0.00"
            Else
                lblAbonos.Text = Format(dtABONOS.DefaultView.Count, "##,##0")
                lblTotalAbono.Text = Format(dt.Rows.Item(0).Item("abono"), "##,##0.00")
            End If

            ' Both buttons are enabled first; CurrentCellChanged below disables them again if the
            ' first row is not an "M" row.
            btnEditar.Enabled = True
            btnBorrar.Enabled = True

            ' Selects the first row and refreshes the button state, because the current row
            ' changes when the data source is replaced.
            dgDatos.Select(0)
            CurrentCellChanged()
        Else
            btnEditar.Enabled = False
            btnBorrar.Enabled = False
            dgDatos.Enabled = False
            ' With no payments, the grid is cleared and disabled so that Editar and Borrar cannot
            ' read a row.
            dgDatos.DataSource = Nothing
        End If
    End Sub

#End Region

#Region "TABLA ESTILO"

    ''' <summary>
    ''' Builds the column layout of tsAbonos. The order of the styles added here sets the column
    ''' indexes used throughout the form: 0 ID, 1 ID_PRESTAMO, 2 fecha, 3 periodo, 4 tipo_nomina, 5
    ''' abono, 6 descripcion, 7 tipo_movimiento.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            With tsAbonos
                Dim ID As New DataGridTextBoxColumn
                ID.MappingName = "ID"
                ID.HeaderText = "Id"
                ID.Alignment = HorizontalAlignment.Left
                ' Width 0 hides the column but keeps it readable by index; ID_PRESTAMO and
                ' tipo_movimiento are hidden the same way.
                ID.Width = 0
                ID.NullText = ""
                .GridColumnStyles.Add(ID)

                Dim prestamo As New DataGridTextBoxColumn
                prestamo.MappingName = "ID_PRESTAMO"
                prestamo.HeaderText = "Id_P"
                prestamo.Alignment = HorizontalAlignment.Left
                prestamo.Width = 0
                prestamo.NullText = ""
                .GridColumnStyles.Add(prestamo)

                Dim fecha As New DataGridTextBoxColumn
                fecha.MappingName = "fecha"
                fecha.HeaderText = "Fecha"
                fecha.Alignment = HorizontalAlignment.Center
                fecha.Width = 110
                fecha.NullText = ""
                fecha.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(fecha)

                Dim periodo As New DataGridTextBoxColumn
                periodo.MappingName = "CLAVE_PERIODO"
                periodo.HeaderText = "Periodo"
                periodo.Alignment = HorizontalAlignment.Center
                periodo.Width = 100
                periodo.NullText = ""
                .GridColumnStyles.Add(periodo)

                Dim tipo_nomina As New DataGridTextBoxColumn
                tipo_nomina.MappingName = "tipo_nomina"
                tipo_nomina.HeaderText = "Tipo Nomina"
                tipo_nomina.Alignment = HorizontalAlignment.Center
                tipo_nomina.Width = 100
                tipo_nomina.NullText = ""
                .GridColumnStyles.Add(tipo_nomina)

                Dim abono As New DataGridTextBoxColumn
                abono.MappingName = "abono"
                abono.HeaderText = "Abono"
                abono.Alignment = HorizontalAlignment.Right
                abono.Width = 110
                abono.NullText = ""
                abono.Format = "###,##0.00"
                .GridColumnStyles.Add(abono)

                Dim descripcion As New DataGridTextBoxColumn
                descripcion.MappingName = "descripcion"
                descripcion.HeaderText = "Descripcion"
                descripcion.Alignment = HorizontalAlignment.Left
                descripcion.Width = 207
                descripcion.NullText = ""
                .GridColumnStyles.Add(descripcion)

                Dim tipo_movimiento As New DataGridTextBoxColumn
                tipo_movimiento.MappingName = "tipo_movimiento"
                tipo_movimiento.HeaderText = ""
                tipo_movimiento.Alignment = HorizontalAlignment.Center
                tipo_movimiento.Width = 0
                tipo_movimiento.NullText = ""
                .GridColumnStyles.Add(tipo_movimiento)

                ' The grid is display-only; all changes go through the capture panel.
                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "AYUDAS"

    Private Sub ayudaPeriodos_()
        Dim dr As DataRow
        Try
            ' Opens the catalog help over dtPERIODOS, starting from the current period text, with
            ' mapping and header pairs for the key, payroll type and description columns.
            dr = ayudaF4x_(dtPERIODOS, txtPeriodo.Text, "Catálogo de Periodos", _
            "CLAVE_PERIODO", "Clave", "CLAVE_NOMINA", "Tipo Nomina", "descripcion", "Descripcion", "", "")

            ' When a row comes back, both the period key and its payroll type are copied, so the
            ' saved period and type stay consistent.
            If (Not dr Is Nothing) Then
                txtPeriodo.Text = dr!CLAVE_PERIODO
                lblTipoNomina.Text = dr!CLAVE_NOMINA
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaPeriodos_ : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "VALIDACIONES"

    ''' <summary>
    ''' Resets the inputs to their defaults (empty period, today's date, amount 0.00) and returns
    ''' the buttons to insert mode, with Guardar shown and Actualizar hidden.
    ''' </summary>
    Private Sub LimpiaCampos_()
        txtPeriodo.Text = ""
        dtpFecha.Value = DateTime.Now
        txtAbono.Text = "0.00"
        txtDescripcion.Text = ""

        btnGuardar.Enabled = True
        btnGuardar.Visible = True
        btnActualizar.Enabled = False
        btnActualizar.Visible = False
    End Sub

    ''' <summary>
    ''' Returns the key code to accept or 0 to reject. Backspace (8) always passes, and digits and
    ''' minus pass anywhere in the text. When Monto is True, a period (46) passes only if the text
    ''' has none yet, so typing "." into "12.5" returns 0.
    ''' </summary>
    Function Numeros(ByVal Keyascii As Short, ByVal texto As String, ByVal Monto As Boolean) As Short
        If Keyascii <> 8 Then
            If InStr("-1234567890", Chr(Keyascii)) = 0 Then
                Numeros = 0
            Else
                Numeros = Keyascii
            End If

            If (Monto) Then
                Select Case Keyascii
                    Case 46
                        If (InStr(texto, ".")) = 0 Then Numeros = Keyascii
                End Select
            End If

        Else
            Numeros = Keyascii
        End If

    End Function

    ''' <summary>
    ''' Checks run in order, and the first failure shows a message, focuses the field and returns
    ''' False. A three-character period fails the length check, and "0.00" passes IsNumeric but
    ''' fails the zero check.
    ''' </summary>
    Function ValidaCampos() As Boolean
        If (txtPeriodo.Text.Trim = String.Empty) Then
            MessageBox.Show("Se necesita Capturar el Periodo", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtPeriodo.Focus()
            Return False

        ElseIf (txtPeriodo.Text.Length < 4) Then

            MessageBox.Show("El Periodo se encuentra mal capturado", "Presione el botón para continuar", _
            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtPeriodo.Focus()
            Return False

        ElseIf (txtAbono.Text = String.Empty) Then

            MessageBox.Show("Se necesita Capturar el Abono", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtAbono.Focus()
            Return False

        ElseIf (Not IsNumeric(txtAbono.Text.Trim)) Then

            MessageBox.Show("El Abono se encuentra mal capturado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtAbono.Focus()
            Return False

        ElseIf (CDbl(txtAbono.Text.Trim) = 0) Then

            MessageBox.Show("El Abono debe ser diferente que 0.00", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtAbono.Focus()
            Return False

        End If
        Return True

    End Function

#End Region

#Region "Bitacora_Creación"
    ''' <summary>
    ''' Writes one audit record with the date, time, user login, executable path plus form name,
    ''' machine name and the accumulated description. Errors are shown and swallowed, so the caller
    ''' goes on to its data operation.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim oParam As New CLS_PARAMETROS
            ' Keeps at most the first 4000 characters; shorter text is unchanged.
            _descripcion = Mid(_descripcion, 1, 4000)
            oParam.Bita_Fecha = Now.Date
            oParam.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            oParam.Bita_Usuario = gUSUARIO.Login.Trim
            oParam.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            oParam.Bita_Descripcion = _descripcion
            oParam.Bita_NombrePc = Environ$("COMPUTERNAME")
            oParam.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
#End Region
End Class
End Namespace
