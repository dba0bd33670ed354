' Partial form logic for viewing and editing a worker's accumulated amounts per concept for one
' year and one company, in two grids: an annual grid (annual, aguinaldo, PTU and finiquito
' columns) and a bimonthly grid (six period columns). Each grid follows the same cycle: Edit or
' Add locks the grid, the worker key and the year, then brings an editing button panel to the
' front; Save writes through mGENERAL, reloads the grid and restores the layout; Cancel only
' restores the layout. Whether Save updates or inserts depends only on whether the concept-key box
' is enabled: Edit disables it and Add enables it. Concept keys are checked against dtCATALOGO,
' which GetCatalogoConceptos_ fills, through an F4 or double-click help list and a LostFocus
' lookup; the shared lContinua flag keeps that lookup from running while help is open.
' FiltroEmpresa, set by FiltroPorEmpresa from cmbEmpresa, is passed to every insert, update and
' delete.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.Procedimientos


Namespace ESPIRIT.CAPTURAS
Partial Public Class NC300010
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Attaches one KeyPress filter to the four annual amount boxes, the six bimonthly boxes and
    ''' the twelve monthly boxes, so each accepts only what ValidaNumerosReales lets through. A new
    ''' amount box must be added here to get the same filtering.
    ''' </summary>
    Private Sub SetValidDataEntryEvents()
        AddHandler txtEditarAnual.KeyPress, AddressOf ValidaNumerosReales
        AddHandler txtEditarAguinaldo.KeyPress, AddressOf ValidaNumerosReales
        AddHandler txtEditarPTU.KeyPress, AddressOf ValidaNumerosReales
        AddHandler txtEditarFiniquito.KeyPress, AddressOf ValidaNumerosReales

        AddHandler txtBimestre1.KeyPress, AddressOf ValidaNumerosReales
        AddHandler txtBimestre2.KeyPress, AddressOf ValidaNumerosReales
        AddHandler txtBimestre3.KeyPress, AddressOf ValidaNumerosReales
        AddHandler txtBimestre4.KeyPress, AddressOf ValidaNumerosReales
        AddHandler txtBimestre5.KeyPress, AddressOf ValidaNumerosReales
        AddHandler txtBimestre6.KeyPress, AddressOf ValidaNumerosReales

        AddHandler txtEnero.KeyPress, AddressOf ValidaNumerosReales
        AddHandler txtFebrero.KeyPress, AddressOf ValidaNumerosReales
        AddHandler txtMarzo.KeyPress, AddressOf ValidaNumerosReales
        AddHandler txtAbril.KeyPress, AddressOf ValidaNumerosReales
        AddHandler txtMayo.KeyPress, AddressOf ValidaNumerosReales
        AddHandler txtJunio.KeyPress, AddressOf ValidaNumerosReales
        AddHandler txtJulio.KeyPress, AddressOf ValidaNumerosReales
        AddHandler txtAgosto.KeyPress, AddressOf ValidaNumerosReales
        AddHandler txtSeptiembre.KeyPress, AddressOf ValidaNumerosReales
        AddHandler txtOctubre.KeyPress, AddressOf ValidaNumerosReales
        AddHandler txtNoviembre.KeyPress, AddressOf ValidaNumerosReales
        AddHandler txtDiciembre.KeyPress, AddressOf ValidaNumerosReales
    End Sub

    ' Validacion de Numeros
    Private Sub ValidaNumerosReales(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        ' The cast assumes the sender is a TextBox; every control wired in SetValidDataEntryEvents
        ' is one.
        Dim txtDato As TextBox = sender
        Try
            ' Digits and control keys such as Backspace always pass. Any other character is
            ' dropped unless it is "." or "-". For example, with "12.5" in the box, typing "."
            ' finds a dot at position 3, so InStr returns more than 0 and the key is dropped. The
            ' minus sign is not limited by position or count here. A value such as "1-2" can be
            ' typed, and the IsNumeric checks at save time are what reject it.
            If Not Char.IsNumber(e.KeyChar) And Not Char.IsControl(e.KeyChar) Then
                If e.KeyChar <> "." And e.KeyChar <> "-" Then
                    e.Handled = True
                ElseIf e.KeyChar = "." And InStr(txtDato.Text, ".") > 0 Then
                    e.Handled = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("ValidaNumerosReales : " & ex.Message)
        End Try
    End Sub

#Region "Control del Form"
#Region "Controles"
    ''' <summary>
    ''' Stores the selected company in FiltroEmpresa and reloads the worker list and the branch,
    ''' department and position catalogs for that company under the logged-in user. The company
    ''' catalog depends only on the login. cmbEmpresa must have a selected value, because Trim is
    ''' called on FiltroEmpresa.
    ''' </summary>
    Private Sub FiltroPorEmpresa()
        FiltroEmpresa = Me.cmbEmpresa.SelectedValue

        dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresTodosPorEmpresa(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        dtDEPTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        dtPUESTOS = CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object,
                                                ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Selection changes are ignored while lContinua2 is False, so the reload runs only after
        ' that flag has been set elsewhere in the class.
        If lContinua2 Then
            FiltroPorEmpresa()
        End If
    End Sub

    ''' <summary>
    ''' Enables or disables the company, year, worker-key and Accept controls as one group.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        txtAnio.Enabled = Valor
        txtClave.Enabled = Valor
        btnAceptar.Enabled = Valor
    End Sub
#End Region
#End Region

#Region "Botones del Form"
    ''' <summary>
    ''' Sets up editing of the selected annual row. Disabling txtEditarClave marks the session as an
    ''' edit, so btnGrabar_Click will issue an update. The grid is shrunk from 352 to 288 to make
    ''' room for the editor. If the grid has no rows, the editor boxes keep whatever they last held,
    ''' and the edit panel is still shown.
    ''' </summary>
    Private Sub btnEditarAnual_Click(ByVal sender As System.Object,
                                     ByVal e As System.EventArgs) Handles btnEditarAnual.Click
        dgAnual.Enabled = False
        dgAnual.Height = 288
        txtEditarClave.Enabled = False
        txtEditarConcepto.Enabled = False
        txtEditarClave.BackColor = Color.White
        txtEditarConcepto.BackColor = Color.White
        txtClave.Enabled = False
        txtAnio.Enabled = False
        txtClave.BackColor = Color.White
        txtAnio.BackColor = Color.White
        Try
            Dim dtDatos As DataTable = dgAnual.DataSource
            If Not dtDatos Is Nothing Then
                If dtDatos.Rows.Count > 0 Then
                    Dim drFilas As DataRow
                    ' Takes the grid's current row from its CurrencyManager. btnBorrarAnual_Click
                    ' uses the same lookup, so both act on the row the user has highlighted.
                    drFilas = CType(Me.dgAnual.BindingContext(Me.dgAnual.DataSource, Me.dgAnual.DataMember).Current, DataRowView).Row
                    txtEditarClave.Text = drFilas("CLAVE_CONCEPTO")
                    txtEditarConcepto.Text = drFilas("descripcion")
                    txtEditarAnual.Text = drFilas("anual")
                    txtEditarAguinaldo.Text = drFilas("aguinaldo")
                    txtEditarPTU.Text = drFilas("ptu")
                    txtEditarFiniquito.Text = drFilas("finiquito")
                End If
            End If
            ' The panel switch and the focus move happen even when no row was loaded.
            pnlBotones2.BringToFront()
            txtEditarAnual.Focus()
        Catch ex As Exception
            MessageBox.Show("btnEditarAnual_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only restores the layout. The editor boxes and the enabled state of txtEditarClave are left
    ''' as they are until the next Edit or Add sets them.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As System.Object,
                                  ByVal e As System.EventArgs) Handles btnCancelar.Click
        dgAnual.Height = 352
        pnlBotones1.BringToFront()
        dgAnual.Enabled = True
        txtClave.Enabled = True
        txtAnio.Enabled = True
    End Sub

    Private Sub btnGrabar_Click(ByVal sender As System.Object,
                                ByVal e As System.EventArgs) Handles btnGrabar.Click
        ' A blank concept key, or an amount that is not a number, is rejected here before it
        ' reaches CDbl.
        If txtEditarClave.Text.Trim() = "" Or Not IsNumeric(txtEditarAnual.Text) Or Not IsNumeric(txtEditarAguinaldo.Text) _
           Or Not IsNumeric(txtEditarPTU.Text) Or Not IsNumeric(txtEditarFiniquito.Text) Then
            MessageBox.Show("No se Aceptan Campos en Blanco",
                            "Presione el botón para continuar",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
        Else
            ' A disabled key box means the editor was opened by btnEditarAnual_Click, so the row
            ' is updated. An enabled key box means it was opened by btnAgregar_Click, so a new row
            ' is inserted. The year and the worker key are passed as raw text, and the four
            ' amounts are converted with CDbl, which the IsNumeric check above has already
            ' cleared.
            If txtEditarClave.Enabled = False Then
                mGENERAL.UpdateAcumuladoAnualTrabajador(txtAnio.Text,
                                                        txtClave.Text,
                                                        txtEditarClave.Text,
                                                        CDbl(txtEditarAnual.Text),
                                                        CDbl(txtEditarAguinaldo.Text),
                                                        CDbl(txtEditarPTU.Text),
                                                        CDbl(txtEditarFiniquito.Text),
                                                        FiltroEmpresa.Trim)
                MessageBox.Show("Acumulado Actualizado Satisfactoriamente.",
                            "Presione el botón para continuar",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
                ' Reloads the annual grid for the same worker and operation selection, so the
                ' change is shown. The lines after it repeat the Cancel layout restore.
                GetAcumuladosAnuales_(txtClave.Text, cmbOperacion.SelectedIndex)

                dgAnual.Height = 352
                pnlBotones1.BringToFront()
                dgAnual.Enabled = True
                txtClave.Enabled = True
                txtAnio.Enabled = True
            Else
                mGENERAL.InsertAcumuladoAnualTrabajador(txtAnio.Text,
                                                        txtClave.Text,
                                                        txtEditarClave.Text,
                                                        CDbl(txtEditarAnual.Text),
                                                        CDbl(txtEditarAguinaldo.Text),
                                                        CDbl(txtEditarPTU.Text),
                                                        CDbl(txtEditarFiniquito.Text),
                                                        FiltroEmpresa.Trim)
                MessageBox.Show("Acumulado Agregado Satisfactoriamente.",
                            "Presione el botón para continuar",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
                ' Same reload and layout restore as the update branch, run after an insert.
                GetAcumuladosAnuales_(txtClave.Text, cmbOperacion.SelectedIndex)

                dgAnual.Height = 352
                pnlBotones1.BringToFront()
                dgAnual.Enabled = True
                txtClave.Enabled = True
                txtAnio.Enabled = True
            End If
        End If
    End Sub

    Private Sub btnBorrarAnual_Click(ByVal sender As System.Object,
                                     ByVal e As System.EventArgs) Handles btnBorrarAnual.Click
        Dim drFilas As DataRow
        ' Exits without a message when the grid has no source or no rows, so the Current lookup
        ' below always has a row.
        If Me.dgAnual.DataSource Is Nothing OrElse Me.dgAnual.BindingContext(Me.dgAnual.DataSource, Me.dgAnual.DataMember).Count = 0 Then Exit Sub
        drFilas = CType(Me.dgAnual.BindingContext(Me.dgAnual.DataSource, Me.dgAnual.DataMember).Current, DataRowView).Row
        ' The key is right-trimmed only for the prompt. The delete call receives it as stored in
        ' the row. Yes is the default button.
        If MessageBox.Show("¿Desea Eliminar el Concepto : " & RTrim(drFilas("CLAVE_CONCEPTO")) & " del Acumulado Anual del Trabajador? ",
                           "Seleccione una opción",
                           MessageBoxButtons.YesNo,
                           MessageBoxIcon.Question,
                           MessageBoxDefaultButton.Button1) = System.Windows.Forms.DialogResult.Yes Then
            ' Deletes by the concept key of the highlighted grid row, not by the contents of the
            ' editor boxes.
            mGENERAL.DeleteAcumuladoAnualTrabajador(txtAnio.Text,
                                             txtClave.Text,
                                             CStr(drFilas("CLAVE_CONCEPTO")),
                                             FiltroEmpresa.Trim)
            MessageBox.Show("Acumulado Eliminado Satisfactoriamente.",
                            "Presione el botón para continuar",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
            GetAcumuladosAnuales_(txtClave.Text, cmbOperacion.SelectedIndex)
        End If
    End Sub

    ''' <summary>
    ''' Prepares the editor for a new concept. Enabling txtEditarClave is what makes btnGrabar_Click
    ''' insert rather than update. The description box stays disabled, because it is filled only by
    ''' the catalog lookup in txtEditarClave_LostFocus.
    ''' </summary>
    Private Sub btnAgregar_Click(ByVal sender As System.Object,
                                 ByVal e As System.EventArgs) Handles btnAgregar.Click
        dgAnual.Enabled = False
        dgAnual.Height = 288
        txtEditarClave.Text = ""
        txtEditarConcepto.Text = ""
        txtEditarClave.Enabled = True
        txtEditarConcepto.Enabled = False
        txtEditarConcepto.BackColor = Color.White
        txtClave.Enabled = False
        txtAnio.Enabled = False
        txtClave.BackColor = Color.White
        txtAnio.BackColor = Color.White
        pnlBotones2.BringToFront()
        ' The amounts start at 0, which becomes the text "0", so the IsNumeric checks pass for any
        ' amount the user leaves untouched.
        txtEditarAnual.Text = 0
        txtEditarAguinaldo.Text = 0
        txtEditarPTU.Text = 0
        txtEditarFiniquito.Text = 0
        txtEditarClave.Focus()
    End Sub

    ''' <summary>
    ''' Opens the catalog help for dtCATALOGO through Funciones.ayudaF4_, using the CLAVE_CONCEPTO
    ''' and descripcion columns and starting from the typed key. Only the key is copied back. The
    ''' description is filled later, when focus leaves the box and txtEditarClave_LostFocus runs the
    ''' lookup.
    ''' </summary>
    Private Sub ayudaConceptos_()
        Try
            Dim Ayuda As DataRow = Funciones.ayudaF4_(dtCATALOGO, txtEditarClave.Text, "Ayuda de conpetos", "CLAVE_CONCEPTO", "Clave", "descripcion", "Descripción", "", "")
            If Not Ayuda Is Nothing Then
                ' Trim strips the padding from the key, so the later Select filter compares the
                ' bare value.
                txtEditarClave.Text = Trim(Ayuda("CLAVE_CONCEPTO"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaConceptos_ : " & ex.Message)
        End Try
    End Sub

    Private Sub txtEditarClave_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEditarClave.DoubleClick
        ' lContinua is set False around the help call, so any LostFocus raised while help is open
        ' skips validation and does not report a partial key as missing. It is set back to True so
        ' the normal lookup runs when the user leaves the box.
        lContinua = False
        ayudaConceptos_()
        lContinua = True
    End Sub

    Private Sub txtEditarClave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtEditarClave.KeyDown
        ' F4 opens the same help as a double-click, with the same lContinua guard.
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaConceptos_()
            lContinua = True
        End If
    End Sub

    ''' <summary>
    ''' Checks a non-blank key against dtCATALOGO. A match normalizes the key, fills the description
    ''' and moves on to the annual amount. No match clears both boxes and returns focus, so the user
    ''' cannot leave with an unknown key. A blank key is not checked here; btnGrabar_Click rejects
    ''' it instead.
    ''' </summary>
    Private Sub txtEditarClave_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEditarClave.LostFocus
        Try
            If (lContinua) AndAlso (txtEditarClave.Text.Trim() <> String.Empty) Then
                ' Select returns every catalog row whose key equals the typed text exactly. Only
                ' the first match is used.
                Dim Ayuda As DataRow() = dtCATALOGO.[Select]("CLAVE_CONCEPTO='" & txtEditarClave.Text & "'")
                If Ayuda.Length > 0 Then
                    Dim drCATALOGO As DataRow = Ayuda(0)
                    txtEditarClave.Text = Trim(drCATALOGO("CLAVE_CONCEPTO"))
                    txtEditarConcepto.Text = drCATALOGO("descripcion")
                    txtEditarAnual.Focus()
                Else
                    MessageBox.Show("Concepto no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    txtEditarClave.Text = ""
                    txtEditarConcepto.Text = ""
                    txtEditarClave.Focus()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtEditarClave_LostFocus : " & ex.Message)
        End Try
    End Sub

    Private Sub txtEditarClave_GotFocus(ByVal sender As System.Object,
                             ByVal e As System.EventArgs) Handles txtEditarClave.GotFocus
    End Sub

    ''' <summary>
    ''' Loads the concept catalog that the help lists and the LostFocus lookups search. It includes
    ''' only rows where NUM_DOC is greater than 0 and the upper-cased cve95 is 'V', ordered by key.
    ''' If the query fails, the error is shown and dtCATALOGO keeps its previous contents.
    ''' </summary>
    Private Sub GetCatalogoConceptos_()
        Try
            ' The aliases CLAVE_CONCEPTO and descripcion are the column names that the help calls,
            ' the Select filters and the editor fill-in rely on. Renaming them breaks all three.
            Dim sSql As String = "SELECT cve93 AS CLAVE_CONCEPTO, txt79 AS descripcion, cve94 AS tipo," & _
                                 "txt80 AS texto_cap1, txt81 AS texto_cap2, txt82 AS texto_cap3 " & _
                                 "FROM dbENC49 WHERE (NUM_DOC > 0) AND (UPPER(cve95) = 'V') " & _
                                 "ORDER BY cve93"
            dtCATALOGO = SqlHelper.ExecuteDatatable(sSql, gCONFIG.CONN_STRING_BOOK)
        Catch ex As Exception
            MessageBox.Show("GetCatalogoConceptos_ : " & ex.Message)
        End Try
    End Sub
#End Region

#Region "Botones Form Bimestral"
    ''' <summary>
    ''' Bimonthly counterpart of btnEditarAnual_Click. Disabling txtClaveBimestre marks an edit for
    ''' btnAceptarBimestral_Click, and the bimestre_1 to bimestre_6 columns of the highlighted row
    ''' go into the six boxes. With an empty grid, the boxes keep their old values.
    ''' </summary>
    Private Sub btnEditarBimestral_Click(ByVal sender As System.Object,
                                         ByVal e As System.EventArgs) Handles btnEditarBimestral.Click
        dgBimestral.Enabled = False
        dgBimestral.Height = 288
        txtClaveBimestre.Enabled = False
        txtConceptoBimestre.Enabled = False
        txtClaveBimestre.BackColor = Color.White
        txtConceptoBimestre.BackColor = Color.White
        txtClave.Enabled = False
        txtAnio.Enabled = False
        txtClave.BackColor = Color.White
        txtAnio.BackColor = Color.White
        Try
            Dim dtDatos As DataTable = dgBimestral.DataSource
            If Not dtDatos Is Nothing Then
                If dtDatos.Rows.Count > 0 Then
                    Dim drFilas As DataRow
                    drFilas = CType(Me.dgBimestral.BindingContext(Me.dgBimestral.DataSource, Me.dgBimestral.DataMember).Current, DataRowView).Row
                    txtClaveBimestre.Text = drFilas("CLAVE_CONCEPTO")
                    txtConceptoBimestre.Text = drFilas("descripcion")
                    txtBimestre1.Text = drFilas("bimestre_1")
                    txtBimestre2.Text = drFilas("bimestre_2")
                    txtBimestre3.Text = drFilas("bimestre_3")
                    txtBimestre4.Text = drFilas("bimestre_4")
                    txtBimestre5.Text = drFilas("bimestre_5")
                    txtBimestre6.Text = drFilas("bimestre_6")
                End If
            End If
            ' pnlbotonesB2 carries the bimonthly Save and Cancel buttons. It is shown whether or
            ' not a row was loaded.
            pnlbotonesB2.BringToFront()
            txtBimestre1.Focus()
        Catch ex As Exception
            MessageBox.Show("btnEditarBimestral_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Restores the bimonthly layout without clearing the editor boxes or changing the enabled
    ''' state of the key box.
    ''' </summary>
    Private Sub btnCancelarBimestral_Click(ByVal sender As System.Object,
                                           ByVal e As System.EventArgs) Handles btnCancelarBimestral.Click
        dgBimestral.Height = 352
        pnlbotonesB1.BringToFront()
        dgBimestral.Enabled = True
        txtClave.Enabled = True
        txtAnio.Enabled = True
    End Sub

    Private Sub btnAceptarBimestral_Click(ByVal sender As System.Object,
                                          ByVal e As System.EventArgs) Handles btnAceptarBimestral.Click
        ' Rejects a blank concept key or any of the six periods that is not numeric before CDbl
        ' runs. A single bad box blocks the whole save.
        If txtClaveBimestre.Text.Trim() = "" Or Not IsNumeric(txtBimestre1.Text) Or Not IsNumeric(txtBimestre2.Text) Or Not IsNumeric(txtBimestre3.Text) _
           Or Not IsNumeric(txtBimestre4.Text) Or Not IsNumeric(txtBimestre5.Text) Or Not IsNumeric(txtBimestre6.Text) Then
            MessageBox.Show("No se Aceptan Campos en Blanco",
                            "Presione el botón para continuar",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
        Else
            ' As in the annual editor, a disabled key box means update and an enabled key box
            ' means insert. All six periods are sent in order, followed by the trimmed company
            ' filter.
            If txtClaveBimestre.Enabled = False Then
                mGENERAL.UpdateAcumuladoBimestralTrabajador(txtAnio.Text,
                                                            txtClave.Text,
                                                            txtClaveBimestre.Text,
                                                            CDbl(txtBimestre1.Text),
                                                            CDbl(txtBimestre2.Text),
                                                            CDbl(txtBimestre3.Text),
                                                            CDbl(txtBimestre4.Text),
                                                            CDbl(txtBimestre5.Text),
                                                            CDbl(txtBimestre6.Text),
                                                            FiltroEmpresa.Trim)
                MessageBox.Show("Acumulado Actualizado Satisfactoriamente.",
                                "Presione el botón para continuar",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Information)
                ' Reloads the bimonthly grid for the same worker and operation selection, then
                ' restores the layout as Cancel does.
                GetAcumuladosBimestrales_(txtClave.Text, cmbOperacion.SelectedIndex)

                dgBimestral.Height = 352
                pnlbotonesB1.BringToFront()
                dgBimestral.Enabled = True
                txtClave.Enabled = True
                txtAnio.Enabled = True
            Else
                mGENERAL.InsertAcumuladoBimestralTrabajador(txtAnio.Text,
                                                            txtClave.Text,
                                                            txtClaveBimestre.Text,
                                                            CDbl(txtBimestre1.Text),
                                                            CDbl(txtBimestre2.Text),
                                                            CDbl(txtBimestre3.Text),
                                                            CDbl(txtBimestre4.Text),
                                                            CDbl(txtBimestre5.Text),
                                                            CDbl(txtBimestre6.Text),
                                                            FiltroEmpresa.Trim)
                MessageBox.Show("Acumulado Agregado Satisfactoriamente.",
                                "Presione el botón para continuar",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Information)
                ' Same reload and layout restore, run after an insert.
                GetAcumuladosBimestrales_(txtClave.Text, cmbOperacion.SelectedIndex)

                dgBimestral.Height = 352
                pnlbotonesB1.BringToFront()
                dgBimestral.Enabled = True
                txtClave.Enabled = True
                txtAnio.Enabled = True
            End If
        End If
    End Sub

    Private Sub btnBorrarBimiestral_Click(ByVal sender As System.Object,
                                          ByVal e As System.EventArgs) Handles btnBorrarBimiestral.Click
        Dim drFilas As DataRow
        ' Exits without a message when there is nothing to delete, so the Current lookup on the
        ' next line always finds a row.
        If Me.dgBimestral.DataSource Is Nothing OrElse Me.dgBimestral.BindingContext(Me.dgBimestral.DataSource, Me.dgBimestral.DataMember).Count = 0 Then Exit Sub
        drFilas = CType(Me.dgBimestral.BindingContext(Me.dgBimestral.DataSource, Me.dgBimestral.DataMember).Current, DataRowView).Row
        If MessageBox.Show("¿Desea Eliminar el Concepto : " & RTrim(drFilas("CLAVE_CONCEPTO")) & " del Acumulado Bimestral del Trabajador? ",
                           "Seleccione una opción",
                           MessageBoxButtons.YesNo,
                           MessageBoxIcon.Question,
                           MessageBoxDefaultButton.Button1) = System.Windows.Forms.DialogResult.Yes Then
            ' Deletes by the key of the highlighted bimonthly row, then reloads the bimonthly
            ' grid.
            mGENERAL.DeleteAcumuladoBimestralTrabajador(txtAnio.Text,
                                                        txtClave.Text,
                                                        CStr(drFilas("CLAVE_CONCEPTO")),
                                                        FiltroEmpresa.Trim)
            MessageBox.Show("Acumulado Eliminado Satisfactoriamente.",
                            "Presione el botón para continuar",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
            GetAcumuladosBimestrales_(txtClave.Text, cmbOperacion.SelectedIndex)
        End If
    End Sub

    ''' <summary>
    ''' Prepares the bimonthly editor for a new concept. The key box is enabled so the save inserts,
    ''' and all six periods start at "0" so the IsNumeric checks pass for any left untouched.
    ''' </summary>
    Private Sub btnAgregarBimestral_Click(ByVal sender As System.Object,
                                          ByVal e As System.EventArgs) Handles btnAgregarBimestral.Click
        dgBimestral.Enabled = False
        dgBimestral.Height = 288
        txtClaveBimestre.Text = ""
        txtConceptoBimestre.Text = ""
        txtClaveBimestre.Enabled = True
        txtConceptoBimestre.Enabled = False
        txtConceptoBimestre.BackColor = Color.White
        txtClave.Enabled = False
        txtAnio.Enabled = False
        txtClave.BackColor = Color.White
        txtAnio.BackColor = Color.White
        pnlbotonesB2.BringToFront()
        txtBimestre1.Text = 0
        txtBimestre2.Text = 0
        txtBimestre3.Text = 0
        txtBimestre4.Text = 0
        txtBimestre5.Text = 0
        txtBimestre6.Text = 0
        txtClaveBimestre.Focus()
    End Sub

    ''' <summary>
    ''' Same help as ayudaConceptos_, but it reads and writes txtClaveBimestre. The description is
    ''' left to txtClaveBimestre_LostFocus.
    ''' </summary>
    Private Sub ayudaConceptosBimestral_()
        Try
            Dim Ayuda As DataRow = Funciones.ayudaF4_(dtCATALOGO, txtClaveBimestre.Text, "Ayuda de conpetos", "CLAVE_CONCEPTO", "Clave", "descripcion", "Descripción", "", "")
            If Not Ayuda Is Nothing Then
                txtClaveBimestre.Text = Trim(Ayuda("CLAVE_CONCEPTO"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaConceptosBimestral_ : " & ex.Message)
        End Try
    End Sub

    Private Sub txtClaveBimestre_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveBimestre.DoubleClick
        ' Turns off LostFocus validation while help is open, then turns it back on, as in the
        ' annual editor.
        lContinua = False
        ayudaConceptosBimestral_()
        lContinua = True
    End Sub

    Private Sub txtClaveBimestre_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveBimestre.KeyDown
        ' F4 opens the bimonthly help under the same lContinua guard.
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaConceptosBimestral_()
            lContinua = True
        End If
    End Sub

    ''' <summary>
    ''' Checks a non-blank bimonthly key against dtCATALOGO. A match fills the key and description
    ''' and moves focus to the first period. No match clears both boxes and returns focus to the key
    ''' box.
    ''' </summary>
    Private Sub txtClaveBimestre_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveBimestre.LostFocus
        Try
            If (lContinua) AndAlso (txtClaveBimestre.Text.Trim() <> String.Empty) Then
                Dim Ayuda As DataRow() = dtCATALOGO.[Select]("CLAVE_CONCEPTO='" & txtClaveBimestre.Text & "'")
                If Ayuda.Length > 0 Then
                    Dim drCATALOGO As DataRow = Ayuda(0)
                    txtClaveBimestre.Text = Trim(drCATALOGO("CLAVE_CONCEPTO"))
                    txtConceptoBimestre.Text = drCATALOGO("descripcion")
                    txtBimestre1.Focus()
                Else
                    MessageBox.Show("Concepto no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    txtClaveBimestre.Text = ""
                    txtConceptoBimestre.Text = ""
                    txtClaveBimestre.Focus()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClaveBimestre_LostFocus : " & ex.Message)
        End Try
    End Sub

    Private Sub txtClaveBimestre_GotFocus(ByVal sender As System.Object,
                             ByVal e As System.EventArgs) Handles txtClaveBimestre.GotFocus
    End Sub
#End Region

End Class

End Namespace
