' Lets the user pick a company and branch on each of two sides: the left grid lists every worker
' of that branch, and the right grid lists the workers configured for prorrateo with their
' percentages. A worker is added from the left grid to the right-side configuration at 0 percent,
' removed from it, or given a new percentage in a capture panel that warns when the worker's total
' passes 100. Each side cascades from company to branch to grid through CLS_CATALOGOS calls. The
' lcontinua flag keeps combo events from querying until load has finished. TomaValor and
' TomaValorPRO copy the current row into form fields, and the button handlers then read those
' fields.
Imports Minetra.CN.Generales
Imports Minetra.Services
Imports Minetra.AccesoDatos

Namespace ESPIRIT.CAPTURAS
Public Class NC800010

#Region "Variables Globales"
    ''' <summary>
    ''' Left-side tables: the companies the user's login may see, the branches of the chosen company
    ''' and the workers of the chosen branch. Each service call replaces its table rather than
    ''' merging into it.
    ''' </summary>
    Dim dtEMPRESA As New DataTable
    Dim dtSUCURSALES As New DataTable
    Dim dtTRABAJADORES As New DataTable

    ''' <summary>
    ''' The same three tables for the prorrateo side. Its company list comes from the same call as
    ''' dtEMPRESA but is fetched and bound separately, so the two combos select independently.
    ''' </summary>
    Dim dtEMPRESAPRO As New DataTable
    Dim dtSUCURSALESPRO As New DataTable
    Dim dtTRABAJADORESPRO As New DataTable

    Dim txtCurrent As TextBox
    ''' <summary>
    ''' Stays False until load has bound every combo. While it is False the SelectedIndexChanged
    ''' handlers do nothing, so setting DataSource and SelectedIndex during load runs no extra
    ''' queries.
    ''' </summary>
    Dim lcontinua As Boolean = False

    ''' <summary>
    ''' Keys saved by the filter methods; the button handlers send these saved values rather than
    ''' rereading the combos.
    ''' </summary>
    Dim FiltroEmpresa As String
    Dim FiltroSucursal As String

    Dim FiltroEmpresaPRO As String
    Dim FiltroSucursalPRO As String

    Dim _descripcionBITA As String

    ''' <summary>
    ''' Values of the current prorrateo row, filled by TomaValorPRO (and _cveTrabSel also by
    ''' TomaValor). Each handler must call the matching Toma method before it reads them.
    ''' </summary>
    Dim _ID As Integer
    Dim _cveTrabSel As String
    Dim _nomTrabSel As String
    Dim _porTrabSel As String

#End Region

#Region "Load"
    Private Sub NC800010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The form is shown before the catalog queries, so the window appears while they run.
            Me.Show()
            pnlCaptura.Visible = False
            ' Column styles are added before any data is bound, then the catalogs load, and
            ' lcontinua is raised last.
            SetTableStyle_()
            SetTableStylePRO_()
            SetCatalogosGenerales()
            lcontinua = True
        Catch ex As Exception
            MessageBox.Show("NC800010_Load : " & ex.Message)
        End Try
    End Sub
#End Region

#Region "Cerrar Forma"
    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Dispose(True)
    End Sub
#End Region

#Region "Metodos"

    'cargar catalogos()
    Private Sub SetCatalogosGenerales()
        TomaCatalogo()
    End Sub

    'tomar valores de catalogos()
    Private Sub TomaCatalogo()
        Try
            ' With no companies the left controls are disabled and no branch or worker query is
            ' made for that side.
            dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
            If Not (dtEMPRESA Is Nothing) AndAlso dtEMPRESA.Rows.Count > 0 Then
                cmbEmpresa.DataSource = dtEMPRESA
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                cmbEmpresa.SelectedIndex = 0
                HabilitaDesa(True)
                FiltraPorEmpresa()
            Else
                HabilitaDesa(False)
            End If

            ' The prorrateo side loads second. Both worker-filter methods set the shared Editar,
            ' Borrar and Excel buttons, so after load those buttons follow the prorrateo grid
            ' whenever its company list has rows.
            dtEMPRESAPRO = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
            If Not (dtEMPRESAPRO Is Nothing) AndAlso dtEMPRESAPRO.Rows.Count > 0 Then
                cmbEmpresaPRO.DataSource = dtEMPRESAPRO
                cmbEmpresaPRO.DisplayMember = "nombre_compania"
                cmbEmpresaPRO.ValueMember = "CLAVE_COMPANIA"
                cmbEmpresaPRO.SelectedIndex = 0
                FiltraPorEmpresaPRO()
            End If

        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try
    End Sub

    'filtrar empresa sucursal y trabajador()
    Private Sub FiltraPorEmpresa()
        Try
            FiltroEmpresa = CStr(cmbEmpresa.SelectedValue)
            dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesRegPatronalPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
            If Not (dtSUCURSALES Is Nothing) AndAlso dtSUCURSALES.Rows.Count > 0 Then
                cmbSucursal.DataSource = dtSUCURSALES
                cmbSucursal.DisplayMember = "nombre_sucursal"
                cmbSucursal.ValueMember = "CLAVE_SUCURSAL"
                cmbSucursal.SelectedIndex = 0
            End If
            ' Called directly because the branch combo's event does nothing while lcontinua is
            ' False.
            filtraTrabajadores()
        Catch ex As Exception
            MessageBox.Show("FiltraPorEmpresa : " & ex.Message)
        End Try
    End Sub

    Private Sub FiltraPorEmpresaPRO()
        Try
            FiltroEmpresaPRO = CStr(cmbEmpresaPRO.SelectedValue)
            dtSUCURSALESPRO = CLS_CATALOGOS.GetCatalogoSucursalesRegPatronalPfl(gUSUARIO.Login.Trim, FiltroEmpresaPRO.Trim)
            If Not (dtSUCURSALESPRO Is Nothing) AndAlso dtSUCURSALESPRO.Rows.Count > 0 Then
                cmbSucursalPRO.DataSource = dtSUCURSALESPRO
                cmbSucursalPRO.DisplayMember = "nombre_sucursal"
                cmbSucursalPRO.ValueMember = "CLAVE_SUCURSAL"
                cmbSucursalPRO.SelectedIndex = 0
            End If
            filtraTrabajadoresPRO()
        Catch ex As Exception
            MessageBox.Show("FiltraPorEmpresaPRO : " & ex.Message)
        End Try
    End Sub

    Private Sub filtraTrabajadores()
        FiltroSucursal = CStr(cmbSucursal.SelectedValue)
        ' The grid is bound to the whole table, so the table's DefaultView is what txtNombre later
        ' filters.
        dtTRABAJADORES = CLS_CATALOGOS.GetTrabajadoresTodosEmpresaSucursalByGrupoPfl(FiltroEmpresa.Trim, FiltroSucursal.Trim)
        If Not (dtTRABAJADORES Is Nothing) AndAlso dtTRABAJADORES.Rows.Count > 0 Then
            dgDatos.Enabled = True
            dgDatos.DataSource = dtTRABAJADORES
            dgDatos.Select(0)
            btnEditar.Enabled = True
            btnBorrar.Enabled = True
            btnExcel.Enabled = True
        Else
            ' An empty or Nothing result clears the grid and disables the three shared action
            ' buttons.
            dgDatos.Enabled = False
            dgDatos.DataSource = Nothing
            btnEditar.Enabled = False
            btnBorrar.Enabled = False
            btnExcel.Enabled = False
        End If
    End Sub

    Private Sub filtraTrabajadoresPRO()
        FiltroSucursalPRO = CStr(cmbSucursalPRO.SelectedValue)
        dtTRABAJADORESPRO = CLS_CATALOGOS.GetConfigTrabajadoresProrrateo(FiltroEmpresaPRO.Trim, FiltroSucursalPRO.Trim)
        If Not (dtTRABAJADORESPRO Is Nothing) AndAlso dtTRABAJADORESPRO.Rows.Count > 0 Then
            dgProrrateo.Enabled = True
            dgProrrateo.DataSource = dtTRABAJADORESPRO
            dgProrrateo.Select(0)
            ' These buttons are shared with filtraTrabajadores, and whichever of the two runs last
            ' decides their state.
            btnEditar.Enabled = True
            btnBorrar.Enabled = True
            btnExcel.Enabled = True
        Else
            dgProrrateo.Enabled = False
            dgProrrateo.DataSource = Nothing
            btnEditar.Enabled = False
            btnBorrar.Enabled = False
            btnExcel.Enabled = False
        End If
    End Sub

    Private Sub SetTableStyle_()
        Try
            Dim TextCol As DataGridTextBoxColumn
            Dim cm As DataGridTableStyle

            dgDatos.AllowNavigation = True
            ' Uses the first existing table style, so the grid must already have one. Without one
            ' the exception is caught and shown, and no columns are added.
            cm = dgDatos.TableStyles(0)

            TextCol = New DataGridTextBoxColumn
            TextCol.MappingName = "CLAVE_TRABAJADOR"
            TextCol.HeaderText = "Clave"
            TextCol.Alignment = HorizontalAlignment.Left
            TextCol.Width = 80
            TextCol.NullText = ""
            cm.GridColumnStyles.Add(TextCol)

            TextCol = New DataGridTextBoxColumn
            TextCol.MappingName = "nombre_completo"
            TextCol.HeaderText = "Nombre"
            TextCol.Alignment = HorizontalAlignment.Left
            TextCol.NullText = ""
            TextCol.Width = 301
            cm.GridColumnStyles.Add(TextCol)

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    Private Sub SetTableStylePRO_()
        Try
            Dim TextCol As DataGridTextBoxColumn
            Dim cm As DataGridTableStyle

            dgProrrateo.AllowNavigation = True
            cm = dgProrrateo.TableStyles(0)

            TextCol = New DataGridTextBoxColumn
            TextCol.MappingName = "ID"
            TextCol.HeaderText = "ID"
            TextCol.Alignment = HorizontalAlignment.Left
            ' Width 0 keeps ID out of sight; TomaValorPRO reads ID from the row itself, not from
            ' the column.
            TextCol.Width = 0
            TextCol.NullText = ""
            cm.GridColumnStyles.Add(TextCol)

            TextCol = New DataGridTextBoxColumn
            TextCol.MappingName = "CLAVE_TRABAJADOR"
            TextCol.HeaderText = "Clave"
            TextCol.Alignment = HorizontalAlignment.Left
            TextCol.Width = 70
            TextCol.NullText = ""
            cm.GridColumnStyles.Add(TextCol)

            TextCol = New DataGridTextBoxColumn
            TextCol.MappingName = "nombre_completo"
            TextCol.HeaderText = "Nombre"
            TextCol.Alignment = HorizontalAlignment.Left
            TextCol.NullText = ""
            TextCol.Width = 284
            cm.GridColumnStyles.Add(TextCol)

            TextCol = New DataGridTextBoxColumn
            TextCol.MappingName = "PORC_PRORRATEO"
            TextCol.HeaderText = "Porcentaje"
            TextCol.Alignment = HorizontalAlignment.Left
            TextCol.NullText = ""
            TextCol.Width = 71
            cm.GridColumnStyles.Add(TextCol)

            TextCol = New DataGridTextBoxColumn
            TextCol.MappingName = "PORC_TOTAL"
            TextCol.HeaderText = "Porc. Total"
            TextCol.Alignment = HorizontalAlignment.Left
            TextCol.NullText = ""
            TextCol.Width = 71
            cm.GridColumnStyles.Add(TextCol)

        Catch ex As Exception
            MessageBox.Show("SetTableStylePRO_ : " & ex.Message)
        End Try
    End Sub

    Private Sub TomaValor()
        Try
            Dim tblx As DataTable
            Dim rowx As DataRow
            tblx = CType(dgDatos.DataSource, DataTable)

            If Not (tblx Is Nothing) AndAlso tblx.Rows.Count > 0 Then
                ' The currency manager gives the current row of the table's default view, so after
                ' a name filter it is the row shown on screen.
                rowx = CType(dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current, DataRowView).Row

                ' On an empty or unbound grid nothing is read, and _cveTrabSel keeps its previous
                ' value.
                _cveTrabSel = CStr(rowx("CLAVE_TRABAJADOR"))
            End If
        Catch ex As Exception
            MessageBox.Show("TomaValor : " & ex.Message)
        End Try
    End Sub

    Private Sub TomaValorPRO()
        Try
            Dim tblx As DataTable
            Dim rowx As DataRow
            tblx = CType(dgProrrateo.DataSource, DataTable)

            If Not (tblx Is Nothing) AndAlso tblx.Rows.Count > 0 Then
                rowx = CType(dgProrrateo.BindingContext(dgProrrateo.DataSource, dgProrrateo.DataMember).Current, DataRowView).Row

                ' CInt and CStr throw on a null cell. The Catch reports it, and only the fields
                ' read before that cell have new values.
                _ID = CInt(rowx("ID"))
                _cveTrabSel = CStr(rowx("CLAVE_TRABAJADOR"))
                _nomTrabSel = CStr(rowx("nombre_completo"))
                _porTrabSel = CStr(rowx("PORC_PRORRATEO"))
            End If
        Catch ex As Exception
            MessageBox.Show("TomaValor : " & ex.Message)
        End Try
    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myWhere As DataGridCell
        ' Moves the current cell to column 0 of the same row and selects that row, so a click on
        ' any cell highlights the whole row.
        myWhere.RowNumber = dgDatos.CurrentRowIndex
        myWhere.ColumnNumber = 0
        dgDatos.CurrentCell = myWhere
        dgDatos.Select(myWhere.RowNumber)
    End Sub

    Private Sub CreaBitacora()
        Try
            Dim bita As New CLS_PARAMETROS
            ' Keeps at most the first 2000 characters; shorter text is unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            bita.Bita_Fecha = Now.Date
            ' The date is stored at midnight and the time as 24-hour text, such as 14:05:09.
            bita.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            bita.Bita_Usuario = gUSUARIO.Login.Trim
            bita.Bita_Ejecuta = Application.ExecutablePath + "   forma : " + Me.Name
            bita.Bita_Descripcion = _descripcionBITA
            bita.Bita_NombrePc = Environ("COMPUTERNAME")
            bita.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    'HABILITAR CONTROLES()
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        ' Touches only the left company combo, the left grid and the shared buttons; the branch
        ' combo and the prorrateo controls keep their state.
        cmbEmpresa.Enabled = Valor
        dgDatos.Enabled = Valor
        btnEditar.Enabled = Valor
        btnBorrar.Enabled = Valor
        btnExcel.Enabled = Valor
    End Sub

#End Region

#Region "ComboBox"

    Private Sub cmbEmpresa_SelectedIndexChanged1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lcontinua Then
            FiltraPorEmpresa()
        End If
    End Sub

    Private Sub cmbSucursal_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSucursal.SelectedIndexChanged
        If lcontinua Then
            filtraTrabajadores()
        End If
    End Sub

    Private Sub cmbEmpresaPRO_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresaPRO.SelectedIndexChanged
        If lcontinua Then
            FiltraPorEmpresaPRO()
        End If
    End Sub

    Private Sub cmbSucursalPRO_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSucursalPRO.SelectedIndexChanged
        If lcontinua Then
            filtraTrabajadoresPRO()
        End If
    End Sub

#End Region

#Region "Botones"

    Private Sub btnPasa1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPasa1.Click
        TomaValor()
        ' Uses the left-side filters for the source worker and the right-side filters for the
        ' target, with 0 percent. Clearing txtNombre raises its TextChanged, whose filter becomes
        ' like '%', so every worker shows again.
        CLS_CATALOGOS.ActualizaConfigTrabajadoresProrrateo(FiltroEmpresa.Trim, FiltroSucursal.Trim, _cveTrabSel.Trim, FiltroEmpresaPRO.Trim, FiltroSucursalPRO.Trim, 0.0)
        filtraTrabajadoresPRO()
        txtNombre.Text = ""
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        TomaValorPRO()
        ' The delete is keyed by worker and the right-side company and branch, all taken from the
        ' current prorrateo row.
        CLS_CATALOGOS.BorraConfigTrabajadoresProrrateo(_cveTrabSel.Trim, FiltroEmpresaPRO.Trim, FiltroSucursalPRO.Trim)
        filtraTrabajadoresPRO()
    End Sub

    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        TomaValorPRO()
        pnlCaptura.Visible = True
        ' The caption is cut to 45 characters. For example, a 6-character key keeps the key, " - "
        ' and the first 36 characters of the name.
        Label8.Text = Mid(_cveTrabSel.Trim & " - " & _nomTrabSel.Trim, 1, 45)
        txtPorcentaje.Text = _porTrabSel.Trim
        txtPorcentaje.Focus()
    End Sub

    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        btnEditar.Enabled = False
        btnBorrar.Enabled = False
        btnCerrar.Enabled = False

        ' Editing, deleting and closing stay disabled while the prorrateo grid is exported.
        ExportaDataGridToExcel(dgProrrateo)

        btnEditar.Enabled = True
        btnBorrar.Enabled = True
        btnCerrar.Enabled = True
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        pnlCaptura.Visible = False
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            ' The new percentage is sent first. SUMA_PORC in the first returned row is the total that
            ' is then compared with 100. An empty or malformed percentage makes CDbl throw; the Catch
            ' reports it and nothing is sent.
            Dim suma As Double = CDbl(CLS_CATALOGOS.ActualizaPorcConfigTrabajadoresProrrateo(_cveTrabSel.Trim, FiltroEmpresaPRO.Trim, FiltroSucursalPRO.Trim, CDbl(txtPorcentaje.Text), _ID).Rows(0)("SUMA_PORC"))
            ' Example: a total of 120 gives diferencia 20 and shows the warning. A total of
            ' exactly 100 is accepted, the grid is reloaded and the panel is hidden.
            Dim diferencia As Double = suma - 100

            If suma > 100 Then
                MessageBox.Show("El porcentaje total del empleado se excede por : " & CStr(diferencia), "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                ' The panel stays open with the focus on the percentage, so the user can enter a
                ' smaller value.
                txtPorcentaje.Focus()
            Else
                filtraTrabajadoresPRO()
                pnlCaptura.Visible = False
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "TextBox"

    Private Sub txtPorcentaje_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPorcentaje.KeyPress
        Dim Keyascii As Short = CShort(Asc(e.KeyChar))
        ' A rejected key comes back as 0, and 0 marks the key as handled, so the text box ignores
        ' it.
        Keyascii = SoloNumeros(Keyascii, CType(sender, TextBox).Text)
        If Keyascii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    Public Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short
        ' Code 8 is Backspace, which is let through so the user can delete characters.
        If Keyascii = 8 Then
            SoloNumeros = Keyascii
            Exit Function
        End If

        'SI QUIERE INCLUIR OTROS CARACTERES SOLO AGREGALOS A LA SIGUIENTE LINEA EN LUGAR DEL PUNTO Y EL SIGNO DE PESOS
        If InStr("1234567890.", Chr(Keyascii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = Keyascii
        End If
    End Function

    Private Sub txtNombre_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNombre.TextChanged
        ' The focus is read before the grid is unbound, because the refocus steps below depend on
        ' it.
        Dim Foco As Boolean = txtNombre.Focused
        Try
            Dim tablita As DataTable
            tablita = CType(dgDatos.DataSource, DataTable)

            ' Doubling apostrophes keeps names that contain one inside the quoted literal. The
            ' trailing % makes this a prefix match. A * or % typed by the user also acts as a
            ' wildcard, and an unmatched [ makes the filter throw, which the Catch reports. When
            ' the grid has no source, tablita is Nothing and the Catch shows that error instead.
            ' Mono's grid begins editing a cell as its rows change, and takes the focus from the name the user types;
            ' unbound while it is filtered, so that it takes the rows anew after a filter that left none, and bound
            ' again also when the filter refuses the name.
            dgDatos.DataSource = Nothing
            Try
                tablita.DefaultView.RowFilter = "nombre_completo like '" & txtNombre.Text.Replace("'", "''") & "%'"
            Finally
                dgDatos.DataSource = tablita
            End Try
            ' The first row is selected only when the filter left rows; with none, the grid shows
            ' nothing.
            If tablita.DefaultView.Count > 0 Then
                dgDatos.Select(0)
            End If
            If Foco AndAlso Not txtNombre.Focused Then txtNombre.Focus()
        Catch ex As Exception
            MessageBox.Show("txtNombre_TextChanged : " & ex.Message)
            ' Under Mono no box has the focus once the message is closed: the name box gets it back.
            If Foco AndAlso Not txtNombre.Focused Then txtNombre.Focus()
        End Try
    End Sub


#End Region

End Class
End Namespace
