' Transfers a worker's loan records from a source company, picked in the combo box, to a
' destination company and worker that the caller sets through CveSinEmpresa and CveTrabDestino
' before the form loads. Load builds the grid columns and fills the company list, which loads that
' company's workers into dtTRABAJADORES. The worker key, typed or picked with F4, is checked
' against that table on LostFocus, and the worker's loans are then bound to the grid. Transferir
' writes a user log entry and then hands both key pairs and the SI/NO state of chkTransferAbonos
' to CLS_PRESTAMOS. The lcontinua flag holds back the combo and LostFocus handlers until Load ends
' and while the F4 lookup is open.
Imports LORVAVEX.ZALBENO.DAL
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA

Namespace ZALBENO.CAPTURAS
Public Class NC390013
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Workers of the currently selected source company, reloaded on each company change; both the
    ''' F4 lookup and the LostFocus key check read it.
    ''' </summary>
    Dim dtTRABAJADORES As New DataTable
    Dim dtEMPRESA As New DataTable
    ''' <summary>
    ''' Loans of the validated worker, rebuilt by SetConceptosTrabajador and used as the grid's data
    ''' source.
    ''' </summary>
    Dim dtTRABAJADOR_CONCEPTOS As DataTable
    ''' <summary>
    ''' Gate for the combo and LostFocus handlers: False until Load finishes and False again while
    ''' the F4 lookup runs.
    ''' </summary>
    Dim lcontinua As Boolean = False
    ''' <summary>
    ''' Source company key taken from cmbEmpresa.SelectedValue in FiltraPorEmpresa.
    ''' </summary>
    Dim CveEmpresa As String
    Dim _CveSinEmpresa As String
    Dim _CveTrabDestino As String
    Dim _usuario As String
    Dim _descripcionBITA As String
    ''' <summary>
    ''' Created in Load; it keeps the current worker key in ClaveTrabajador between the loan query
    ''' and its row filter.
    ''' </summary>
    Dim mPRESTAMOS As CLS_PRESTAMOS

    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property

    ''' <summary>
    ''' Destination company key. Load trims it, so it must be set before the form is shown; if it is
    ''' Nothing, TomaCatalogo shows its error and the company list stays empty.
    ''' </summary>
    Public Property CveSinEmpresa() As String
        Get
            Return _CveSinEmpresa
        End Get
        Set(ByVal Value As String)
            _CveSinEmpresa = Value
        End Set
    End Property

    ''' <summary>
    ''' Destination worker key, used only when the transfer runs and is written to the log.
    ''' </summary>
    Public Property CveTrabDestino() As String
        Get
            Return _CveTrabDestino
        End Get
        Set(ByVal Value As String)
            _CveTrabDestino = Value
        End Set
    End Property


#Region "Form"
    Private Sub NC390013_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter advances focus the same way Tab does, so entry moves from field to field.
        If e.KeyCode = Keys.Enter Then Me.ProcessTabKey(True)
    End Sub

    Private Sub NC390013_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            mPRESTAMOS = New CLS_PRESTAMOS

            ' Abonos transfer defaults to on, which sends "SI" unless the user clears it.
            chkTransferAbonos.Checked = True

            Me.Show()

            SetTableStyle_()

            SetCatalogosGenerales()

            ' Raised last so that combo selection events fired while the catalog binds do not run
            ' FiltraPorEmpresa a second time; TomaCatalogo already calls it directly.
            lcontinua = True
        Catch ex As Exception
            MessageBox.Show("NC390013_Load : " & ex.Message)
        End Try

    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        ' Close on a form shown with ShowDialog only hides it, so disposal here is limited to the
        ' non-modal case and the modal caller disposes it.
        If Not Me.Modal Then Me.Dispose(True)
    End Sub

#End Region

#Region "Metodos"
    Private Sub SetCatalogosGenerales()
        TomaCatalogo()
    End Sub

    Private Sub TomaCatalogo()
        Try
            ' The company list is queried with the logged-in user's login and the destination
            ' company key.
            dtEMPRESA = CLS_CATALOGOS.GetCatalogoSinCompaniasPfl(gUSUARIO.Login.Trim, _CveSinEmpresa.Trim)
            If Not dtEMPRESA Is Nothing AndAlso dtEMPRESA.Rows.Count > 0 Then
                cmbEmpresa.DataSource = dtEMPRESA
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                ' Selecting the first company fires SelectedIndexChanged, but lcontinua is still
                ' False here, so the explicit FiltraPorEmpresa call below does the load.
                cmbEmpresa.SelectedIndex = 0
                HabilitaDesa(True)
                FiltraPorEmpresa()
            Else
                ' When no companies come back, the combo and grid stay disabled and dtTRABAJADORES
                ' keeps its empty initial table.
                HabilitaDesa(False)
            End If
        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try
    End Sub

    Private Sub FiltraPorEmpresa()
        Try
            ' Clears the previously shown worker name because that worker may not belong to the
            ' newly chosen company.
            Label4.Text = ""
            CveEmpresa = cmbEmpresa.SelectedValue
            dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresTodosEmpresaPfl(CveEmpresa.Trim())

        Catch ex As Exception
            MessageBox.Show("FiltraPorEmpresa : " & ex.Message)
        End Try
    End Sub

    Private Sub SetTableStyle_()
        Try
            With DataGridTableStyle1
                Dim ts0 As New DataGridTextBoxColumn()
                ts0.MappingName = "ID"
                ts0.HeaderText = "Id"
                ts0.Alignment = HorizontalAlignment.Left
                ' Zero width keeps the ID column bound while it stays invisible.
                ts0.Width = 0
                ts0.NullText = ""
                .GridColumnStyles.Add(ts0)

                Dim ts88 As New DataGridTextBoxColumn()
                ts88.MappingName = "CLAVE_CONCEPTO"
                ts88.HeaderText = "Clave"
                ts88.Alignment = HorizontalAlignment.Left
                ts88.Width = 50
                ts88.NullText = ""
                .GridColumnStyles.Add(ts88)

                Dim tsNumeroMovimiento As New DataGridTextBoxColumn()
                tsNumeroMovimiento.MappingName = "nombre_concepto"
                tsNumeroMovimiento.HeaderText = "Concepto"
                tsNumeroMovimiento.Alignment = HorizontalAlignment.Left
                tsNumeroMovimiento.Width = 220
                tsNumeroMovimiento.NullText = ""
                .GridColumnStyles.Add(tsNumeroMovimiento)

                Dim tsFecha As New DataGridTextBoxColumn()
                tsFecha.MappingName = "fecha"
                tsFecha.HeaderText = "Fecha"
                tsFecha.Alignment = HorizontalAlignment.Center
                tsFecha.Width = 70
                tsFecha.NullText = ""
                ' Dates show day first, for example 05/03/2024.
                tsFecha.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(tsFecha)

                Dim tsEstado As New DataGridTextBoxColumn()
                tsEstado.MappingName = "estado"
                tsEstado.HeaderText = "Estado"
                tsEstado.Alignment = HorizontalAlignment.Center
                tsEstado.Width = 65
                tsEstado.NullText = ""
                .GridColumnStyles.Add(tsEstado)

                Dim tsImporte As New DataGridTextBoxColumn()
                tsImporte.MappingName = "importe"
                tsImporte.HeaderText = "Importe"
                tsImporte.Alignment = HorizontalAlignment.Right
                tsImporte.Width = 70
                tsImporte.NullText = ""
                ' Amount format with thousands separator and two decimals: 1234.5 shows as
                ' 1,234.50 and 0 as 0.00.
                tsImporte.Format = "###,##0.00"
                .GridColumnStyles.Add(tsImporte)

                Dim tsTipo As New DataGridTextBoxColumn()
                tsTipo.MappingName = "tipo_interes"
                tsTipo.HeaderText = "Tipo"
                tsTipo.Alignment = HorizontalAlignment.Left
                tsTipo.Width = 70
                tsTipo.NullText = ""
                .GridColumnStyles.Add(tsTipo)

                Dim tsIntereses As New DataGridTextBoxColumn()
                tsIntereses.MappingName = "interes"
                tsIntereses.HeaderText = "Intereses"
                tsIntereses.Alignment = HorizontalAlignment.Right
                tsIntereses.Width = 70
                tsIntereses.NullText = ""
                tsIntereses.Format = "###,##0.00"
                .GridColumnStyles.Add(tsIntereses)

                Dim tsDesc As New DataGridTextBoxColumn()
                tsDesc.MappingName = "descuento"
                tsDesc.HeaderText = "Descuento"
                tsDesc.Alignment = HorizontalAlignment.Right
                tsDesc.Width = 70
                tsDesc.NullText = ""
                tsDesc.Format = "###,##0.00"
                .GridColumnStyles.Add(tsDesc)

                Dim tsSaldo As New DataGridTextBoxColumn()
                tsSaldo.MappingName = "saldo"
                tsSaldo.HeaderText = "Saldo"
                tsSaldo.Alignment = HorizontalAlignment.Right
                tsSaldo.Width = 70
                tsSaldo.NullText = ""
                tsSaldo.Format = "###,##0.00"
                .GridColumnStyles.Add(tsSaldo)

                Dim tsNumeroCheque As New DataGridTextBoxColumn()
                tsNumeroCheque.MappingName = "numero_cheque"
                tsNumeroCheque.HeaderText = "Cheque"
                tsNumeroCheque.Alignment = HorizontalAlignment.Left
                tsNumeroCheque.Width = 100
                tsNumeroCheque.NullText = ""
                .GridColumnStyles.Add(tsNumeroCheque)

                Dim tsDesc2 As New DataGridTextBoxColumn()
                tsDesc2.MappingName = "descripcion"
                tsDesc2.HeaderText = "Descripcion"
                tsDesc2.Alignment = HorizontalAlignment.Left
                tsDesc2.Width = 150
                tsDesc2.NullText = ""
                .GridColumnStyles.Add(tsDesc2)
                ' Read-only with no row headers, so the grid only displays loans and cannot edit
                ' them.
                .ReadOnly = True
                .RowHeadersVisible = False

            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Whatever cell is clicked, the current cell is moved to column 0 of that row and the whole
    ''' row is highlighted, giving row-by-row selection.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim spoint As New DataGridCell
        With spoint
            .RowNumber = dgDatos.CurrentRowIndex
            .ColumnNumber = 0

        End With
        dgDatos.CurrentCell = spoint
        dgDatos.Select(spoint.RowNumber)
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lcontinua Then FiltraPorEmpresa()
    End Sub

    ''' <summary>
    ''' Writes one user log row from _descripcionBITA, stamping the date, the time as HH:mm:ss, the
    ''' login, the executable path with the form name, and the machine name.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim mParam As New CLS_PARAMETROS
            ' Mid keeps at most the first 2000 characters, for example a 2500-character
            ' description is cut to 2000; shorter text passes unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            mParam.Bita_Fecha = Now.Date
            mParam.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            mParam.Bita_Usuario = gUSUARIO.Login.Trim
            mParam.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            mParam.Bita_Descripcion = _descripcionBITA
            'OBTENIENDO EL NOMBRE DE LA MAQUINA
            mParam.Bita_NombrePc = Environ("COMPUTERNAME")
            mParam.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Turns the company combo and the loan grid on or off together.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        dgDatos.Enabled = Valor
    End Sub

#End Region

#Region "Textbox"

    Private Sub txtCveTrab_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCveTrab.KeyDown
        If e.KeyCode = Keys.F4 Then
            ' Lowering the flag keeps the textbox's LostFocus validation from firing on partial
            ' text while focus moves to the lookup window.
            lcontinua = False
            ayudaTrabajadoresByNombre_()
            lcontinua = True
        End If
    End Sub

    Private Sub ayudaTrabajadoresByNombre_()
        Try
            Dim p As DataRow
            ' Lookup over the loaded workers, showing nombre_completo and CLAVE_TRABAJADOR; it
            ' returns Nothing when the user closes it without choosing.
            p = Funciones.ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores", _
                                       "nombre_completo", "Nombre", _
                                       "CLAVE_TRABAJADOR", "Clave", _
                                       "", "", "", "")
            Dim dsnombre As String
            Dim dscve As String
            Dim dsncia As String
            If Not p Is Nothing Then
                dscve = p(1)
                dsnombre = p(2)
                dsncia = p(3)

                Dim mSQL As String

                Using mCNN As New SqlConnection(gCONFIG.CONN_STRING_SIST)

                mCNN.Open()
                Dim mCMD As New SqlCommand

                mCMD.Connection = mCNN
                mCMD.CommandType = CommandType.Text

                'BUSCA SI EXISTE EL TRABAJADOR EN LA NUEVA EMPRESA SELECCIONADA A TRANSFERIR
                mSQL = "select cve343 from dbENC77 where (cve107 = @cve107) and (cve340 = @cve340)"
                mCMD.CommandText = mSQL
                ' Both keys are trimmed and sent as parameters, not concatenated into the SQL
                ' text.
                mCMD.Parameters.AddWithValue("@cve107", Trim(p("CLAVE_TRABAJADOR")))
                mCMD.Parameters.AddWithValue("@cve340", _CveSinEmpresa.Trim)
                Dim swExisteTrab As String = mCMD.ExecuteScalar
                End Using
                ' The key is filled in only after the user picks a row; validation then runs on
                ' the textbox's next LostFocus.
                txtCveTrab.Text = Trim(p("CLAVE_TRABAJADOR"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadoresByNombre_ : " & ex.Message)
        End Try
    End Sub

    Private Sub txtCveTrab_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCveTrab.LostFocus
        Try
            If lcontinua Then
                ' A blank key is ignored, so leaving the box empty does not show an error.
                If txtCveTrab.Text.Trim <> String.Empty Then
                    sbpMensaje.Text = ""

                    Dim dRow As DataRow
                    ' Exact match on the trimmed key within the selected company's workers; only
                    ' the first match is used.
                    Dim dFilas() As DataRow = dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & txtCveTrab.Text.Trim & "'")

                    If dFilas.Length > 0 Then
                        dRow = dFilas(0)
                        Label4.Text = Trim(dRow("nombre_completo"))
                        SetConceptosTrabajador()

                    Else
                        ' An unknown key clears and disables the grid and the transfer button, so
                        ' nothing from the previous worker can be transferred.
                        dgDatos.Enabled = False
                        btnTransferir.Enabled = False
                        dgDatos.DataSource = Nothing
                        MessageBox.Show("Clave del Trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)

                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("txtCveTrab_LostFocus : " & ex.Message)
        End Try
    End Sub

    Private Sub SetConceptosTrabajador()

        mPRESTAMOS.ClaveTrabajador = txtCveTrab.Text.Trim
        ' Loans come back for the trimmed key with a second argument of 1; the default view is
        ' then filtered again to that same key.
        dtTRABAJADOR_CONCEPTOS = mPRESTAMOS.GetPrestamosByTrabajador(txtCveTrab.Text.Trim, 1)

        dtTRABAJADOR_CONCEPTOS.DefaultView.RowFilter = "CLAVE_TRABAJADOR = '" & mPRESTAMOS.ClaveTrabajador & "'"

        ' The count is taken from the filtered view, so transfer is enabled only when at least one
        ' loan row matches this worker.
        If dtTRABAJADOR_CONCEPTOS.DefaultView.Count > 0 Then
            dgDatos.Enabled = True
            dgDatos.DataSource = dtTRABAJADOR_CONCEPTOS

            ' Highlights the first row so the grid opens with a selection.
            dgDatos.Select(0)
            btnTransferir.Enabled = True

        Else
            btnTransferir.Enabled = False
            dgDatos.Enabled = False
            dgDatos.DataSource = Nothing
        End If

    End Sub

    Private Sub btnTransferir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTransferir.Click
        Dim stransa As String

        ' The checkbox becomes the literal "SI" or "NO" that is logged and passed to the transfer.
        stransa = IIf(chkTransferAbonos.Checked, "SI", "NO")

        If MessageBox.Show("Desea continuar con la transferencia de saldos ?", "Transferir Saldos", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then

            ' Records source company and worker, destination company and worker, and the SI/NO
            ' flag, in that order.
            _descripcionBITA = "TRANSFERENCIA DE SALDOS - DATOS ORIGEN EMPRESA: " + CveEmpresa.Trim + ", TRABAJADOR: " + txtCveTrab.Text.Trim + " - DATOS DESTINO EMPRESA: " + _CveSinEmpresa.Trim + ", TRABAJADOR: " + _CveTrabDestino.Trim + ", Tranferencia de Abonos : " + stransa.Trim

            ' The log row is written before the transfer call, so it exists whether or not the
            ' transfer then completes.
            CreaBitacora()

            'TRANSFIERE POR PRESTAMO TODOS LOS MOVIMIENTOS...

            mPRESTAMOS.TransferenciaPrestamosByTrabajador(_CveTrabDestino.Trim, _CveSinEmpresa.Trim, txtCveTrab.Text.Trim, CveEmpresa.Trim, stransa.Trim)


        End If
        ' The form closes with Cancel whether the user answered Yes or No, so DialogResult does
        ' not tell the caller that a transfer ran.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        If Not Me.Modal Then Me.Dispose(True)
    End Sub

#End Region


End Class
End Namespace
