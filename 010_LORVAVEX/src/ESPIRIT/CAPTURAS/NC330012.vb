' Lets a user choose a company and an employee, shows the employee's personnel data, and lists,
' creates, deletes, activates and prints that employee's contracts. Choosing a company reloads
' every catalog and the contract document types, and the buttons are enabled only when the company
' has such document types. Leaving the employee key box validates the key, loads the employee,
' fills the contract grid and resolves catalog names, in that order. New contracts are entered in
' a capture panel whose end date is recomputed from start date and duration. Each save, delete and
' print also writes an audit entry through CreaBitacora.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.ESPIRIT


Namespace ESPIRIT.CAPTURAS
Public Class NC330012
    ''' <summary>
    ''' Employee loaded by LoadTrabajador_; the save, delete, print and lookup routines read it, so
    ''' they assume a key has already been validated.
    ''' </summary>
    Dim mTRABAJADOR As CLS_TRABAJADOR
    Dim dtTRABAJADORES As DataTable
    Dim dtCOMPANIAS As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtDEPTOS As DataTable
    Dim dtPUESTOS As DataTable
    Dim dtCENTROS As DataTable
    Dim dtDOCUMENTOS As DataTable
    Dim dtCONTRATOS As DataTable
    Dim dtPROPIEDADES As DataTable
    Dim dtTIPODOCUMENTO As DataTable
    Dim dtTRABAYUDA As DataTable
    ''' <summary>
    ''' While False, txtClave_LostFocus skips validation; the F4 and double-click lookups clear it
    ''' so the focus change caused by the lookup dialog does not validate a partial key.
    ''' </summary>
    Dim lContinua As Boolean = True
    ''' <summary>
    ''' Re-entry guard for dgContratos_CurrentCellChanged: UnCheckDataGrid clears it before
    ''' rewriting checkbox cells, and the handler sets it back to True when done.
    ''' </summary>
    Dim lContinua2 As Boolean = True
    ''' <summary>
    ''' Stays False until NC330012_Load finishes, so combo SelectedIndexChanged handlers fired while
    ''' the lists are being bound do not run their reload logic early.
    ''' </summary>
    Dim lCargado As Boolean = False
    ''' <summary>
    ''' True when the selected company has at least one contract document type ("CT"); it enables
    ''' the main buttons and decides whether TomaCveDocumento runs on load.
    ''' </summary>
    Dim _ExisteDocs As Boolean
    Dim _CATEGORIA As Integer
    ''' <summary>
    ''' Reference date for the "07" check in dgContratos_CurrentCellChanged: the employee's
    ''' FechaIngreso when set, otherwise FechaAlta.
    ''' </summary>
    Dim fecha_alta_reingreso As Date
    ''' <summary>
    ''' End date of the first contract row returned for the employee, or Nothing when there are
    ''' none; btnNuevo starts the next contract the day after it.
    ''' </summary>
    Dim fecha_final_contrato_activo As Date = Nothing
    ''' <summary>
    ''' Document key taken from cmbTipoDocumento by TomaCveDocumento; btnGuardar saves it as the
    ''' contract key.
    ''' </summary>
    Dim _CVEDOCUMENTO As String
    Dim _DESCRIPCION As String
    Dim _RUTA As String
    Dim FiltroEmpresa As String
    Dim _descripcionBITA As String
    ''' <summary>
    ''' "Nuevo", or "Editar" when the form was opened with a preset employee key; it only labels the
    ''' audit entry written by btnGuardar.
    ''' </summary>
    Dim _Operacion_Contrato As String
    Private _clave_trabajador As String = ""
    Private _clave_empresa As String = ""
    ''' <summary>
    ''' Set before the form is shown to preload that employee; NC330012_Load runs the same
    ''' validation as typing the key.
    ''' </summary>
    Public Property ClaveTrabajador() As String
        Get
            Return _clave_trabajador
        End Get
        Set(ByVal Value As String)
            _clave_trabajador = Value
        End Set
    End Property

    ''' <summary>
    ''' Set before the form is shown to preselect that company in cmbEmpresa instead of the first
    ''' entry.
    ''' </summary>
    Public Property Clave_Empresa() As String
        Get
            Return _clave_empresa
        End Get
        Set(ByVal Value As String)
            _clave_empresa = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The order matters: the grid style must exist before data is bound, and the company catalog
    ''' sets FiltroEmpresa and _ExisteDocs, which the employee preload and TomaCveDocumento read.
    ''' Because lCargado is still False, the document combo's change event was skipped during
    ''' binding, so TomaCveDocumento is called explicitly once loading is flagged done.
    ''' </summary>
    Private Sub NC330012_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LimpiaCampos_()
        SetTableStyle_()
        SetCatalogosGenerales_()
        _Operacion_Contrato = "Nuevo"
        If _clave_trabajador <> String.Empty Then
            _Operacion_Contrato = "Editar"
            txtClave.Text = _clave_trabajador
            ' Calls the LostFocus handler directly so a preset key is validated and loaded exactly
            ' as if the user had typed it.
            txtClave_LostFocus(sender, e)
            btnNuevo.Focus()
        End If
        lCargado = True
        If _ExisteDocs Then
            TomaCveDocumento(FiltroEmpresa.Trim)
        End If
    End Sub

    ''' <summary>
    ''' Loads the companies allowed for the logged-in user. When none are returned, the employee
    ''' box, grid and buttons are disabled and no company filter is applied.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' This fires cmbEmpresa_SelectedIndexChanged, which does nothing yet because lCargado
            ' is False, so FiltraPorEmpresa is called explicitly below.
            cmbEmpresa.SelectedIndex() = 0
            If (_clave_empresa <> String.Empty) Then 'Edita
                cmbEmpresa.SelectedValue = _clave_empresa.Trim()
            End If
            HabilitaDesa(True)
            FiltraPorEmpresa()

        Else
            HabilitaDesa(False)
        End If
    End Sub

    Private Sub HabilitaDesa(Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        txtClave.Enabled = Valor
        dgContratos.Enabled = Valor
        btnAceptar.Enabled = Valor
        btnNuevo.Enabled = Valor
        btnImprimir.Enabled = Valor
        btnBorrar.Enabled = Valor
    End Sub
    ''' <summary>
    ''' Reloads every company-dependent table for the selected company: employee lookup list,
    ''' branches, departments, positions, cost centers, contract catalog and the contract document
    ''' types. The document types decide whether the main buttons and the key box are usable. Any
    ''' exception is reported in a message box and leaves the tables already loaded in place.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        Try
            FiltroEmpresa = cmbEmpresa.SelectedValue
            dtTRABAYUDA = CLS_TRABAJADOR.GetTrabajadoresAyuda(gUSUARIO.Login, FiltroEmpresa.Trim())
            dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
            dtDEPTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
            dtPUESTOS = CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
            dtCENTROS = CLS_CATALOGOS.GetCatalogoCentrosCostoByEmpresa(FiltroEmpresa.Trim)
            dtDOCUMENTOS = CLS_CATALOGOS.GetCatalogoTipoDocumentos()
            cmbTipoDoc.DataSource = dtDOCUMENTOS
            cmbTipoDoc.DisplayMember = "descripcion"
            cmbTipoDoc.ValueMember = "CLAVE_TIPO"
            ' Default contract type; btnNuevo later switches the list to its second entry.
            cmbTipoDoc.SelectedValue = "01"
            dtCONTRATOS = CLS_CONTRATOS.GetCatalogoDeContratosByEmpresa(FiltroEmpresa.Trim)
            dtTIPODOCUMENTO = CLS_GENERAL.GetCatalogoDocumentosVariosByEmpresa("CT", FiltroEmpresa.Trim)
            ' Evaluates to False both when the table is Nothing and when it has no rows.
            _ExisteDocs = IIf(Not dtTIPODOCUMENTO Is Nothing AndAlso dtTIPODOCUMENTO.Rows.Count > 0, True, False)
            btnAceptar.Enabled = _ExisteDocs
            btnNuevo.Enabled = _ExisteDocs
            btnImprimir.Enabled = _ExisteDocs
            btnBorrar.Enabled = _ExisteDocs
            Label2.Enabled = _ExisteDocs
            txtClave.Enabled = _ExisteDocs
            If (_ExisteDocs) Then
                cmbTipoDocumento.DataSource = dtTIPODOCUMENTO
                cmbTipoDocumento.DisplayMember = "descripcion"
                cmbTipoDocumento.ValueMember = "clave"
                cmbTipoDocumento.SelectedIndex = 0
            Else
                MessageBox.Show("No Existen Contratos Cargados en el Sistema", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            MessageBox.Show("FiltraPorEmpresa : " & ex.Message)
        End Try
    End Sub
    Private Sub NC330012_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Makes Enter move to the next control, like Tab.
        If e.KeyCode = Keys.Enter Then Me.ProcessTabKey(True)
    End Sub

    ''' <summary>
    ''' Opens the capture panel with a proposed start date: the day after the latest contract's end,
    ''' or if there is none, the day after the ingreso date, falling back to the alta date. Changing
    ''' cmbTipoDoc first fires its handler, which also sets a start date; the assignments below come
    ''' after it and replace that value.
    ''' </summary>
    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        cmbTipoDoc.SelectedIndex = 1
        cmbTipoDoc.Enabled = True
        txtDuracion.Visible = True
        lblFechaFinal.Visible = True
        Label14.Visible = True
        Label15.Visible = True
        If fecha_final_contrato_activo <> Nothing Then
            dtpFechaInicial.Value = fecha_final_contrato_activo.AddDays(1)
        Else
            If lblFechaIngreso.Text <> String.Empty Then
                dtpFechaInicial.Value = CDate(lblFechaIngreso.Text).AddDays(1)
            Else
                dtpFechaInicial.Value = CDate(lblFechaAlta.Text).AddDays(1)
            End If
        End If
        txtDuracion.Text = "1"
        ' The end date counts the start day as day one, so end = start + (duration - 1) days, and
        ' a duration of 0 gives end = start. With duration 1 and start 05/03, the end is 05/03.
        lblFechaFinal.Text = DateAdd(DateInterval.Day, IIf(Val(txtDuracion.Text) > 0, Val(txtDuracion.Text) - 1, 0), dtpFechaInicial.Value).ToShortDateString()
        pnlCaptura.Visible = True
        pnlCaptura.BringToFront()
    End Sub

    ''' <summary>
    ''' Prints the contract in the selected grid row through a Crystal report chosen by document key
    ''' and company. The audit entry and the call to CargaTrabajadoresContrato happen before the
    ''' file check, so they are recorded even when the report file is missing.
    ''' </summary>
    Private Sub btnImprimir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImprimir.Click
        Dim Rpt As CrystalDecisions.CrystalReports.Engine.ReportDocument = Nothing
        Dim FrmReportes As CR_VISOR = Nothing
        Try
            Dim Id As Integer
            Dim ClaveContrato As String
            Dim DocContrato As String
            Dim Fi As String
            Dim Ff As String
            Dim Dura As String
            Dim TipoD As String
            Dim ArchivoDoc As String
            gPARAMS02.LoadParametrosByTrabajador(txtClave.Text.Trim, lblClaveCompania.Text.Trim)

            ' Indexes follow the column order built in SetTableStyle_: 0 ID, 1 CLAVE_CONTRATO, 2
            ' desc_contrato, 3 fecha_inicial, 4 duracion, 5 fecha_final, 6 desc_tipo_doc.
            ' DocContrato therefore holds the contract key and ClaveContrato its description.
            Id = dgContratos.Item(dgContratos.CurrentRowIndex, 0)
            DocContrato = dgContratos.Item(dgContratos.CurrentRowIndex, 1)
            ClaveContrato = dgContratos.Item(dgContratos.CurrentRowIndex, 2)
            Fi = dgContratos.Item(dgContratos.CurrentRowIndex, 3)
            Dura = dgContratos.Item(dgContratos.CurrentRowIndex, 4)
            Ff = dgContratos.Item(dgContratos.CurrentRowIndex, 5)
            TipoD = dgContratos.Item(dgContratos.CurrentRowIndex, 6)

            _descripcionBITA = "CONTRATOS, Operacion: IMPRIMIR"
            _descripcionBITA &= ", ID : " & Id
            _descripcionBITA &= ", Empresa: " & FiltroEmpresa.Trim
            _descripcionBITA &= ", Trabajador: " & mTRABAJADOR.Clave.Trim
            _descripcionBITA &= ", Clave Contrato : " & DocContrato.Trim
            _descripcionBITA &= ", Descripcion : " & ClaveContrato.Trim
            _descripcionBITA &= ", Fecha Inicial : " & Fi.Trim
            _descripcionBITA &= ", Fecha Final : " & Ff.Trim
            _descripcionBITA &= ", Duracion : " & Dura.Trim
            _descripcionBITA &= ", Tipo : " & TipoD.Trim
            CreaBitacora()
            CLS_CONTRATOS.CargaTrabajadoresContrato(txtClave.Text.Trim, Id, "S", DocContrato.Trim)

            ArchivoDoc = CLS_CONTRATOS.TomaArchivoDocumentoByEmpresa(DocContrato.Trim, FiltroEmpresa.Trim)

            ' Dir returns an empty string when the path does not exist, so a missing report file
            ' shows an error instead of failing inside Load.
            If Dir(ArchivoDoc) <> String.Empty Then
                Rpt = New CrystalDecisions.CrystalReports.Engine.ReportDocument
                ' OpenReportByTempCopy makes the engine work on a temporary copy of the report
                ' file.
                Rpt.Load(ArchivoDoc, CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                FrmReportes = New CR_VISOR
                FrmReportes.ReporteLogon(Rpt)
                FrmReportes.crvVisor.ReportSource() = Rpt
                FrmReportes.ShowDialog()
            Else
                MessageBox.Show("No existe el documento seleccionado ... el documento no se imprimira", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End If

        Catch ex As Exception
            MessageBox.Show("btnImprimir_Click : " & ex.Message)
        Finally
            If Rpt IsNot Nothing Then Rpt.Dispose()
            If FrmReportes IsNot Nothing Then FrmReportes.Dispose()
        End Try
    End Sub

    Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus
        sbpMensaje.Text = "<F4>Busqueda por Nombre"
    End Sub

    Private Sub txtClave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
        ' 115 is the F4 key code, matching the hint shown in the status bar.
        If e.KeyCode = 115 Then
            lContinua = False
            ayudaTrabajadoresByNombre_()
            lContinua = True
        End If
    End Sub

    Private Sub txtClave_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.DoubleClick
        lContinua = False
        ayudaTrabajadoresByNombre_()
        lContinua = True
    End Sub

    ''' <summary>
    ''' Validates the typed key against the employees of the current company. On a match it loads
    ''' the employee, then the contracts (which reads the loaded employee's dates), then the catalog
    ''' names. Otherwise it clears the key and disables the contract buttons. Unchecking chkDetalle
    ''' at the end reloads the grid in summary mode when it was checked.
    ''' </summary>
    Private Sub txtClave_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.LostFocus
        Try
            If lContinua Then
                If txtClave.Text.Trim <> String.Empty Then
                    sbpMensaje.Text = ""
                    dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadorContEmpresaPfl(FiltroEmpresa.Trim, txtClave.Text.Trim)
                    ' The query result is filtered again for an exact key match; any other
                    ' returned rows do not count.
                    If dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & txtClave.Text.Trim & "'").Length > 0 Then
                        LoadTrabajador_(txtClave.Text.Trim)
                        GetContratosByTrabajador_(txtClave.Text.Trim)
                        GetDescripcionesDatos_()
                    Else
                        MessageBox.Show("Clave del Trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        txtClave.Text = ""
                        txtClave.Focus()
                        btnNuevo.Enabled = False
                        btnImprimir.Enabled = False
                        btnBorrar.Enabled = False
                    End If
                    chkDetalle.Checked = False
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_LostFocus : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' When the user clicks the Activo checkbox (column 9) of a row that is not yet active, the
    ''' previously active row is unchecked, this row is checked, and both contract Ids are sent to
    ''' ActualizaEstatusContratos. For rows whose document key is "07", a new contract is blocked
    ''' while the row's value at index 10 is on or after fecha_alta_reingreso.
    ''' </summary>
    Private Sub dgContratos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgContratos.CurrentCellChanged
        If lContinua2 Then
            Dim celdaActual As DataGridCell
            Dim cuantos As Int32
            Dim contrato As Integer

            celdaActual.RowNumber = dgContratos.CurrentRowIndex
            celdaActual.ColumnNumber = 0
            If dgContratos.CurrentCell.ColumnNumber = 9 And dgContratos(celdaActual.RowNumber, 9) <> True Then  'checkbox
                ' Returns the Id of the row that was checked before, or 0 when no visible row was
                ' checked. It also clears lContinua2, so cell writes made here do not re-run this
                ' logic.
                cuantos = UnCheckDataGrid()
                dgContratos(celdaActual.RowNumber, 9) = True
                contrato = dgContratos.Item(dgContratos.CurrentRowIndex, 0)
                CLS_CONTRATOS.ActualizaEstatusContratos(txtClave.Text.Trim(), cuantos, contrato)

                If dgContratos(celdaActual.RowNumber, 1) = "07" Then
                    If dgContratos(celdaActual.RowNumber, 10) >= Me.fecha_alta_reingreso Then
                        btnNuevo.Enabled = False
                    Else
                        btnNuevo.Enabled = True
                    End If
                Else
                    btnNuevo.Enabled = True
                End If
            End If
            ' Moves the current cell back to column 0 of the same row and highlights the row.
            ' lContinua2 is still False if the checkbox branch ran, so any event this raises is
            ' ignored until it is reset below.
            dgContratos.CurrentCell = celdaActual
            dgContratos.Select(celdaActual.RowNumber)
            lContinua2 = True
        End If
    End Sub

    ''' <summary>
    ''' Loads the branch, department, position and cost center catalogs for the loaded employee's
    ''' own company instead of the combo's selection.
    ''' </summary>
    Private Sub CargaCatalogos_()
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login.Trim, mTRABAJADOR.ClaveCompania.Trim)
        dtDEPTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login.Trim, mTRABAJADOR.ClaveCompania.Trim)
        dtPUESTOS = CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login.Trim, mTRABAJADOR.ClaveCompania.Trim)
        dtCENTROS = CLS_CATALOGOS.GetCatalogoCentrosCostoByEmpresa(mTRABAJADOR.ClaveCompania.Trim)
    End Sub

    ''' <summary>
    ''' Fills the name labels by looking up the employee's keys in the cached catalogs. A key with
    ''' no match leaves the label as it was. _etiqueta records which lookup is running, so an error
    ''' message names the catalog and key involved.
    ''' </summary>
    Private Sub GetDescripcionesDatos_()
        Dim ldrCatalogos() As DataRow
        Dim _etiqueta As String
        Try
            _etiqueta = "compania " & mTRABAJADOR.ClaveCompania.Trim
            'Compañia
            ldrCatalogos = Me.dtCOMPANIAS.Select("CLAVE_COMPANIA='" & mTRABAJADOR.ClaveCompania.Trim & "'")
            If ldrCatalogos.Length > 0 Then
                lblNombreCompania.Text = ldrCatalogos(0)("nombre_compania")
            End If
            _etiqueta = "sucursal " & mTRABAJADOR.ClaveSucursal.Trim
            'Sucursal
            ldrCatalogos = Me.dtSUCURSALES.Select("CLAVE_SUCURSAL='" & mTRABAJADOR.ClaveSucursal.Trim & "'")
            If ldrCatalogos.Length > 0 Then
                lblNombreSucursal.Text = ldrCatalogos(0)("nombre_sucursal")
            End If
            _etiqueta = "centro " & mTRABAJADOR.ClaveCentroDeCosto.Trim
            'Centro de Costo
            ldrCatalogos = Me.dtCENTROS.Select("CLAVE_CENTRO='" & mTRABAJADOR.ClaveCentroDeCosto.Trim & "'")
            If ldrCatalogos.Length > 0 Then
                lblNombreCentro.Text = ldrCatalogos(0)("nombre_centro")
            End If
            _etiqueta = "depto " & mTRABAJADOR.ClaveDepartamento.Trim
            'Departamento
            ldrCatalogos = Me.dtDEPTOS.Select("CLAVE_DEPTO='" & mTRABAJADOR.ClaveDepartamento.Trim & "'")
            If ldrCatalogos.Length > 0 Then
                lblNombreDepto.Text = ldrCatalogos(0)("nombre_depto")
            End If
            _etiqueta = "puesto " & mTRABAJADOR.ClavePuesto.Trim
            'Puesto
            ldrCatalogos = Me.dtPUESTOS.Select("CLAVE_PUESTO='" & mTRABAJADOR.ClavePuesto.Trim & "' AND CLAVE_DEPTO ='" & mTRABAJADOR.ClaveDepartamento.Trim & "'")
            If ldrCatalogos.Length > 0 Then
                lblNombrePuesto.Text = ldrCatalogos(0)("nombre_puesto")
            End If

            picEstatusActivo.Visible = mTRABAJADOR.Activo
            picEstatusInactivo.Visible = Not mTRABAJADOR.Activo

        Catch ex As Exception
            MessageBox.Show("GetDescripcionesDatos_ : " & ex.Message & "   _etiqueta : " & _etiqueta.Trim)
        End Try
    End Sub

    ''' <summary>
    ''' Resets the employee area and empties and disables the grid; called on load and by btnAceptar
    ''' to start over.
    ''' </summary>
    Private Sub LimpiaCampos_()
        picEstatusActivo.Visible = False
        picEstatusInactivo.Visible = False
        txtClave.Text = ""
        lblNombre.Text = ""
        lblClaveCompania.Text = ""
        lblNombreCompania.Text = ""
        lblClaveSucursal.Text = ""
        lblNombreSucursal.Text = ""
        lblClaveCentro.Text = ""
        lblNombreCentro.Text = ""
        lblClaveDepto.Text = ""
        lblNombreDepto.Text = ""
        lblClavePuesto.Text = ""
        lblNombrePuesto.Text = ""
        lblFechaAlta.Text = ""
        lblFechaIngreso.Text = ""
        picFoto.Image = Nothing
        dtpFechaInicial.Value = DateTime.Now
        txtDuracion.Text = "1"
        dgContratos.Enabled = False
        dgContratos.DataSource = Nothing
    End Sub

    ''' <summary>
    ''' Loads the employee's basic and HR data and shows them. When FechaAlta is empty, the alta
    ''' label shows FechaIngreso and the ingreso label is cleared, so later date logic that reads
    ''' lblFechaIngreso first then falls back to lblFechaAlta uses the alta label.
    ''' </summary>
    Private Sub LoadTrabajador_(ByVal ClaveTrabajador As String)
        Try
            mTRABAJADOR = CLS_TRABAJADOR.GetTrabajadorKardexBasico(ClaveTrabajador)
            mTRABAJADOR.GetTrabajadorDatosRh()

            With mTRABAJADOR
                lblNombre.Text = .Paterno.Trim & " " & .Materno.Trim & " " & .Nombre.Trim
                lblClaveCompania.Text = .ClaveCompania.Trim
                lblClaveSucursal.Text = .ClaveSucursal.Trim
                lblClaveCentro.Text = .ClaveCentroDeCosto.Trim
                lblClaveDepto.Text = .ClaveDepartamento.Trim
                lblClavePuesto.Text = .ClavePuesto.Trim
                lblFechaIngreso.Text = ""
                If .FechaIngreso <> Nothing Then
                    lblFechaIngreso.Text = Format(.FechaIngreso, "dd/MM/yyyy")
                End If
                If .FechaAlta <> Nothing Then
                    lblFechaAlta.Text = Format(.FechaAlta, "dd/MM/yyyy")
                Else
                    lblFechaAlta.Text = Format(.FechaIngreso, "dd/MM/yyyy")
                    lblFechaIngreso.Text = ""
                End If
                lblCalle.Text = .Calle.Trim
                lblNumero.Text = .Numero.Trim
                lblPoblacion.Text = .Poblacion.Trim
                lblEstado.Text = .Estado.Trim
                ' Postal codes are zero-padded to five digits, for example 1234 becomes "01234";
                ' zero or negative shows blank.
                lblCp.Text = IIf(.CP > 0, .CP.ToString("00000"), "")
                picFoto.Image = .GetFotografia
            End With


        Catch ex As Exception
            MessageBox.Show("LoadTrabajador_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Binds the employee's contracts for the current company, in detail or summary mode according
    ''' to chkDetalle. It also sets the two reference dates used by btnNuevo and by the "07" check.
    ''' New contracts are allowed whether or not rows exist, but print and delete need at least one
    ''' row.
    ''' </summary>
    Private Sub GetContratosByTrabajador_(ByVal ClaveTrabajador As String)
        Try
            Dim dt As DataTable = CLS_CONTRATOS.GetContratosByTrabajadorByEmpresa(ClaveTrabajador, chkDetalle.Checked, FiltroEmpresa.Trim)

            ' Blocks the empty new row the grid would otherwise offer for adding records.
            dt.DefaultView.AllowNew = False
            dgContratos.Enabled = True
            dgContratos.DataSource = dt

            With mTRABAJADOR
                If .FechaIngreso <> Nothing Then
                    fecha_alta_reingreso = .FechaIngreso
                Else
                    fecha_alta_reingreso = .FechaAlta
                End If

            End With

            If dt.Rows.Count > 0 Then
                btnNuevo.Enabled = True
                dgContratos.Select(0)
                btnImprimir.Enabled = True
                btnBorrar.Enabled = True
                ' Only the first row returned is used as the latest contract end date.
                fecha_final_contrato_activo = CDate(dt.Rows(0)("fecha_final"))
            Else
                btnNuevo.Enabled = True
                btnImprimir.Enabled = False
                btnBorrar.Enabled = False
                fecha_final_contrato_activo = Nothing
            End If

        Catch ex As Exception
            MessageBox.Show("GetContratosByTrabajador_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the grid columns. Their order fixes the column indexes read by the print, delete,
    ''' checkbox and UnCheckDataGrid code, so reordering or inserting columns shifts every one of
    ''' those reads.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try

            With tsContratos

                Dim textCol As DataGridTextBoxColumn
                Dim booleanCol As DataGridBoolColumn

                'Id
                textCol = New DataGridTextBoxColumn
                textCol.MappingName = "ID"
                textCol.HeaderText = "Id"
                textCol.Alignment = HorizontalAlignment.Left
                ' Zero width hides the Id while keeping it as column 0 for those reads.
                textCol.Width = 0
                textCol.NullText = ""
                .GridColumnStyles.Add(textCol)

                'Documento
                textCol = New DataGridTextBoxColumn
                textCol.MappingName = "CLAVE_CONTRATO"
                textCol.HeaderText = "Doc."
                textCol.Alignment = HorizontalAlignment.Left
                textCol.Width = 40
                textCol.NullText = ""
                .GridColumnStyles.Add(textCol)

                'Contrato
                textCol = New DataGridTextBoxColumn
                textCol.MappingName = "desc_contrato"
                textCol.HeaderText = "Contrato"
                textCol.Alignment = HorizontalAlignment.Left
                textCol.Width = 265
                textCol.NullText = ""
                .GridColumnStyles.Add(textCol)

                'Fecha Inicial
                textCol = New DataGridTextBoxColumn
                textCol.MappingName = "fecha_inicial"
                textCol.HeaderText = "F. Inicio"
                textCol.Alignment = HorizontalAlignment.Center
                textCol.Width = 80
                textCol.NullText = ""
                textCol.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(textCol)

                'Duracion
                textCol = New DataGridTextBoxColumn
                textCol.MappingName = "duracion"
                textCol.HeaderText = "Duración"
                textCol.Alignment = HorizontalAlignment.Right
                textCol.Width = 60
                textCol.NullText = "0"
                .GridColumnStyles.Add(textCol)

                'Fecha Final
                textCol = New DataGridTextBoxColumn
                textCol.MappingName = "fecha_final"
                textCol.HeaderText = "F. Final"
                textCol.Alignment = HorizontalAlignment.Center
                textCol.Width = 80
                textCol.NullText = ""
                .GridColumnStyles.Add(textCol)

                'tipo
                textCol = New DataGridTextBoxColumn
                textCol.MappingName = "desc_tipo_doc"
                textCol.HeaderText = "Documento"
                textCol.Alignment = HorizontalAlignment.Left
                textCol.Width = 90
                textCol.NullText = ""
                .GridColumnStyles.Add(textCol)

                'D. Trans.
                textCol = New DataGridTextBoxColumn
                textCol.MappingName = "transcurridos"
                textCol.HeaderText = "D. Trans."
                textCol.Alignment = HorizontalAlignment.Right
                textCol.Width = 60
                textCol.NullText = "0"
                .GridColumnStyles.Add(textCol)

                'Por Trans
                textCol = New DataGridTextBoxColumn
                textCol.MappingName = "faltan"
                textCol.HeaderText = "Por Trans."
                textCol.Alignment = HorizontalAlignment.Right
                textCol.Width = 70
                textCol.NullText = "0"
                .GridColumnStyles.Add(textCol)

                'Estatus
                booleanCol = New DataGridBoolColumn
                booleanCol.MappingName = "estatus"
                booleanCol.HeaderText = "Activo"
                booleanCol.Alignment = HorizontalAlignment.Center
                booleanCol.Width = 50
                booleanCol.NullValue = False
                .GridColumnStyles.Add(booleanCol)


                ' The grid is read-only and unsorted; the Activo checkbox is changed only by
                ' dgContratos_CurrentCellChanged.
                .ReadOnly = True
                .AllowSorting = False
                .RowHeadersVisible = False
            End With


        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the F4 lookup over dtTRABAJADORES, starting from the current key, and copies the
    ''' chosen key back into the box.
    ''' </summary>
    Private Sub ayudaTrabajadoresByClave_()
        Try
            Dim drwCatalogo As DataRow
            drwCatalogo = Funciones.ayudaF4x_(dtTRABAJADORES, txtClave.Text.Trim, "Catalogo trabajadores", "CLAVE_TRABAJADOR", "Clave", "nombre_completo", "Nombre", "", "", "", "")
            If Not drwCatalogo Is Nothing Then
                txtClave.Text = Trim(drwCatalogo("CLAVE_TRABAJADOR"))
                txtClave.Focus()
            End If

        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Hides the capture panel without saving anything.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        pnlCaptura.Visible = False
        pnlCaptura.SendToBack()
    End Sub

    ''' <summary>
    ''' Saves a new contract from the capture panel. The key comes from cmbTipoDocumento through
    ''' TomaCveDocumento and the type from cmbTipoDoc. It then writes the audit entry, closes the
    ''' panel and reloads the grid, which also updates fecha_final_contrato_activo.
    ''' </summary>
    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click
        Try
            Dim Contrato As New CLS_CONTRATOS

            Contrato.ClaveTrabajador = mTRABAJADOR.Clave
            Contrato.ClaveContrato = _CVEDOCUMENTO.Trim
            Contrato.TipoDocumento = cmbTipoDoc.SelectedValue
            Contrato.FechaInicial = dtpFechaInicial.Value
            ' The end date is parsed from the label rather than recomputed, so it is whatever the
            ' last date, duration or document change produced.
            Contrato.FechaFinal = CDate(lblFechaFinal.Text)
            ' Going through Double lets decimal input be accepted; CInt rounds it, so "28.6" is
            ' saved as 29.
            Contrato.Duracion = CInt(CDbl(txtDuracion.Text))
            btnNuevo.Enabled = True

            Contrato.Insert()
            _descripcionBITA = "CONTRATOS, Operacion: " & _Operacion_Contrato.Trim
            _descripcionBITA &= ", Empresa: " & FiltroEmpresa.Trim
            _descripcionBITA &= ", Trabajador: " & mTRABAJADOR.Clave.Trim
            _descripcionBITA &= ", Clave Contrato : " & _CVEDOCUMENTO.Trim
            _descripcionBITA &= ", Tipo Documento : " & cmbTipoDoc.Text.Trim
            _descripcionBITA &= ", Fecha Inicial : " & dtpFechaInicial.Value.ToShortDateString
            _descripcionBITA &= ", Fecha Final : " & lblFechaFinal.Text.Trim
            _descripcionBITA &= ", Duracion : " & txtDuracion.Text.Trim
            CreaBitacora()
            MessageBox.Show("Contrato Registrado ", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

            pnlCaptura.Visible = False
            pnlCaptura.SendToBack()
            chkDetalle.Checked = False
            GetContratosByTrabajador_(mTRABAJADOR.Clave.Trim())

        Catch ex As Exception
            MessageBox.Show("btnGuardar_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the current employee so another key can be entered; the grid buttons stay disabled
    ''' until a key is validated.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        LimpiaCampos_()
        btnImprimir.Enabled = False
        btnBorrar.Enabled = False
        btnNuevo.Enabled = False
        chkDetalle.Checked = False
        txtClave.Focus()
    End Sub

    Private Sub dtpFechaInicial_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFechaInicial.ValueChanged
        ' Same end-date rule as btnNuevo; with start 01/03 and duration 28, the end is 01/03 + 27
        ' days = 28/03.
        lblFechaFinal.Text = DateAdd(DateInterval.Day, IIf(Val(txtDuracion.Text) > 0, Val(txtDuracion.Text) - 1, 0), dtpFechaInicial.Value).ToShortDateString()
    End Sub

    ''' <summary>
    ''' After confirmation, deletes the selected contract by Id, logs it with the row's values, and
    ''' lets ActualizaEstatusAfterDelete update the remaining statuses. The grid is then reloaded.
    ''' The latest end date is read again from GetContratosByTrabajadorAll, which replaces the value
    ''' set during the reload.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        If MessageBox.Show("¿Desea borrar este Contrato?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Try
                Dim Contrato As New CLS_CONTRATOS
                Dim dtmax As DataTable
                Dim Id As Integer
                Dim DocContrato As String
                Dim ClaveContrato As String
                Dim Fi As String
                Dim Ff As String
                Dim Dura As String
                Dim TipoD As String

                Id = dgContratos.Item(dgContratos.CurrentRowIndex, 0)
                DocContrato = dgContratos.Item(dgContratos.CurrentRowIndex, 1)
                ClaveContrato = dgContratos.Item(dgContratos.CurrentRowIndex, 2)
                Fi = dgContratos.Item(dgContratos.CurrentRowIndex, 3)
                Dura = dgContratos.Item(dgContratos.CurrentRowIndex, 4)
                Ff = dgContratos.Item(dgContratos.CurrentRowIndex, 5)
                TipoD = dgContratos.Item(dgContratos.CurrentRowIndex, 6)

                Contrato.Id = Id
                Contrato.Delete()

                _descripcionBITA = "CONTRATOS, Operacion: BORRAR"
                _descripcionBITA &= ", ID : " & Id
                _descripcionBITA &= ", Empresa: " & FiltroEmpresa.Trim
                _descripcionBITA &= ", Trabajador: " & mTRABAJADOR.Clave.Trim
                _descripcionBITA &= ", Clave Contrato : " & DocContrato.Trim
                _descripcionBITA &= ", Descripcion : " & ClaveContrato.Trim
                _descripcionBITA &= ", Fecha Inicial : " & Fi.Trim
                _descripcionBITA &= ", Fecha Final : " & Ff.Trim
                _descripcionBITA &= ", Duracion : " & Dura.Trim
                _descripcionBITA &= ", Tipo : " & TipoD.Trim
                CreaBitacora()

                CLS_CONTRATOS.ActualizaEstatusAfterDelete(txtClave.Text.Trim)

                GetContratosByTrabajador_(txtClave.Text.Trim)
                chkDetalle.Checked = False
                dtmax = CLS_CONTRATOS.GetContratosByTrabajadorAll(txtClave.Text.Trim)
                If dtmax.Rows.Count > 0 Then
                    fecha_final_contrato_activo = CDate(dtmax.Rows(0)("fecha_final"))
                Else
                    fecha_final_contrato_activo = Nothing
                End If


            Catch ex As Exception
                MessageBox.Show("btnBorrar_Click : " & ex.Message)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Val gives 0 for empty or non-numeric text, so blank, "abc", "0" or negative input becomes 1
    ''' before the end date is recomputed; "12abc" reads as 12.
    ''' </summary>
    Private Sub txtDuracion_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDuracion.LostFocus
        If Val(txtDuracion.Text) <= 0 Then
            txtDuracion.Text = "1"
        End If
        lblFechaFinal.Text = DateAdd(DateInterval.Day, IIf(Val(txtDuracion.Text) > 0, Val(txtDuracion.Text) - 1, 0), dtpFechaInicial.Value).ToShortDateString()
    End Sub

    Private Sub chkDetalle_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDetalle.CheckedChanged
        GetContratosALL_()
    End Sub

    ''' <summary>
    ''' Rebinds the grid when the detail checkbox changes. Unlike GetContratosByTrabajador_, it
    ''' leaves btnNuevo and the reference dates unchanged.
    ''' </summary>
    Public Function GetContratosALL_()
        Dim dt As DataTable = CLS_CONTRATOS.GetContratosByTrabajadorByEmpresa(txtClave.Text.Trim, chkDetalle.Checked, FiltroEmpresa.Trim)

        dt.DefaultView.AllowNew = False
        dgContratos.Enabled = True
        dgContratos.DataSource = dt

        If dt.Rows.Count > 0 Then
            dgContratos.Select(0)
            btnImprimir.Enabled = True
            btnBorrar.Enabled = True
        Else
            btnImprimir.Enabled = False
            btnBorrar.Enabled = False
        End If
    End Function

    ''' <summary>
    ''' Clears the Activo checkbox on every visible row and returns the Id of the last row that was
    ''' checked, or 0 if none was. It clears lContinua2 and leaves it False; the caller must set it
    ''' back to True.
    ''' </summary>
    Public Function UnCheckDataGrid() As Integer
        Dim i As Integer
        lContinua2 = False
        For i = 0 To dgContratos.VisibleRowCount - 1
            If dgContratos.Item(i, 9) = True Then
                dgContratos.Item(i, 9) = False
                UnCheckDataGrid = CInt(dgContratos.Item(i, 0))
            End If
        Next
    End Function

    ''' <summary>
    ''' Opens the name lookup over the company's employee list and only fills in the key. Loading
    ''' happens later, when the box loses focus after the caller has set lContinua back to True.
    ''' </summary>
    Private Sub ayudaTrabajadoresByNombre_()
        Try
            Dim drwCatalogo As DataRow

            drwCatalogo = Funciones.ayudaF4x_(dtTRABAYUDA, "", "Catálogo de Trabajadores", "CLAVE_TRABAJADOR", "Clave", "nombre_completo", "Nombre", "", "", "", "")
            If Not drwCatalogo Is Nothing Then
                txtClave.Text = Trim(drwCatalogo("CLAVE_TRABAJADOR"))
            End If

        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the selected contract document's properties for the company and sets the capture
    ''' defaults from its category. Category 0 shows "EVENTUAL" with an editable 28-day duration.
    ''' Any other value shows "PLANTA" with duration 0, locked, so the end date equals the start
    ''' date. Nothing changes when no property row matches the key.
    ''' </summary>
    Private Sub TomaCveDocumento(ByVal cveemp As String)
        Dim ldrCatalogos() As DataRow

        _CVEDOCUMENTO = cmbTipoDocumento.SelectedValue
        Me.dtPROPIEDADES = CLS_GENERAL.GetPropiedadesDocumentoByEmpresa(_CVEDOCUMENTO, cveemp.Trim)
        ldrCatalogos = Me.dtPROPIEDADES.Select("clave='" & _CVEDOCUMENTO.Trim & "'")
        If ldrCatalogos.Length > 0 Then
            _DESCRIPCION = Trim(ldrCatalogos(0)("descripcion"))
            _RUTA = Trim(ldrCatalogos(0)("ruta"))
            _CATEGORIA = CInt(ldrCatalogos(0)("categoria"))
            Label16.Text = IIf(_CATEGORIA = 0, "EVENTUAL", "PLANTA")
            If _CATEGORIA = 0 Then 'Eventual a 28 dias 
                txtDuracion.Text = "28"
                txtDuracion.Enabled = True
            Else 'Indeterminado
                txtDuracion.Text = "0"
                txtDuracion.Enabled = False
            End If
            lblFechaFinal.Text = DateAdd(DateInterval.Day, IIf(Val(txtDuracion.Text) > 0, Val(txtDuracion.Text) - 1, 0), dtpFechaInicial.Value).ToShortDateString()

        End If
    End Sub

    Private Sub cmbTipoDocumento_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoDocumento.SelectedIndexChanged
        If lCargado Then
            TomaCveDocumento(FiltroEmpresa.Trim)
        End If

    End Sub

    ''' <summary>
    ''' Type descriptions starting with "I" or "O" start on the ingreso or alta date itself; other
    ''' types start the day after. Skipped until loading is done and an employee is shown.
    ''' </summary>
    Private Sub cmbTipoDoc_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoDoc.SelectedIndexChanged
        If lCargado AndAlso lblFechaAlta.Text <> String.Empty Then
            If Mid(cmbTipoDoc.Text.Trim, 1, 1) = "I" Or Mid(cmbTipoDoc.Text.Trim, 1, 1) = "O" Then
                If lblFechaIngreso.Text <> String.Empty Then
                    dtpFechaInicial.Value = CDate(lblFechaIngreso.Text).AddDays(0)
                Else
                    dtpFechaInicial.Value = CDate(lblFechaAlta.Text).AddDays(0)
                End If
            Else
                If lblFechaIngreso.Text <> String.Empty Then
                    dtpFechaInicial.Value = CDate(lblFechaIngreso.Text).AddDays(1)
                Else
                    dtpFechaInicial.Value = CDate(lblFechaAlta.Text).AddDays(1)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Changing company after load reloads all company-dependent data. The employee already shown
    ''' is not cleared here.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lCargado Then
            FiltraPorEmpresa()
        End If

    End Sub
    ''' <summary>
    ''' Writes one audit record using the description assembled by the caller, cut to its first 2000
    ''' characters. It records date, time, login, executable path with form name, and machine name.
    ''' A failure is shown in a message box and does not undo the operation that was logged.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim oParams As New CLS_PARAMETROS
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            oParams.Bita_Fecha = Now.Date
            oParams.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            oParams.Bita_Usuario = gUSUARIO.Login.Trim()
            oParams.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            oParams.Bita_Descripcion = _descripcionBITA
            oParams.Bita_NombrePc = Environ("COMPUTERNAME")
            oParams.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
