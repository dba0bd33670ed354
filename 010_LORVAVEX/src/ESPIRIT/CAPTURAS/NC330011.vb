' Runs the screen where a worker's employment contracts are listed, captured, marked active,
' printed and deleted. On load it clears the fields, builds the grid columns and loads the lookup
' catalogs. When a worker key leaves the key box, the worker is checked against the active-worker
' table, then LoadTrabajador_, GetContratosByTrabajador_ and GetDescripcionesDatos_ fill the
' screen in that order. A new contract goes through the capture panel: btnNuevo_Click proposes a
' start date, txtDocumento_LostFocus sets type, duration and end date, and btnGuardar_Click
' inserts the contract and reloads the grid. The fields mTRABAJADOR, fecha_alta_reingreso and
' fecha_final_contrato_activo carry the loaded worker's data between handlers, while lContinua and
' lContinua2 mute focus and grid events while code or a search dialog is working.
Imports ESPIRIT.SECURITY
Imports LORVAVEX.PROCNASA.Funciones
Imports LORVAVEX.PROCNASA.EspiritCrystalReports
Imports System.IO
Namespace ESPIRIT.CAPTURAS
Public Class NC330011
    ''' <summary>
    ''' Set only by LoadTrabajador_. GetDescripcionesDatos_, GetContratosByTrabajador_ and
    ''' btnGuardar_Click read its members, so a worker must be loaded before any of them runs.
    ''' </summary>
    Dim mTRABAJADOR As CLS_TRABAJADOR
    ''' <summary>
    ''' The catalog tables are filled once by SetCatalogosGenerales_. Later code searches them in
    ''' memory with DataTable.Select filters built from the typed keys.
    ''' </summary>
    Dim dtTRABAJADORES As DataTable
    Dim dtCOMPANIAS As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtDEPTOS As DataTable
    Dim dtPUESTOS As DataTable
    Dim dtCENTROS As DataTable
    Dim dtDOCUMENTOS As DataTable
    ''' <summary>
    ''' Holds the catalog of contract kinds, searched by CLAVE_CONTRATO, not one worker's contracts.
    ''' The methods that bind a worker's contracts declare a local of the same name, which hides
    ''' this field, so the catalog keeps its loaded rows.
    ''' </summary>
    Dim dtCONTRATOS As DataTable
    ''' <summary>
    ''' Set by GetContratosByTrabajador_ to the worker's FechaIngreso, or to FechaAlta when
    ''' FechaIngreso is empty. The start date of a "07" contract is compared with it to decide
    ''' whether btnNuevo stays enabled.
    ''' </summary>
    Dim fecha_alta_reingreso As Date
    ''' <summary>
    ''' Set to the end date of the first contract row returned for the worker, or Nothing when there
    ''' is none. btnNuevo_Click starts the next contract on the day after it.
    ''' </summary>
    Dim fecha_final_contrato_activo As Date = Nothing
    ''' <summary>
    ''' Cleared while a search dialog is open, so the LostFocus handlers that fire as focus moves to
    ''' the dialog skip validating half-typed text.
    ''' </summary>
    Dim lContinua As Boolean = True
    ''' <summary>
    ''' UnCheckDataGrid clears this flag. dgContratos_CurrentCellChanged restores it only after it
    ''' has moved the current cell itself, so the nested CurrentCellChanged raised by that move does
    ''' nothing.
    ''' </summary>
    Dim lContinua2 As Boolean = True
    Private _clave_trabajador As String = ""

    ''' <summary>
    ''' The caller can set this before showing the form. Load then puts the key in txtClave and
    ''' loads that worker as if it had been typed.
    ''' </summary>
    Public Property ClaveTrabajador() As String
        Get
            Return _clave_trabajador
        End Get
        Set(ByVal Value As String)
            _clave_trabajador = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The order matters. The catalogs must be loaded before txtClave_LostFocus runs, because it
    ''' searches dtTRABAJADORES and the other catalog tables.
    ''' </summary>
    Private Sub NC330011_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        LimpiaCampos_()
        SetTableStyle_()
        SetCatalogosGenerales_()
        If _clave_trabajador <> String.Empty Then
            txtClave.Text = _clave_trabajador
            ' Calls the validation handler directly, so a preset key goes through the same checks
            ' and loading steps as a key typed by the user.
            txtClave_LostFocus(sender, e)
            btnNuevo.Focus()
        End If

    End Sub

    Private Sub NC330011_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Enter behaves like Tab. Moving to the next control is what triggers the LostFocus
        ' validations.
        If e.KeyCode = Keys.Enter Then ProcessTabKey(True)
    End Sub

    ''' <summary>
    ''' Resets the capture panel and proposes a start date. The contract key, duration and end date
    ''' are settled later in txtDocumento_LostFocus.
    ''' </summary>
    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click

        txtDocumento.Text = ""
        lblDocumento.Text = ""
        ' Positions in the combo follow the row order of dtDOCUMENTOS, so the index picks the
        ' second document type loaded.
        cmbTipoDoc.SelectedIndex = 1
        cmbTipoDoc.Enabled = True
        txtDuracion.Visible = True
        lblFechaFinal.Visible = True
        Label14.Visible = True
        Label15.Visible = True
        ' The start date is chosen in this order: the day after the active contract ends,
        ' otherwise the day after the ingreso date, otherwise the day after the alta date. For
        ' example, if the active contract ends on the 10th, the new contract proposed starts on
        ' the 11th.
        If fecha_final_contrato_activo <> Nothing Then
            dtpFechaInicial.Value = fecha_final_contrato_activo.AddDays(1)
        Else
            ' These labels hold dd/MM/yyyy text written by LoadTrabajador_, and CDate parses that
            ' text back into a date.
            If CStr(lblFechaIngreso.Text) <> String.Empty Then
                dtpFechaInicial.Value = CDate(lblFechaIngreso.Text).AddDays(1)
            Else
                dtpFechaInicial.Value = CDate(lblFechaAlta.Text).AddDays(1)
            End If

        End If

        ' Placeholder only. For any contract key other than "07", txtDocumento_LostFocus replaces
        ' it with 28.
        txtDuracion.Text = "1"

        pnlCaptura.Visible = True
        pnlCaptura.BringToFront()
        txtDocumento.Focus()

    End Sub

    ''' <summary>
    ''' Finds the report file registered for the selected contract's key and shows it in a modal
    ''' viewer. Both the contract ID and the worker key are passed to the report as parameters.
    ''' </summary>
    Private Sub btnImprimir_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnImprimir.Click
        Dim visor As CR_VISOR = Nothing
        Try
            Dim path As String = mod_path_(System.Windows.Forms.Application.StartupPath)
            ' Grid columns 0 and 1 are ID and CLAVE_CONTRATO, because of the order in which
            ' SetTableStyle_ adds the column styles.
            Dim IdContrato As Integer = dgContratos.Item(dgContratos.CurrentRowIndex, 0)
            Dim claveContrato As String = dgContratos.Item(dgContratos.CurrentRowIndex, 1)
            Dim row_selected() As DataRow
            Dim drow As DataRow
            Dim archivo As String = ""

            ' The contract key of the selected row is matched against CLAVE_TIPO in the
            ' document-type catalog to find the report file.
            row_selected = dtDOCUMENTOS.Select("CLAVE_TIPO='" & claveContrato.Trim & "'")

            If row_selected.Length > 0 Then

                drow = row_selected(0) 'obtener el primer row seleccionado

                ' A DBNull file name becomes an empty string, which leads to the "file does not
                ' exist" message below.
                archivo = IIf(Not IsDBNull(drow("archivo")), drow("archivo"), "") 'obtener el archivo del reporte del row seleccionado.
                archivo = archivo.Trim
            End If

            ' The file name is appended to the directory returned by mod_path_, and the report is
            ' opened only if that combined path exists.
            If archivo.Trim <> String.Empty AndAlso File.Exists(path & archivo) Then
                Dim oReport As CrystalDecisions.CrystalReports.Engine.ReportDocument
                oReport = New CrystalDecisions.CrystalReports.Engine.ReportDocument
                ' OpenReportByTempCopy loads the report from a temporary copy of the file rather
                ' than from the file itself.
                oReport.Load(path & archivo, CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                oReport.SetParameterValue("@ID_CONTRATO", IdContrato)
                oReport.SetParameterValue("@CLAVE_TRABAJADOR", Me.txtClave.Text.Trim)

                visor = New CR_VISOR()
                visor.ReporteLogon(oReport)
                visor.crvVisor.ReportSource = oReport
                visor.ShowDialog(Me)
            Else
                MessageBox.Show("Archivo de contrato NO existe [" & archivo.Trim & "].", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            MessageBox.Show("btnImprimir_Click : " & ex.Message)
        Finally
            ' Runs after both a normal return and an error. visor is still Nothing when no report
            ' was shown, so nothing is disposed in that case.
            If Not visor Is Nothing Then
                visor.Dispose()
                visor = Nothing
            End If
        End Try
    End Sub

    Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtClave.GotFocus
        sbpMensaje.Text = "<F4>Busqueda por Nombre"
    End Sub

    Private Sub txtClave_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtClave.KeyDown
        ' F4 and a double click open the same name search. lContinua is false while the dialog is
        ' up, so the key box's LostFocus does not validate in the meantime.
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaTrabajadoresByNombre_()
            lContinua = True
        End If
    End Sub

    Private Sub txtClave_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles txtClave.DoubleClick
        lContinua = False
        ayudaTrabajadoresByNombre_()
        lContinua = True
    End Sub

    Private Sub txtClave_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtClave.LostFocus

        Try
            ' A key chosen in the search dialog is validated the next time the box loses focus
            ' with lContinua set to True.
            If lContinua = True Then
                If txtClave.Text.Trim <> String.Empty Then

                    sbpMensaje.Text = ""
                    ' Only workers returned by GetTrabajadoresActivos are accepted. The trimmed
                    ' key is compared exactly.
                    If (dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & txtClave.Text.Trim & "'").Length > 0) Then

                        'cargar datos
                        LoadTrabajador_(txtClave.Text.Trim)

                        'cargar los contratos del trabajador
                        GetContratosByTrabajador_(txtClave.Text.Trim)

                        'obtener las descripciones de los datos cargados
                        GetDescripcionesDatos_()

                    Else

                        ' On an unknown key the box is cleared, focus is returned to it, and the
                        ' contract buttons are disabled until a valid worker is loaded.
                        MessageBox.Show("Clave del Trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        txtClave.Text = ""
                        txtClave.Focus()
                        btnNuevo.Enabled = False
                        btnImprimir.Enabled = False
                        btnBorrar.Enabled = False

                    End If
                    ' If the box was checked, unchecking it raises CheckedChanged, and
                    ' GetContratosALL_ then reloads the grid with the current contracts only.
                    chkDetalle.Checked = False
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_LostFocus : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reacts when the user moves to column 9 (estatus) of a row not yet marked active. It clears
    ''' every other mark, marks this row, saves the change, and decides again whether a new contract
    ''' may be added.
    ''' </summary>
    Private Sub dgContratos_CurrentCellChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dgContratos.CurrentCellChanged
        Dim Column As DataGridCell

        If lContinua2 = True Then

            ' The current cell is later moved to column 0 of the same row, which takes the cursor
            ' off the checkbox column.
            Column.RowNumber = dgContratos.CurrentRowIndex
            'fila seleccionada
            Column.ColumnNumber = 0
            Dim IdContrato As Integer
            If (dgContratos.CurrentCell.ColumnNumber = 9) And (dgContratos.Item(Column.RowNumber, 9) <> True) Then

                ' Returns the ID of the last row that was checked before this change, or 0 if none
                ' was, and sets lContinua2 to False.
                Dim count As Integer = UnCheckDataGrid()
                dgContratos.Item(Column.RowNumber, 9) = True '[x]
                IdContrato = dgContratos.Item(dgContratos.CurrentRowIndex, 0)
                ' Sends the worker key, the previously active contract ID and the newly active
                ' contract ID.
                CLS_CONTRATOS.ActualizaEstatusContratos(txtClave.Text.Trim, count, IdContrato)
                If dgContratos.Item(Column.RowNumber, 1) = "07" Then 'es contrato de reingreso
                    'el alta o el reingreso que la fecha de alta del reingreso sea mayor o igual al ultimo contrato activo
                    If dgContratos.Item(Column.RowNumber, 10) >= fecha_alta_reingreso Then
                        btnNuevo.Enabled = False
                    Else
                        btnNuevo.Enabled = True
                    End If
                Else
                    btnNuevo.Enabled = True
                End If
            End If

            ' Assigning CurrentCell raises this event again. Because lContinua2 is False while a
            ' checkbox change is being handled, that nested call does nothing.
            dgContratos.CurrentCell = Column
            dgContratos.Select(Column.RowNumber)

            lContinua2 = True
        End If
    End Sub

    ''' <summary>
    ''' Loads every lookup table once. The document-type combo is bound to dtDOCUMENTOS and
    ''' preselects the key "01".
    ''' </summary>
    Private Sub SetCatalogosGenerales_()
        dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresActivos()
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompanias()
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursales()
        dtDEPTOS = CLS_CATALOGOS.GetCatalogoDepartamentos()
        dtPUESTOS = CLS_CATALOGOS.GetCatalogoPuestos()
        dtCENTROS = CLS_CATALOGOS.GetCatalogoCentrosCosto()

        dtDOCUMENTOS = CLS_CATALOGOS.GetCatalogoTipoDocumentos()
        cmbTipoDoc.DataSource = dtDOCUMENTOS
        cmbTipoDoc.DisplayMember = "descripcion"
        cmbTipoDoc.ValueMember = "CLAVE_TIPO"
        cmbTipoDoc.SelectedValue = "01"
        dtCONTRATOS = CLS_CONTRATOS.GetCatalogoDeContratos()
        Dim ncont As Integer
        If Not dtCONTRATOS Is Nothing Then ncont = dtCONTRATOS.Rows.Count
        lblDocumento.Text = ""

    End Sub

    ''' <summary>
    ''' Looks up the name for each of the worker's keys in its catalog. When a key has no match,
    ''' that label keeps whatever text it held before. The center and position keys are not trimmed
    ''' before matching.
    ''' </summary>
    Private Sub GetDescripcionesDatos_() 'Get : Obtener
        Try
            Dim row As DataRow()
            'datos de la compañia
            row = dtCOMPANIAS.Select("CLAVE_COMPANIA='" & mTRABAJADOR.ClaveCompania.Trim & "'")
            If row.Length > 0 Then lblNombreCompania.Text = row(0)("nombre_compania")

            'datos de la sucursal
            row = dtSUCURSALES.Select("CLAVE_SUCURSAL='" & mTRABAJADOR.ClaveSucursal.Trim & "'")
            If row.Length > 0 Then lblNombreSucursal.Text = row(0)("nombre_sucursal")

            'datos del centro de costo
            row = dtCENTROS.Select("CLAVE_CENTRO='" & mTRABAJADOR.ClaveCentroDeCosto & "'")
            If row.Length > 0 Then lblNombreCentro.Text = row(0)("nombre_centro")

            'datos del departamento
            row = dtDEPTOS.Select("CLAVE_DEPTO='" & mTRABAJADOR.ClaveDepartamento.Trim & "'")
            If row.Length > 0 Then lblNombreDepto.Text = row(0)("nombre_depto")

            'datos del puesto
            row = dtPUESTOS.Select("CLAVE_PUESTO='" & mTRABAJADOR.ClavePuesto & "'")
            If row.Length > 0 Then lblNombrePuesto.Text = row(0)("nombre_puesto")

        Catch ex As Exception
            MessageBox.Show("GetDescripcionesDatos_ : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the screen to its state with no worker loaded. The grid is unbound and disabled
    ''' until GetContratosByTrabajador_ binds it again.
    ''' </summary>
    Private Sub LimpiaCampos_()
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

        txtDocumento.Text = ""
        lblDocumento.Text = ""
        dtpFechaInicial.Value = DateTime.Now
        txtDuracion.Text = "1"
        dgContratos.Enabled = False
        dgContratos.DataSource = Nothing

    End Sub

    ''' <summary>
    ''' Fills mTRABAJADOR from the basic record, then calls GetTrabajadorDatosRh on the same object
    ''' before any of its fields are shown.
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

                ' When there is no alta date, the ingreso date is shown as the alta date and the
                ' ingreso label is blanked. btnNuevo_Click's fallback then uses that date through
                ' lblFechaAlta.
                If .FechaIngreso <> Nothing Then lblFechaIngreso.Text = Format(.FechaIngreso, "dd/MM/yyyy")
                If Not .FechaAlta = Nothing Then
                    lblFechaAlta.Text = Format(.FechaAlta, "dd/MM/yyyy")
                Else
                    lblFechaAlta.Text = Format(.FechaIngreso, "dd/MM/yyyy")
                    lblFechaIngreso.Text = ""
                End If

                lblCalle.Text = .Calle.Trim
                lblNumero.Text = .Numero.Trim
                lblPoblacion.Text = .Poblacion.Trim
                lblEstado.Text = .Estado.Trim
                ' Postal codes are zero-padded to five digits, so 4510 becomes "04510". A value of
                ' 0 or less leaves the label empty.
                lblCp.Text = IIf(.CP > 0, .CP.ToString("00000"), "")

                'cargar la foto
                picFoto.Image = .GetFotografia()
            End With
        Catch ex As Exception
            MessageBox.Show("LoadTrabajador_ : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Binds the worker's current contracts to the grid and records the worker's return date and
    ''' the active contract's end date. It also enables or disables btnNuevo, btnImprimir and
    ''' btnBorrar. The first returned row is treated as the active contract.
    ''' </summary>
    Private Sub GetContratosByTrabajador_(ByVal ClaveTrabajador As String)
        Dim dtCONTRATOS As DataTable = CLS_CONTRATOS.GetContratosByTrabajador(ClaveTrabajador)

        ' Turning off AllowNew keeps the grid from showing an empty row for appending.
        dtCONTRATOS.DefaultView.AllowNew = False
        dgContratos.Enabled = True
        dgContratos.DataSource = dtCONTRATOS

        With mTRABAJADOR
            If .FechaIngreso <> Nothing Then
                fecha_alta_reingreso = .FechaIngreso
            Else
                fecha_alta_reingreso = .FechaAlta
            End If
        End With

        If dtCONTRATOS.Rows.Count > 0 Then
            ' Uses the same rule as the grid handler. If the first contract is a "07" starting on
            ' or after fecha_alta_reingreso, no new contract can be added.
            If dtCONTRATOS.Rows(0)("CLAVE_CONTRATO").TRIM = "07" Then 'reingreso
                'el alta o el reingreso que la fecha de alta del reingreso sea mayor o igual al ultimo contrato activo
                If dtCONTRATOS.Rows(0)("fecha_inicial") >= fecha_alta_reingreso Then
                    btnNuevo.Enabled = False
                Else
                    btnNuevo.Enabled = True
                End If
            Else
                btnNuevo.Enabled = True
            End If
            ' Selects the first row, so printing and deleting act on it until the user picks
            ' another row.
            dgContratos.Select(0)
            btnImprimir.Enabled = True
            btnBorrar.Enabled = True
            fecha_final_contrato_activo = dtCONTRATOS.Rows(0)("fecha_final")
        Else
            btnNuevo.Enabled = True
            btnImprimir.Enabled = False
            btnBorrar.Enabled = False
            fecha_final_contrato_activo = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Builds the grid's column styles. Their order fixes the indexes used elsewhere: 0 ID, 1
    ''' CLAVE_CONTRATO, 9 estatus, 10 fecha_inicial.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            With tsContratos

                Dim texto As DataGridTextBoxColumn

                texto = New DataGridTextBoxColumn
                With texto
                    .MappingName = "ID"
                    .HeaderText = "Id"
                    .Alignment = HorizontalAlignment.Left
                    ' A width of 0 hides the column while its value stays readable through
                    ' dgContratos.Item.
                    .Width = 0
                    .NullText = ""
                End With
                .GridColumnStyles.Add(texto)

                texto = New DataGridTextBoxColumn
                With texto
                    .MappingName = "CLAVE_CONTRATO"
                    .HeaderText = "Doc."
                    .Alignment = HorizontalAlignment.Left
                    .Width = 40
                    .NullText = ""
                End With
                .GridColumnStyles.Add(texto)

                texto = New DataGridTextBoxColumn
                With texto
                    .MappingName = "desc_contrato"
                    .HeaderText = "Contrato"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 265
                    .NullText = ""
                End With
                .GridColumnStyles.Add(texto)

                texto = New DataGridTextBoxColumn
                With texto
                    .MappingName = "fecha_ingreso"
                    .HeaderText = "F. Inicio"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 80
                    .NullText = ""
                    .Format = "dd/MM/yyyy"
                End With
                .GridColumnStyles.Add(texto)

                texto = New DataGridTextBoxColumn
                With texto
                    .MappingName = "duracion"
                    .HeaderText = "Duración"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 60
                    .NullText = "0"
                End With
                .GridColumnStyles.Add(texto)

                texto = New DataGridTextBoxColumn
                With texto
                    .MappingName = "fecha_final"
                    .HeaderText = "F. Final"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 80
                    .NullText = ""
                End With
                .GridColumnStyles.Add(texto)

                texto = New DataGridTextBoxColumn
                With texto
                    .MappingName = "desc_tipo_doc"
                    .HeaderText = "Documento"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 90
                    .NullText = ""
                End With
                .GridColumnStyles.Add(texto)

                texto = New DataGridTextBoxColumn
                With texto
                    .MappingName = "transcurridos"
                    .HeaderText = "D. Trans."
                    .Alignment = HorizontalAlignment.Right
                    .Width = 60
                    .NullText = "0"
                End With
                .GridColumnStyles.Add(texto)

                texto = New DataGridTextBoxColumn
                With texto
                    .MappingName = "faltan"
                    .HeaderText = "Por Trans."
                    .Alignment = HorizontalAlignment.Right
                    .Width = 70
                    .NullText = "0"
                End With
                .GridColumnStyles.Add(texto)

                Dim chk As New DataGridBoolColumn

                With chk
                    .MappingName = "estatus"
                    .HeaderText = "Activo"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 50
                    .NullValue = False
                End With
                .GridColumnStyles.Add(chk)

                'oculto
                texto = New DataGridTextBoxColumn
                With texto
                    .MappingName = "fecha_inicial"
                    .HeaderText = ""
                    .Alignment = HorizontalAlignment.Center
                    .Width = 0
                    .NullText = ""
                End With
                .GridColumnStyles.Add(texto)

                ' Users cannot edit cells directly. Only code writes the estatus column, through
                ' dgContratos.Item.
                .ReadOnly = True
                .AllowSorting = False
                .RowHeadersVisible = False

            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the worker search keyed by CLAVE_TRABAJADOR, with the typed text as the starting
    ''' filter. Setting focus afterwards returns the cursor to the key box.
    ''' </summary>
    Private Sub ayudaTrabajadoresByClave_()
        Try

            Dim elrow As DataRow = ayudaF4x_(dtTRABAJADORES, txtClave.Text.Trim, "Catalogo trabajadores", "CLAVE_TRABAJADOR", "Clave", "nombre_completo", "Nombre", "", "", "", "")
            If Not elrow Is Nothing Then
                txtClave.Text = Trim(elrow("CLAVE_TRABAJADOR"))
                txtClave.Focus()
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancelar.Click
        pnlCaptura.Visible = False
        pnlCaptura.SendToBack()

    End Sub

    ''' <summary>
    ''' Builds and inserts a contract from the capture panel. A "07" contract gets the same start
    ''' and end date, a duration of 0, and disables btnNuevo. Any other contract takes its end date
    ''' from lblFechaFinal and its duration from txtDuracion.
    ''' </summary>
    Private Sub btnGuardar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnGuardar.Click
        Try
            Dim mCONTRATO As New CLS_CONTRATOS
            If txtDocumento.Text.Trim = "07" Then
                With mCONTRATO
                    .ClaveTrabajador = mTRABAJADOR.Clave
                    .ClaveContrato = txtDocumento.Text
                    .TipoDocumento = cmbTipoDoc.SelectedValue
                    .FechaInicial = dtpFechaInicial.Value
                    .FechaFinal = dtpFechaInicial.Value
                    .Duracion = 0
                End With
                btnNuevo.Enabled = False

            Else

                With mCONTRATO
                    .ClaveTrabajador = mTRABAJADOR.Clave
                    .ClaveContrato = txtDocumento.Text
                    .TipoDocumento = cmbTipoDoc.SelectedValue
                    .FechaInicial = dtpFechaInicial.Value
                    ' The label holds a short-date string, which is converted to a date when
                    ' assigned.
                    .FechaFinal = lblFechaFinal.Text
                    ' CDbl followed by CInt rounds to the nearest whole number, with halves going
                    ' to the even number: "28.6" becomes 29 and "28.5" becomes 28.
                    .Duracion = CInt(CDbl(txtDuracion.Text))
                End With
                btnNuevo.Enabled = True

            End If

            mCONTRATO.Insert()
            MessageBox.Show("Contrato Registrado ", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)

            pnlCaptura.Visible = False
            pnlCaptura.SendToBack()

            chkDetalle.Checked = False
            ' The detail box is reset first, so the grid reloaded here shows current contracts
            ' only and btnNuevo is evaluated again from the refreshed data.
            GetContratosByTrabajador_(mTRABAJADOR.Clave.Trim)

        Catch ex As Exception
            MessageBox.Show("btnGuardar_Click : " & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' F4 and a double click both open the contract search while lContinua is False, so validation
    ''' waits until focus leaves the box normally.
    ''' </summary>
    Private Sub txtDocumento_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtDocumento.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaContratos_()
            lContinua = True
        End If

    End Sub

    Private Sub txtDocumento_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles txtDocumento.DoubleClick
        lContinua = False
        ayudaContratos_()
        lContinua = True

    End Sub

    ''' <summary>
    ''' Validates the contract key against the contract catalog and sets up the panel. "07" locks
    ''' the document type and hides the duration and end date. Every other key shows the duration
    ''' and end date, with a duration of 28 days.
    ''' </summary>
    Private Sub txtDocumento_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtDocumento.LostFocus
        Try
            Dim elRow() As DataRow
            If lContinua = True Then

                sbpMensaje.Text = ""

                If txtDocumento.Text.Trim <> String.Empty Then
                    'buscar contrato por clave
                    elRow = dtCONTRATOS.Select("CLAVE_CONTRATO='" & txtDocumento.Text.Trim & "'")
                    If elRow.Length > 0 Then
                        'contrato existe
                        txtDocumento.Text = Trim(elRow(0)("CLAVE_CONTRATO"))
                        lblDocumento.Text = Trim(elRow(0)("descripcion"))

                        If txtDocumento.Text.Trim = "07" Then
                            ' The combo index depends on row order. "07" selects the third
                            ' document type, "01" the first and "02" the second, and other keys
                            ' leave the selection as it is.
                            cmbTipoDoc.SelectedIndex = 2
                            cmbTipoDoc.Enabled = False
                            txtDuracion.Visible = False
                            lblFechaFinal.Visible = False
                            Label14.Visible = False
                            Label15.Visible = False
                        Else
                            If txtDocumento.Text.Trim = "01" Then
                                cmbTipoDoc.SelectedIndex = 0
                                dtpFechaInicial.Value = dtpFechaInicial.Value.AddDays(-1)
                            ElseIf txtDocumento.Text.Trim = "02" Then
                                cmbTipoDoc.SelectedIndex = 1
                            End If

                            cmbTipoDoc.Enabled = True
                            txtDuracion.Visible = True
                            txtDuracion.Text = 28
                            ' The start day counts as the first day, so the end date is start +
                            ' duration − 1. For example, a 28-day contract starting on the 1st
                            ' ends on the 28th. A duration of 0 or less makes the end date equal
                            ' the start date.
                            lblFechaFinal.Text = DateAdd(DateInterval.Day, IIf(Val(txtDuracion.Text) > 0, Val(txtDuracion.Text) - 1, 0), dtpFechaInicial.Value).ToShortDateString
                            lblFechaFinal.Visible = True
                            Label14.Visible = True
                            Label15.Visible = True

                        End If
                    Else
                        MessageBox.Show("Clave de contrato no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        txtDocumento.Text = ""
                        txtDocumento.Focus()
                    End If

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtDocumento_LostFocus : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Search over the contract catalog by description. It only writes the key into the box, and
    ''' txtDocumento_LostFocus validates it later.
    ''' </summary>
    Private Sub ayudaContratos_()
        Dim elrow As DataRow
        elrow = ayudaF4x_(dtCONTRATOS, txtDocumento.Text.Trim, "Catálogo de Contratos", "descripcion", "Descripcion", "CLAVE_CONTRATO", "Clave", "", "", "", "")
        If Not elrow Is Nothing Then
            txtDocumento.Text = Trim(elrow("CLAVE_CONTRATO"))
        End If
    End Sub
    ''' <summary>
    ''' Clears the worker and disables the contract buttons, ready for the next key.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAceptar.Click

        LimpiaCampos_()
        btnImprimir.Enabled = False
        btnBorrar.Enabled = False
        btnNuevo.Enabled = False
        chkDetalle.Checked = False
        txtClave.Focus()

    End Sub


    ''' <summary>
    ''' Keeps the end date in step with the start date, using the formula from
    ''' txtDocumento_LostFocus.
    ''' </summary>
    Private Sub dtpFechaInicial_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dtpFechaInicial.ValueChanged
        lblFechaFinal.Text = DateAdd(DateInterval.Day, IIf(Val(txtDuracion.Text) > 0, Val(txtDuracion.Text) - 1, 0), dtpFechaInicial.Value).ToShortDateString
    End Sub

    ''' <summary>
    ''' After confirmation, deletes the selected contract by its ID, has the statuses recalculated,
    ''' and reloads the grid. The active contract's end date is then re-read from the full contract
    ''' list.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBorrar.Click

        If MessageBox.Show("¿Desea borrar este Contrato?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Try
                Dim IdContrato As Integer = dgContratos.Item(dgContratos.CurrentRowIndex, 0)
                Dim claveContrato As String = dgContratos.Item(dgContratos.CurrentRowIndex, 1)

                Dim myContratos As New CLS_CONTRATOS
                myContratos.Id = IdContrato
                myContratos.Delete()
                ' Deleting a "07" contract enables btnNuevo again if it was disabled.
                If claveContrato = "07" And btnNuevo.Enabled = False Then
                    btnNuevo.Enabled = True
                End If
                CLS_CONTRATOS.ActualizaEstatusAfterDelete(txtClave.Text.Trim)

                GetContratosByTrabajador_(txtClave.Text.Trim)

                chkDetalle.Checked = False
                Dim dtCONTRATOS As DataTable
                ' This value overrides the one GetContratosByTrabajador_ just set, because it
                ' comes from the list of all the worker's contracts.
                dtCONTRATOS = CLS_CONTRATOS.GetContratosByTrabajadorAll(txtClave.Text.Trim)
                If dtCONTRATOS.Rows.Count > 0 Then
                    fecha_final_contrato_activo = dtCONTRATOS.Rows(0)("fecha_final")
                Else
                    fecha_final_contrato_activo = Nothing
                End If
                Exit Sub
            Catch ex As Exception
                MessageBox.Show("btnBorrar_Click : " & ex.Message)
            End Try

        End If

    End Sub

    Private Sub txtDuracion_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtDuracion.LostFocus
        ' Val returns 0 for non-numeric text, so "abc" or "0" becomes 1, which makes the end date
        ' equal the start date.
        If Val(txtDuracion.Text) <= 0 Then txtDuracion.Text = 1
        lblFechaFinal.Text = DateAdd(DateInterval.Day, IIf(Val(txtDuracion.Text) > 0, Val(txtDuracion.Text) - 1, 0), dtpFechaInicial.Value).ToShortDateString

    End Sub

    ''' <summary>
    ''' Switches the grid between all of the worker's contracts and the current ones.
    ''' </summary>
    Private Sub chkDetalle_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkDetalle.CheckedChanged
        GetContratosALL_()
    End Sub

    ''' <summary>
    ''' Rebinds the grid from either list and sets btnImprimir and btnBorrar. Unlike
    ''' GetContratosByTrabajador_, it leaves btnNuevo and the date fields unchanged and returns no
    ''' value.
    ''' </summary>
    Public Function GetContratosALL_() As Object
        Dim dtCONTRATOS As DataTable

        If chkDetalle.Checked = True Then
            dtCONTRATOS = CLS_CONTRATOS.GetContratosByTrabajadorAll(txtClave.Text.Trim)
            dtCONTRATOS.DefaultView.AllowNew = False
        Else
            'cargar los contratos del trabajador
            dtCONTRATOS = CLS_CONTRATOS.GetContratosByTrabajador(txtClave.Text.Trim)
            dtCONTRATOS.DefaultView.AllowNew = False
        End If

        dgContratos.Enabled = True
        dgContratos.DataSource = dtCONTRATOS

        If dtCONTRATOS.Rows.Count > 0 Then
            dgContratos.Select(0)
            btnImprimir.Enabled = True
            btnBorrar.Enabled = True
        Else
            btnImprimir.Enabled = False
            btnBorrar.Enabled = False
        End If

    End Function

    ''' <summary>
    ''' Clears every checked estatus cell among the first VisibleRowCount rows and returns the ID of
    ''' the last one it cleared, or 0 if none was checked. It leaves lContinua2 False, and the
    ''' caller must set it back.
    ''' </summary>
    Public Function UnCheckDataGrid() As Integer
        Dim count As Integer

        lContinua2 = False

        For count = 0 To dgContratos.VisibleRowCount - 1
            If dgContratos.Item(count, 9) = True Then
                dgContratos.Item(count, 9) = False

                UnCheckDataGrid = dgContratos.Item(count, 0)
            End If
        Next
    End Function

    ''' <summary>
    ''' Worker search by name with an empty starting filter. The chosen key is loaded only when
    ''' txtClave next loses focus with lContinua set to True.
    ''' </summary>
    Private Sub ayudaTrabajadoresByNombre_()
        Try
            Dim elrow As DataRow = ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            If Not elrow Is Nothing Then
                txtClave.Text = Trim(elrow("CLAVE_TRABAJADOR"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub


End Class
End Namespace
