' Lists the contracts that fall due within a chosen date range for a chosen document type, lets
' the user adjust one row's duration and generate flag, and then generates, un-accumulates,
' deletes or prints the renewal contracts in bulk. On load it fills the catalog combos, builds the
' grid column styles, reads the selected document properties and runs ConsultaMasiva, which
' refreshes the pending grid and then the history grid. The fields carry selection state between
' handlers: _CVEDOCUMENTO drives the due-contract query, _CVEDOCUMENTO_REN and _SECDOCUMENTO feed
' bulk generation, and _RUTA_REN is the report printed. lCargado stays False until the catalogs
' are bound, so the combo change handlers do nothing while the form loads. Editing uses
' pnlCaptura: btnEditar copies the current row into it, txts_TextChanged recomputes the final
' date, and btnActualizar saves and writes the values back into the grid.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Namespace ESPIRIT.CAPTURAS
Public Class NC430011
    Inherits System.Windows.Forms.Form

#Region " Declaracion de Variables "
    Dim dtVENCIMIENTOS, dtHISTORICO As DataTable
    Dim dtTRABAJADORES, dtDOCUMENTOS As DataTable
    Dim dtPROPIEDADES As DataTable
    ''' <summary>
    ''' Contract ID of the row opened by btnEditar; btnActualizar sends it to
    ''' ActualizaDuracionVencimientos. CargaTrabajadores declares its own local of the same name, so
    ''' that loop never changes this field.
    ''' </summary>
    Dim nID As Integer
    ''' <summary>
    ''' True only while the edit panel is open. It gates the final-date recompute in
    ''' txts_TextChanged, and LimpiaCampos_ sets it back to False.
    ''' </summary>
    Dim lEditar As Boolean = False
    ''' <summary>
    ''' Stays False until the catalogs are bound in Load. Until then the SelectedIndexChanged and
    ''' TextChanged handlers do nothing, so setting DataSource and SelectedIndex does not start
    ''' queries or reset text.
    ''' </summary>
    Dim lCargado As Boolean = False
    Dim lContinua As Boolean = True
    ''' <summary>
    ''' Key, description, report path and category of the source document chosen in
    ''' cmbTipoDocumento, filled by TomaCveDocumento.
    ''' </summary>
    Private _CVEDOCUMENTO As String
    Private _DESCRIPCION As String
    Private _RUTA As String
    Private _CATEGORIA As Integer
    ''' <summary>
    ''' Same properties for the renewal document in cmbRenovar, filled by TomaCveDocumentoRen.
    ''' _RUTA_REN is the report file btnImprimir opens, and _CATEGORIA_REN decides whether the
    ''' sequence and duration controls are usable.
    ''' </summary>
    Private _CVEDOCUMENTO_REN As String
    Private _DESCRIPCION_REN As String
    Private _RUTA_REN As String
    Private _CATEGORIA_REN As Integer
    ''' <summary>
    ''' Sequence key passed to InsertContratosMasivos. It is read from cmbSecuencia at the end of
    ''' Load and afterwards by cmbSecuencia_SelectedIndexChanged.
    ''' </summary>
    Private _SECDOCUMENTO As String

#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region " Barra de herramientas "

#End Region

#Region " Procedimientos del Sistema "

    Private Sub NC430011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' System parameters are loaded before any catalog or query call in this handler.
        MOD_GLOBAL.gPARAMS02.LoadParametrosSistema()

        dtpFechaInicial.Value = Date.Now
        dtpFechaFinal.Value = Date.Now

        ' Default contract duration in days. txts_TextChanged ignores this assignment because
        ' lCargado is still False.
        txtDuracion.Text = "28"

        Call LimpiaCampos_()
        dgContratos.Height = 232
        pnlCaptura.Visible = False
        Call SetTableStyle_()
        Call SetTableStyleHistorico_()
        Call SetCatalogosGenerales_()
        ' Set after the combos are bound but before TomaCveDocumento. That way the cmbRenovar
        ' change that TomaCveDocumento may cause runs its handler with _CVEDOCUMENTO already set.
        lCargado = True
        Call TomaCveDocumento()
        Call TomaCveDocumentoRen()
        Call ConsultaMasiva()
        ' Read here because cmbSecuencia.SelectedIndex was set while lCargado was False, so its
        ' handler did not store the value.
        _SECDOCUMENTO = cmbSecuencia.SelectedValue

    End Sub

    Private Sub NC430011_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control, as Tab would.
        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        End If
    End Sub

#End Region

#Region " Procedimientos de Eventos "

    ''' <summary>
    ''' Both grids share one handler so that moving to any cell selects the whole row.
    ''' </summary>
    Private Sub dgs_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgContratos.CurrentCellChanged, dgHistoricos.CurrentCellChanged
        If sender Is dgContratos Then
            CurrentCellChanged(dgContratos)
        ElseIf sender Is dgHistoricos Then
            CurrentCellChanged(dgHistoricos)
        End If
    End Sub

    Private Sub txts_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEditarDuracion.TextChanged, txtDuracion.TextChanged
        If lCargado Then
            ' ------------------------- CONTROLA DURACION ---------------------------
            If sender Is txtDuracion Then
                ' An emptied duration becomes 1, so the later CInt calls on the text never get an
                ' empty string.
                If txtDuracion.Text = String.Empty Then
                    txtDuracion.Text = "1"
                End If
            ElseIf sender Is txtEditarDuracion Then
                If lEditar Then
                    If txtEditarDuracion.Text = String.Empty Then
                        txtEditarDuracion.Text = "1"
                    End If
                    ' The final date counts the start day itself. A start on the 1st with duration
                    ' 28 gives 1 + 28 - 1, so the final date is the 28th.
                    lblFechaFinal.Text = CDate(lblFechaInicial.Text.Trim).AddDays(CInt(txtEditarDuracion.Text.Trim) - 1)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both duration boxes accept only digits and backspace. NumerosCantidad returns 0 to reject a
    ''' key, and e.Handled then stops it.
    ''' </summary>
    Private Sub txts_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtEditarDuracion.KeyPress, txtDuracion.KeyPress
        Dim Keyascii As Short = CShort(Asc(e.KeyChar))

        Keyascii = NumerosCantidad(Keyascii, CType(sender, TextBox).Text)
        If Keyascii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If

    End Sub

    ''' <summary>
    ''' Opens the edit panel for the selected pending row. It reads the cells by column position,
    ''' which follows the order of the columns built in SetTableStyle_.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        Dim datFechaIngreso, datFechaFinal As Date
        Dim nDuracion As Integer
        Dim sGenerar As String
        Try
            ' The duration filter and Exit stay disabled while editing; LimpiaCampos_ enables them
            ' again.
            txtDuracion.Enabled = False
            btnSalir.Enabled = False
            ' Set before the fields are filled, so assigning txtEditarDuracion below recomputes
            ' the final date from the start date just shown.
            lEditar = True
            ' In tsContratos order, column 0 is ID, 5 is fecha_inicio, 6 is duracion, 7 is
            ' fecha_final and 8 is generar.
            nID = dgContratos.Item(dgContratos.CurrentRowIndex, 0)
            datFechaIngreso = dgContratos.Item(dgContratos.CurrentRowIndex, 5)
            nDuracion = dgContratos.Item(dgContratos.CurrentRowIndex, 6)
            datFechaFinal = dgContratos.Item(dgContratos.CurrentRowIndex, 7)
            sGenerar = dgContratos.Item(dgContratos.CurrentRowIndex, 8)

            pnlCaptura.Visible = True
            pnlCaptura.BringToFront()
            lblFechaInicial.Text = Format(datFechaIngreso, "dd/MM/yyyy")
            txtEditarDuracion.Text = nDuracion
            ' Overwrites the value just recomputed by TextChanged, so the stored final date is
            ' shown until the user changes the duration.
            lblFechaFinal.Text = Format(datFechaFinal, "dd/MM/yyyy")
            ' "SI" selects the first item and any other value selects the second.
            cmbGenerar.SelectedIndex = IIf(sGenerar = "SI", 0, 1)

            txtEditarDuracion.Focus()

        Catch ex As Exception
            MessageBox.Show("btnEditar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnContratos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContratos.Click

        Try

            ' Generates the contracts for the selected renewal document and sequence. The form is
            ' disabled during the call, and Finally enables it again on success, on error and on
            ' "No".
            If MessageBox.Show("¿Desea Generar los Contratos?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Me.Enabled = False
                ' If either key is Nothing, Trim raises an exception here and the Catch shows its
                ' message.
                CLS_CONTRATOS.InsertContratosMasivos(_CVEDOCUMENTO_REN.Trim(), _SECDOCUMENTO.Trim())
                MessageBox.Show("Los Contratos se han generado con exito", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show("btnContratos_Click : " & ex.Message)
        Finally
            Me.Enabled = True
        End Try


    End Sub

    ''' <summary>
    ''' Saves the edited duration, final date and generate flag for nID. The text values are
    ''' converted implicitly to Integer and Date, and a conversion error goes to the Catch before
    ''' anything is saved.
    ''' </summary>
    Private Sub btnActualizar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnActualizar.Click
        Dim nDuracion As Integer
        Dim datFechaFinal As Date
        Try
            nDuracion = txtEditarDuracion.Text.Trim
            datFechaFinal = lblFechaFinal.Text.Trim
            CLS_CONTRATOS.ActualizaDuracionVencimientos(nID, nDuracion, datFechaFinal, cmbGenerar.Text.Trim()) 'DURACION/FECHA_FINAL/CLAVE_GENERAR

            ' Writes the saved values into the same grid cells by position instead of querying
            ' again, so the grid matches the database without losing the current row.
            dgContratos.Item(dgContratos.CurrentRowIndex, 6) = nDuracion
            dgContratos.Item(dgContratos.CurrentRowIndex, 7) = Format(datFechaFinal, "dd/MM/yyyy")
            dgContratos.Item(dgContratos.CurrentRowIndex, 8) = cmbGenerar.Text.Trim()

            ' The panel is closed and the edit state cleared only after a successful save; after
            ' an error the panel stays open.
            pnlCaptura.SendToBack()
            pnlCaptura.Visible = False
            dgContratos.Focus()
            Call LimpiaCampos_()

            btnContratos.Focus()

        Catch ex As Exception
            MessageBox.Show("btnActualizar_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Closes the edit panel without saving; the grid row keeps its earlier values.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        pnlCaptura.SendToBack()
        pnlCaptura.Visible = False
        dgContratos.Focus()
        Call LimpiaCampos_()

        btnContratos.Focus()
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Disposing the form closes the window.
        Me.Dispose(True)
    End Sub

#End Region

#Region " Procedimientos de Llenado "

    ''' <summary>
    ''' Binds the combos and loads the worker table. No handler acts here because lCargado is still
    ''' False.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()

        'Tipos de documentos
        cmbTipoDocumento.DataSource = CLS_GENERAL.GetCatalogoDocumentosVarios("CE")
        cmbTipoDocumento.DisplayMember = "descripcion"
        cmbTipoDocumento.ValueMember = "clave"
        cmbTipoDocumento.SelectedIndex = 0

        'renovar documento
        cmbRenovar.DataSource = CLS_GENERAL.GetCatalogoDocumentosVarios("CT")
        cmbRenovar.DisplayMember = "descripcion"
        cmbRenovar.ValueMember = "clave"
        cmbRenovar.SelectedIndex = 0

        'secuencia documento
        dtDOCUMENTOS = CLS_CATALOGOS.GetCatalogoTipoDocumentos()
        ' The row at index 2 of the document-type catalog is dropped before binding, so it cannot
        ' be picked as a sequence.
        dtDOCUMENTOS.Rows.RemoveAt(2)
        cmbSecuencia.DataSource = dtDOCUMENTOS
        cmbSecuencia.DisplayMember = "descripcion"
        cmbSecuencia.ValueMember = "CLAVE_TIPO"
        ' Index 1 selects the second of the rows left after that removal.
        cmbSecuencia.SelectedIndex = 1

        'trabajadores
        dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresActivos()

    End Sub

    Public Sub GetCatalogoVencimientos()
        ' txts_TextChanged resets an empty txtDuracion to 1. It can hold 0 here when the renewal
        ' document is not category 0.
        dtVENCIMIENTOS = CLS_CONTRATOS.GetVencimientosContratos2(_CVEDOCUMENTO.Trim(), dtpFechaInicial.Value, dtpFechaFinal.Value, CInt(txtDuracion.Text.Trim)) 'fecha desde hasta,duracion 
        ' The label shows the row count of the returned table.
        Label9.Text = "Empleados : " & dtVENCIMIENTOS.Rows.Count

        ' The action buttons are enabled only when due contracts exist. With no rows the grid is
        ' unbound, so no earlier results stay on screen and btnEditar cannot read a missing row.
        If (dtVENCIMIENTOS.DefaultView.Count > 0) Then
            dgContratos.Enabled = True
            dgContratos.DataSource = dtVENCIMIENTOS
            btnEditar.Enabled = True
            btnContratos.Enabled = True
            btnDesacumular.Enabled = True
            btnBorrar.Enabled = True
            ' Selects the first row so btnEditar has a current row right after the refresh.
            dgContratos.Select(0)
        Else
            btnEditar.Enabled = False
            btnContratos.Enabled = False
            btnDesacumular.Enabled = False
            btnBorrar.Enabled = False
            dgContratos.Enabled = False
            dgContratos.DataSource = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The history query uses only the date range and does not depend on the selected documents.
    ''' </summary>
    Public Sub GetCatalogoHistorico()
        dtHISTORICO = CLS_CONTRATOS.GetHistoricoVencimientos2(dtpFechaInicial.Value, dtpFechaFinal.Value)
        Label11.Text = "Empleados : " & dtHISTORICO.Rows.Count
        If (dtHISTORICO.DefaultView.Count > 0) Then
            dgHistoricos.Enabled = True
            dgHistoricos.DataSource = dtHISTORICO
            dgHistoricos.Select(0)
        Else
            dgHistoricos.Enabled = False
            dgHistoricos.DataSource = Nothing
        End If

    End Sub

#End Region

#Region " Procedimientos DGS "

    ''' <summary>
    ''' The order in which columns are added here fixes the positions that btnEditar and
    ''' btnActualizar use. Inserting or reordering a column moves those indices.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try

            With tsContratos

                Dim txtColumn As New DataGridTextBoxColumn

                With txtColumn
                    .MappingName = "ID"
                    .HeaderText = "Id"
                    .Alignment = HorizontalAlignment.Left
                    ' Width 0 hides the ID column while keeping it at position 0, where btnEditar
                    ' reads it.
                    .Width = 0
                    .NullText = ""
                End With
                .GridColumnStyles.Add(txtColumn)

                txtColumn = New DataGridTextBoxColumn
                With txtColumn
                    .MappingName = "CLAVE_TRABAJADOR"
                    .HeaderText = "Clave"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 70
                    .NullText = ""
                End With
                .GridColumnStyles.Add(txtColumn)

                txtColumn = New DataGridTextBoxColumn
                With txtColumn
                    .MappingName = "nombre_completo"
                    .HeaderText = "Nombre"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 243
                    .NullText = ""
                End With
                .GridColumnStyles.Add(txtColumn)

                txtColumn = New DataGridTextBoxColumn
                With txtColumn
                    .MappingName = "fecha_alta"
                    .HeaderText = "Alta/Reing."
                    .Alignment = HorizontalAlignment.Center
                    .Width = 70
                    .NullText = ""
                    .Format = "dd/MM/yyyy"
                End With
                .GridColumnStyles.Add(txtColumn)

                txtColumn = New DataGridTextBoxColumn
                With txtColumn
                    .MappingName = "fecha_vencimiento"
                    .HeaderText = "Vencimiento"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 80
                    .NullText = ""
                    .Format = "dd/MM/yyyy"
                End With
                .GridColumnStyles.Add(txtColumn)

                txtColumn = New DataGridTextBoxColumn
                With txtColumn
                    .MappingName = "fecha_inicio"
                    .HeaderText = "F. Inicio"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 70
                    .NullText = ""
                    .Format = "dd/MM/yyyy"
                End With
                .GridColumnStyles.Add(txtColumn)

                txtColumn = New DataGridTextBoxColumn
                With txtColumn
                    .MappingName = "duracion"
                    .HeaderText = "Duracion"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 65
                    .NullText = ""
                End With
                .GridColumnStyles.Add(txtColumn)

                txtColumn = New DataGridTextBoxColumn
                With txtColumn
                    .MappingName = "fecha_final"
                    .HeaderText = "F. Final"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 70
                    .NullText = ""
                    .Format = "dd/MM/yyyy"
                End With
                .GridColumnStyles.Add(txtColumn)

                txtColumn = New DataGridTextBoxColumn
                With txtColumn
                    .MappingName = "generar"
                    .HeaderText = "Generar"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 55
                    .NullText = ""
                End With
                .GridColumnStyles.Add(txtColumn)

                ' Cells cannot be typed into; edits go through pnlCaptura only.
                .ReadOnly = True
                .RowHeadersVisible = False

            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same layout as SetTableStyle_ but without the generar column and with wider columns; nothing
    ''' reads this grid's cells by index.
    ''' </summary>
    Private Sub SetTableStyleHistorico_()
        Try

            With tsHistorico

                Dim txtColumn As New DataGridTextBoxColumn

                With txtColumn
                    .MappingName = "ID"
                    .HeaderText = "Id"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 0
                    .NullText = ""
                End With
                .GridColumnStyles.Add(txtColumn)

                txtColumn = New DataGridTextBoxColumn
                With txtColumn
                    .MappingName = "CLAVE_TRABAJADOR"
                    .HeaderText = "Clave"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 70
                    .NullText = ""
                End With
                .GridColumnStyles.Add(txtColumn)

                txtColumn = New DataGridTextBoxColumn
                With txtColumn
                    .MappingName = "nombre_completo"
                    .HeaderText = "Nombre"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 248
                    .NullText = ""
                End With
                .GridColumnStyles.Add(txtColumn)

                txtColumn = New DataGridTextBoxColumn
                With txtColumn
                    .MappingName = "fecha_alta"
                    .HeaderText = "Alta/Reing."
                    .Alignment = HorizontalAlignment.Center
                    .Width = 80
                    .NullText = ""
                    .Format = "dd/MM/yyyy"
                End With
                .GridColumnStyles.Add(txtColumn)

                txtColumn = New DataGridTextBoxColumn
                With txtColumn
                    .MappingName = "fecha_vencimiento"
                    .HeaderText = "Vencimiento"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 90
                    .NullText = ""
                    .Format = "dd/MM/yyyy"
                End With
                .GridColumnStyles.Add(txtColumn)

                txtColumn = New DataGridTextBoxColumn
                With txtColumn
                    .MappingName = "fecha_inicio"
                    .HeaderText = "F. Inicio"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 80
                    .NullText = ""
                    .Format = "dd/MM/yyyy"
                End With
                .GridColumnStyles.Add(txtColumn)

                txtColumn = New DataGridTextBoxColumn
                With txtColumn
                    .MappingName = "duracion"
                    .HeaderText = "Duracion"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 75
                    .NullText = ""
                End With
                .GridColumnStyles.Add(txtColumn)

                txtColumn = New DataGridTextBoxColumn
                With txtColumn
                    .MappingName = "fecha_final"
                    .HeaderText = "F. Final"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 80
                    .NullText = ""
                    .Format = "dd/MM/yyyy"
                End With
                .GridColumnStyles.Add(txtColumn)

                .ReadOnly = True
                .RowHeadersVisible = False

            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyleHistorico_ : " & ex.Message)
        End Try
    End Sub

#End Region

#Region " Procedimientos Varios "

    ''' <summary>
    ''' Moves the current cell to column 0 of the same row and highlights the whole row, so any
    ''' click selects a full record.
    ''' </summary>
    Private Sub CurrentCellChanged(ByVal dg As DataGrid)
        Dim myCell As DataGridCell

        myCell.RowNumber = dg.CurrentRowIndex
        myCell.ColumnNumber = 0
        dg.CurrentCell = myCell
        dg.Select(myCell.RowNumber)

    End Sub

    ''' <summary>
    ''' Resets the edit panel and enables again the controls that btnEditar disabled.
    ''' </summary>
    Private Sub LimpiaCampos_()

        ' Cleared first so that setting txtEditarDuracion below does not recompute a date from the
        ' empty start label, which CDate could not parse.
        lEditar = False
        lblFechaInicial.Text = ""
        txtEditarDuracion.Text = "1"
        lblFechaFinal.Text = ""

        txtDuracion.Enabled = True
        btnSalir.Enabled = True

    End Sub

    ''' <summary>
    ''' Returns the key code unchanged for backspace (8) or a digit, and 0 for any other key. The
    ''' text argument is not used.
    ''' </summary>
    Function NumerosCantidad(ByVal Keyascii As Short, ByVal texto As String) As Short
        If Keyascii = 8 Then
            NumerosCantidad = Keyascii
        Else
            ' InStr returns 0 when the typed character is not one of the ten digits.
            If InStr("1234567890", Chr(Keyascii)) = 0 Then
                NumerosCantidad = 0
            Else
                NumerosCantidad = Keyascii
            End If
        End If
    End Function

    ' ********************************* CARGA TRABAJADORES PENDIENTES ********************************************
    Function CargaTrabajadores() As Integer
        ' Sends each row of the pending grid to CargaTrabajadoresContrato. The grid must be bound;
        ' when the last query found no rows, DataSource is Nothing and the loop cannot run.
        Dim nID As Integer
        Dim sClave As String
        ' The first row is sent with "S" and every later row with "N". For example, three rows
        ' send S, N, N.
        Dim sACTIVOS As String = "S"

        For Each row As DataRow In CType(dgContratos.DataSource, DataTable).Rows
            sClave = row("CLAVE_TRABAJADOR")
            nID = row("ID")
            CLS_CONTRATOS.CargaTrabajadoresContrato(sClave.Trim, nID, sACTIVOS, "")
            sACTIVOS = "N"
        Next
        ' Always returns 0.
        Return 0
    End Function

#End Region

#Region " Modulo de Contratos "

    ''' <summary>
    ''' Takes the chosen source document and loads its properties. The query in
    ''' GetCatalogoVencimientos uses _CVEDOCUMENTO, so this must run before ConsultaMasiva.
    ''' </summary>
    Private Sub TomaCveDocumento()

        _CVEDOCUMENTO = cmbTipoDocumento.SelectedValue

        dtPROPIEDADES = CLS_GENERAL.GetPropiedadesDocumento(_CVEDOCUMENTO)
        ' The properties table is filtered again by the key. When no row matches, the description,
        ' path and category keep their earlier values.
        Dim rowP() As DataRow = dtPROPIEDADES.Select("clave='" & _CVEDOCUMENTO.Trim & "'")

        If rowP.Length > 0 Then
            _DESCRIPCION = Trim(rowP(0).Item("descripcion"))
            _RUTA = Trim(rowP(0).Item("ruta"))
            _CATEGORIA = rowP(0).Item("categoria")
            ' Moves the renewal combo to the same key. If that changes its selection,
            ' cmbRenovar_SelectedIndexChanged runs and reloads the renewal state and both grids.
            cmbRenovar.SelectedValue = _CVEDOCUMENTO
        End If

    End Sub

    ''' <summary>
    ''' Loads the renewal document properties and switches the sequence and duration controls on or
    ''' off according to its category.
    ''' </summary>
    Private Sub TomaCveDocumentoRen()

        _CVEDOCUMENTO_REN = cmbRenovar.SelectedValue

        dtPROPIEDADES = CLS_GENERAL.GetPropiedadesDocumento(_CVEDOCUMENTO_REN)
        Dim rowP() As DataRow = dtPROPIEDADES.Select("clave='" & _CVEDOCUMENTO_REN.Trim & "'")

        ' Cleared first so the category label is blank when the key has no properties row.
        Label8.Text = ""
        If rowP.Length > 0 Then
            _DESCRIPCION_REN = Trim(rowP(0).Item("descripcion"))
            _RUTA_REN = Trim(rowP(0).Item("ruta"))
            _CATEGORIA_REN = rowP(0).Item("categoria")
            ' Category 0 shows EVENTUAL and any other category shows PLANTA.
            Label8.Text = IIf(_CATEGORIA_REN = 0, "EVENTUAL", "PLANTA")

            ' Sequence and duration apply only to category 0. For other categories the controls
            ' are locked and the duration is set to 0. TextChanged does not replace "0" with "1",
            ' so 0 reaches the query.
            Label12.Enabled = IIf(_CATEGORIA_REN = 0, True, False)
            cmbSecuencia.Enabled = IIf(_CATEGORIA_REN = 0, True, False)
            Label14.Enabled = IIf(_CATEGORIA_REN = 0, True, False)
            txtDuracion.Enabled = IIf(_CATEGORIA_REN = 0, True, False)
            ' For category 0 the current text is kept as it is. Going back from another category
            ' therefore leaves the 0 until the user types a new value.
            txtDuracion.Text = IIf(_CATEGORIA_REN = 0, txtDuracion.Text, 0)


        End If


    End Sub

    ''' <summary>
    ''' cmbRenovar_SelectedIndexChanged also handles this event, so a sequence change both stores
    ''' the key and reruns the renewal lookup and both queries.
    ''' </summary>
    Private Sub cmbSecuencia_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSecuencia.SelectedIndexChanged
        If lCargado = True Then
            _SECDOCUMENTO = cmbSecuencia.SelectedValue
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the pending grid and then the history grid with the current document, date range
    ''' and duration.
    ''' </summary>
    Private Sub ConsultaMasiva()
        GetCatalogoVencimientos()
        GetCatalogoHistorico()
    End Sub

    ''' <summary>
    ''' A new source document changes both the query key and, through TomaCveDocumento, the renewal
    ''' selection, so both grids are reloaded.
    ''' </summary>
    Private Sub cmbTipoDocumento_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoDocumento.SelectedIndexChanged
        If lCargado = True Then
            Call TomaCveDocumento()
            Call ConsultaMasiva()
        End If
    End Sub

    Private Sub cmbRenovar_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbRenovar.SelectedIndexChanged, cmbSecuencia.SelectedIndexChanged
        If lCargado = True Then
            Call TomaCveDocumentoRen()
            Call ConsultaMasiva()
        End If
    End Sub

    ''' <summary>
    ''' Runs when either date picker closes. A start later than the end moves the end up to match,
    ''' and both grids are then queried again.
    ''' </summary>
    Private Sub dtpFechaInicial_CloseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFechaInicial.CloseUp, dtpFechaFinal.CloseUp
        If dtpFechaInicial.Value > dtpFechaFinal.Value Then
            dtpFechaFinal.Value = dtpFechaInicial.Value
        End If
        ' After the first check the end is never earlier than the start, so this branch only
        ' matters if that check is changed.
        If dtpFechaFinal.Value < dtpFechaInicial.Value Then
            dtpFechaInicial.Value = dtpFechaFinal.Value
        End If
        Call ConsultaMasiva()
    End Sub

    ''' <summary>
    ''' A changed duration takes effect when the box loses focus, not on each keystroke.
    ''' </summary>
    Private Sub txtDuracion_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDuracion.LostFocus
        Call ConsultaMasiva()
    End Sub

    ''' <summary>
    ''' Calls DeleteMasivos with "H" for the current date range, then requeries so the grids show
    ''' the result.
    ''' </summary>
    Private Sub btnDesacumular_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDesacumular.Click
        Try

            If MessageBox.Show("¿Desea Desacumular los Contratos Masivos?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                CLS_CONTRATOS.DeleteMasivos(dtpFechaInicial.Value, dtpFechaFinal.Value, "H")
                MessageBox.Show("Los Contratos se han desacumulado con exito", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Call ConsultaMasiva()
            End If
        Catch ex As Exception
            MessageBox.Show("btnDesacumular_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same as btnDesacumular_Click but passes "C" to DeleteMasivos.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Try

            If MessageBox.Show("¿Desea borrar los Contratos Masivos?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                CLS_CONTRATOS.DeleteMasivos(dtpFechaInicial.Value, dtpFechaFinal.Value, "C")
                MessageBox.Show("Los Contratos se han borrado con exito", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Call ConsultaMasiva()
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Opens the renewal document's report file in a modal viewer. The form is disabled until the
    ''' viewer closes or an error occurs, and Finally enables it again.
    ''' </summary>
    Private Sub btnImprimir_Click(sender As Object, e As EventArgs) Handles btnImprimir.Click
        Try

            If MessageBox.Show("¿Desea Imprimir los Contratos?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Me.Enabled = False
                ' Dir returns an empty string when no file exists at _RUTA_REN; in that case only
                ' the error message is shown.
                If Dir(_RUTA_REN) <> "" Then

                    Dim report As New ReportDocument
                    ' The report is opened from a temporary copy of the file. ReporteLogon is
                    ' called before the report becomes the viewer's source.
                    report.Load(_RUTA_REN, OpenReportMethod.OpenReportByTempCopy)


                    Dim visor As New CR_VISOR
                    visor.ReporteLogon(report)
                    visor.crvVisor.ReportSource = report
                    visor.ShowDialog()
                Else
                    MessageBox.Show("No existe el documento seleccionado ... el documento no se imprimira", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("btnImprimir_Click : " & ex.Message)
        Finally
            Me.Enabled = True
        End Try
    End Sub


End Class
End Namespace
