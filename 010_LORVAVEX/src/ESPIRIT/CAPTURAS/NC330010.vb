' Looks up an active worker by key, shows their personal and HR data with names taken from cached
' catalogs, and manages that worker's contracts in a grid: add, delete, print and choose the
' active one. Catalog tables are loaded once at form load and then searched in memory with
' DataTable.Select, both to validate typed keys and to turn keys into names. Leaving the worker
' key field runs LoadTrabajador_, then GetContratosByTrabajador_ and then GetDescripcionesDatos_,
' in that order, because the last two read mTRABAJADOR. The flag lContinua turns off LostFocus
' validation while an F4 search dialog is open. The flag lContinua2 keeps the grid's
' CurrentCellChanged handler from running again while it rewrites check cells. The fields
' fecha_alta_reingreso and fecha_final_contrato_activo are set whenever contracts load; they
' decide whether Nuevo is enabled and which start date a new contract gets.
Option Strict Off
Option Explicit On 

Imports System.Data.SqlClient
Imports System.Math
Imports LORVAVEX.PROCNASA

Namespace ESPIRIT.CAPTURAS
Public Class NC330010
    Inherits System.Windows.Forms.Form

#Region " Variables Globales "
    ''' <summary>
    ''' Worker now on screen. LoadTrabajador_ replaces it, and GetContratosByTrabajador_,
    ''' GetDescripcionesDatos_ and btnGuardar_Click read it, so those only work after a valid key
    ''' has been loaded.
    ''' </summary>
    Private mTRABAJADOR As CLS_TRABAJADOR
    ''' <summary>
    ''' Active workers, loaded once at form load. Serves both to check typed keys and as the list
    ''' for the name search.
    ''' </summary>
    Private dtTRABAJADORES As DataTable
    Private dtCOMPANIAS As DataTable
    Private dtSUCURSALES As DataTable
    Private dtDEPTOS As DataTable
    Private dtPUESTOS As DataTable
    Private dtCENTROS As DataTable
    Private dtDOCUMENTOS As DataTable
    ''' <summary>
    ''' Catalog of contract kinds, not the worker's own contracts. Checks the document key typed in
    ''' the capture panel and feeds its F4 search.
    ''' </summary>
    Private dtCONTRATOS As DataTable
    ''' <summary>
    ''' Worker's FechaIngreso, or FechaAlta when FechaIngreso is empty. A code 07 contract that
    ''' starts on or after this date disables Nuevo.
    ''' </summary>
    Private fecha_alta_reingreso As Date
    ''' <summary>
    ''' End date of the first contract row for the worker, or Nothing when there are none. In VB a
    ''' Date set to Nothing holds Date.MinValue, which is what the later "&lt;&gt; Nothing" tests
    ''' compare against.
    ''' </summary>
    Private fecha_final_contrato_activo As Date = Nothing
    ''' <summary>
    ''' Set to False while a search dialog is open. Opening the dialog takes focus away from the
    ''' field, and this flag makes the LostFocus handlers skip validation of a half-typed key.
    ''' </summary>
    Private lContinua As Boolean = True
    ''' <summary>
    ''' Set to False by UnCheckDataGrid and set back to True at the end of
    ''' dgContratos_CurrentCellChanged. This blocks that handler's logic from running again when it
    ''' moves the current cell itself.
    ''' </summary>
    Private lContinua2 As Boolean = True
    Private _clave_trabajador As String = ""
#End Region

#Region " Propiedades "
    ''' <summary>
    ''' Optional worker key the caller can set before showing the form. When it is not empty, Load
    ''' fills txtClave and runs the full lookup with no user input.
    ''' </summary>
    Public Property ClaveTrabajador() As String
        Get
            Return _clave_trabajador
        End Get
        Set(ByVal Value As String)
            _clave_trabajador = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Fields are cleared and grid styles built before the catalogs load. The automatic lookup
    ''' below needs dtTRABAJADORES already filled.
    ''' </summary>
    Private Sub NC330010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LimpiaCampos_()
        SetTableStyle_()
        SetCatalogosGenerales_()
        If _clave_trabajador <> String.Empty Then
            txtClave.Text = _clave_trabajador
            ' Calls the LostFocus handler directly, so the preset key goes through the same
            ' validation and loading path as a key the user typed.
            txtClave_LostFocus(sender, e)
            btnNuevo.Focus()
        End If
    End Sub

    Private Sub NC330010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter behaves like Tab and moves to the next control in tab order. Leaving a field this
        ' way also fires that field's LostFocus validation.
        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Opens the capture panel with defaults for a new contract: type index 1, duration 1, and the
    ''' duration and end-date controls visible.
    ''' </summary>
    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        txtDocumento.Text = ""
        lblDocumento.Text = ""
        cmbTipoDoc.SelectedIndex = 1 ' Reingreso
        cmbTipoDoc.Enabled = True
        txtDuracion.Visible = True
        lblFechaFinal.Visible = True
        Label14.Visible = True
        Label15.Visible = True
        ' Start date is chosen in this order: the day after the active contract ends, else the day
        ' after lblFechaIngreso, else the day after lblFechaAlta. For example, an active contract
        ' ending 31/01 gives a start of 01/02.
        If fecha_final_contrato_activo <> Nothing Then
            dtpFechaInicial.Value = fecha_final_contrato_activo.AddDays(1)
        ElseIf lblFechaIngreso.Text <> String.Empty Then
            ' CDate parses the dd/MM/yyyy text that LoadTrabajador_ wrote, using the current
            ' culture.
            dtpFechaInicial.Value = CDate(lblFechaIngreso.Text).AddDays(1) ' Reingreso
        Else
            dtpFechaInicial.Value = CDate(lblFechaAlta.Text).AddDays(1)
        End If
        txtDuracion.Text = "1"
        pnlCaptura.Visible = True
        pnlCaptura.BringToFront()
        txtDocumento.Focus()
    End Sub

    ''' <summary>
    ''' Prints the contract in the selected grid row. The document code picks the report class, and
    ''' the row's ID and the worker key are passed as report parameters.
    ''' </summary>
    Private Sub btnImprimir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImprimir.Click
        Dim Ruta_app_str As String
        Dim ID_contrato As Integer
        Dim tipo_documento As String
        Dim RPT As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim VISOR As New CR_VISOR

        Try
            Ruta_app_str = Application.StartupPath & "\reportes\"

            'Se llama a cada reporte segun el documento que es.

            'Load de parametros
            gPARAMS02.LoadParametrosByTrabajador(txtClave.Text.Trim, lblClaveCompania.Text.Trim)

            ' Column 0 is the hidden ID and column 1 the document code, in the order
            ' SetTableStyle_ adds the column styles.
            ID_contrato = CType(dgContratos.Item(dgContratos.CurrentRowIndex, 0), Integer)
            tipo_documento = CType(dgContratos.Item(dgContratos.CurrentRowIndex, 1), String)

            ' Codes 01 and 02 share one report layout, and code 07 uses a different one.
            If tipo_documento = "01" Or tipo_documento = "02" Then
                RPT = New RPT_CONTRATO_ALTA
            ElseIf tipo_documento = "07" Then
                RPT = New RPT_CONTRATO_PLANTA
            End If

            ' The viewer's logon is applied to the report before its parameters are set and before
            ' it is attached to the viewer.
            VISOR.ReporteLogon(RPT)

            RPT.SetParameterValue("@ID_CONTRATO", ID_contrato)
            RPT.SetParameterValue("@CLAVE_TRABAJADOR", txtClave.Text.Trim)

            VISOR.crvVisor.ReportSource = RPT
            VISOR.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("btnImprimir_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Status bar hint telling the user that F4 searches by name from this field.
    ''' </summary>
    Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus
        sbpMensaje.Text = "<F4>Busqueda por Nombre"
    End Sub

    ''' <summary>
    ''' F4 opens the name search. lContinua is cleared around the call so the LostFocus fired when
    ''' the dialog takes focus does nothing.
    ''' </summary>
    Private Sub txtClave_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaTrabajadoresByNombre_()
            lContinua = True
        End If
    End Sub

    ''' <summary>
    ''' A double-click opens the same name search as F4, with the same lContinua guard.
    ''' </summary>
    Private Sub txtClave_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.DoubleClick
        lContinua = False
        ayudaTrabajadoresByNombre_()
        lContinua = True
    End Sub

    ''' <summary>
    ''' Checks the typed key exactly after trimming. On a match it loads the worker, the contracts
    ''' and the catalog names. On a miss it clears the key, returns focus to it and disables the
    ''' three action buttons.
    ''' </summary>
    Private Sub txtClave_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.LostFocus
        Try
            If lContinua AndAlso txtClave.Text.Trim <> String.Empty Then

                Dim r_s As DataRow()

                sbpMensaje.Text = ""

                r_s = dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & txtClave.Text.Trim & "'")

                If r_s.Length > 0 Then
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
                ' Clearing the detail box fires CheckedChanged only if it was checked. In that
                ' case the grid is rebound to the default contract list.
                chkDetalle.Checked = False
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_LostFocus : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reacts only when the user clicks the Activo column, index 9, of an unchecked row. It moves
    ''' the check to that row, saves the change and checks Nuevo again. After that the cursor is
    ''' always set back to column 0 of the current row.
    ''' </summary>
    Private Sub dgContratos_CurrentCellChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgContratos.CurrentCellChanged
        Dim aux_id As Integer
        Dim aux_cell As DataGridCell

        If lContinua2 Then
            aux_cell.RowNumber = dgContratos.CurrentRowIndex
            aux_cell.ColumnNumber = 0

            ' Column 9 is the estatus bool column from SetTableStyle_. Clicking a row that is
            ' already checked changes nothing.
            If dgContratos.CurrentCell.ColumnNumber = 9 And dgContratos(aux_cell.RowNumber, 9) <> True Then
                Dim aux_row As Integer
                ' UnCheckDataGrid returns the ID it unchecked, or 0, and leaves lContinua2 False.
                ' Because of that, the CurrentCell assignment further down does not rerun this
                ' block.
                aux_row = UnCheckDataGrid()
                dgContratos(aux_cell.RowNumber, 9) = True
                aux_id = dgContratos.Item(dgContratos.CurrentRowIndex, 0)

                ' Sends the worker key, the ID that was active before and the ID of the newly
                ' checked row, so the stored active status matches the grid.
                CLS_CONTRATOS.ActualizaEstatusContratos(txtClave.Text.Trim, aux_row, aux_id)

                ' Ver si se permite si es planta dictaminada
                If dgContratos(aux_cell.RowNumber, 1) = "07" Then
                    ' Column 10 is the hidden fecha_inicial. This is the same rule
                    ' GetContratosByTrabajador_ applies to the first row: a 07 contract that
                    ' starts on or after fecha_alta_reingreso blocks new contracts.
                    If dgContratos(aux_cell.RowNumber, 10) >= fecha_alta_reingreso Then
                        btnNuevo.Enabled = False
                    Else
                        btnNuevo.Enabled = True
                    End If
                Else
                    btnNuevo.Enabled = True
                End If
            End If

            ' Moving the cursor back to column 0 takes it off the check column. A later click on
            ' Activo is then a real cell change and raises this event again.
            dgContratos.CurrentCell = aux_cell
            dgContratos.Select(aux_cell.RowNumber)
            lContinua2 = True
        End If
    End Sub

    ''' <summary>
    ''' Loads every catalog once per form instance. Nothing is reloaded later, so catalog changes
    ''' made elsewhere show only when the form is reopened.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()
        dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresActivos()

        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompanias()
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursales()
        dtDEPTOS = CLS_CATALOGOS.GetCatalogoDepartamentos()
        dtPUESTOS = CLS_CATALOGOS.GetCatalogoPuestos()
        dtCENTROS = CLS_CATALOGOS.GetCatalogoCentrosCosto()
        dtDOCUMENTOS = CLS_CATALOGOS.GetCatalogoTipoDocumentos()

        ' The combo is bound by CLAVE_TIPO. Other methods select it by position (SelectedIndex 0,
        ' 1 and 2), so those positions follow the row order of the catalog.
        With cmbTipoDoc
            .DataSource = dtDOCUMENTOS
            .DisplayMember = "descripcion"
            .ValueMember = "CLAVE_TIPO"
            .SelectedValue = "01"
        End With

        ' Catalog used by txtDocumento validation and by ayudaContratos_.
        dtCONTRATOS = CLS_CONTRATOS.GetCatalogoDeContratos
        If Not dtCONTRATOS Is Nothing Then
            Dim aux_int As Integer = dtCONTRATOS.Rows.Count
        End If

        lblDocumento.Text = ""
    End Sub

    ''' <summary>
    ''' Fills the name labels by looking up mTRABAJADOR's keys in the cached catalogs. If a key is
    ''' not found, the label keeps whatever text it already had.
    ''' </summary>
    Private Sub GetDescripcionesDatos_()
        Try
            Dim r_s As DataRow()

            r_s = dtCOMPANIAS.Select("CLAVE_COMPANIA='" & mTRABAJADOR.ClaveCompania.Trim & "'")
            If r_s.Length > 0 Then
                lblNombreCompania.Text = r_s(0)("nombre_compania")
            End If

            r_s = dtSUCURSALES.Select("CLAVE_SUCURSAL='" & mTRABAJADOR.ClaveSucursal.Trim & "'")
            If r_s.Length > 0 Then
                lblNombreSucursal.Text = r_s(0)("nombre_sucursal")
            End If

            ' The centro and puesto keys are used without Trim, unlike the others, so they must
            ' match the catalog values exactly.
            r_s = dtCENTROS.Select("CLAVE_CENTRO='" & mTRABAJADOR.ClaveCentroDeCosto & "'")
            If r_s.Length > 0 Then
                lblNombreCentro.Text = r_s(0)("nombre_centro")
            End If

            r_s = dtDEPTOS.Select("CLAVE_DEPTO='" & mTRABAJADOR.ClaveDepartamento.Trim & "'")
            If r_s.Length > 0 Then
                lblNombreDepto.Text = r_s(0)("nombre_depto")
            End If

            r_s = dtPUESTOS.Select("CLAVE_PUESTO='" & mTRABAJADOR.ClavePuesto & "'")
            If r_s.Length > 0 Then
                lblNombrePuesto.Text = r_s(0)("nombre_puesto")
            End If

        Catch ex As Exception
            MessageBox.Show("GetDescripcionesDatos_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Resets the worker and capture fields and unbinds the grid. The address labels are not
    ''' touched here.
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
        ' Changing the picker value fires dtpFechaInicial_ValueChanged, which recalculates
        ' lblFechaFinal from the duration.
        dtpFechaInicial.Value = Date.Now
        txtDuracion.Text = "1"

        dgContratos.Enabled = False
        dgContratos.DataSource = Nothing
    End Sub

    ''' <summary>
    ''' Loads the worker's basic record, then their HR data, into mTRABAJADOR and copies the values
    ''' into the labels. Any failure is shown in a message box.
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
                ' FechaIngreso is shown only when it is set. If FechaAlta is empty, FechaIngreso
                ' is shown in the hire-date label instead and the other label is blanked, so
                ' btnNuevo_Click then uses the hire-date label.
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
                ' Postal code shown as five digits with leading zeros, for example 1234 becomes
                ' 01234. A value of zero or less shows as blank.
                lblCp.Text = IIf(.CP > 0, .CP.ToString("00000"), "")
                picFoto.Image = .GetFotografia
            End With
        Catch ex As Exception
            MessageBox.Show("LoadTrabajador_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Binds the worker's contract list to the grid, enables the buttons according to it, and sets
    ''' fecha_alta_reingreso and fecha_final_contrato_activo. mTRABAJADOR must already be loaded.
    ''' </summary>
    Private Sub GetContratosByTrabajador_(ByVal ClaveTrabajador As String)
        Dim dt_contratos As DataTable

        dt_contratos = CLS_CONTRATOS.GetContratosByTrabajador(ClaveTrabajador)
        ' With AllowNew False the grid does not show an empty row for adding records.
        dt_contratos.DefaultView.AllowNew = False

        Me.dgContratos.Enabled = True
        Me.dgContratos.DataSource = dt_contratos

        With mTRABAJADOR
            If .FechaIngreso <> Nothing Then
                fecha_alta_reingreso = .FechaIngreso
            Else
                fecha_alta_reingreso = .FechaAlta
            End If
        End With

        If dt_contratos.Rows.Count > 0 Then
            ' Only the first returned row is checked. Example: with fecha_alta_reingreso 01/03, a
            ' 07 row starting 05/03 disables Nuevo, and one starting 20/02 enables it.
            If dt_contratos.Rows.Item(0)("CLAVE_CONTRATO").TRIM = "07" Then
                If dt_contratos.Rows.Item(0)("fecha_inicial") >= fecha_alta_reingreso Then
                    btnNuevo.Enabled = False
                Else
                    btnNuevo.Enabled = True
                End If
            Else
                btnNuevo.Enabled = True
            End If

            dgContratos.Select(0)
            btnImprimir.Enabled = True
            btnBorrar.Enabled = True

            ' The first row's end date becomes the base that btnNuevo_Click adds one day to.
            fecha_final_contrato_activo = CDate(dt_contratos.Rows.Item(0)("fecha_final"))
        Else
            btnNuevo.Enabled = True
            btnImprimir.Enabled = False
            btnBorrar.Enabled = False
            fecha_final_contrato_activo = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Adds the column styles in a fixed order that other methods read by index: 0 ID, 1
    ''' CLAVE_CONTRATO, 9 estatus, 10 fecha_inicial. ID and fecha_inicial have width 0, so they are
    ''' hidden but their values can still be read.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            With tsContratos
                Dim aux_column As New DataGridTextBoxColumn

                aux_column.MappingName = "ID"
                aux_column.HeaderText = "Id"
                aux_column.Alignment = HorizontalAlignment.Left
                aux_column.Width = 0
                aux_column.NullText = ""
                .GridColumnStyles.Add(aux_column)

                aux_column = New DataGridTextBoxColumn
                aux_column.MappingName = "CLAVE_CONTRATO"
                aux_column.HeaderText = "Doc."
                aux_column.Alignment = HorizontalAlignment.Left
                aux_column.Width = 40
                aux_column.NullText = ""
                .GridColumnStyles.Add(aux_column)

                aux_column = New DataGridTextBoxColumn
                aux_column.MappingName = "desc_contrato"
                aux_column.HeaderText = "Contrato"
                aux_column.Alignment = HorizontalAlignment.Left
                aux_column.Width = 265
                aux_column.NullText = ""
                .GridColumnStyles.Add(aux_column)

                aux_column = New DataGridTextBoxColumn
                aux_column.MappingName = "fecha_ingreso"
                aux_column.HeaderText = "F. Inicio"
                aux_column.Alignment = HorizontalAlignment.Center
                aux_column.Width = 80
                aux_column.NullText = ""
                aux_column.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(aux_column)

                aux_column = New DataGridTextBoxColumn
                aux_column.MappingName = "duracion"
                aux_column.HeaderText = "Duración"
                aux_column.Alignment = HorizontalAlignment.Right
                aux_column.Width = 60
                aux_column.NullText = "0"
                .GridColumnStyles.Add(aux_column)

                aux_column = New DataGridTextBoxColumn
                aux_column.MappingName = "fecha_final"
                aux_column.HeaderText = "F. Final"
                aux_column.Alignment = HorizontalAlignment.Center
                aux_column.Width = 80
                aux_column.NullText = ""
                .GridColumnStyles.Add(aux_column)

                aux_column = New DataGridTextBoxColumn
                aux_column.MappingName = "desc_tipo_doc"
                aux_column.HeaderText = "Documento"
                aux_column.Alignment = HorizontalAlignment.Left
                aux_column.Width = 90
                aux_column.NullText = ""
                .GridColumnStyles.Add(aux_column)

                aux_column = New DataGridTextBoxColumn
                aux_column.MappingName = "transcurridos"
                aux_column.HeaderText = "D. Trans."
                aux_column.Alignment = HorizontalAlignment.Right
                aux_column.Width = 60
                aux_column.NullText = "0"
                .GridColumnStyles.Add(aux_column)

                aux_column = New DataGridTextBoxColumn
                aux_column.MappingName = "faltan"
                aux_column.HeaderText = "Por Trans."
                aux_column.Alignment = HorizontalAlignment.Right
                aux_column.Width = 70
                aux_column.NullText = "0"
                .GridColumnStyles.Add(aux_column)

                Dim column_chk As New DataGridBoolColumn
                column_chk.MappingName = "estatus"
                column_chk.HeaderText = "Activo"
                column_chk.Alignment = HorizontalAlignment.Center
                column_chk.Width = 50
                column_chk.NullValue = False
                .GridColumnStyles.Add(column_chk)

                aux_column = New DataGridTextBoxColumn
                aux_column.MappingName = "fecha_inicial"
                aux_column.HeaderText = ""
                aux_column.Alignment = HorizontalAlignment.Center
                aux_column.Width = 0
                aux_column.NullText = ""
                .GridColumnStyles.Add(aux_column)

                ' The style is read-only. The Activo check is changed only in code, by the
                ' CurrentCellChanged handler.
                .ReadOnly = True
                .AllowSorting = False
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Search dialog over the active workers, ordered by key and seeded with the typed text. The
    ''' chosen key replaces txtClave and focus goes back to that field.
    ''' </summary>
    Private Sub ayudaTrabajadoresByClave_()
        Try
            Dim r As DataRow

            r = Funciones.ayudaF4x_(dtTRABAJADORES, txtClave.Text.Trim, "Catalogo trabajadores", _
                    "CLAVE_TRABAJADOR", "Clave", "nombre_completo", "Nombre", "", "", "", "")

            If Not r Is Nothing Then
                txtClave.Text = Trim(r("CLAVE_TRABAJADOR"))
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
    ''' Builds a contract from the capture panel, inserts it, hides the panel and reloads the grid.
    ''' Any failure keeps the panel open and shows the error.
    ''' </summary>
    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click
        Try
            Dim mContrato As New CLS_CONTRATOS

            ' Si es planta generar una fecha final = a la inicial y duracion 0
            If txtDocumento.Text.Trim = "07" Then
                With mContrato
                    .ClaveTrabajador = mTRABAJADOR.Clave
                    .ClaveContrato = txtDocumento.Text
                    .TipoDocumento = CType(cmbTipoDoc.SelectedValue, String)
                    .FechaInicial = dtpFechaInicial.Value
                    .FechaFinal = dtpFechaInicial.Value
                    .Duracion = 0
                    btnNuevo.Enabled = False
                End With
            Else
                With mContrato
                    .ClaveTrabajador = mTRABAJADOR.Clave
                    .ClaveContrato = txtDocumento.Text
                    .TipoDocumento = CType(cmbTipoDoc.SelectedValue, String)
                    .FechaInicial = dtpFechaInicial.Value
                    ' The end date comes from lblFechaFinal, which holds start plus duration. The
                    ' duration goes through CDbl and then CInt, so "28.6" is stored as 29.
                    .FechaFinal = CDate(lblFechaFinal.Text)
                    .Duracion = CInt(CDbl(txtDuracion.Text))

                    btnNuevo.Enabled = True
                End With
            End If

            mContrato.Insert()

            MessageBox.Show("Contrato Registrado ", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            pnlCaptura.Visible = False
            pnlCaptura.SendToBack()
            chkDetalle.Checked = False
            ' Reloading sets Nuevo again from the first returned row, which can override the value
            ' set above.
            GetContratosByTrabajador_(mTRABAJADOR.Clave.Trim)
        Catch ex As Exception
            MessageBox.Show("btnGuardar_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' F4 opens the contract search. lContinua is cleared around the call so the LostFocus fired
    ''' when the dialog takes focus does nothing.
    ''' </summary>
    Private Sub txtDocumento_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDocumento.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaContratos_()
            lContinua = True
        End If
    End Sub

    Private Sub txtDocumento_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDocumento.DoubleClick
        lContinua = False
        ayudaContratos_()
        lContinua = True
    End Sub

    ''' <summary>
    ''' Checks the document key against the contract catalog and adjusts the panel. Code 07 selects
    ''' type index 2, locks the combo and hides duration and end date. Code 01 selects type 0 and
    ''' moves the start back one day. Code 02 selects type 1. Every code other than 07 resets the
    ''' duration to 28.
    ''' </summary>
    Private Sub txtDocumento_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDocumento.LostFocus
        Try
            If lContinua Then
                sbpMensaje.Text = ""
                If txtDocumento.Text.Trim <> String.Empty Then

                    Dim r_s As DataRow()
                    r_s = dtCONTRATOS.Select("CLAVE_CONTRATO='" & txtDocumento.Text.Trim & "'")
                    If r_s.Length > 0 Then
                        txtDocumento.Text = Trim(r_s(0)("CLAVE_CONTRATO"))
                        lblDocumento.Text = Trim(r_s(0)("descripcion"))

                        ' Si es planta cambia el tipo de documento a planta y lo desabilita
                        If txtDocumento.Text.Trim = "07" Then
                            cmbTipoDoc.SelectedIndex = 2
                            cmbTipoDoc.Enabled = False
                            txtDuracion.Visible = False
                            lblFechaFinal.Visible = False
                            Label14.Visible = False
                            Label15.Visible = False
                        Else
                            If txtDocumento.Text.Trim = "01" Then
                                cmbTipoDoc.SelectedIndex = 0
                                ' The day is taken from the current value, so validating 01 again
                                ' moves the start back another day each time.
                                dtpFechaInicial.Value = dtpFechaInicial.Value.AddDays(-1)
                            ElseIf txtDocumento.Text.Trim = "02" Then
                                cmbTipoDoc.SelectedIndex = 1
                            End If
                            cmbTipoDoc.Enabled = True
                            txtDuracion.Visible = True
                            txtDuracion.Text = CStr(28)
                            ' End date = start + (duration - 1) days. For example, a start of
                            ' 01/02 with duration 28 ends on 28/02. A duration of zero or less
                            ' gives an end date equal to the start.
                            lblFechaFinal.Text = DateAdd(DateInterval.Day, IIf(Val(txtDuracion.Text) > 0, Val(txtDuracion.Text) - 1, 0), dtpFechaInicial.Value).ToShortDateString
                            lblFechaFinal.Visible = True
                            Label14.Visible = True
                            Label15.Visible = True
                        End If

                    Else
                        MessageBox.Show("Clave de contrato no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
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
    ''' Search over the contract catalog by description. The chosen key goes into txtDocumento and
    ''' is checked by LostFocus when focus leaves that field.
    ''' </summary>
    Private Sub ayudaContratos_()
        Dim r As DataRow

        r = Funciones.ayudaF4x_(dtCONTRATOS, txtDocumento.Text.Trim, "Catálogo de Contratos", _
            "descripcion", "Descripcion", "CLAVE_CONTRATO", "Clave", "", "", "", "")

        If Not r Is Nothing Then
            txtDocumento.Text = Trim(r("CLAVE_CONTRATO"))
        End If
    End Sub

    ''' <summary>
    ''' Clears the screen and disables every action button, ready for the next worker key.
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
        ' Recalculates the end date with the same start + (duration - 1) formula used in the
        ' document validation.
        lblFechaFinal.Text = DateAdd(DateInterval.Day, IIf(Val(txtDuracion.Text) > 0, Val(txtDuracion.Text) - 1, 0), dtpFechaInicial.Value).ToShortDateString
    End Sub

    ''' <summary>
    ''' After the user confirms, deletes the selected contract by ID, asks the backend to
    ''' recalculate the active status, reloads the grid, and then resets fecha_final_contrato_activo
    ''' from the full contract list.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        If MessageBox.Show("¿Desea borrar este Contrato?", "Seleccione una opción", _
                MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Try
                Dim aux_id As Integer
                Dim aux_tipo_doc As String

                ' Column 0 is the hidden ID and column 1 the document code.
                aux_id = dgContratos(dgContratos.CurrentRowIndex, 0)
                aux_tipo_doc = dgContratos(dgContratos.CurrentRowIndex, 1)

                Dim mContrato As New CLS_CONTRATOS
                mContrato.Id = aux_id
                mContrato.Delete()

                ' Si el docto. borrado es planta activar nuevo
                If aux_tipo_doc = "07" And Not btnNuevo.Enabled Then btnNuevo.Enabled = True

                ' Actualizar el estatus del nuevo contrato activo
                CLS_CONTRATOS.ActualizaEstatusAfterDelete(txtClave.Text.Trim)

                ' Actualizar datagrid
                GetContratosByTrabajador_(txtClave.Text.Trim)
                ' Clearing the detail box reloads the default list through CheckedChanged, but
                ' only if it was checked.
                chkDetalle.Checked = False

                Dim dt_contratos As DataTable
                ' Uses the full contract list, unlike GetContratosByTrabajador_. The value set
                ' here replaces the one that the reload just computed.
                dt_contratos = CLS_CONTRATOS.GetContratosByTrabajadorAll(txtClave.Text.Trim)
                If dt_contratos.Rows.Count > 0 Then
                    fecha_final_contrato_activo = CDate(dt_contratos.Rows.Item(0)("fecha_final"))
                Else
                    fecha_final_contrato_activo = Nothing
                End If

            Catch ex As Exception
                MessageBox.Show("btnBorrar_Click : " & ex.Message)
            End Try
        End If
    End Sub

    Private Sub txtDuracion_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDuracion.LostFocus
        ' Val returns 0 for empty or non-numeric text, so such input, like any value of zero or
        ' less, becomes 1 before the end date is recalculated.
        If Val(txtDuracion.Text) <= 0 Then
            txtDuracion.Text = "1"
        End If
        lblFechaFinal.Text = DateAdd(DateInterval.Day, IIf(Val(txtDuracion.Text) > 0, Val(txtDuracion.Text) - 1, 0), dtpFechaInicial.Value).ToShortDateString
    End Sub

    ''' <summary>
    ''' Switches the grid between the full contract list and the default list.
    ''' </summary>
    Private Sub chkDetalle_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDetalle.CheckedChanged
        GetContratosALL_()
    End Sub

    ''' <summary>
    ''' Rebinds the grid and sets Imprimir and Borrar according to whether rows came back. Unlike
    ''' GetContratosByTrabajador_, it leaves Nuevo and both date fields as they were.
    ''' </summary>
    Function GetContratosALL_()
        Dim dtContratos As DataTable

        If chkDetalle.Checked Then
            dtContratos = CLS_CONTRATOS.GetContratosByTrabajadorAll(txtClave.Text.Trim)
            dtContratos.DefaultView.AllowNew = False
        Else
            dtContratos = CLS_CONTRATOS.GetContratosByTrabajador(txtClave.Text.Trim)
            dtContratos.DefaultView.AllowNew = False
        End If

        Me.dgContratos.Enabled = True
        Me.dgContratos.DataSource = dtContratos

        If dtContratos.Rows.Count > 0 Then
            dgContratos.Select(0)
            btnImprimir.Enabled = True
            btnBorrar.Enabled = True
        Else
            btnImprimir.Enabled = False
            btnBorrar.Enabled = False
        End If
    End Function

    ''' <summary>
    ''' Clears the Activo check on grid rows 0 to VisibleRowCount - 1 and leaves lContinua2 False;
    ''' dgContratos_CurrentCellChanged restores it at its end. Returns the ID of the row it
    ''' unchecked, or 0 when no row was checked.
    ''' </summary>
    Function UnCheckDataGrid() As Integer
        Me.lContinua2 = False
        Dim aux_id As Integer

        For cont As Integer = 0 To Me.dgContratos.VisibleRowCount - 1
            If Me.dgContratos(cont, 9) = True Then
                Me.dgContratos(cont, 9) = False
                ' If more than one row was checked, the ID of the last one is returned.
                aux_id = dgContratos.Item(cont, 0)
            End If
        Next
        UnCheckDataGrid = aux_id
    End Function

    ''' <summary>
    ''' Name search over all active workers, starting from an empty filter. The chosen key goes into
    ''' txtClave and is validated when focus leaves that field.
    ''' </summary>
    Private Sub ayudaTrabajadoresByNombre_()
        Try
            Dim r As DataRow

            r = Funciones.ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores", _
                    "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")

            If Not r Is Nothing Then
                txtClave.Text = Trim(r("CLAVE_TRABAJADOR"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub

    Private Sub dgContratos_Navigate(ByVal sender As Object, ByVal ne As System.Windows.Forms.NavigateEventArgs) Handles dgContratos.Navigate

    End Sub
End Class
End Namespace
