' Maintains a per-company catalog of contract document types. On load it fills the SAT
' contract-type and company combos from CLS_CATALOGOS, then loads the selected company's document
' types into a read-only grid. Two views share the form: the list (Panel1/Panel4) and the capture
' panel (Panel3). Add clears the capture fields and Edit copies the current grid row into them;
' Guardar then sends every field to ActualizaTiposContratos and reloads. CveEmpresa, set whenever
' the grid is loaded, is the company that save, delete and the duplicate-key check all act on.
' Delete is refused while dbTRAHISCO still refers to the key.
Imports System.Data.SqlClient
Namespace ESPIRIT.CAPTURAS
Public Class NC540010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' dtCONTRATOS is the current company's document types bound to dgDatos; dtTIPOCONTRATOSSAT
    ''' feeds cmbContratoSAT.
    ''' </summary>
    Dim dtCONTRATOS, dtTIPOCONTRATOSSAT As DataTable
    Dim dtEMPRESA As New DataTable
    ''' <summary>
    ''' "" marks a new record and "E" an edit; only txtClave_LostFocus1 reads it, to run the empty
    ''' and duplicate checks in add mode alone.
    ''' </summary>
    Private _Operacion As String
    ''' <summary>
    ''' Copied from cmbEmpresa in GetTiposContratos, so save, delete and the duplicate check use the
    ''' company whose rows the grid last showed.
    ''' </summary>
    Private CveEmpresa As String
    ''' <summary>
    ''' Stays False while load binds cmbEmpresa, so the SelectedIndexChanged raised by that binding
    ''' doesn't reload the grid before load does it explicitly.
    ''' </summary>
    Dim lcontinua As Boolean

    Private Sub NC540010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            SetTableStyle_()

            lcontinua = False

            ' Index 0 is what Editar uses for rows whose Aplica column reads "EMPRESA".
            cmbAplica.SelectedIndex = 0

            dtTIPOCONTRATOSSAT = CLS_CATALOGOS.GetTiposContratosSAT()
            ' A null or empty SAT catalog leaves the combo unbound and disabled instead of
            ' failing.
            If Not dtTIPOCONTRATOSSAT Is Nothing AndAlso dtTIPOCONTRATOSSAT.Rows.Count > 0 Then
                cmbContratoSAT.Enabled = True
                cmbContratoSAT.DataSource = dtTIPOCONTRATOSSAT
                cmbContratoSAT.DisplayMember = "DESCRIPCION"
                cmbContratoSAT.ValueMember = "CLAVE"
                cmbContratoSAT.SelectedIndex = 0
            Else
                cmbContratoSAT.DataSource = Nothing
                cmbContratoSAT.Enabled = False
            End If

            ' The company list is fetched for the logged-in user's login.
            dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
            If Not dtEMPRESA Is Nothing Then
                If dtEMPRESA.Rows.Count > 0 Then
                    cmbEmpresa.DataSource = dtEMPRESA
                    cmbEmpresa.DisplayMember = "nombre_compania"
                    cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                    cmbEmpresa.SelectedIndex = 0
                    ' Called directly because lcontinua is still False, so the selection events
                    ' raised by the lines above did nothing.
                    Call FiltroporEmpresa()
                    ' Set only when at least one company exists; otherwise later company changes
                    ' never reload and CveEmpresa is never set.
                    lcontinua = True
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("NC540010_Load : " + ex.Message)
        End Try
    End Sub

    Private Sub FiltroporEmpresa()
        Try
            GetTiposContratos()

        Catch ex As Exception
            MessageBox.Show("FiltroporEmpresa : " + ex.Message)
        End Try
    End Sub

    Private Sub GetTiposContratos()
        Try
            ' SelectedValue is an Object; assigning it to the String field relies on late-bound
            ' conversion.
            CveEmpresa = cmbEmpresa.SelectedValue
            ' Every reload resets Informacion to its first item and hides it along with its label,
            ' until a RECIBO category shows it again.
            cmbInformacion.SelectedIndex = 0
            Label10.Visible = False
            cmbInformacion.Visible = False
            dtCONTRATOS = CLS_CATALOGOS.GetTiposContratosByEmpresa(CveEmpresa.Trim)
            ' Without AllowNew False the grid would show an append row, and the row indices read
            ' by Editar and delete would no longer match only real rows.
            dtCONTRATOS.DefaultView.AllowNew = False
            If Not dtCONTRATOS Is Nothing AndAlso dtCONTRATOS.Rows.Count > 0 Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dtCONTRATOS
                ' Selecting row 0 gives Editar, delete and export a current row to read right
                ' after loading.
                dgDatos.Select(0)
                Editar.Enabled = True
                btnBorrar.Enabled = True
                btnExportar.Enabled = True
            Else
                ' With no rows the grid is unbound and edit, delete and export are disabled, so
                ' their handlers never read a row that isn't there.
                dgDatos.Enabled = False
                dgDatos.DataSource = Nothing
                Editar.Enabled = False
                btnBorrar.Enabled = False
                btnExportar.Enabled = False
            End If

        Catch ex As Exception
            MessageBox.Show("GetTiposContratos : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Pins the current cell to column 0 and highlights the whole row, so clicking any cell selects
    ''' the record as a unit.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim mDgc As New DataGridCell

        mDgc.RowNumber = dgDatos.CurrentRowIndex
        mDgc.ColumnNumber = 0

        dgDatos.CurrentCell = mDgc
        dgDatos.Select(mDgc.RowNumber)

    End Sub

    ''' <summary>
    ''' Column order here is the contract Editar relies on: index 0 clave, 1 descripcion, 2 APLICA,
    ''' 3 categoria, 4 ruta, 5 TESTIGO1, 6 DIRECCION1, 7 TESTIGO2, 8 DIRECCION2, 9 INFORMACION, 10
    ''' CONTRATO_SAT, 11 IMP_DEFAULT, 12 IMP_RUTA.
    ''' </summary>
    Private Sub SetTableStyle_()

        Dim tsTextCol As New DataGridTextBoxColumn

        Try
            With tsCalendario
                tsTextCol = New DataGridTextBoxColumn
                tsTextCol.MappingName = "clave"
                tsTextCol.HeaderText = "Clave"
                tsTextCol.Alignment = HorizontalAlignment.Left
                tsTextCol.Width = 50
                .GridColumnStyles.Add(tsTextCol)

                tsTextCol = New DataGridTextBoxColumn
                tsTextCol.MappingName = "descripcion"
                tsTextCol.HeaderText = "Descripcion"
                tsTextCol.Alignment = HorizontalAlignment.Left
                tsTextCol.Width = 258
                .GridColumnStyles.Add(tsTextCol)

                tsTextCol = New DataGridTextBoxColumn
                tsTextCol.MappingName = "APLICA"
                tsTextCol.HeaderText = "Aplica"
                tsTextCol.Alignment = HorizontalAlignment.Left
                tsTextCol.Width = 70
                .GridColumnStyles.Add(tsTextCol)

                tsTextCol = New DataGridTextBoxColumn
                tsTextCol.MappingName = "categoria"
                tsTextCol.HeaderText = "Categoria"
                tsTextCol.Alignment = HorizontalAlignment.Left
                tsTextCol.Width = 70
                .GridColumnStyles.Add(tsTextCol)

                tsTextCol = New DataGridTextBoxColumn
                tsTextCol.MappingName = "ruta"
                tsTextCol.HeaderText = "Archivo"
                tsTextCol.Alignment = HorizontalAlignment.Left
                ' NullText "" shows a database null as an empty cell instead of the default null
                ' text.
                tsTextCol.NullText = ""
                tsTextCol.Width = 230
                .GridColumnStyles.Add(tsTextCol)

                tsTextCol = New DataGridTextBoxColumn
                tsTextCol.MappingName = "TESTIGO1"
                tsTextCol.HeaderText = "TESTIGO1"
                tsTextCol.Alignment = HorizontalAlignment.Left
                tsTextCol.NullText = ""
                ' Width 0 hides this and the following columns on screen while keeping them in the
                ' style, so Editar can still read them by index.
                tsTextCol.Width = 0
                .GridColumnStyles.Add(tsTextCol)

                tsTextCol = New DataGridTextBoxColumn
                tsTextCol.MappingName = "DIRECCION1"
                tsTextCol.HeaderText = "DIRECCION1"
                tsTextCol.Alignment = HorizontalAlignment.Left
                tsTextCol.NullText = ""
                tsTextCol.Width = 0
                .GridColumnStyles.Add(tsTextCol)

                tsTextCol = New DataGridTextBoxColumn
                tsTextCol.MappingName = "TESTIGO2"
                tsTextCol.HeaderText = "TESTIGO2"
                tsTextCol.Alignment = HorizontalAlignment.Left
                tsTextCol.NullText = ""
                tsTextCol.Width = 0
                .GridColumnStyles.Add(tsTextCol)

                tsTextCol = New DataGridTextBoxColumn
                tsTextCol.MappingName = "DIRECCION2"
                tsTextCol.HeaderText = "DIRECCION2"
                tsTextCol.Alignment = HorizontalAlignment.Left
                tsTextCol.NullText = ""
                tsTextCol.Width = 0
                .GridColumnStyles.Add(tsTextCol)

                tsTextCol = New DataGridTextBoxColumn
                tsTextCol.MappingName = "INFORMACION"
                tsTextCol.HeaderText = "INFORMACION"
                tsTextCol.Alignment = HorizontalAlignment.Left
                tsTextCol.NullText = ""
                tsTextCol.Width = 0
                .GridColumnStyles.Add(tsTextCol)

                tsTextCol = New DataGridTextBoxColumn
                tsTextCol.MappingName = "CONTRATO_SAT"
                tsTextCol.HeaderText = "CONTRATO SAT"
                tsTextCol.Alignment = HorizontalAlignment.Left
                tsTextCol.NullText = ""
                tsTextCol.Width = 0
                .GridColumnStyles.Add(tsTextCol)

                tsTextCol = New DataGridTextBoxColumn
                tsTextCol.MappingName = "IMP_DEFAULT"
                tsTextCol.HeaderText = "IMP.DEFAULT"
                tsTextCol.Alignment = HorizontalAlignment.Left
                tsTextCol.NullText = ""
                tsTextCol.Width = 0
                .GridColumnStyles.Add(tsTextCol)

                tsTextCol = New DataGridTextBoxColumn
                tsTextCol.MappingName = "IMP_RUTA"
                tsTextCol.HeaderText = "IMP.RUTA"
                tsTextCol.Alignment = HorizontalAlignment.Left
                tsTextCol.NullText = ""
                tsTextCol.Width = 0
                .GridColumnStyles.Add(tsTextCol)

                ' The grid is read-only; every change goes through the capture panel and Guardar.
                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " + ex.Message)
        End Try

    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub

    Private Sub btnExportar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click

        Call ExportaDataGridToExcel(dgDatos)

    End Sub

    Private Sub Cancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancelar.Click
        SalirCaptura()
    End Sub

    ''' <summary>
    ''' Returns from the capture panel to the list view; Guardar calls it after a reload, and
    ''' Cancelar calls it without saving.
    ''' </summary>
    Private Sub SalirCaptura()
        Panel3.Visible = False
        Panel1.Visible = True
        Panel4.Visible = True
        Panel4.BringToFront()
    End Sub

    ''' <summary>
    ''' One path for both add and edit: _Operacion isn't passed, so ActualizaTiposContratos gets the
    ''' same arguments either way.
    ''' </summary>
    Private Sub Guardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Guardar.Click
        If ValidaDatos() Then
            Try
                ' "SI"/"NO" are the same strings Editar tests when refilling the checkbox.
                Dim strImpDefault As String = IIf(chkImpDefault.Checked, "SI", "NO")
                ' Categoria, Informacion and Aplica are sent as combo positions, not text, so
                ' reordering those combos' items changes what gets stored.
                CLS_CATALOGOS.ActualizaTiposContratos(txtClave.Text.Trim, txtDescripcion.Text.Trim, txtArchivo.Text.Trim, cmbCategoria.SelectedIndex, gUSUARIO.Login.Trim, txtTestigo1.Text.Trim, txtDireccion1.Text.Trim, txtTestigo2.Text.Trim, txtDireccion2.Text.Trim, cmbInformacion.SelectedIndex, CStr(cmbContratoSAT.SelectedValue), strImpDefault, txtRuta.Text.Trim, CveEmpresa.Trim, cmbAplica.SelectedIndex)
                MessageBox.Show("Documento Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Reloading before leaving the panel makes the saved row visible in the grid when
                ' the list reappears.
                GetTiposContratos()
                SalirCaptura()
            Catch ex As Exception
                MessageBox.Show("Guardar_Click : " + ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Only clave, descripcion, archivo, categoria and aplica are reset; the witness, address,
    ''' route, SAT and default-printer fields keep whatever the last edit left in them.
    ''' </summary>
    Private Sub btnAgregar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgregar.Click
        Try
            ' An empty operation turns on the empty and duplicate checks when focus leaves
            ' txtClave.
            _Operacion = ""
            txtClave.Text = ""
            txtDescripcion.Text = ""
            txtArchivo.Text = ""
            cmbCategoria.SelectedIndex = 0
            cmbAplica.SelectedIndex = 0

            Panel4.Visible = False
            Panel1.Visible = False
            Panel3.Visible = True
            Panel3.BringToFront()
            txtClave.Focus()
        Catch ex As Exception
            MessageBox.Show("btnAgregar_Click : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Also bound to the grid's double-click; every field is read from the current row by the
    ''' column indexes fixed in SetTableStyle_.
    ''' </summary>
    Private Sub Editar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Editar.Click, dgDatos.DoubleClick

        Dim dtDatos As New DataTable

        TabControl1.SelectedIndex = 0
        Try
            _Operacion = "E"

            Panel4.Visible = False
            Panel1.Visible = False
            Panel3.Visible = True
            Panel3.BringToFront()

            ' Item returns an Object, so Trim here is a late-bound call.
            txtClave.Text = dgDatos.Item(dgDatos.CurrentRowIndex, 0).Trim
            txtDescripcion.Text = dgDatos.Item(dgDatos.CurrentRowIndex, 1).Trim
            ' "EMPRESA" maps to index 0; any other value maps to 1.
            cmbAplica.SelectedIndex = IIf(dgDatos.Item(dgDatos.CurrentRowIndex, 2).trim = "EMPRESA", 0, 1)
            Dim str As String = dgDatos.Item(dgDatos.CurrentRowIndex, 3)
            ' FindStringExact returns -1 when no item matches, which leaves the category combo
            ' with no selection.
            cmbCategoria.SelectedIndex = cmbCategoria.FindStringExact(str.Trim.ToUpper)
            ' Called explicitly because setting SelectedIndex to the index already selected raises
            ' no SelectedIndexChanged, and the panel would keep the previous row's visibility.
            mostrarinformacion()
            txtArchivo.Text = dgDatos.Item(dgDatos.CurrentRowIndex, 4).Trim
            txtTestigo1.Text = dgDatos.Item(dgDatos.CurrentRowIndex, 5).Trim
            txtDireccion1.Text = dgDatos.Item(dgDatos.CurrentRowIndex, 6).Trim
            txtTestigo2.Text = dgDatos.Item(dgDatos.CurrentRowIndex, 7).Trim
            txtDireccion2.Text = dgDatos.Item(dgDatos.CurrentRowIndex, 8).Trim
            ' The stored INFORMACION value is used directly as a position, matching Guardar, which
            ' stores cmbInformacion.SelectedIndex.
            cmbInformacion.SelectedIndex = dgDatos.Item(dgDatos.CurrentRowIndex, 9)
            cmbContratoSAT.SelectedIndex = dgDatos.Item(dgDatos.CurrentRowIndex, 10)
            chkImpDefault.Checked = IIf(dgDatos.Item(dgDatos.CurrentRowIndex, 11) = "SI", True, False)
            txtRuta.Text = dgDatos.Item(dgDatos.CurrentRowIndex, 12).Trim

        Catch ex As Exception
            MessageBox.Show("Editar_Click : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Takes the key of the current row, looks for it in dbTRAHISCO for the current company, and
    ''' only when no row is found deletes it from dbENC23 and reloads the grid.
    ''' </summary>
    Private Sub btnEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Dim sSql As String
        Dim SqlConn As SqlConnection
        Dim SqlCmd As SqlCommand
        Dim sdaTemp As SqlDataAdapter
        Dim dtAux As New DataTable
        Dim strClaveDoc As String

        strClaveDoc = dgDatos.Item(dgDatos.CurrentRowIndex, 0).Trim

        'Consulta en la tabla de empleados.
        sSql = "select CLAVE_CONTRATO from dbTRAHISCO where (CLAVE_CONTRATO = @ClaveDoc) and (clave_compania = @CveEmpresa)"
        SqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
        SqlConn.Open()
        SqlCmd = New SqlCommand
        SqlCmd.Connection = SqlConn
        SqlCmd.CommandTimeout = 180
        SqlCmd.CommandType = CommandType.Text
        SqlCmd.CommandText = sSql
        SqlCmd.Parameters.AddWithValue("@ClaveDoc", strClaveDoc.Trim)
        SqlCmd.Parameters.AddWithValue("@CveEmpresa", CveEmpresa.Trim)

        sdaTemp = New SqlDataAdapter(SqlCmd)
        sdaTemp.Fill(dtAux)
        'Si encontro clave del documento, no continua.
        If dtAux.Select("CLAVE_CONTRATO = '" & strClaveDoc.Trim.Replace("'", "''") & "'").Length > 0 Then
            MessageBox.Show("El documento tiene referencia en empleados, no se puede borrar.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            ' The lookup connection and objects are released before a new connection is opened for
            ' the delete.
            SqlConn.Close()
            SqlCmd.Dispose()
            dtAux.Dispose()
            sdaTemp.Dispose()
            SqlConn.Dispose()

            'Borra documento.
            sSql = "delete from dbENC23 where (cve40 = @ClaveDoc) and (clave_compania = @CveEmpresa)"
            SqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SqlConn.Open()
            SqlCmd = New SqlCommand
            SqlCmd.Connection = SqlConn
            SqlCmd.CommandTimeout = 180
            SqlCmd.CommandType = CommandType.Text
            SqlCmd.CommandText = sSql
            SqlCmd.Parameters.AddWithValue("@ClaveDoc", strClaveDoc.Trim)
            SqlCmd.Parameters.AddWithValue("@CveEmpresa", CveEmpresa.Trim)

            sdaTemp = New SqlDataAdapter(SqlCmd)
            ' Fill is what executes the DELETE; the statement returns no result set, so no rows
            ' are added to dtAux.
            sdaTemp.Fill(dtAux)
            SqlConn.Close()
            SqlCmd.Dispose()
            dtAux.Dispose()
            sdaTemp.Dispose()
            SqlConn.Dispose()

            MessageBox.Show("Documento borrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            GetTiposContratos()
        End If

        ' Runs on both branches; on the delete branch these objects were already closed and
        ' disposed, and repeating Close and Dispose on these ADO.NET types doesn't throw.
        SqlConn.Close()
        SqlCmd.Dispose()
        dtAux.Dispose()
        sdaTemp.Dispose()
        SqlConn.Dispose()
    End Sub

    ''' <summary>
    ''' KeyPress filter that lets digits, control keys, '.' and '-' through and rejects a second
    ''' '.': with "12.5" typed, another '.' is swallowed. '-' is accepted at any position and more
    ''' than once.
    ''' </summary>
    Private Sub ValidaNumerosReales(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim txtTmp As TextBox = sender

        Try
            'Solo Numeros      
            If Not (Char.IsNumber(e.KeyChar)) And Not (Char.IsControl(e.KeyChar)) Then
                'Punto y guion
                If e.KeyChar <> "." And e.KeyChar <> "-" Then
                    e.Handled = True
                ElseIf e.KeyChar = "." And InStr(txtTmp.Text, ".") > 0 Then
                    e.Handled = True
                End If
            End If
        Catch ex As System.Exception
            MessageBox.Show("ValidaNumerosReales : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' KeyPress filter for digits and control keys only; Char.IsNumber also accepts other Unicode
    ''' numeric characters, not just 0-9.
    ''' </summary>
    Private Sub ValidaNumerosEnteros(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim txtTmp As TextBox = sender
        Try
            'Solo Numeros      
            If Not (Char.IsNumber(e.KeyChar)) And Not (Char.IsControl(e.KeyChar)) Then
                e.Handled = True
            End If
        Catch ex As System.Exception
            MessageBox.Show("ValidaNumerosEnteros : " + ex.Message)
        End Try
    End Sub

    Private Sub btnArchivo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim strRutaActual As String = txtArchivo.Text.Trim
        odAbrirArchivo.FileName = strRutaActual
        odAbrirArchivo.Filter = "RPT Files (*.rpt)|*.rpt"
        odAbrirArchivo.FilterIndex = 1
        odAbrirArchivo.RestoreDirectory = True
        If odAbrirArchivo.ShowDialog() = DialogResult.OK Then
            txtArchivo.Text = odAbrirArchivo.FileName
        Else
            txtArchivo.Text = strRutaActual
        End If
    End Sub

    ''' <summary>
    ''' Checks clave, descripcion and archivo in that order, shows a message for the first empty one
    ''' only and returns False; all filled returns True.
    ''' </summary>
    Private Function ValidaDatos() As Boolean
        Dim blnVal As Boolean = True

        Try
            If txtClave.Text.Trim = "" Then
                blnVal = False
                MessageBox.Show("Debe teclear Clave")
            ElseIf txtDescripcion.Text.Trim = "" Then
                blnVal = False
                MessageBox.Show("Debe teclear Descripcion")
            ElseIf txtArchivo.Text.Trim = "" Then
                blnVal = False
                MessageBox.Show("Debe seleccionar Archivo")
            End If
        Catch ex As System.Exception
            MessageBox.Show("ValidaNumerosEnteros : " + ex.Message)
        End Try
        Return blnVal
    End Function

    ''' <summary>
    ''' Opens the .rpt picker at the current path; on cancel the previous text is put back, so the
    ''' field is never cleared by the dialog.
    ''' </summary>
    Private Sub btnArchivo_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnArchivo.Click
        Dim strRutaActual As String = txtArchivo.Text.Trim
        odAbrirArchivo.FileName = strRutaActual
        odAbrirArchivo.Filter = "RPT Files (*.rpt)|*.rpt"
        odAbrirArchivo.FilterIndex = 1
        odAbrirArchivo.RestoreDirectory = True
        If odAbrirArchivo.ShowDialog() = DialogResult.OK Then
            txtArchivo.Text = odAbrirArchivo.FileName
        Else
            txtArchivo.Text = strRutaActual
        End If
    End Sub

    ' Set while a check shows its message: under Mono, closing the box raises LostFocus again; the field's Focus waits until Mono has moved the focus where the user went.
    Private lValidando As Boolean
    ''' <summary>
    ''' Runs only in add mode. It rejects an empty key, then looks the key up in dbENC23.
    ''' </summary>
    Private Sub txtClave_LostFocus1(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.LostFocus
        If lValidando Then Exit Sub
        lValidando = True
        If _Operacion = "" Then
            Try
                If txtClave.Text.Trim = String.Empty Then
                    MessageBox.Show("Clave debe tener valor.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    DevuelveFoco(txtClave)
                Else
                    Dim SqlConn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
                    SqlConn.Open()
                    Dim SqlCmd As New SqlCommand
                    SqlCmd.Connection = SqlConn
                    SqlCmd.CommandType = CommandType.Text

                    ' Matches the key for this company or any row with aplica = 1, so a key used
                    ' by such a row can't be reused by any company.
                    SqlCmd.CommandText = "select * from dbENC23 where (cve40 = @Clave) and ((clave_empresa = @CveEmpresa) or (aplica = 1))"
                    SqlCmd.Parameters.AddWithValue("@Clave", txtClave.Text.Trim)
                    SqlCmd.Parameters.AddWithValue("@CveEmpresa", CveEmpresa.Trim)
                    ' ExecuteScalar returns the first column of the first row, or Nothing when no
                    ' row matches; CStr(Nothing) is "", which means the key is free.
                    If CStr(SqlCmd.ExecuteScalar) <> "" Then
                        MessageBox.Show("Clave ya Existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        txtClave.Text = ""
                        DevuelveFoco(txtClave)
                    End If
                    SqlConn.Close()
                    SqlCmd.Dispose()
                    SqlConn.Dispose()
                End If
            Catch ex As System.Exception
                MessageBox.Show("txtClave_LostFocus : " + ex.Message)
            End Try
        End If
        ' Every path, including edit mode and the Catch, reaches this queued reset, so the flag
        ' can't stay set after the handler ends.
        BeginInvoke(New MethodInvoker(Sub() lValidando = False))
    End Sub

    Private Sub cmbCategoria_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCategoria.SelectedIndexChanged
        mostrarinformacion()
    End Sub

    ''' <summary>
    ''' RECIBO shows the Informacion combo and label; EVENTUAL or PLANTA enable the SAT combo. The
    ''' text is upper-cased first, so "Planta" counts too.
    ''' </summary>
    Private Sub mostrarinformacion()
        cmbInformacion.Visible = IIf(cmbCategoria.Text.ToUpper = "RECIBO", True, False)
        Label10.Visible = IIf(cmbCategoria.Text.ToUpper = "RECIBO", True, False)

        cmbContratoSAT.Enabled = IIf(cmbCategoria.Text.ToUpper = "EVENTUAL" Or cmbCategoria.Text.ToUpper = "PLANTA", True, False)
        Label11.Enabled = IIf(cmbCategoria.Text.ToUpper = "EVENTUAL" Or cmbCategoria.Text.ToUpper = "PLANTA", True, False)

    End Sub

    ''' <summary>
    ''' Checked means the default printer is used, so the route field, its label and the printer
    ''' picker are disabled; unchecking re-enables them without clearing txtRuta.
    ''' </summary>
    Private Sub chkImpDefault_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkImpDefault.CheckedChanged
        txtRuta.Enabled = Not chkImpDefault.Checked
        Label12.Enabled = Not chkImpDefault.Checked
        Button1.Enabled = Not chkImpDefault.Checked
    End Sub

    ''' <summary>
    ''' Stores the chosen printer's name in txtRuta; cancelling the dialog clears the field rather
    ''' than keeping the old value.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim strRutaPredeterminada As String
        If PrintDialog1.ShowDialog() = DialogResult.OK Then
            strRutaPredeterminada = PrintDialog1.PrinterSettings.PrinterName
            txtRuta.Text = strRutaPredeterminada
        Else
            txtRuta.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Reloads the grid for the newly chosen company only after load has finished its first
    ''' binding.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lcontinua Then
            Call FiltroporEmpresa()
        End If
    End Sub
End Class
End Namespace
