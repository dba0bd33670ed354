' Closes a settlement (finiquito) and supports the form around it. The close runs an integrity
' stored procedure and shows any errors in an NC560012 dialog. If there are none, it checks that
' the settlement is still open and has a net-to-pay concept, writes an audit log entry built from
' the values on screen, and then closes mFINIQUITO. The same partial class also loads the balances
' grid, fills the salary labels, exports the detail grid to Excel through late-bound COM, and
' enables the calculation buttons according to the state combo.
Imports LORVAVEX.ZALBENO.RPT
Imports LORVAVEX.ZALBENO.FUNCIONES
Imports LORVAVEX.ZALBENO.CLS_FORMAS
Imports System.Data.sqlclient

Namespace ESPIRIT.CALCULO.FINIQUITOS
Partial Public Class NC620010_01
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs only after the user confirms with "S" in txtContinua. Every branch ends by closing the
    ''' form with a Cancel result, so the caller cannot tell success from failure by DialogResult.
    ''' </summary>
    Private Sub proc_Cierre_Finiquito()
        Dim dtErrores As DataTable
        Dim Error_I As Boolean = False
        ' A Nothing result means the stored procedure call threw. That function already showed the
        ' message, so this case counts as an error without opening the error dialog.
        dtErrores = ExecutaValidaIntegridadFiniquito_(_ID_FINIQUITO)
        If dtErrores Is Nothing Then
            Error_I = True
        ElseIf dtErrores.Rows.Count > 0 Then
            Error_I = True
            MessageBox.Show("ERRORES DE INTEGRIDAD", "Presiona el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' The error dialog is opened in operation "RI" with empty company, payroll, branch and
            ' period keys, and gets the error rows as its data table.
            Dim FormValidaIntegridad As New NC560012
            FormValidaIntegridad.Operacion = "RI"
            FormValidaIntegridad.CveEmp = ""
            FormValidaIntegridad.CveNom = ""
            FormValidaIntegridad.FilSuc = ""
            FormValidaIntegridad.CvePer = ""
            FormValidaIntegridad.dtDatatable = dtErrores
            FormValidaIntegridad.ShowDialog()
            FormValidaIntegridad.Dispose()
        End If

        If Error_I = False Then
            ' The validation result must have at least one row. The value "NO" in CERRADO means
            ' the settlement is still open and may be closed.
            If CStr(CLS_FINIQUITO.ValidaCierreFiniquito(_ID_FINIQUITO).Rows(0).Item("CERRADO")) = "NO" Then
                CLS_FINIQUITO.ValidaNetoPercDedu(_ID_FINIQUITO)
                If "SI" = "SI" Then
                    ' EXISTE = "SI" confirms that the settlement has a TOTAL A PAGAR concept.
                    ' Without it the close is cancelled and no audit entry is written.
                    If CStr(CLS_FINIQUITO.ValidaNetoPagar(_ID_FINIQUITO).Rows(0).Item("EXISTE")) = "SI" Then
                        '----------------------------
                        ' BITACORA
                        '----------------------------        
                        _descripcion = "FINIQUITOS Operacion : " & Operacion.Trim
                        ' The description records what the labels and pickers show at this moment,
                        ' not values read again from the database. Sueldo Integrado comes from the
                        ' label Tag that ValidaSalariosUltimoMovimientoBaja fills.
                        _descripcion &= ", Empresa: " & lblClaveCompania.Text.Trim
                        _descripcion &= ", ID : " & mFINIQUITO.Id
                        _descripcion &= ", Trabajador : " & txtClaveTrabajador.Text.Trim
                        _descripcion &= ", Sucursal : " & lblClaveSucursal.Text.Trim
                        _descripcion &= ", Departamento : " & lblClaveDepto.Text.Trim
                        _descripcion &= ", Puesto : " & lblClavePuesto.Text.Trim
                        _descripcion &= ", Tipo Factor : " & lblClaveIntegracion.Text.Trim
                        _descripcion &= ", Factor : " & lblFactor.Text.Trim
                        _descripcion &= ", Sueldo Diario : " & lblSueldoDiario.Text.Trim
                        _descripcion &= ", Sueldo Integrado : " & lblSueldoDiario.Tag
                        _descripcion &= ", Fecha Ingreso : " & dtpFechaIngreso.Value.ToShortDateString
                        _descripcion &= ", Fecha Baja : " & dtpFechaBaja.Value.ToShortDateString
                        _descripcion &= ", Clave Finiquito : " & txtClaveFiniquito.Text.Trim
                        _descripcion &= ", Causa Finiquito : " & txtClaveCausa.Text.Trim
                        _descripcion &= ", Concidera Nomina : " & IIf(chkConsideraNomina.Checked, "SI", "NO")
                        _descripcion &= ", Fecha Aplicacion : " & dtpFiniquito.Value.ToShortDateString
                        _descripcion &= ", Cheque : " & txtCheque.Text.Trim
                        ' The log entry is written before the settlement is closed. If logging
                        ' fails, CreaBitacora only shows a message, and the close still goes
                        ' ahead.
                        CreaBitacora()

                        ' The cheque number and application date are copied onto mFINIQUITO before
                        ' Close is called, so Close sees the values the user entered.
                        mFINIQUITO.Cheque = txtCheque.Text
                        mFINIQUITO.FechaAplicacion = dtpFiniquito.Value
                        mFINIQUITO.Close()
                        MessageBox.Show("Finiquito acumulado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show("CIERRE CANCELADO - El finiquito no tiene concepto TOTAL A PAGAR.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                Else
                    MessageBox.Show("CIERRE CANCELADO - El finiquito no tiene concepto PERC - DEDU.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)

                End If
            Else
                MessageBox.Show("CIERRE CANCELADO - El finiquito ya esta cerrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If
        ' Disposal is done here only when the form was shown modeless. With ShowDialog, the caller
        ' disposes the form after reading the result.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        If Not Me.Modal Then Me.Dispose(True)

    End Sub

    ''' <summary>
    ''' Uses the same close-and-dispose sequence that ends proc_Cierre_Finiquito.
    ''' </summary>
    Private Sub btnCancelar3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar3.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        If Not Me.Modal Then Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Both sub-controls are built from mTRABAJADOR, so it must be loaded before this runs. They
    ''' are added read-only to their tab pages.
    ''' </summary>
    Private Sub SetControlesAuxiliares()
        Try
            usrAFILIATORIOS = New CTRL_AFILIATORIOS(mTRABAJADOR)
            usrAFILIATORIOS.EnableControles = False
            tpMovimientos.Controls.Add(usrAFILIATORIOS)

            usrAUSENTISMOS = New CTRL_AUSENTISMOS(mTRABAJADOR)
            usrAUSENTISMOS.EnableControles = False
            tpAusentismos.Controls.Add(usrAUSENTISMOS)

        Catch ex As Exception
            MessageBox.Show("SetControlesAuxiliares : " & ex.Message)
        End Try

    End Sub

#Region "FUNCIONES"

    ''' <summary>
    ''' Sueldo Diario e Integrado del trabajador en la Fecha Dada
    ''' </summary>
    ''' <param name="Fecha">Mes ocurrido</param>
    Private Sub ValidaSalariosUltimoMovimientoBaja(ByVal Fecha As Date)
        ' If the last movement of type "B" returned for Fecha falls on the same calendar day, its
        ' salaries are used; any other case falls back to the worker's current salaries. Example:
        ' a leave date of 15/03 with a movement dated 15/03 gives the movement's salaries, while a
        ' movement dated 01/03 gives the worker's.
        Try
            Dim drMovimiento As DataRow = mTRABAJADOR.GetUltimoMovimiento(Fecha, "B")
            If Not drMovimiento Is Nothing Then

                If CDate(drMovimiento("fecha_movimiento")).Date = Fecha.Date Then
                    ' The format gives thousands separators and two decimals, for example 1234.5
                    ' becomes "1,234.50".
                    lblSueldoDiario.Text = Format(drMovimiento("salario_diario"), "###,##0.00")
                    ' The integrated salary is kept as formatted text in the Tag, because the
                    ' label can show only the daily salary.
                    lblSueldoDiario.Tag = Format(drMovimiento("salario_integrado"), "###,##0.00")
                Else
                    lblSueldoDiario.Text = Format(mTRABAJADOR.SueldoDiario, "###,##0.00")
                    lblSueldoDiario.Tag = Format(mTRABAJADOR.SueldoIntegrado, "###,##0.00")
                End If
            Else
                lblSueldoDiario.Text = Format(mTRABAJADOR.SueldoDiario, "###,##0.00")
                lblSueldoDiario.Tag = Format(mTRABAJADOR.SueldoIntegrado, "###,##0.00")
            End If

        Catch ex As Exception
            MessageBox.Show("ValidaSalariosUltimoMovimiento_ : " & ex.Message)
        End Try
    End Sub

#End Region

    Private Sub txtClaveTrabajador_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.TextChanged
    End Sub

    Private Sub dtpFechaBaja_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFechaBaja.ValueChanged
    End Sub

    ''' <summary>
    ''' Builds a user audit record from _descripcion, the current date and time, the logged-in user,
    ''' the executable path with the form name, and the machine name, then inserts it.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim clsParam As LORVAVEX.ESPIRIT.CAPTURAS.CLS_PARAMETROS
            'Inserta Bitacora
            clsParam = New LORVAVEX.ESPIRIT.CAPTURAS.CLS_PARAMETROS
            ' Keeps at most the first 4000 characters. Shorter descriptions pass unchanged.
            _descripcion = Mid(_descripcion, 1, 4000)
            clsParam.Bita_Fecha = Now.Date
            ' "HH" gives 24-hour time, for example 14:05:09.
            clsParam.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            clsParam.Bita_Usuario = gUSUARIO.Login.Trim
            clsParam.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            clsParam.Bita_Descripcion = _descripcion
            clsParam.Bita_NombrePc = Environ("COMPUTERNAME")
            clsParam.InsertBitacoraUsuarios()

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try


    End Sub

    Private Sub txtContinua_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtContinua.TextChanged
        ' txtContinua works as a yes/no prompt. Leading and trailing spaces are ignored but the
        ' case is not, so "s" falls into the branch that clears the box and returns focus to it.
        If txtContinua.Text.Trim = "S" Then
            proc_Cierre_Finiquito()
        ElseIf txtContinua.Text.Trim = "N" Then
            ' On "N" the close button is enabled again and the confirmation panel is hidden,
            ' leaving the settlement untouched.
            Me.btnCerrarFiniquito.Enabled = True
            Me.Panel5.Visible = False
        Else
            txtContinua.Text = ""
            txtContinua.Focus()
        End If

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click, btnExcel.Click
        ' The file name is built from the worker key before the grid is exported.
        NomArchivoXLS = "Finiquito_" & Me.txtClaveTrabajador.Text.Trim
        ExportaDataGridToExcel(dgDatos)
    End Sub

    ''' <summary>
    ''' Row 1 of the sheet holds the headers and data starts at row 2. The first column, header and
    ''' cells alike, is always replaced with the worker key, so the grid's own first column is never
    ''' exported.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As System.Windows.Forms.DataGrid)
        Dim nColumn As Integer
        Dim nRow As Integer
        Dim oApplication As Object
        Dim objRow As DataRow
        Dim xPersonalCode As Object
        ' The name arrays hold at most 100 column styles.
        Dim dffields() As String = New String(99) {}
        Dim dffieldname() As String = New String(99) {}
        Dim dfcont As Integer

        Dim objGridTableStyle As DataGridTableStyle
        Dim objGridColumnStyle As DataGridColumnStyle
        Dim cadena As String

        Try

            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            nRow = 1
            nColumn = 0
            dfcont = 0

            ' Headers and field names come only from the first table style, so the grid needs a
            ' table style mapping its columns.
            If Not Datos.TableStyles(0) Is Nothing Then
                objGridTableStyle = Datos.TableStyles(0)

                For Each objGridColumnStyle In objGridTableStyle.GridColumnStyles
                    dffields(dfcont) = objGridColumnStyle.HeaderText
                    dffieldname(dfcont) = objGridColumnStyle.MappingName
                    dfcont = dfcont + 1
                Next
            End If

            ' Excel is created by ProgID through late binding, so Excel must be installed on the
            ' machine.
            oApplication = CreateObject("Excel.Application")
            xPersonalCode = oApplication

            With xPersonalCode
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()

                For nColumn = 0 To dfcont - 1
                    If nColumn = 0 Then
                        .Cells(nRow, nColumn + 1).Value = "Clave Trabajador"
                    Else
                        cadena = dffields(nColumn)
                        .Cells(nRow, nColumn + 1).Value = cadena
                    End If
                Next

            End With

            nRow = nRow + 1
            ' The DataSource must be a DataTable for this cast. Each row's values are read by the
            ' mapping names collected above.
            For Each objRow In CType(Datos.DataSource, DataTable).Rows
                nColumn = 1
                For nColumn = 0 To dfcont - 1
                    With xPersonalCode
                        If nColumn = 0 Then
                            ' A leading apostrophe makes Excel store the cell as text, so a key
                            ' like "00123" keeps its zeros instead of becoming 123.
                            .Cells(nRow, nColumn + 1).Value = "'" & Me.txtClaveTrabajador.Text.Trim
                        ElseIf nColumn = 1 Then
                            .Cells(nRow, nColumn + 1).Value = "'" & objRow.Item(dffieldname(nColumn))
                        Else
                            .Cells(nRow, nColumn + 1).Value = objRow.Item(dffieldname(nColumn))
                        End If
                    End With
                Next
                nRow = nRow + 1
            Next

            ' The workbook is left open and unsaved for the user. Only this process's COM
            ' reference is released, so Excel keeps running.
            oApplication.Visible = True

            xPersonalCode = Nothing
            If System.Runtime.InteropServices.Marshal.IsComObject(oApplication) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oApplication)


        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        End Try
    End Sub

    Private Sub cmbEstadoCalculo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEstadoCalculo.SelectedIndexChanged
        DesabilitaCalculo()
    End Sub

    ''' <summary>
    ''' Any index other than 2, including -1 with nothing selected, enables the three buttons.
    ''' </summary>
    Private Sub DesabilitaCalculo()
        'Si el estado del finiquito = Cerrado, deshabilita el botón calcular finiquito
        btnCalcularFiniquito.Enabled = IIf(Not cmbEstadoCalculo.SelectedIndex = 2, True, False)
        btnAgregarConcepto.Enabled = IIf(Not cmbEstadoCalculo.SelectedIndex = 2, True, False)
        btnEliminarConcepto.Enabled = IIf(Not cmbEstadoCalculo.SelectedIndex = 2, True, False)
    End Sub

#Region "DGSALDOS"

    ''' <summary>
    ''' Loads the balances for the company and worker shown on the form. When there are rows, the
    ''' first one is selected. A null or empty result disables the grid and clears its source.
    ''' </summary>
    Private Sub CargaSaldos()
        Try
            Dim clsFiniquitos As New CLS_FINIQUITO
            dtSALDOS = clsFiniquitos.GetSaldosByTrabajador(lblClaveCompania.Text, txtClaveTrabajador.Text)
            If Not dtSALDOS Is Nothing AndAlso dtSALDOS.Rows.Count > 0 Then
                dgSaldos.Enabled = True
                dgSaldos.DataSource = dtSALDOS
                dgSaldos.Select(0)
            Else
                dgSaldos.Enabled = False
                dgSaldos.DataSource = Nothing
            End If
        Catch ex As Exception
            MessageBox.Show("CargaSaldos : " & ex.Message)
        End Try
    End Sub

#End Region
    ''' <summary>
    ''' Runs the integrity stored procedure for the settlement id and returns its rows, each one an
    ''' integrity error. On an exception it shows the message and returns Nothing. The connection is
    ''' closed in Finally on both paths.
    ''' </summary>
    Public Function ExecutaValidaIntegridadFiniquito_(ByVal id As Integer) As DataTable
        Dim DtFiniquito As New DataTable
        Dim sqlConn As sqlclient.SqlConnection = Nothing
        Dim MyCommand As sqlclient.SqlCommand = Nothing
        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
            sqlConn.Open()
            MyCommand = New SqlCommand
            MyCommand.Connection = sqlConn
            MyCommand.CommandType = CommandType.StoredProcedure
            MyCommand.CommandText = "sp_FIN_ValidaIntegridad_"
            ' The timeout is in seconds, which lets a long validation run finish instead of
            ' failing at the 30-second default.
            MyCommand.CommandTimeout = 30000
            MyCommand.Parameters.Add("@IDFIN", id)
            MyCommand.ExecuteNonQuery()
            Dim DaFiniquito As New SqlDataAdapter(MyCommand)
            DaFiniquito.Fill(DtFiniquito)
            Return DtFiniquito
        Catch ex As Exception
            MessageBox.Show("ExecutaValidaIntegridadFiniquito_ : " & ex.Message)
        Finally
            If Not sqlConn Is Nothing Then sqlConn.Close()
            If Not MyCommand Is Nothing Then MyCommand.Dispose()
            If Not sqlConn Is Nothing Then sqlConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Whatever cell is clicked, the current cell moves to column 0 of the same row and the whole
    ''' row is highlighted, so the grid behaves as a row selector.
    ''' </summary>
    Private Sub dgSaldos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgSaldos.CurrentCellChanged
        Dim Cell As DataGridCell
        ' Celda seleccionada
        Cell.RowNumber = dgSaldos.CurrentRowIndex
        Cell.ColumnNumber = 0
        dgSaldos.CurrentCell = Cell
        dgSaldos.Select(Cell.RowNumber)
    End Sub
End Class
End Namespace
