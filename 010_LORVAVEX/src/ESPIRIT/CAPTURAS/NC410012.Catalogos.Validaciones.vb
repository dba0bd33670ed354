' Loads the form's catalogs into its combo boxes, limits many text boxes to numeric keystrokes,
' checks the days/worker-type pair, writes a user log entry, opens a help video, and switches the
' form between system and projection parameters. SetCatalogosGenerales_ creates mPARAMETROS only
' when _Operacion is not "A", and the cmbParametro and cmbEjercicio handlers call it, guarded by
' lContinua. The KeyPress handlers all pass through checarNumeros or checarNumeros2, which hand
' the decision to SoloNumeros or SoloNumeros2. ValidaValores uses lValidando so a validation
' cannot start again while one is still running.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.SqlClient

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC410012
    Inherits System.Windows.Forms.Form

#Region "Funciones y sus _"

    ''' <summary>
    ''' Fills the data tables and binds each combo by display and value column. Any exception, such
    ''' as SelectedIndex = 0 on an empty table, stops the remaining steps and is only shown in a
    ''' message box.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()
        Try

            dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompanias
            dtCRITERIOSISR = CLS_CATALOGOS.GetCatalogoCriteriosISR
            dtMODOOPERACION = CLS_CATALOGOS.GetCatalogoModoOperacion
            dtEJERCICIO = CLS_PARAMETROS.GetEjercicioParamsProy("T", 0)

            cmbEjercicio.DataSource = dtEJERCICIO
            cmbEjercicio.DisplayMember = "EJERCICIO"
            cmbEjercicio.ValueMember = "EJERCICIO"
            cmbEjercicio.SelectedValue = Now.Date.Year

            cmbISPTproy.DataSource = dtCRITERIOSISR
            cmbISPTproy.DisplayMember = "DESCRIPCION"
            cmbISPTproy.ValueMember = "CLAVE"
            cmbISPTproy.SelectedIndex = 0

            cmbModoOperacion.DataSource = dtMODOOPERACION
            cmbModoOperacion.DisplayMember = "DESCRIPCION"
            cmbModoOperacion.ValueMember = "CLAVE"
            cmbModoOperacion.SelectedIndex = 0

            cmbComplementoPTU.SelectedIndex = 0

            ' The payroll types are filtered by the user's login and the company key, with "T" as
            ' the last filter argument.
            dtTIPONOMINA = CLS_CATALOGOS.GetCatalogoTiposNominaNomiExcelPfl(gUSUARIO.Login.Trim, _CveEmpresa.Trim, "T")
            cmbNomina.DataSource = dtTIPONOMINA
            cmbNomina.DisplayMember = "descripcion"
            cmbNomina.ValueMember = "CLAVE_NOMINA"
            cmbNomina.SelectedIndex = 0

            ' If no company row matches _CveEmpresa, indexing (0) on the empty result throws, so
            ' the labels, branches and parameters below are not loaded.
            Dim lRowCOMPANIAS As DataRow = dtCOMPANIAS.Select("CLAVE_COMPANIA = '" & _CveEmpresa.ToUpper.Trim & "'")(0)
            lblCveEmpresa.Text = IIf(IsDBNull(lRowCOMPANIAS("CLAVE_COMPANIA")) = False, Trim(lRowCOMPANIAS("CLAVE_COMPANIA")), "")
            lblNombreCompania.Text = IIf(IsDBNull(lRowCOMPANIAS("NOMBRE_COMPANIA")) = False, Trim(lRowCOMPANIAS("NOMBRE_COMPANIA")), "")

            dtSUCURSALES = CLS_GENERAL.GetSucursalesPrm(_CveEmpresa.ToUpper.Trim, _Operacion)

            cmbSucursales.DataSource = dtSUCURSALES
            cmbSucursales.DisplayMember = "txt12"
            cmbSucursales.ValueMember = "cve16"

            ' With "A" the user picks the branch. Otherwise the branch is fixed to _CveSucursal,
            ' and parameters are loaded for it. ClaveSucursal is read back from the combo, and
            ' LoadParametrosSistema2 must run before LoadParametros shows the values.
            If _Operacion = "A" Then
                cmbSucursales.SelectedIndex = 0
                cmbSucursales.Enabled = True
            Else
                cmbSucursales.SelectedValue = _CveSucursal.Trim
                cmbSucursales.Enabled = False

                mPARAMETROS = New CLS_PARAMETROS
                With mPARAMETROS
                    .ClaveCompania = _CveEmpresa.Trim
                    .ClaveSucursal = cmbSucursales.SelectedValue
                    .TipoContrato = "Todos"
                    .LoadParametrosSistema2()
                End With
                LoadParametros()
            End If


        Catch ex As Exception
            MessageBox.Show("SetCatalogosGenerales_ : " & ex.Message)
        End Try
    End Sub

    'FUNCION PARA CONTROLAR LA PRECISION EN LA ENTRADA DE NUMEROS 	FUNCIONARA IGUAL EN VB2008 VB.6 y VBA
    Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String, ByVal op As Integer) As Short
        ' A non-digit gives 0 here. The Select below then overrides that for backspace (8), Enter
        ' (13) and '.' (46).
        If InStr("1234567890", Chr(Keyascii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = Keyascii
        End If
        Select Case Keyascii
            Case 8
                SoloNumeros = Keyascii
            Case 13
                SoloNumeros = Keyascii
            ' A period is allowed only when op is 0 and the text has no period yet. For example,
            ' text "12.5" plus '.' returns 0, while text "12" plus '.' returns 46.
            Case 46
                If op = 0 Then
                    If InStr(texto, ".") = 0 Then
                        SoloNumeros = Keyascii
                    Else
                        SoloNumeros = 0
                    End If
                Else
                    SoloNumeros = 0
                End If
        End Select
    End Function
    ''' <summary>
    ''' '.' is in the allowed list here, but Case 46 below still decides it. The result for each key
    ''' therefore equals SoloNumeros.
    ''' </summary>
    Function SoloNumeros2(ByVal Keyascii As Short, ByVal texto As String, ByVal op As Integer) As Short
        If InStr("1234567890.", Chr(Keyascii)) = 0 Then
            SoloNumeros2 = 0
        Else
            SoloNumeros2 = Keyascii
        End If
        Select Case Keyascii
            Case 8
                SoloNumeros2 = Keyascii
            Case 13
                SoloNumeros2 = Keyascii
            Case 46
                If op = 0 Then
                    If InStr(texto, ".") = 0 Then
                        SoloNumeros2 = Keyascii
                    Else
                        SoloNumeros2 = 0
                    End If
                Else
                    SoloNumeros2 = 0
                End If
        End Select
    End Function
    ''' <summary>
    ''' A return of 0 sets Handled, which drops the typed character. Any other value lets it reach
    ''' the TextBox. Callers ignore the function's own return value.
    ''' </summary>
    Function checarNumeros(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByVal op As Integer)
        Dim key As Short = Asc(e.KeyChar)
        key = SoloNumeros(key, CType(sender, TextBox).Text, op)
        If key = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Function
    Function checarNumeros2(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByVal op As Integer)
        Dim key As Short = Asc(e.KeyChar)
        key = SoloNumeros2(key, CType(sender, TextBox).Text, op)
        If key = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Function

    ''' <summary>
    ''' One handler serves every amount box on the form. Each box accepts digits, backspace, Enter
    ''' and at most one period.
    ''' </summary>
    Private Sub txtDiasAplicar_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCuotaSindicalP.KeyPress, txtSeguroVidaConfianza.KeyPress, txt2pSn.KeyPress, txtPolizaInfonavit.KeyPress, txtPremioAsistenciaCc.KeyPress, _
            txtPremioAsistenciaPc.KeyPress, txtPremioAsistenciaCs.KeyPress, txtPremioAsistenciaPs.KeyPress, txtPremioPuntualidadCc.KeyPress, txtPremioPuntualidadPc.KeyPress, txtPremioPuntualidadCs.KeyPress, txtFondoAhorroCc.KeyPress, txtFondoAhorroCs.KeyPress, _
            txtSeguroVidaSindicato.KeyPress, txtAlimentos.KeyPress, txtCuartosExtras.KeyPress, txtPremioPuntualidadPs.KeyPress, txtPrimaDominical.KeyPress, txtValesDespensaCc.KeyPress, txtValesDespensaPc.KeyPress, txtValesDespensaCs.KeyPress, txtValesDespensaPs.KeyPress, _
            txtFondoAhorroPc.KeyPress, txtFondoAhorroPs.KeyPress, txtInscripcionSindical.KeyPress, txtCuotaSindicalC.KeyPress, txtTipoCambio.KeyPress, txtValorIETU.KeyPress, txtDiasProyecta.KeyPress, txtDiasAplicar.KeyPress, txtComplementoImporte.KeyPress
        checarNumeros(sender, e, 0)
    End Sub
    Private Sub txtPorceSocio_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPorceSocio.KeyPress
        checarNumeros2(sender, e, 0)
    End Sub
    ''' <summary>
    ''' Both fields of the pair run the same check, so leaving either one re-evaluates the pair.
    ''' </summary>
    Private Sub txtDiasAplicar_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDiasAplicar.LostFocus
        ValidaValores()
    End Sub
    Private Sub txtTipoTrabajador_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipoTrabajador.LostFocus
        ValidaValores()
    End Sub
    ' Set while a check shows its message: under Mono, closing the box raises LostFocus again; the field's Focus waits until Mono has moved the focus where the user went.
    Private lValidando As Boolean
    Private Sub ValidaValores()
        ' While a check is running, any further call returns at once without validating.
        If lValidando Then Exit Sub
        lValidando = True
        ' Val reads non-numeric text as 0, so "abc" is also reset to "0", and the worker type is
        ' cleared.
        If txtDiasAplicar.Text = "" Or Val(txtDiasAplicar.Text) = 0 Then
            txtDiasAplicar.Text = "0"
            txtTipoTrabajador.Text = ""
        ElseIf Val(txtDiasAplicar.Text) > 16 Then
            MessageBox.Show("Dias Fuera de Rango (Maximo 16)", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtDiasAplicar.Text = "15"
            DevuelveFoco(txtDiasAplicar)
        ElseIf Val(txtDiasAplicar.Text) >= 1 And Val(txtDiasAplicar.Text) <= 16 And txtTipoTrabajador.Text = "" Then
            MessageBox.Show("Debe especificar Tipo Trabajador", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtTipoTrabajador.Text = ""
            DevuelveFoco(txtTipoTrabajador)
        ElseIf Val(txtDiasAplicar.Text) = 0 And txtTipoTrabajador.Text <> "" Then
            MessageBox.Show("Debe especificar Dias Aplicar", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtDiasAplicar.Text = "0"
            DevuelveFoco(txtDiasAplicar)
        End If
        ' The flag is cleared through the message queue rather than directly. Events already
        ' queued by the message box therefore still see it set.
        BeginInvoke(New MethodInvoker(Sub() lValidando = False))
    End Sub

    ''' <summary>
    ''' Builds one log record and inserts it. Any failure is only shown in a message box and is not
    ''' rethrown.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim L_cBitacora As New CLS_PARAMETROS

            ' Mid keeps at most the first 2000 characters, so a 2500-character description is
            ' stored as its first 2000.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            L_cBitacora.Bita_Fecha = Now.Date
            ' "HH" gives 24-hour time, so 3 PM is stored as 15:00:00.
            L_cBitacora.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            L_cBitacora.Bita_Usuario = gUSUARIO.Login.Trim
            L_cBitacora.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            L_cBitacora.Bita_Descripcion = _descripcionBITA
            ' The machine name is taken from the COMPUTERNAME environment variable.
            L_cBitacora.Bita_NombrePc = Environ("COMPUTERNAME")
            L_cBitacora.InsertBitacoraUsuarios()

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

#End Region

    Private Sub txtFactorSubcidio_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFactorSubcidio.KeyPress
        checarNumeros(sender, e, 0)
    End Sub
    Private Sub txtFactorSubcidio_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFactorSubcidio.LostFocus
        ' Blank or whitespace-only text becomes "0", so later numeric reads of this field get a
        ' number.
        If txtFactorSubcidio.Text.Trim = String.Empty Then txtFactorSubcidio.Text = "0"
    End Sub

    Private Sub LinkLabel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkLabel1.Click
        ' The selected tab index is passed as the sequence, so each tab can have its own help
        ' video.
        Ejecuta_Link_Video(Me.TabControl1.SelectedIndex)
    End Sub
    Private Sub Ejecuta_Link_Video(ByVal Secuencia As Integer)
        Try
            Dim mLink As String
            Dim mEjecuta As String
            Dim mPantalla As String = Me.Name.Trim
            mEjecuta = System.IO.Path.GetFileName(Application.ExecutablePath)
            ' Drops the last four characters of the file name, so "NOMINA.exe" becomes "NOMINA". A
            ' name shorter than four characters makes Mid throw, and the catch shows the generic
            ' error.
            mEjecuta = Mid(mEjecuta.Trim, 1, Len(mEjecuta.Trim) - 4)

            ' The link is looked up by executable name, form name and tab sequence. An empty
            ' result means no video is registered.
            mLink = CLS_CATALOGOS.GetLinkURLVideo(mEjecuta.Trim, mPantalla.Trim, Secuencia)
            If mLink.Trim <> String.Empty Then
                System.Diagnostics.Process.Start("Iexplore.exe", mLink.Trim)
            Else
                MessageBox.Show("La Pantalla " & mPantalla.Trim & " no Cuenta con Video de Ayuda.", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub cmbTipoPrimaVacacional_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTipoPrimaVacacional.SelectedIndexChanged
        ' Only the second option (index 1) enables Label67 and cmbFPPrima.
        Label67.Enabled = IIf(cmbTipoPrimaVacacional.SelectedIndex = 1, True, False)
        cmbFPPrima.Enabled = IIf(cmbTipoPrimaVacacional.SelectedIndex = 1, True, False)
    End Sub

    Private Sub cmbParametro_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbParametro.SelectedIndexChanged
        ' The projection controls are shown or hidden first, even when lContinua is not set.
        MostrarNo()
        If lContinua Then
            If cmbParametro.SelectedIndex = 0 Then
                mPARAMETROS.LoadParametrosSistema2()
                ' Setting Parent to Nothing removes TabPage4 from the tab control. The check in
                ' the other branch re-adds it only when absent, so it never appears twice.
                TabPage4.Parent = Nothing
                TabControl1.SelectedTab = TabPage1
            Else
                ' cmbEjercicio must show a numeric year, because CInt on its text throws
                ' otherwise, and this handler has no catch.
                mPARAMETROS.Ejercicio = CInt(cmbEjercicio.Text.Trim)
                mPARAMETROS.LoadParametrosSistemaProyeccion()
                If Not TabControl1.TabPages.Contains(TabPage4) Then
                    TabControl1.Controls.Add(TabPage4)
                    TabControl1.SelectedTab = TabPage4
                End If
            End If

            ' Both branches end by copying the freshly loaded mPARAMETROS values into the
            ' controls.
            LoadParametros()
        End If
    End Sub

    Private Sub cmbEjercicio_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEjercicio.SelectedIndexChanged
        If lContinua Then
            ' Changing the year always reloads projection parameters for that year, whichever
            ' option cmbParametro shows.
            mPARAMETROS.Ejercicio = CInt(cmbEjercicio.Text.Trim)
            mPARAMETROS.LoadParametrosSistemaProyeccion()
            LoadParametros()
        End If
    End Sub

    Private Sub MostrarNo()
        ' The projection group, its label and the year combo are visible for any option except the
        ' first.
        gbProyeccion.Visible = IIf(cmbParametro.SelectedIndex = 0, False, True)

        Label68.Visible = IIf(cmbParametro.SelectedIndex = 0, False, True)
        cmbEjercicio.Visible = IIf(cmbParametro.SelectedIndex = 0, False, True)

    End Sub

    Private Sub txtAumento_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtAumento.KeyPress
        checarNumeros2(sender, e, 0)
    End Sub

    Private Sub txtAumentoUMA_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtAumentoUMA.KeyPress
        checarNumeros2(sender, e, 0)
    End Sub

    Private Sub txtSalMin_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtSalMin.KeyPress
        checarNumeros(sender, e, 0)
    End Sub

    Private Sub chkStaffing_CheckedChanged(sender As Object, e As EventArgs) Handles chkStaffing.CheckedChanged
        ' Checking sets 50 and unchecking sets 0. Both values must lie within ndStaffing's Minimum
        ' and Maximum, or the assignment throws.
        ndStaffing.Value = IIf(chkStaffing.Checked, 50, 0)
    End Sub

End Class
End Namespace
