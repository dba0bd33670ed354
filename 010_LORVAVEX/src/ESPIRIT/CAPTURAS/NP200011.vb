' A worker-deletion screen. The user picks a company and then a branch, and that branch's workers
' load into the left grid. The user moves workers one at a time into the right grid, then
' confirms, and every worker in the right grid is physically deleted, with one audit log entry
' written per worker. dtTRABAJADORES backs the left grid and dtTRABAJADORES2, a schema clone,
' backs the right; ValidaReg recomputes the counters and button states after each change. On Load,
' the grid styles are built before any data is bound, and lContinua2 is set True only at the end,
' so combo events fired during the initial binding do not trigger extra reloads.
Namespace ESPIRIT.CAPTURAS
Public Class NP200011
    '-variables, constantes auxiliares-
    Dim dtTRABAJADORES As DataTable
    ''' <summary>
    ''' Holds the workers chosen for deletion. It is a clone of dtTRABAJADORES with the same columns
    ''' and starts with no rows; it is rebuilt empty on every reload.
    ''' </summary>
    Dim dtTRABAJADORES2 As DataTable
    Dim dtCOMPANIAS As DataTable
    Dim lContinua As Boolean = True
    ''' <summary>
    ''' Gate for the combo SelectedIndexChanged handlers. It stays False while Load binds the
    ''' company combo, so that binding does not start a reload.
    ''' </summary>
    Dim lContinua2 As Boolean = False
    ''' <summary>
    ''' Company key taken from the combo's SelectedValue. It is sent with each worker key on
    ''' deletion and written to the audit text.
    ''' </summary>
    Dim _filtroCveEmpresa As String
    Dim _filtroCveSucursal As String
    Dim dtSUCURSALES As DataTable
    ''' <summary>
    ''' Audit text built per deleted worker and consumed by CreaBitacora, which cuts it to 2000
    ''' characters.
    ''' </summary>
    Dim _descripcionBITA As String

    Private Sub NP200010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call SetTableStyle1_()
        Call SetTableStyle2_()
        Call SetCatalogoTrabajadores_()
        Me.Label2.Visible = False
        lContinua2 = True
    End Sub

    Private Sub NP200010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control, as Tab would.
        If e.KeyCode = Keys.Enter Then Me.ProcessTabKey(True)
    End Sub

    Private Sub NP200010_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
    End Sub

    ''' <summary>
    ''' Bound to btnGrabar. It deletes every row present in the right grid's table, whatever search
    ''' filter the left grid has.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        Dim dtBorrar As DataTable
        Dim CLAVE As String
        Try
            If MessageBox.Show("Confirma el Borrado Fisico de los Empleados Seleccionados?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                ' Both buttons stay disabled while the loop runs, because DoEvents lets other
                ' clicks be processed in the middle of the loop.
                Me.btnGrabar.Enabled = False
                Me.btnCerrar.Enabled = False
                Me.Label2.Visible = True
                dtBorrar = dgTrabajadores2.DataSource
                For Each oRow As DataRow In dtBorrar.Rows
                    CLAVE = oRow.Item("CLAVE_TRABAJADOR")
                    Me.Label2.Text = "Borrando Trabajador : " & CLAVE.Trim
                    ' DoEvents lets the progress label repaint before each blocking delete.
                    Application.DoEvents()
                    Cursor.Current = Cursors.WaitCursor

                    Dim objTrabajador As New CLS_TRABAJADOR()
                    objTrabajador.Clave = CLAVE.Trim
                    objTrabajador.ClaveCompania = _filtroCveEmpresa.Trim
                    ' Each worker is deleted on its own, identified by worker key plus company
                    ' key. If one delete throws, the loop stops; workers already deleted stay
                    ' deleted and logged.
                    objTrabajador.BorradoFisico()

                    _descripcionBITA = "BORRADO FISICO DE TRABAJADOR"
                    _descripcionBITA += ", Usuario: " & gUSUARIO.Login.Trim
                    _descripcionBITA += ", Clave Empresa: " & _filtroCveEmpresa.Trim
                    _descripcionBITA += ", Clave Trabajador: " & CLAVE.Trim
                    ' The log entry is written only after that worker's delete returns, so a
                    ' failed delete leaves no entry for it.
                    Call Me.CreaBitacora()

                    Cursor.Current = Cursors.Default
                Next
                MessageBox.Show("Registros Borrados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.Label2.Visible = False
                Me.btnCerrar.Enabled = True
                ' Reloading rebuilds both tables from the database. Deleted workers disappear and
                ' the right grid comes back empty, so ValidaReg leaves btnGrabar disabled.
                Call Me.filtraporempresa()
                Call Me.ValidaReg()
            End If
        Catch ex As Exception
            ' After a failure the screen is still reloaded and recounted. The reload has its own
            ' Try so that ValidaReg runs even if the reload also fails.
            MessageBox.Show("btnGrabar_Click: " & ex.Message)
            Me.Label2.Visible = False
            Me.btnCerrar.Enabled = True
            Try
                Call Me.filtraporempresa()
            Catch ex2 As Exception
                MessageBox.Show("btnGrabar_Click: " & ex2.Message)
            End Try
            Call Me.ValidaReg()

        Finally
            Cursor.Current = Cursors.Default
        End Try

    End Sub

    Private Sub btnAyuda_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub


    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Disposing the form closes it.
        Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Loads only the companies allowed for the logged-in user and selects the first. With none,
    ''' the company combo and delete button are disabled and no workers load.
    ''' </summary>
    Private Sub SetCatalogoTrabajadores_()
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If dtCOMPANIAS IsNot Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            Me.cmbEmpresa.DataSource = dtCOMPANIAS
            Me.cmbEmpresa.DisplayMember = "nombre_compania"
            Me.cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            Me.cmbEmpresa.SelectedIndex = 0
            Call HabilitaDesa(True)
            ' Called directly because lContinua2 is still False here, so the SelectedIndexChanged
            ' raised by the binding above is ignored.
            Call filtraporempresa()
        Else
            Call HabilitaDesa(False)
        End If
    End Sub

    ''' <summary>
    ''' Loads the branches of the selected company, passing "S" as given, then reloads workers. With
    ''' no branches the combo is unbound, its SelectedValue is Nothing and FiltraTrabajador shows
    ''' empty grids.
    ''' </summary>
    Private Sub filtraporempresa()
        _filtroCveEmpresa = Me.cmbEmpresa.SelectedValue

        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesOpcionalByGrupoPfl(gUSUARIO.Login, _filtroCveEmpresa.Trim, "S")
        If dtSUCURSALES IsNot Nothing AndAlso dtSUCURSALES.Rows.Count > 0 Then
            Me.cmbSucursal.DisplayMember = "CVEDES"
            Me.cmbSucursal.ValueMember = "CLAVE_SUCURSAL"
            ' DisplayMember and ValueMember are set before DataSource, so the binding uses these
            ' columns from the start.
            Me.cmbSucursal.DataSource = dtSUCURSALES
            Me.cmbSucursal.SelectedIndex = 0
        Else
            Me.cmbSucursal.DataSource = Nothing
        End If
        Call FiltraTrabajador()
    End Sub

    Private Sub FiltraTrabajador()
        _filtroCveEmpresa = Me.cmbEmpresa.SelectedValue
        _filtroCveSucursal = Me.cmbSucursal.SelectedValue

        Me.dgTrabajadores1.DataSource = Nothing
        Me.dgTrabajadores2.DataSource = Nothing

        ' Without a branch no query runs, and the grids end up empty.
        If _filtroCveSucursal Is Nothing Then
            Me.dtTRABAJADORES = Nothing
        Else
            Me.dtTRABAJADORES = CLS_CATALOGOS.GetTrabajadoresTodosEmpresaSucursalByGrupoEstadoPflABC(_filtroCveEmpresa.Trim, _filtroCveSucursal.Trim, "TODOS")
        End If
        If dtTRABAJADORES IsNot Nothing AndAlso dtTRABAJADORES.Rows.Count > 0 Then
            dtTRABAJADORES.DefaultView.Sort = "CLAVE_TRABAJADOR"
            dtTRABAJADORES.DefaultView.AllowNew = False
            ' Clone copies columns but no rows, so ImportRow in btnSelect_Click and btnBack_Click
            ' moves rows between tables with matching schemas.
            dtTRABAJADORES2 = dtTRABAJADORES.Clone()
            dtTRABAJADORES2.DefaultView.Sort = "CLAVE_TRABAJADOR"
            dtTRABAJADORES2.DefaultView.AllowNew = False

            Me.dgTrabajadores1.DataSource = dtTRABAJADORES
            Me.dgTrabajadores2.DataSource = dtTRABAJADORES2
            ' Highlights the first row so btnSelect has a current row right away.
            Me.dgTrabajadores1.Select(0)
        Else
            Me.dgTrabajadores1.DataSource = Nothing
            Me.dgTrabajadores2.DataSource = Nothing
            dtTRABAJADORES2 = Nothing
        End If
        Call ValidaReg()
    End Sub
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Ignored until Load has finished.
        If lContinua2 = True Then
            Call filtraporempresa()
        End If
    End Sub
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        Me.cmbEmpresa.Enabled = Valor
        Me.btnGrabar.Enabled = Valor
    End Sub

    ''' <summary>
    ''' Writes one audit record with date and time stored separately, user, executable path plus
    ''' form name, text cut to 2000 characters by Mid, and machine name. Errors are shown but not
    ''' rethrown, so the delete loop goes on.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim objREG As CLS_PARAMETROS
            objREG = New CLS_PARAMETROS()
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            objREG.Bita_Fecha = Now.Date()
            objREG.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            objREG.Bita_Usuario = gUSUARIO.Login.Trim
            objREG.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            objREG.Bita_Descripcion = _descripcionBITA
            objREG.Bita_NombrePc = Environ("COMPUTERNAME")
            objREG.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the left grid's current row to the right. The row comes from the grid's
    ''' CurrencyManager, so it is the row at the cursor in the sorted, filtered view.
    ''' </summary>
    Private Sub btnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        Try
            Dim dt1 As DataTable = dgTrabajadores1.DataSource
            Dim dt2 As DataTable = dgTrabajadores2.DataSource
            Dim Reg As DataRow

            If dt1 IsNot Nothing AndAlso dt1.Rows.Count > 0 Then
                Reg = CType(CType(dgTrabajadores1.BindingContext(dgTrabajadores1.DataSource, dgTrabajadores1.DataMember), CurrencyManager).Current, DataRowView).Row
                Me.dgTrabajadores1.UnSelect(Me.dgTrabajadores1.CurrentRowIndex)
                ' Both grids are unbound while rows are added and removed, then rebound to the
                ' same tables.
                Me.dgTrabajadores1.DataSource = Nothing
                Me.dgTrabajadores2.DataSource = Nothing
                ' A worker whose vigente column reads "SI" moves only after an extra confirmation;
                ' answering No leaves both tables unchanged.
                If Reg.Item("vigente").ToString.Trim = "SI" Then
                    If MessageBox.Show("El Empleado Seleccionado es VIGENTE, desea continuar?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                        ' ImportRow copies the row into dt2 before Remove takes it out of dt1, so
                        ' the row still exists when it is copied.
                        dt2.ImportRow(Reg)
                        dt1.Rows.Remove(Reg)
                        dt1.DefaultView.RowFilter = ""
                    End If
                Else
                    dt2.ImportRow(Reg)
                    dt1.Rows.Remove(Reg)
                    dt1.DefaultView.RowFilter = ""
                End If
                Me.dgTrabajadores1.DataSource = dt1
                Me.dgTrabajadores2.DataSource = dt2
                Me.ValidaReg()
                ' Clearing the search box raises TextChanged, which reapplies an empty filter to
                ' the left grid.
                Me.txtBuscar.Text = ""

            End If
        Catch ex As Exception
            MessageBox.Show("btnSelect_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the right grid's current row back to the left table, with no vigente check.
    ''' </summary>
    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        Try
            Dim dt1 As DataTable = dgTrabajadores1.DataSource
            Dim dt2 As DataTable = dgTrabajadores2.DataSource
            Dim Reg As DataRow
            If dt2 IsNot Nothing AndAlso dt2.Rows.Count > 0 Then
                Reg = CType(CType(dgTrabajadores1.BindingContext(dgTrabajadores2.DataSource, dgTrabajadores2.DataMember), CurrencyManager).Current, DataRowView).Row
                Me.dgTrabajadores2.UnSelect(Me.dgTrabajadores2.CurrentRowIndex)
                Me.dgTrabajadores1.DataSource = Nothing
                Me.dgTrabajadores2.DataSource = Nothing
                dt1.ImportRow(Reg)
                dt2.Rows.Remove(Reg)
                Me.dgTrabajadores1.DataSource = dt1
                Me.dgTrabajadores2.DataSource = dt2
                Me.ValidaReg()
                Me.txtBuscar.Text = ""

            End If
        Catch ex As Exception
            MessageBox.Show("btnBack_Click : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Adds the key and name columns to the first table style in the left grid's collection. If
    ''' that style is missing, the exception is caught and shown.
    ''' </summary>
    Private Sub SetTableStyle1_()
        Try
            Dim TableStyle As DataGridTableStyle = dgTrabajadores1.TableStyles(0)
            Dim textbox As DataGridTextBoxColumn
            '---Primer Column---
            textbox = New DataGridTextBoxColumn
            textbox.MappingName = "CLAVE_TRABAJADOR"
            textbox.HeaderText = "CLAVE"
            textbox.Alignment = HorizontalAlignment.Left
            textbox.Width = 60
            textbox.NullText = ""
            TableStyle.GridColumnStyles.Add(textbox)
            '---Segundo Column---
            textbox = New DataGridTextBoxColumn
            textbox.MappingName = "nombre_completo"
            textbox.HeaderText = "NOMBRE"
            textbox.Alignment = HorizontalAlignment.Left
            textbox.Width = 218
            textbox.NullText = ""
            TableStyle.GridColumnStyles.Add(textbox)

            TableStyle.ReadOnly = True
            TableStyle.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle1_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same two columns as the left grid, with the name column 235 wide instead of 218.
    ''' </summary>
    Private Sub SetTableStyle2_()
        Try
            Dim TableStyle As DataGridTableStyle = dgTrabajadores2.TableStyles(0)
            Dim textbox As DataGridTextBoxColumn
            '---Primer Column---
            textbox = New DataGridTextBoxColumn
            textbox.MappingName = "CLAVE_TRABAJADOR"
            textbox.HeaderText = "CLAVE"
            textbox.Alignment = HorizontalAlignment.Left
            textbox.Width = 60
            textbox.NullText = ""
            TableStyle.GridColumnStyles.Add(textbox)
            '---Segundo Column---
            textbox = New DataGridTextBoxColumn
            textbox.MappingName = "nombre_completo"
            textbox.HeaderText = "NOMBRE"
            textbox.Alignment = HorizontalAlignment.Left
            textbox.Width = 235
            textbox.NullText = ""
            TableStyle.GridColumnStyles.Add(textbox)

            TableStyle.ReadOnly = True
            TableStyle.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Counters use Rows.Count of the whole table, not the filtered view, so typing a search does
    ''' not change them. For example, 1234 rows show as "Trabajadores: 1,234".
    ''' </summary>
    Private Sub ValidaReg()
        Me.Label7.Text = "Trabajadores: " & Format(If(dtTRABAJADORES Is Nothing, 0, dtTRABAJADORES.Rows.Count), "#,##0")
        Me.Label8.Text = "Trabajadores: " & Format(If(dtTRABAJADORES2 Is Nothing, 0, dtTRABAJADORES2.Rows.Count), "#,##0")
        ' Delete and move-back need at least one row on the right; select needs at least one row
        ' on the left.
        Me.btnGrabar.Enabled = IIf(dtTRABAJADORES2 IsNot Nothing AndAlso dtTRABAJADORES2.Rows.Count > 0, True, False)
        Me.btnSelect.Enabled = IIf(dtTRABAJADORES IsNot Nothing AndAlso dtTRABAJADORES.Rows.Count > 0, True, False)
        Me.btnBack.Enabled = IIf(dtTRABAJADORES2 IsNot Nothing AndAlso dtTRABAJADORES2.Rows.Count > 0, True, False)

    End Sub
    Private Sub txtBuscar_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBuscar.TextChanged
        Try
            Dim dt As DataTable = dgTrabajadores1.DataSource
            Me.dgTrabajadores1.DataSource = Nothing
            ' Keeps rows whose key or full name contains the typed text anywhere. Quotes are
            ' doubled so the filter expression stays valid, e.g. O'NEIL becomes 'O''NEIL'.
            dt.DefaultView.RowFilter = "(CLAVE_TRABAJADOR like '%" & Me.txtBuscar.Text.Trim.Replace("'", "''") & "%') or (nombre_completo like '%" & Me.txtBuscar.Text.Trim.Replace("'", "''") & "%')"
            Me.dgTrabajadores1.DataSource = dt
            If dt.DefaultView.Count > 0 Then
                ' Selects the first match so btnSelect acts on a visible row.
                Me.dgTrabajadores1.Select(0)
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_TextChanged : " & ex.Message)
        End Try

    End Sub

    Private Sub dgTrabajadores1_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgTrabajadores1.CurrentCellChanged
        Dim Cell As DataGridCell
        ' Whatever cell is clicked, the current cell moves to column 0 of that row and the whole
        ' row is highlighted.
        Cell.RowNumber = Me.dgTrabajadores1.CurrentRowIndex
        Cell.ColumnNumber = 0
        Me.dgTrabajadores1.CurrentCell = Cell
        Me.dgTrabajadores1.Select(Cell.RowNumber)
    End Sub

    Private Sub cmbSucursal_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSucursal.SelectedIndexChanged
        If lContinua2 = True Then
            ' A branch change reloads the workers, which also empties the right grid.
            Call FiltraTrabajador()
        End If
    End Sub
End Class
End Namespace
