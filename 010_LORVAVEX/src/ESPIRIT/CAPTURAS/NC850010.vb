' Lets a user pick a company, payroll type, open period and maestro through chained combo boxes,
' then list, add, edit and delete the hour captures stored for that choice in a read-only grid.
' Each catalog choice reloads the next one down the chain and clears the grid, so captures show
' again only after btnConsultar or after an add, edit or delete. Add and edit pass the current
' choice to the NC850011 dialog and reload the grid when it closes. Delete removes the current row
' through CLS_GENERAL and logs an audit entry with CreaBitacora. The lContinua flag keeps the
' combo change handlers idle while the load binds the catalogs.
Imports LORVAVEX.PROCNASA

Namespace ESPIRIT.CAPTURAS
    Partial Public Class NC850010

#Region "Area de declaraciones"
        Private mGENERAL As CLS_GENERAL
        Private dtCOMPANIAS As New DataTable
        Private dtPERIODOS As New DataTable
        Private dtTIPONOMINA As New DataTable
        Private dtMAESTROS As New DataTable
        ''' <summary>
        ''' Holds the hour captures for the chosen company, period and maestro; it is the table
        ''' bound to dgDatos, which delete and edit read back from the grid.
        ''' </summary>
        Private dtMOVIMIENTOS As New DataTable

        ''' <summary>
        ''' Gate for the SelectedIndexChanged handlers; it stays False until the load has bound
        ''' every catalog, so binding a DataSource does not start a second cascade.
        ''' </summary>
        Private lContinua As Boolean = False

        Private txtCurrent As TextBox
        Private _descripcion As String
        ''' <summary>
        ''' Company key cached from cmbEmpresa; the payroll, period, maestro and capture queries all
        ''' use it trimmed.
        ''' </summary>
        Private FiltroEmpresa As String
        Private FiltroTipoNomina As String
        Private FiltroPeriodo As String

#End Region
#Region " Windows Form Designer generated code "

        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

        End Sub

#End Region

        Private Sub NC850010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Try
                ' Showing the form first makes it visible while the catalog queries run.
                Me.Show()
                SetTableStyle_()
                SetCatalogosGenerales()
                mGENERAL = New CLS_GENERAL
                ' Set only after SetCatalogosGenerales, so the explicit cascade runs once and the
                ' change handlers take over from here on.
                lContinua = True
                ' Buttons start disabled and turn on when FiltraMovimientos finds rows.
                HabilitaDesa(False)
            Catch ex As Exception
                MessageBox.Show("NC850010_Load : " & ex.Message)
            End Try
        End Sub

        Private Sub SetCatalogosGenerales()
            ' Only companies allowed for the logged-in user are offered; an empty result leaves
            ' the form with the buttons disabled.
            dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim())
            If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
                Me.cmbEmpresa.DataSource = dtCOMPANIAS
                Me.cmbEmpresa.DisplayMember = "nombre_compania"
                Me.cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                Me.cmbEmpresa.SelectedIndex = 0
                HabilitaDesa(True)
                ' Called directly because lContinua is still False here, so the change handler
                ' would skip it.
                FiltraporEmpresa()
            Else
                HabilitaDesa(False)
            End If
        End Sub

        ''' <summary>
        ''' Second step of the cascade: reads the company key, clears the grid and reloads the
        ''' payroll types for that company and user. With no types, it empties the lower combos and
        ''' disables the period, maestro and query controls.
        ''' </summary>
        Private Sub FiltraporEmpresa()
            Me.FiltroEmpresa = cmbEmpresa.SelectedValue
            dgDatos.DataSource = Nothing
            HabilitaDesa(False)
            dtTIPONOMINA = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login, FiltroEmpresa.Trim())
            If Not dtTIPONOMINA Is Nothing AndAlso dtTIPONOMINA.Rows.Count > 0 Then
                cmbTipoNomina.DataSource = dtTIPONOMINA
                cmbTipoNomina.DisplayMember = "descripcion"
                cmbTipoNomina.ValueMember = "CLAVE_NOMINA"
                cmbTipoNomina.SelectedIndex = 0
                filtraPeriodos()
            Else
                ' lContinua is lowered around the clear so cmbTipoNomina_SelectedIndexChanged does
                ' not run filtraPeriodos on an empty combo, then restored to its earlier value.
                Dim lPrevio As Boolean = lContinua
                lContinua = False
                cmbTipoNomina.DataSource = Nothing
                lContinua = lPrevio
                cmbPeriodos.DataSource = Nothing
                cmbMaestro.DataSource = Nothing
                cmbPeriodos.Enabled = False
                cmbMaestro.Enabled = False
                btnConsultar.Enabled = False
            End If
        End Sub
        ''' <summary>
        ''' Third step: loads the open periods for the company and payroll type. The maestro combo,
        ''' the periods combo and btnConsultar are enabled only when at least one period comes back.
        ''' </summary>
        Private Sub filtraPeriodos()
            FiltroTipoNomina = Me.cmbTipoNomina.SelectedValue
            dgDatos.DataSource = Nothing
            HabilitaDesa(False)
            dtPERIODOS = CLS_PERIODO.GetFrecuenciasPeriodosAbiertos(FiltroEmpresa.Trim(), FiltroTipoNomina)
            ' IIf returns an Object that is converted back to Boolean for Enabled.
            Me.cmbMaestro.Enabled = IIf(Not dtPERIODOS Is Nothing AndAlso dtPERIODOS.Rows.Count > 0, True, False)
            Me.cmbPeriodos.Enabled = IIf(Not dtPERIODOS Is Nothing AndAlso dtPERIODOS.Rows.Count > 0, True, False)
            Me.btnConsultar.Enabled = IIf(Not dtPERIODOS Is Nothing AndAlso dtPERIODOS.Rows.Count > 0, True, False)
            If Not dtPERIODOS Is Nothing AndAlso dtPERIODOS.Rows.Count > 0 Then
                Me.cmbPeriodos.DataSource = dtPERIODOS
                ' The period key is both shown and used as the value, which is why
                ' FiltraMovimientos can pass cmbPeriodos.Text.
                Me.cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
                Me.cmbPeriodos.ValueMember = "CLAVE_PERIODO"
                Me.cmbPeriodos.SelectedIndex = 0
                filtraMaestros()
            Else
                cmbPeriodos.DataSource = Nothing
                cmbMaestro.DataSource = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Last step: records the chosen period and loads the maestros for the company and payroll
        ''' type; the period does not filter this list.
        ''' </summary>
        Private Sub filtraMaestros()
            FiltroPeriodo = Me.cmbPeriodos.SelectedValue
            dgDatos.DataSource = Nothing
            dtMAESTROS = CLS_CATALOGOS.GetCatalogoMaestros(FiltroEmpresa.Trim(), FiltroTipoNomina)
            HabilitaDesa(False)
            Me.cmbMaestro.Enabled = IIf(Not dtMAESTROS Is Nothing AndAlso dtMAESTROS.Rows.Count > 0, True, False)
            Me.btnConsultar.Enabled = IIf(Not dtMAESTROS Is Nothing AndAlso dtMAESTROS.Rows.Count > 0, True, False)
            If Not dtMAESTROS Is Nothing AndAlso dtMAESTROS.Rows.Count > 0 Then
                cmbMaestro.DataSource = dtMAESTROS
                cmbMaestro.DisplayMember = "nombre_completo"
                cmbMaestro.ValueMember = "Clave_Maestro"
                cmbMaestro.SelectedIndex = 0
            Else
                cmbMaestro.DataSource = Nothing
            End If
        End Sub

        Private Sub NC850010_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
            ' Enter moves focus to the next control like Tab; F1 and F3 pass the focused control
            ' to the shared help and note helpers.
            If e.KeyCode = Keys.Return Then
                Me.ProcessTabKey(True)
            ElseIf e.KeyCode = Keys.F1 Then
                Funciones.ayudaF1_(Me.ActiveControl)
            ElseIf e.KeyCode = Keys.F3 Then
                Funciones.Nota_(Me.ActiveControl)
            End If
        End Sub

        ''' <summary>
        ''' Deletes the grid's current row after a Yes confirmation. It then logs the removed values
        ''' and reloads the grid from the database.
        ''' </summary>
        Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
            Dim dt As DataTable
            Dim dr As DataRow
            Try
                dt = CType(Me.dgDatos.DataSource, DataTable)
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    If MessageBox.Show("¿Desea borrar este registro?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        ' The current row comes from the grid's binding manager, the same position
                        ' that dgDatos_CurrentCellChanged keeps highlighted.
                        Dim drv As DataRowView = CType(Me.dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current, DataRowView)
                        dr = drv.Row
                        ' ID goes through CDbl before CInt so a numeric ID of any type, for
                        ' example 15.0, becomes the Integer 15.
                        CLS_GENERAL.BorrarCapturasMaestros(CInt(CDbl(dr("ID"))))

                        ' The audit text is built after the delete from the DataRow still held in
                        ' memory, so it records the values that were removed.
                        _descripcion = "CAPTURA MAESTRO - HORAS, Operacion: BORRAR, Empresa : " & Me.cmbEmpresa.SelectedValue.ToString().Trim
                        _descripcion &= ", Nomina: " + Me.cmbTipoNomina.Text.Trim
                        _descripcion &= ", Periodo: " + Me.cmbPeriodos.Text.Trim
                        _descripcion &= ", Maestro: " + Me.cmbMaestro.Text.Trim
                        _descripcion &= ", Clave Clase: " & dr("CLAVE_CLASE")
                        _descripcion &= ", Nombre Clase: " & dr("NOMBRE_CLASE")
                        _descripcion &= ", Num. Horas: " & dr("NUM_HORAS")
                        _descripcion &= ", Costo: " & dr("COSTO")
                        _descripcion &= ", Total: " & dr("TOTAL")

                        CreaBitacora()

                        dgDatos.UnSelect(dgDatos.CurrentRowIndex)
                        FiltraMovimientos()
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("btnBorrar_Click : " & ex.Message)
            End Try
        End Sub

        Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
            ' Disposing the form closes it.
            Me.Dispose(True)
        End Sub

        Private Sub btnExportar_Click(sender As Object, e As EventArgs) Handles btnExportar.Click
            Call MOD_FUNCIONES.ExportaDataGridToExcel(dgDatos)
        End Sub

        ''' <summary>
        ''' Forces the current cell back to column 0 and selects the whole row, so a click on any
        ''' cell highlights the row that edit and delete act on.
        ''' </summary>
        Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
            Dim dgCell As DataGridCell
            dgCell.RowNumber = dgDatos.CurrentRowIndex
            dgCell.ColumnNumber = 0
            dgDatos.CurrentCell = dgCell
            dgDatos.Select(dgCell.RowNumber)
        End Sub

        ''' <summary>
        ''' Adds the column styles to the first table style already defined on dgDatos, so that
        ''' style must exist or the error is only shown in a message box.
        ''' </summary>
        Private Sub SetTableStyle_()
            Dim dtgStyle As DataGridTableStyle
            Dim dtgCol As DataGridTextBoxColumn
            Try
                dtgStyle = dgDatos.TableStyles.Item(0)

                dtgCol = New DataGridTextBoxColumn
                dtgCol.MappingName = "ID"
                dtgCol.HeaderText = "Id"
                dtgCol.Alignment = HorizontalAlignment.Left
                ' Width 0 hides ID on screen while keeping it in the row for edit and delete.
                dtgCol.Width = 0
                dtgStyle.GridColumnStyles.Add(dtgCol)

                dtgCol = New DataGridTextBoxColumn
                dtgCol.MappingName = "CLAVE_CLASE"
                dtgCol.HeaderText = "Clave Clase"
                dtgCol.Alignment = HorizontalAlignment.Left
                dtgCol.Width = 80
                dtgCol.NullText = ""
                dtgStyle.GridColumnStyles.Add(dtgCol)

                dtgCol = New DataGridTextBoxColumn
                dtgCol.MappingName = "NOMBRE_CLASE"
                dtgCol.HeaderText = "Nombre Clase"
                dtgCol.Alignment = HorizontalAlignment.Left
                dtgCol.Width = 192
                dtgCol.NullText = ""
                dtgStyle.GridColumnStyles.Add(dtgCol)

                dtgCol = New DataGridTextBoxColumn
                dtgCol.MappingName = "NUM_HORAS"
                dtgCol.HeaderText = "Num. Horas"
                ' A value of 7.5 shows as 7.50; empty values show as 0.
                dtgCol.Format = "##0.00"
                dtgCol.Alignment = HorizontalAlignment.Right
                dtgCol.Width = 70
                dtgCol.NullText = "0"
                dtgStyle.GridColumnStyles.Add(dtgCol)

                dtgCol = New DataGridTextBoxColumn
                dtgCol.MappingName = "COSTO"
                dtgCol.HeaderText = "Costo"
                ' 1234.5 shows as 1,234.50.
                dtgCol.Format = "##,##0.00"
                dtgCol.Alignment = HorizontalAlignment.Right
                dtgCol.Width = 70
                dtgCol.NullText = "0"
                dtgStyle.GridColumnStyles.Add(dtgCol)

                dtgCol = New DataGridTextBoxColumn
                dtgCol.MappingName = "TOTAL"
                dtgCol.HeaderText = "Total"
                dtgCol.Format = "##,##0.00"
                dtgCol.Alignment = HorizontalAlignment.Right
                dtgCol.Width = 70
                dtgCol.NullText = "0"
                dtgStyle.GridColumnStyles.Add(dtgCol)

                dtgStyle.ReadOnly = True
                dtgStyle.RowHeadersVisible = False
            Catch ex As Exception
                MessageBox.Show("SetTableStyle_ : " & ex.Message)
            End Try
        End Sub

        Private Sub cmbEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEmpresa.SelectedIndexChanged
            If lContinua Then
                FiltraporEmpresa()
            End If
        End Sub

        ''' <summary>
        ''' Writes one audit record with the date, a 24-hour time such as 14:05:09, the user, the
        ''' executable path and form name, the machine name and _descripcion. A failure is only
        ''' shown to the user and does not undo the delete that came before it.
        ''' </summary>
        Private Sub CreaBitacora()
            Try
                Dim parametro As CLS_PARAMETROS = New CLS_PARAMETROS
                ' Mid is 1-based, so this keeps at most the first 4000 characters.
                _descripcion = Mid(_descripcion, 1, 4000)
                parametro.Bita_Fecha = Now.Date
                parametro.Bita_Hora = Format(Date.Now, "HH:mm:ss")
                parametro.Bita_Usuario = gUSUARIO.Login.Trim()
                parametro.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
                parametro.Bita_Descripcion = _descripcion
                parametro.Bita_NombrePc = Environ("COMPUTERNAME")
                parametro.InsertBitacoraUsuarios()
            Catch ex As Exception
                MessageBox.Show("CreaBitacora : " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Turns add, edit, delete and export on or off together; FiltraMovimientos turns add back
        ''' on by itself afterwards.
        ''' </summary>
        Private Sub HabilitaDesa(Valor As Boolean)
            btnAgregar.Enabled = Valor
            btnEditar.Enabled = Valor
            btnBorrar.Enabled = Valor
            btnExportar.Enabled = Valor
        End Sub

        Private Sub cmbTipoNomina_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTipoNomina.SelectedIndexChanged
            If lContinua Then
                filtraPeriodos()
            End If
        End Sub

        Private Sub btnConsultar_Click(sender As Object, e As EventArgs) Handles btnConsultar.Click
            FiltraMovimientos()
        End Sub

        ''' <summary>
        ''' Loads the captures using the cached company, the period text on screen and the selected
        ''' maestro. Edit, delete and export are enabled only when rows come back.
        ''' </summary>
        Private Sub FiltraMovimientos()
            dtMOVIMIENTOS = CLS_GENERAL.GetCapturasMaestros(FiltroEmpresa.Trim(), cmbPeriodos.Text.Trim(), cmbMaestro.SelectedValue)
            If Not dtMOVIMIENTOS Is Nothing AndAlso dtMOVIMIENTOS.Rows.Count > 0 Then
                Me.dgDatos.DataSource = dtMOVIMIENTOS
                HabilitaDesa(True)
            Else
                dgDatos.DataSource = Nothing
                HabilitaDesa(False)
            End If
            ' Add stays available even when the selection has no captures yet.
            btnAgregar.Enabled = True
        End Sub

        ''' <summary>
        ''' Opens the capture dialog in add mode ("A", record id 0) with the current selection
        ''' filled in. It reloads the grid after the modal dialog closes.
        ''' </summary>
        Private Sub btnAgregar_Click(sender As Object, e As EventArgs) Handles btnAgregar.Click
            Dim Captura As New LORVAVEX.ESPIRIT.CAPTURAS.NC850011
            Captura.Operacion = "A"
            Captura.idReg = 0
            Captura.CveEmpresa = FiltroEmpresa.Trim
            Captura.CveMaestro = cmbMaestro.SelectedValue
            Captura.txtPeriodo.Text = Me.cmbPeriodos.Text.Trim
            Captura.txtMaestro.Text = cmbMaestro.Text.Trim()
            Captura.txtNomina.Text = Me.cmbTipoNomina.Text.Trim()
            Captura.ShowDialog()
            Captura.Dispose()
            FiltraMovimientos()
        End Sub

        Private Sub btnEditar_Click(sender As Object, e As EventArgs) Handles btnEditar.Click
            Dim Captura As New LORVAVEX.ESPIRIT.CAPTURAS.NC850011
            Captura.Operacion = "E"
            ' Edit mode ("E") reuses the id of the current grid row.
            Captura.idReg = TotaIdReg()
            Captura.CveEmpresa = FiltroEmpresa.Trim
            Captura.CveMaestro = cmbMaestro.SelectedValue
            Captura.txtPeriodo.Text = Me.cmbPeriodos.Text.Trim
            Captura.txtMaestro.Text = cmbMaestro.Text.Trim()
            Captura.txtNomina.Text = Me.cmbTipoNomina.Text.Trim()
            Captura.ShowDialog()
            Captura.Dispose()
            FiltraMovimientos()
        End Sub

        ''' <summary>
        ''' Returns the ID of the grid's current row. If the grid is empty or the read fails, the
        ''' function is never assigned and returns the Integer default 0.
        ''' </summary>
        Private Function TotaIdReg() As Integer
            Dim dt As DataTable
            Dim dr As DataRow
            Try
                dt = CType(Me.dgDatos.DataSource, DataTable)
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    Dim drv As DataRowView = CType(Me.dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current, DataRowView)
                    dr = drv.Row
                    TotaIdReg = CInt(CDbl(dr("ID")))
                End If
            Catch ex As Exception
                MessageBox.Show("TotaIdReg : " & ex.Message)
            End Try
        End Function

    End Class
End Namespace
