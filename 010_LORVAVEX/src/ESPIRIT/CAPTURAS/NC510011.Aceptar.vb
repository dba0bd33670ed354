' Saves one record of a concepts catalog from this form and writes an audit entry for it. When the
' user accepts, the click handler validates the description and order, turns combo and checkbox
' choices into short codes held in form-level fields, copies them onto mCONCEPTO and calls its
' insert routine. It then builds _descripcionBITA from the same inputs and hands it to
' CreaBitacora. Other handlers reject a duplicate key on leaving the key box, keep the ISPT combo
' in step with the type combo while lcontinua is True, reload the SAT reference list by type,
' restrict the cap boxes to numeric keys and open a help video.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.SqlClient
Namespace ESPIRIT.CAPTURAS
Partial Public Class NC510011
    Inherits System.Windows.Forms.Form

#Region "Declaraciones"

#End Region

    ''' <summary>
    ''' Runs only when ValidaCapturas passes; otherwise nothing is saved and no audit entry is
    ''' written.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        If ValidaCapturas() = True Then
            ' Takes the first character of the combo text as the code, so an item text starting
            ' with "P" stores "P"; empty text gives an empty code.
            Tipo_pdc = Mid(cmbTipo.Text, 1, 1)
            ' Any text other than "SI", compared trimmed and upper-cased, stores "B".
            Vigente = IIf(cmbVigente.Text.ToUpper.Trim = "SI", "V", "B")
            Frecuencia = Mid(cmbFrecuencia.Text, 1, 1)
            AplicaPoliza = IIf(chkAplicaPoliza.Checked = True, "SI", "NO")
            ' Maps the combo position to a regulation number, the reverse of ValidaReglamento;
            ' with no item selected (index -1) no branch runs and Reglamento keeps its previous
            ' value.
            If cmbCalculoISPT.SelectedIndex = 0 Then
                Reglamento = 80 ' Indicamos el reglamento anterior 
            ElseIf cmbCalculoISPT.SelectedIndex = 1 Then
                Reglamento = 86 ' Indicamos el reglamento nuevo
            ElseIf cmbCalculoISPT.SelectedIndex = 2 Then
                Reglamento = 79 ' Indicamos el reglamento LEI DE LOS HIJOS
            ElseIf cmbCalculoISPT.SelectedIndex = 3 Then
                Reglamento = 0 ' para que no salga reglamento con numero raro
            End If
            Finiquitos = cmbFiniquitos.Text.ToUpper.Trim
            Variabilidad = cmbVariabilidad.Text.ToUpper.Trim
            Saldos = cmbAplicaSaldos.Text.ToUpper.Trim
            ' Resta is "SI" only when the first operation option is selected, including when no
            ' option is selected it becomes "NO".
            Resta = IIf(cmbOperacion.SelectedIndex = 0, "SI", "NO")

            Impresion = cmbImpresion.Text.ToUpper.Trim
            Totaliza = cmbTotaliza.Text.ToUpper.Trim
            ' Blank caps are written back into the text boxes as "0", so both the saved value and
            ' the audit text show 0 rather than an empty string.
            txtTopeCap1.Text = IIf(txtTopeCap1.Text.Trim = String.Empty, "0", txtTopeCap1.Text.Trim)
            txtTopeCap2.Text = IIf(txtTopeCap2.Text.Trim = String.Empty, "0", txtTopeCap2.Text.Trim)
            txtTopeCap3.Text = IIf(txtTopeCap3.Text.Trim = String.Empty, "0", txtTopeCap3.Text.Trim)
            ' Any exception from the insert skips the audit entry and the success message and is
            ' shown with the handler name.
            Try
                With mCONCEPTO
                    .Clave = txtClave.Text.Trim
                    .Descripcion = txtDescripcion.Text.Trim
                    ' Val reads leading digits and gives 0 for text with none, so "12a" stores 12
                    ' and "a12" stores 0.
                    .Orden = Val(txtOrden.Text)
                    .TipoConcepto = Tipo_pdc
                    .Estado = Vigente
                    .Frecuencia = Frecuencia
                    .Reglamento = Reglamento
                    .Finiquitos = Finiquitos
                    .Variabilidad = Variabilidad
                    .texto_cap1 = txtCap1.Text.Trim
                    .texto_cap2 = txtCap2.Text.Trim
                    .texto_cap3 = txtCap3.Text.Trim
                    .Saldos = Saldos
                    .Resta = Resta
                    .CtaCargo = txtCargo.Text.Trim
                    .CtaCredito = txtCredito.Text.Trim
                    .ExPesos = txtEXpesos.Text.Trim
                    .ExSM = txtEXsm.Text.Trim
                    .seImprime = Impresion
                    .SeTotaliza = Totaliza
                    ' Stores the item position, not its text, so reordering the combo items
                    ' changes what saved values mean; -1 is stored when nothing is selected.
                    .AplicaFiniquito = cmbAplicaFiniquito.SelectedIndex
                    ' SelectedValue depends on the combo's ValueMember binding; cmbReferenciaSAT
                    ' below is bound to the CLAVE column by FiltraReferenciasSAT.
                    .DEMRenglon = cmbSeccionDEM.SelectedValue
                    .DEMRubro = Mid(cmbRubro.Text.Trim, 1, 1)
                    .EGPGrupo = cmbEGPGrupo.SelectedIndex
                    .GastosAusentismo = cmbGastosAuse.Text.Trim
                    .AplicaPSN = cmbAplicaPSN.Text.Trim
                    .AplicaIETU = cmbAplicaIETU.Text.Trim
                    .RefCruzada = txtRefCruzada.Text.Trim
                    .CapturasCeros = cmbMostrarCapturas.Text.Trim
                    .ReferenciaSAT = cmbReferenciaSAT.SelectedValue
                    .AplicaPoliza = AplicaPoliza.Trim
                    .AplicaNomina = cmbAplicaNomina.Text.Trim
                    .AplicaPtu = cmbAplicaPtu.Text.Trim
                    .AplicaAguinaldo = cmbAplicaAguinaldo.Text.Trim
                    .AplicaFondoAhorro = cmbAplicaFondoAhorro.Text.Trim
                    .AplicaEspecial = cmbAplicaEspecial.Text.Trim
                    .AplicaContingencia = cmbAplicaCont.Text.Trim
                    .AplicaEspecial2 = cmbAplicaEspecial2.Text.Trim
                    .CriterioCalculo = txtCriterio.Text.Trim
                    .Rec_NOM = cmbRecNom.Text.Trim
                    .Rec_PA = cmbRecPA.Text.Trim
                    .Rec_SIN = cmbRecSIN.Text.Trim
                    .Categoria = cmbCategoria.Text.Trim
                    .AplicaDepto = IIf(chkAplicaDepto.Checked = True, "SI", "NO")
                    .Auxiliar1 = txtAuxiliar1.Text.Trim
                    .Auxiliar2 = txtAuxiliar2.Text.Trim
                    .Desglozar = IIf(chkDesglozar.Checked = True, "SI", "NO")
                    .ClaseCon = cmbClase.Text.Trim
                    .PS_Fiscal = cmbPSFiscal.Text.Trim
                    .AplicaUMA = cmbAplicaUMA.Text.Trim
                    .TopeCap1 = txtTopeCap1.Text.Trim
                    .TopeCap2 = txtTopeCap2.Text.Trim
                    .TopeCap3 = txtTopeCap3.Text.Trim
                    .Segmento_Finiquito = cmbSegmento.SelectedIndex
                    .RefNeg = cmbRefNeg.SelectedValue
                    .ExentoUMA = cmbExentoUma.Text.Trim
                    .Atnom = cmbAtnom.Text.Trim
                    .Atfin = cmbAtfin.Text.Trim
                    ' The same insert call is made whether Operacion is "A" or not; Operacion only
                    ' changes the wording of the audit text.
                    .InsertCatalogoConceptosByConcepto()
                    '/bitácora
                    _descripcionBITA = "CATALOGO CONCEPTOS, GRABAR " & "Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
                    ' The audit text mostly records the combos' display text, while several saved
                    ' fields use SelectedIndex or SelectedValue, so the log shows "Aplica
                    ' Finiquito" and "EGPGrupo" as text even though positions are stored.
                    _descripcionBITA &= ", Concepto: " & txtClave.Text.Trim & "-" & txtDescripcion.Text.Trim
                    _descripcionBITA &= ", Orden: " & txtOrden.Text.Trim
                    _descripcionBITA &= ", Tipo: " & Tipo_pdc.Trim
                    _descripcionBITA &= ", Vigente: " & Vigente.Trim
                    _descripcionBITA &= ", Frecuencia: " & Frecuencia.Trim
                    _descripcionBITA &= ", Reglamento: " & Reglamento
                    _descripcionBITA &= ", Finiquitos: " & Finiquitos.Trim
                    _descripcionBITA &= ", Variabilidad: " & Variabilidad.Trim
                    _descripcionBITA &= ", CAP1: " & txtCap1.Text.Trim
                    _descripcionBITA &= ", CAP2: " & txtCap2.Text.Trim
                    _descripcionBITA &= ", CAP3: " & txtCap3.Text.Trim
                    _descripcionBITA &= ", Saldos: " & Saldos.Trim
                    _descripcionBITA &= ", Resta: " & Resta.Trim
                    _descripcionBITA &= ", CTA de Cargo: " & txtCargo.Text.Trim
                    _descripcionBITA &= ", CTA de Credito: " & txtCredito.Text.Trim
                    _descripcionBITA &= ", Exento Pesos: " & txtEXpesos.Text.Trim
                    _descripcionBITA &= ", Exento SM: " & txtEXsm.Text.Trim
                    _descripcionBITA &= ", Impresion: " & Impresion.Trim
                    _descripcionBITA &= ", Totaliza: " & Totaliza.Trim
                    _descripcionBITA &= ", Aplica Finiquito: " & cmbAplicaFiniquito.Text.Trim
                    _descripcionBITA &= ", EGPGrupo: " & cmbEGPGrupo.Text.Trim
                    _descripcionBITA &= ", DEM Rubro: " & cmbRubro.Text.Trim
                    _descripcionBITA &= ", Gastos Ause: " & cmbGastosAuse.Text.Trim
                    _descripcionBITA &= ", Aplica PSN: " & cmbAplicaPSN.Text.Trim
                    _descripcionBITA &= ", Aplica IETU: " & cmbAplicaIETU.Text.Trim
                    _descripcionBITA &= ", Ref Cruzada: " & txtRefCruzada.Text.Trim
                    _descripcionBITA &= ", Mostrar Capturas Ceros: " & cmbMostrarCapturas.Text.Trim
                    _descripcionBITA &= ", Referencia SAT: " & cmbReferenciaSAT.Text.Trim
                    _descripcionBITA &= ", AplicaPoliza: " & AplicaPoliza.Trim
                    _descripcionBITA &= ", Aplica Nomina: " & cmbAplicaNomina.Text.Trim
                    _descripcionBITA &= ", Aplica Ptu: " & cmbAplicaPtu.Text.Trim
                    _descripcionBITA &= ", Aplica Aguinaldo: " & cmbAplicaAguinaldo.Text.Trim
                    _descripcionBITA &= ", Aplica FondoAhorro: " & cmbAplicaFondoAhorro.Text.Trim
                    _descripcionBITA &= ", Aplica Especial: " & cmbAplicaEspecial.Text.Trim
                    _descripcionBITA &= ", Aplica Contingencia: " & cmbAplicaCont.Text.Trim
                    _descripcionBITA &= ", Aplica Especial2: " & cmbAplicaEspecial2.Text.Trim
                    _descripcionBITA &= ", Recibo Nomina : " & cmbRecNom.Text.Trim
                    _descripcionBITA &= ", Recibo Pension : " & cmbRecPA.Text.Trim
                    _descripcionBITA &= ", Recibo Sindicato : " & cmbRecSIN.Text.Trim
                    _descripcionBITA &= ", Categoria : " & cmbCategoria.Text.Trim
                    _descripcionBITA &= ", Aplica Depto: " & IIf(chkAplicaDepto.Checked = True, "SI", "NO")
                    _descripcionBITA &= ", Auxiliar 1 : " & txtAuxiliar1.Text.Trim
                    _descripcionBITA &= ", Auxiliar 2 : " & txtAuxiliar2.Text.Trim
                    _descripcionBITA &= ", Desglozar : " & IIf(chkDesglozar.Checked = True, "SI", "NO")
                    _descripcionBITA &= ", Clase : " & cmbClase.Text.Trim
                    _descripcionBITA &= ", PS Fiscal : " & cmbPSFiscal.Text.Trim
                    _descripcionBITA &= ", Aplica UMA : " & cmbAplicaUMA.Text.Trim
                    _descripcionBITA &= ", Exento UMA: " & cmbExentoUma.Text.Trim
                    _descripcionBITA &= ", Tope Cap1 : " & txtTopeCap1.Text.Trim
                    _descripcionBITA &= ", Tope Cap2 : " & txtTopeCap2.Text.Trim
                    _descripcionBITA &= ", Tope Cap3 : " & txtTopeCap3.Text.Trim
                    _descripcionBITA &= ", Segmento : " & cmbSegmento.Text.Trim
                    _descripcionBITA &= ", Ref Neg : " & cmbRefNeg.Text.Trim
                    _descripcionBITA &= ", At nom : " & cmbAtnom.Text.Trim
                    _descripcionBITA &= ", At fin : " & cmbAtfin.Text.Trim
                    ' Runs only after the insert returned without an exception; CreaBitacora
                    ' truncates this text to 2000 characters.
                    CreaBitacora()
                    MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End With
            Catch ex As Exception
                MessageBox.Show("btnAceptar_Click : " & ex.Message)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Checks for a duplicate key whenever the key box loses focus, including when it was left
    ''' empty.
    ''' </summary>
    Private Sub txtClave_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.LostFocus
        ValidaExiste()
    End Sub
    Private Sub ValidaExiste()
        Dim Clave As String = txtClave.Text.Trim
        ' The query result is filtered again below for an exact key match, so a row is reported
        ' only when its CLAVE_CONCEPTO equals the typed key.
        dtCONCEPTOS = CLS_CONCEPTO.GetCatalogoConceptosByConcepto(Clave)
        ' Single quotes are doubled for the DataTable.Select expression, e.g. key O'X becomes
        ' CLAVE_CONCEPTO='O''X'.
        If dtCONCEPTOS.Select("CLAVE_CONCEPTO='" & Replace(txtClave.Text.Trim, "'", "''") & "'").Length > 0 Then
            MessageBox.Show("Clave de Concepto ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)

            ' Clearing the key and returning focus forces the user to type a different key before
            ' continuing.
            txtClave.Text = ""
            txtClave.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Blocks leaving the description box empty by refocusing it after the message.
    ''' </summary>
    Private Sub txtDescripcion_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDescripcion.LostFocus
        If txtDescripcion.Text.Trim = "" Then
            MessageBox.Show("Debe capturar descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtDescripcion.Text = ""
            txtDescripcion.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Both checks always run, so a form missing both values shows two messages before returning
    ''' False.
    ''' </summary>
    Private Function ValidaCapturas() As Boolean
        ValidaCapturas = True
        If txtDescripcion.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

        If txtOrden.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Orden", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Function
    ''' <summary>
    ''' Returns the key code to accept a key or 0 to reject it; backspace (8) is always accepted.
    ''' </summary>
    Public Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short
        If Keyascii = 8 Then
            SoloNumeros = Keyascii
        Else
            ' InStr returns 0 when the character is absent, so only digits, semicolon and period
            ' get through; e.g. "a" returns 0 and "5" returns its code.
            If InStr("1234567890;.", Chr(Keyascii)) = 0 Then
                SoloNumeros = 0
            Else
                SoloNumeros = Keyascii
            End If
        End If
    End Function
    ''' <summary>
    ''' Keeps the ISPT combo consistent with the selected concept type.
    ''' </summary>
    Private Sub StatusCombos()
        ' Sets the default first; ValidaReglamento then overrides it from the stored Reglamento,
        ' e.g. type index 2 with Reglamento 86 goes to index 3 and then to 1.
        cmbCalculoISPT.SelectedIndex = IIf(cmbTipo.SelectedIndex <> 0, 3, 0) 'si cualquier otro es diferente de percepcion se pone la opcion no aplica
        ValidaReglamento() 'valida reglamento de Ley de los Hijos
        ' Enabled only for the first type, so other types keep whatever ValidaReglamento selected
        ' and cannot change it.
        cmbCalculoISPT.Enabled = IIf(cmbTipo.SelectedIndex <> 0, False, True)
    End Sub

    ''' <summary>
    ''' Reverse of the mapping in btnAceptar_Click; a Reglamento other than 80, 86, 79 or 0 leaves
    ''' the combo unchanged.
    ''' </summary>
    Private Sub ValidaReglamento()
        If Reglamento = 80 Then
            cmbCalculoISPT.SelectedIndex = 0
        ElseIf Reglamento = 86 Then
            cmbCalculoISPT.SelectedIndex = 1
        ElseIf Reglamento = 79 Then
            cmbCalculoISPT.SelectedIndex = 2
        ElseIf Reglamento = 0 Then
            cmbCalculoISPT.SelectedIndex = 3
        End If
    End Sub
    ''' <summary>
    ''' Writes one user audit row built from _descripcionBITA, which the caller must fill first;
    ''' errors are shown and not passed on, so a failed log does not undo the save.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim mBITA As New CLS_PARAMETROS
            ' Mid keeps the first 2000 characters; shorter text is unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            With mBITA
                .Bita_Fecha = Now.Date
                ' Time is stored separately as 24-hour text, e.g. 14:05:09.
                .Bita_Hora = Format(Date.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                ' Records the running executable path and the form name so the entry identifies
                ' the screen.
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = _descripcionBITA
                ' Takes the machine name from the COMPUTERNAME environment variable; an empty
                ' string results if it is not set.
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Works only while lcontinua is True, so changes to the type combo at other times skip both
    ''' updates.
    ''' </summary>
    Private Sub cmbTipo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTipo.SelectedIndexChanged
        If lcontinua Then
            StatusCombos()
            FiltraReferenciasSAT()
        End If
    End Sub
    Private Sub FiltraReferenciasSAT()
        ' The SAT reference list is filtered by the first letter of the selected type, the same
        ' letter saved as TipoConcepto.
        dtREFERENCIASAT = CLS_GENERAL.GetCatalogoConceptosReferenciasSAT(Mid(cmbTipo.Text.Trim, 1, 1))
        cmbReferenciaSAT.DataSource = dtREFERENCIASAT
        cmbReferenciaSAT.DisplayMember = "DESCRIPCION"
        cmbReferenciaSAT.ValueMember = "CLAVE"
        ' Preselects the first reference, which needs the filtered table to hold at least one row.
        cmbReferenciaSAT.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' Passes the current tab position so each tab can have its own help video.
    ''' </summary>
    Private Sub LinkLabel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkLabel1.Click
        Ejecuta_Link_Video(tcConceptos.SelectedIndex)
    End Sub
    ''' <summary>
    ''' Looks up a video link by executable name, form name and tab position, and shows a warning
    ''' when none is found.
    ''' </summary>
    Private Sub Ejecuta_Link_Video(ByVal Secuencia As Integer)
        Try
            Dim ls_URL As String = String.Empty
            Dim valor As String = Me.Name.Trim
            Dim ls_parametro As String = System.IO.Path.GetFileName(Application.ExecutablePath)
            ' Drops the last four characters, e.g. "NOMINA.exe" becomes "NOMINA"; a name shorter
            ' than four characters makes Mid fail and ends in the error message.
            ls_parametro = Mid(ls_parametro.Trim, 1, Len(ls_parametro.Trim) - 4)
            ls_URL = CLS_CATALOGOS.GetLinkURLVideo(ls_parametro.Trim, valor.Trim, Secuencia)
            If ls_URL.Trim <> String.Empty Then
                ' Opens the link in Internet Explorer rather than the default browser.
                Process.Start("Iexplore.exe", ls_URL.Trim)
            Else
                MessageBox.Show("La Pantalla " & valor.Trim & " no Cuenta con Video de Ayuda.", "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            ' Any failure in the lookup or in starting the browser shows this generic message
            ' without details.
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' One handler serves all three cap boxes; setting e.Handled to True discards the key so it
    ''' never reaches the text.
    ''' </summary>
    Private Sub txtTopeCap1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTopeCap1.KeyPress, txtTopeCap3.KeyPress, txtTopeCap2.KeyPress
        Dim xKey As Short = Asc(e.KeyChar)
        xKey = SoloNumeros(xKey, DirectCast(sender, TextBox).Text)
        If xKey = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub
End Class
End Namespace
