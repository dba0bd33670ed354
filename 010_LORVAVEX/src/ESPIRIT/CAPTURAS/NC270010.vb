' Loads the single parameter record with ID 1 from dbPARAMS01 into text boxes and yes/no combo
' boxes, lets the user edit it, and writes it back. On load, SetCampos_ calls GetEsquemayDataBD_,
' which fills the shared DataSet and the row field through the CLS_DATA adapter and then copies
' each column into its control. Saving runs the reverse path: UpdateData_ copies control values
' into that same row and calls Update on the same adapter, so a load must happen before any save.
' Key-press handlers limit the numeric boxes to digits, some of them also allowing a single
' decimal point.
Imports System.Windows.Forms
Imports LORVAVEX.PROCNASA.DataAccess
Namespace ESPIRIT.CAPTURAS
Public Class NC270010
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Set up in GetEsquemayDataBD_ with the connection and select query; UpdateData_ reuses this
    ''' adapter to write the row back.
    ''' </summary>
    Dim da As New CLS_DATA
    Dim ds As New DataSet
    ''' <summary>
    ''' Points at the first row of the PARAMETROS table; it is set by GetEsquemayDataBD_, read by
    ''' SetCampos_ and reassigned in UpdateData_.
    ''' </summary>
    Dim row As DataRow

    Private Sub NC270010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCampos_()
    End Sub

    Private Sub UpdateData_()

        Try
            ' Rows(0) is the row loaded at startup, so the edits are made on the same DataRow that
            ' Fill produced.
            Me.row = ds.Tables("PARAMETROS").Rows(0)
            ' Text is converted to the column's type on assignment; text that won't convert throws
            ' and jumps to the Catch, so Update is skipped and earlier assignments stay only in
            ' the DataSet.
            row("ajuste_neto") = txtAjusteNeto.Text
            row("pago_vales") = txtPagoVales.Text
            ' cmbSINO_ turns the combo index into a flag: index 0 stores 1 and index 1 stores 0,
            ' which matches SetCampos_ showing a true value as index 0.
            row("vales_efectivo") = cmbSINO_(cmbValesEfectivo.SelectedIndex)
            row("vales_finiquito") = txtValesFiniquito.Text
            row("vales_confianza") = txtValesConfianza.Text
            row("pvales_confianza") = txtPValesConfianza.Text
            row("vales_sindicalizado") = txtValesSindicalizado.Text
            row("pvales_sindicalizado") = txtPValesSindicalizado.Text
            row("descuenta_comendor") = cmbSINO_(cmbDescuentaComendor.SelectedIndex)
            row("n2pns") = cmbSINO_(cmbN2PNS.SelectedIndex)
            row("pago_fondo") = txtPagoFondo.Text
            row("pfondo_confianza") = txtPFondoConfianza.Text
            row("pfondo_sindicalizado") = txtPFondoSindicalizado.Text
            row("fondo_finiquito") = cmbSINO_(cmbFondoFiniquito.SelectedIndex)
            row("cuota_sindical") = txtCuotaSindical.Text
            row("pcuota_sindical") = txtPCuotaSindical.Text
            row("prima_dominical") = txtPrimaDominical.Text
            row("premio_puntualidad") = txtPremioPuntualidad.Text
            row("premio_asistencia") = txtPremioAsistencia.Text
            row("faltas_premio") = txtFaltasPremio.Text
            row("exento_festivo") = cmbSINO_(cmbExentoFestivo.SelectedIndex)
            row("ajuste_mensual") = cmbSINO_(cmbAjusteMensual.SelectedIndex)
            row("cas_finmes") = cmbSINO_(cmbCasFinmes.SelectedIndex)
            row("ajuste_anual") = cmbSINO_(cmbAjusteAnual.SelectedIndex)
            row("ajuste_ispt_aguin") = cmbSINO_(cmbAjusteISPTAguin.SelectedIndex)
            row("dias_acum_ispt") = txtDiasAcumISPT.Text
            row("tipo_faltas_ano") = txtTipoFaltasAno.Text
            row("incapac_aguin") = cmbSINO_(cmbIncapacAguin.SelectedIndex)
            row("desglosar_imss") = cmbSINO_(cmbDesglosarIMSS.SelectedIndex)
            row("recorrer_faltas1") = txtRecorrerFaltas1.Text
            row("recorrer_faltas2") = txtRecorrerFaltas2.Text
            row("recorrer_faltas3") = txtRecorrerFaltas3.Text
            row("recorrer_faltas4") = txtRecorrerFaltas4.Text
            row("desc_7_conf") = cmbSINO_(cmbDesc7Conf.SelectedIndex)
            row("desc_7_sind") = cmbSINO_(cmbDesc7Sind.SelectedIndex)
            row("pago_confianza") = cmbSINO_(cmbPagoConfianza.SelectedIndex)
            row("pago_vac") = cmbSINO_(cmbPagoVac.SelectedIndex)
            row("vac_cheque") = cmbSINO_(cmbVacCheque.SelectedIndex)
            row("pago_prima_vac") = cmbSINO_(cmbPagoPrimaVac.SelectedIndex)
            row("pago_bajas") = cmbSINO_(cmbPagoBajas.SelectedIndex)
            row("pago_reingresos") = cmbSINO_(cmbPagoReingresos.SelectedIndex)
            row("imp_renuncia") = cmbSINO_(cmbImpRenuncia.SelectedIndex)
            row("imp_cartafondo") = cmbSINO_(cmbImpCartafondo.SelectedIndex)
            row("ret_imss_minimos") = cmbSINO_(cmbRetIMSSMinimos.SelectedIndex)
            row("prom_comisiones") = cmbSINO_(cmbPromComisiones.SelectedIndex)
            row("aguinaldo_anual") = cmbSINO_(cmbAguinaldoAnual.SelectedIndex)
            row("pago_vcac_periodo") = cmbSINO_(cmbPagoVcacPeriodo.SelectedIndex)
            row("bisiesto") = cmbSINO_(cmbBisiesto.SelectedIndex)

            ' Sends the changes made to the row back to the database through the adapter
            ' configured at load time.
            da.DataAdapter.Update(ds.Tables("PARAMETROS"))

            MessageBox.Show("Los parametros se han actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)

        Catch e As Exception
            ' Both conversion and database errors land here, and the edited values remain in ds.
            MessageBox.Show("GuardarDatos_ : " & e.Message)
        End Try

    End Sub

    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        Try
            ' Both buttons are disabled while saving, so a second click cannot start another save
            ' until this one returns.
            btnGrabar.Enabled = False
            btnCancelar.Enabled = False
            UpdateData_()
            ' UpdateData_ catches its own exceptions, so this re-enable line is reached even when
            ' the save fails.
            btnGrabar.Enabled = True
            btnCancelar.Enabled = True
        Catch e1 As Exception
            MessageBox.Show(" : " & e1.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the key code to accept the key, or 0 to reject it; for example '5' (53) is kept and
    ''' 'a' becomes 0.
    ''' </summary>
    Public Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String, ByVal op As Integer) As Short
        'op 0=Numeros y Puntos
        'op 1=Solo Numeros 

        If InStr("1234567890", Chr(Keyascii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = Keyascii
        End If
        ' Overrides the digit test for special keys: Backspace (8) and Enter (13) are always
        ' accepted.
        Select Case Keyascii
            Case 8 'Permite Retroceso
                SoloNumeros = Keyascii
            Case 13
                SoloNumeros = Keyascii

            ' A point is accepted only with op 0 and only if the box has no point yet; for example
            ' "12" accepts '.', but "1.5" leaves the result at 0 from the digit test.
            Case 46 'Solo un punto

                If op = 0 Then
                    If InStr(texto, ".") = 0 Then
                        SoloNumeros = Keyascii
                    End If
                End If
            Case Else

        End Select

    End Function

    ''' <summary>
    ''' Asks SoloNumeros about the typed key, passing the box's text as it was before this key;
    ''' setting Handled to True keeps the character out of the box. The sender must be a TextBox for
    ''' the CType cast to work.
    ''' </summary>
    Public Function checarNumeros(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByVal op As Integer)
        Dim KeyAscii As Short
        KeyAscii = Asc(e.KeyChar)
        KeyAscii = SoloNumeros(KeyAscii, CType(sender, TextBox).Text, op)
        If KeyAscii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If

    End Function

    ''' <summary>
    ''' These boxes use op 0, so they accept digits plus one decimal point.
    ''' </summary>
    Private Sub txtcPunto_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtValesConfianza.KeyPress, txtValesSindicalizado.KeyPress, txtPValesSindicalizado.KeyPress, txtPValesConfianza.KeyPress, txtPremioPuntualidad.KeyPress, txtPremioAsistencia.KeyPress, txtPrimaDominical.KeyPress, txtPFondoSindicalizado.KeyPress, txtPFondoConfianza.KeyPress, txtPCuotaSindical.KeyPress, txtCuotaSindical.KeyPress, txtAjusteNeto.KeyPress
        checarNumeros(sender, e, 0)
    End Sub

    ''' <summary>
    ''' These boxes use op 1, so they accept digits only.
    ''' </summary>
    Private Sub txtsPunto_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTipoFaltasAno.KeyPress, txtRecorrerFaltas4.KeyPress, txtRecorrerFaltas3.KeyPress, txtRecorrerFaltas2.KeyPress, txtRecorrerFaltas1.KeyPress, txtPagoVales.KeyPress, txtPagoFondo.KeyPress, txtFaltasPremio.KeyPress, txtDiasAcumISPT.KeyPress, txtValesFiniquito.KeyPress
        checarNumeros(sender, e, 1)
    End Sub

    ''' <summary>
    ''' An index of 1 gives 0, and every other value, including 0 and -1 (nothing selected), gives
    ''' 1.
    ''' </summary>
    Function cmbSINO_(ByVal valor As Integer) As Integer

        If valor = 1 Then 'SI
            cmbSINO_ = 0
        Else 'NO
            cmbSINO_ = 1
        End If
    End Function

    Private Sub SetCampos_()

        ' Must run first, because every line below reads from the row it loads.
        GetEsquemayDataBD_()
        ' IIf evaluates both branches; a DBNull column shows as "0" and any other value is shown
        ' as its text.
        txtAjusteNeto.Text = IIf(Not IsDBNull(row("ajuste_neto")), row("ajuste_neto"), 0)
        txtPagoVales.Text = IIf(Not IsDBNull(row("pago_vales")), row("pago_vales"), 0)
        ' A true column value selects index 0 and a false one selects index 1, which is the
        ' mapping cmbSINO_ reverses when saving.
        cmbValesEfectivo.SelectedIndex = IIf(row("vales_efectivo"), 0, 1)
        txtValesFiniquito.Text = IIf(Not IsDBNull(row("vales_finiquito")), row("vales_finiquito"), 0)
        txtValesConfianza.Text = IIf(Not IsDBNull(row("vales_confianza")), row("vales_confianza"), 0)
        txtPValesConfianza.Text = IIf(Not IsDBNull(row("pvales_confianza")), row("pvales_confianza"), 0)
        txtValesSindicalizado.Text = IIf(Not IsDBNull(row("vales_sindicalizado")), row("vales_sindicalizado"), 0)
        txtPValesSindicalizado.Text = IIf(Not IsDBNull(row("pvales_sindicalizado")), row("pvales_sindicalizado"), 0)
        cmbDescuentaComendor.SelectedIndex = IIf(row("descuenta_comendor"), 0, 1)
        cmbN2PNS.SelectedIndex = IIf(row("n2pns"), 0, 1)
        txtPagoFondo.Text = IIf(Not IsDBNull(row("pago_fondo")), row("pago_fondo"), 0)
        txtPFondoConfianza.Text = IIf(Not IsDBNull(row("pfondo_confianza")), row("pfondo_confianza"), 0)
        txtPFondoSindicalizado.Text = IIf(Not IsDBNull(row("pfondo_sindicalizado")), row("pfondo_sindicalizado"), 0)
        cmbFondoFiniquito.SelectedIndex = IIf(row("fondo_finiquito"), 0, 1)
        txtCuotaSindical.Text = IIf(Not IsDBNull(row("cuota_sindical")), row("cuota_sindical"), 0)
        txtPCuotaSindical.Text = IIf(Not IsDBNull(row("pcuota_sindical")), row("pcuota_sindical"), 0)
        txtPrimaDominical.Text = IIf(Not IsDBNull(row("prima_dominical")), row("prima_dominical"), 0)
        txtPremioPuntualidad.Text = IIf(Not IsDBNull(row("premio_puntualidad")), row("premio_puntualidad"), 0)
        txtPremioAsistencia.Text = IIf(Not IsDBNull(row("premio_asistencia")), row("premio_asistencia"), 0)
        txtFaltasPremio.Text = IIf(Not IsDBNull(row("faltas_premio")), row("faltas_premio"), 0)
        cmbExentoFestivo.SelectedIndex = IIf(row("exento_festivo"), 0, 1)
        cmbAjusteMensual.SelectedIndex = IIf(row("ajuste_mensual"), 0, 1)
        cmbCasFinmes.SelectedIndex = IIf(row("cas_finmes"), 0, 1)
        cmbAjusteAnual.SelectedIndex = IIf(row("ajuste_anual"), 0, 1)
        cmbAjusteISPTAguin.SelectedIndex = IIf(row("ajuste_ispt_aguin"), 0, 1)
        txtDiasAcumISPT.Text = IIf(Not IsDBNull(row("dias_acum_ispt")), row("dias_acum_ispt"), 0)
        txtTipoFaltasAno.Text = IIf(Not IsDBNull(row("tipo_faltas_ano")), row("tipo_faltas_ano"), 0)
        cmbIncapacAguin.SelectedIndex = IIf(row("incapac_aguin"), 0, 1)
        cmbDesglosarIMSS.SelectedIndex = IIf(row("desglosar_imss"), 0, 1)
        txtRecorrerFaltas1.Text = IIf(Not IsDBNull(row("recorrer_faltas1")), row("recorrer_faltas1"), 0)
        txtRecorrerFaltas2.Text = IIf(Not IsDBNull(row("recorrer_faltas2")), row("recorrer_faltas2"), 0)
        txtRecorrerFaltas3.Text = IIf(Not IsDBNull(row("recorrer_faltas3")), row("recorrer_faltas3"), 0)
        txtRecorrerFaltas4.Text = IIf(Not IsDBNull(row("recorrer_faltas4")), row("recorrer_faltas4"), 0)
        cmbDesc7Conf.SelectedIndex = IIf(row("desc_7_conf"), 0, 1)
        cmbDesc7Sind.SelectedIndex = IIf(row("desc_7_sind"), 0, 1)
        cmbPagoConfianza.SelectedIndex = IIf(row("pago_confianza"), 0, 1)
        cmbPagoVac.SelectedIndex = IIf(row("pago_vac"), 0, 1)
        cmbVacCheque.SelectedIndex = IIf(row("vac_cheque"), 0, 1)
        cmbPagoPrimaVac.SelectedIndex = IIf(row("pago_prima_vac"), 0, 1)
        cmbPagoBajas.SelectedIndex = IIf(row("pago_bajas"), 0, 1)
        cmbPagoReingresos.SelectedIndex = IIf(row("pago_reingresos"), 0, 1)
        cmbImpRenuncia.SelectedIndex = IIf(row("imp_renuncia"), 0, 1)
        cmbImpCartafondo.SelectedIndex = IIf(row("imp_cartafondo"), 0, 1)
        cmbRetIMSSMinimos.SelectedIndex = IIf(row("ret_imss_minimos"), 0, 1)
        cmbPromComisiones.SelectedIndex = IIf(row("prom_comisiones"), 0, 1)
        cmbAguinaldoAnual.SelectedIndex = IIf(row("aguinaldo_anual"), 0, 1)
        cmbPagoVcacPeriodo.SelectedIndex = IIf(row("pago_vcac_periodo"), 0, 1)
        cmbBisiesto.SelectedIndex = IIf(row("bisiesto"), 0, 1)

    End Sub

    Private Sub GetEsquemayDataBD_()
        Try
            Dim qry As String
            ' Only the record with ID 1 is read; this form edits that single row.
            qry = "Select * FROM dbPARAMS01 WHERE ID = 1"
            ' Clears rows left from an earlier load so that Fill does not add duplicates.
            ds.Clear()
            ' The connection string comes from gCONFIG.CONN_STRING_BOOK.
            da.SetConnection_(gCONFIG.CONN_STRING_BOOK)
            da.SetDataAdapter_(qry)
            ' FillSchema brings the table's column types and key before Fill, so typed assignments
            ' in UpdateData_ convert properly and Update can identify the row.
            da.DataAdapter.FillSchema(ds, SchemaType.Mapped, "PARAMETROS")
            da.DataAdapter.Fill(ds, "PARAMETROS")
            ' If the query returns no row, Rows(0) throws, the Catch shows the message, and row
            ' keeps its earlier value.
            row = ds.Tables("PARAMETROS").Rows(0)
        Catch e As Exception
            ' Errors are only displayed, and SetCampos_ carries on with whatever row holds.
            MessageBox.Show("GetEsquemaBD_:" & e.Message)
        End Try
    End Sub

End Class
End Namespace
