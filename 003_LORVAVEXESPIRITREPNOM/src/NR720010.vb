''' <summary>
''' A Windows form that edits sixteen text fields (four titles, four "raya" texts and two rows of
''' four subtitles) kept per company and per operation. On load it binds the company combo to the
''' catalog returned for the current user's login, then shows the first stored row for the chosen
''' company and operation index. A handler shared by both combos reloads the fields on any later
''' change. The lcontinua flag keeps that handler inactive until loading ends. Accepting copies the
''' trimmed boxes, company key and operation index into a CLS_CATALOGOS instance and calls its
''' update method.
''' </summary>
Public Class NR720010

    Private dtFIRMAS As DataTable
    Dim row As DataRow
    Dim lcontinua As Boolean = False
    Dim dtEMPRESAS As DataTable
    Private _filtroEmpresa As String

    Private Sub NR720010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales()
        lcontinua = True
    End Sub

    Private Sub SetCatalogosGenerales()

        ' Selecting an index here raises the shared change handler, but lcontinua is still False,
        ' so only the explicit FiltraporEmpresa call below loads data.
        cmbOperacion.SelectedIndex = 0
        dtEMPRESAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        ' With no companies the combo is unbound and saving is disabled, so no company key is ever
        ' sent.
        If Not dtEMPRESAS Is Nothing AndAlso dtEMPRESAS.Rows.Count > 0 Then

            Me.cmbEmpresa.DataSource = Me.dtEMPRESAS
            Me.cmbEmpresa.DisplayMember = "nombre_compania"
            Me.cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            ' Because of ValueMember, this is the CLAVE_COMPANIA of the first company row.
            Me._filtroEmpresa = cmbEmpresa.SelectedValue
            btnAceptar.Enabled = True
            FiltraporEmpresa(_filtroEmpresa, cmbOperacion.SelectedIndex)
        Else
            Me.cmbEmpresa.DataSource = Nothing
            btnAceptar.Enabled = False
        End If

    End Sub


    '--- Modificaciones premios 2009
    Private Sub FiltraporEmpresa(ByVal cveemp As String, ByVal opera As Integer)
        dtFIRMAS = CLS_CATALOGOS.GetFirmasByEmpresa(cveemp, opera)
        ' Accept stays enabled even when no row exists, so saving then sends the cleared boxes for
        ' this company and operation.
        btnAceptar.Enabled = True
        If Not dtFIRMAS Is Nothing AndAlso dtFIRMAS.Rows.Count > 0 Then
            ' Only the first returned row is shown; any further rows are ignored.
            Me.row = dtFIRMAS.Rows(0)

            ' DBNull columns become empty strings; IIf evaluates both branches, so each column is
            ' read twice.
            txtTitulo1.Text = IIf(Not IsDBNull(Me.row.Item("TITULO1")), Me.row.Item("TITULO1"), "")
            txtTitulo2.Text = IIf(Not IsDBNull(Me.row.Item("TITULO2")), Me.row.Item("TITULO2"), "")
            txtTitulo3.Text = IIf(Not IsDBNull(Me.row.Item("TITULO3")), Me.row.Item("TITULO3"), "")
            txtTitulo4.Text = IIf(Not IsDBNull(Me.row.Item("TITULO4")), Me.row.Item("TITULO4"), "")

            txtRaya1.Text = IIf(Not IsDBNull(Me.row.Item("RAYA1")), Me.row.Item("RAYA1"), "")
            txtRaya2.Text = IIf(Not IsDBNull(Me.row.Item("RAYA2")), Me.row.Item("RAYA2"), "")
            txtRaya3.Text = IIf(Not IsDBNull(Me.row.Item("RAYA3")), Me.row.Item("RAYA3"), "")
            txtRaya4.Text = IIf(Not IsDBNull(Me.row.Item("RAYA4")), Me.row.Item("RAYA4"), "")

            txtSub1A.Text = IIf(Not IsDBNull(Me.row.Item("SUBTITULO1A")), Me.row.Item("SUBTITULO1A"), "")
            txtSub2A.Text = IIf(Not IsDBNull(Me.row.Item("SUBTITULO2A")), Me.row.Item("SUBTITULO2A"), "")
            txtSub3A.Text = IIf(Not IsDBNull(Me.row.Item("SUBTITULO3A")), Me.row.Item("SUBTITULO3A"), "")
            txtSub4A.Text = IIf(Not IsDBNull(Me.row.Item("SUBTITULO4A")), Me.row.Item("SUBTITULO4A"), "")

            txtSub1B.Text = IIf(Not IsDBNull(Me.row.Item("SUBTITULO1B")), Me.row.Item("SUBTITULO1B"), "")
            txtSub2B.Text = IIf(Not IsDBNull(Me.row.Item("SUBTITULO2B")), Me.row.Item("SUBTITULO2B"), "")
            txtSub3B.Text = IIf(Not IsDBNull(Me.row.Item("SUBTITULO3B")), Me.row.Item("SUBTITULO3B"), "")
            txtSub4B.Text = IIf(Not IsDBNull(Me.row.Item("SUBTITULO4B")), Me.row.Item("SUBTITULO4B"), "")
        Else
            ' Clearing every box keeps the previous company's texts from staying on screen and
            ' being saved under the new key.
            txtTitulo1.Text = ""
            txtTitulo2.Text = ""
            txtTitulo3.Text = ""
            txtTitulo4.Text = ""
            txtRaya1.Text = ""
            txtRaya2.Text = ""
            txtRaya3.Text = ""
            txtRaya4.Text = ""
            txtSub1A.Text = ""
            txtSub2A.Text = ""
            txtSub3A.Text = ""
            txtSub4A.Text = ""
            txtSub1B.Text = ""
            txtSub2B.Text = ""
            txtSub3B.Text = ""
            txtSub4B.Text = ""

        End If
    End Sub

    Private Sub NR720010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        Try
            Dim clase As New CLS_CATALOGOS

            ' Both buttons are disabled while the update runs, and Finally re-enables them whether
            ' it succeeds or throws.
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            clase.Titulo1 = txtTitulo1.Text.Trim
            clase.Titulo2 = txtTitulo2.Text.Trim
            clase.Titulo3 = txtTitulo3.Text.Trim
            clase.Titulo4 = txtTitulo4.Text.Trim

            clase.Raya1 = txtRaya1.Text.Trim
            clase.Raya2 = txtRaya2.Text.Trim
            clase.Raya3 = txtRaya3.Text.Trim
            clase.Raya4 = txtRaya4.Text.Trim

            clase.Subt1A = txtSub1A.Text.Trim
            clase.Subt2A = txtSub2A.Text.Trim
            clase.Subt3A = txtSub3A.Text.Trim
            clase.Subt4A = txtSub4A.Text.Trim

            clase.Subt1B = txtSub1B.Text.Trim
            clase.Subt2B = txtSub2B.Text.Trim
            clase.Subt3B = txtSub3B.Text.Trim
            clase.Subt4B = txtSub4B.Text.Trim

            ' The key comes from the field last set at load or by the combo handler, not from the
            ' combo directly.
            clase.Empresa = _filtroEmpresa.Trim
            ' The operation is sent as index text, e.g. "1" for the second item, matching the
            ' integer used when loading.
            clase.Operacion = cmbOperacion.SelectedIndex.ToString

            clase.ActualizaFirmasByEmpresa()

            MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            ' Any failure, including one from the update, only produces a message prefixed with
            ' the method name and is not rethrown.
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try

    End Sub

    Private Sub cmbOperacion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged, cmbOperacion.SelectedIndexChanged
        ' Both combos route here, so changing either company or operation reloads all sixteen
        ' boxes.
        If lcontinua Then
            Me._filtroEmpresa = cmbEmpresa.SelectedValue
            FiltraporEmpresa(_filtroEmpresa, cmbOperacion.SelectedIndex)
            ' At index 1 the fourth box of each group is hidden, yet its text is still loaded and
            ' saved.
            txtTitulo4.Visible = IIf(cmbOperacion.SelectedIndex = 1, False, True)
            txtRaya4.Visible = IIf(cmbOperacion.SelectedIndex = 1, False, True)
            txtSub4A.Visible = IIf(cmbOperacion.SelectedIndex = 1, False, True)
            txtSub4B.Visible = IIf(cmbOperacion.SelectedIndex = 1, False, True)
        End If
    End Sub

End Class
