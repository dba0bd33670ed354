' Builds an identifier code for a worker and handles several events of the worker capture form,
' which is a partial Windows Forms class. The code is built from the surnames, the first given
' name and the birth date, then gets two check characters derived from a digit string of the full
' name. The remaining handlers check input in place: a CURP field checked for length and for
' duplicates, a shift key checked against a loaded catalog, and digits-only key filtering. Two
' flags are shared across the handlers: `lValidando` blocks re-entrant validation, and `lContinua`
' switches checks off while a lookup dialog is open. `FiltraPorEmpresa` reloads the
' company-filtered catalogs, including `dtTURNOS`, which the shift check reads.
Namespace ESPIRIT.CAPTURAS
Partial Public Class NC100010
    Inherits System.Windows.Forms.Form

    Private Function CalculaRfcTrabajador(Nombres_aux As String, aPaterno_aux As String, aMaterno_aux As String, FechaNacimiento As DateTime) As String
        Dim mRfc As String
        Dim mShortName As String
        Dim mLongName As String
        Dim mLongPat As String
        Dim mShortPat As String
        Dim mLongMat As String
        Dim mShortMat As String

        ' Inputs are trimmed and uppercased before any comparison. `mNombreCompleto` is built
        ' here, before the loops below remove leading particles, so the digit string later covers
        ' every word as entered.
        Dim mNombres As String = UCase(LTrim(RTrim(Nombres_aux)))
        Dim aPaterno As String = UCase(LTrim(RTrim(aPaterno_aux)))
        Dim aMaterno As String = UCase(LTrim(RTrim(aMaterno_aux)))
        Dim mNombreCompleto As String = aPaterno + " " + aMaterno + " " + mNombres

        Dim mTmp As String

        Dim mP2 As Integer, mL As Integer, mL1 As Integer

        Dim mActual As String
        Dim mNamesList2 As String, mNamesLimit2 As String
        Dim mVowelList As String

        Dim mIsIn As Integer
        Dim mOf As Integer

        Dim mHomo As String
        Dim mContHm As Integer
        Dim mRes As Integer

        Dim mff As Integer, mTmp2 As String

        ' The given-name list also holds common first names, while the surname list holds only
        ' particles. Both lists are searched with commas around the entry and the word, so only
        ' whole entries match: "MA" matches, but "MAR" does not match "MARIA".
        mNamesList2 = "JOSE,MARIA,MA.,MA,DE,LA,LAS,MC,VON,DEL,LOS,Y,MAC,VAN"
        mNamesLimit2 = "DE,LA,LAS,MC,VON,DEL,LOS,Y,MAC,VAN"
        mVowelList = "A,E,I,O,U"

        'PRIMER NOMBRE
        'Condición por si el nombre comienza con "MA. " o "MA "
        mff = 0

        ' The loop drops leading words while the first word is listed and something remains after
        ' it. For "MARIA JOSE", "MARIA" is dropped, then "JOSE" has no space and stops the loop,
        ' so `mShortName` is "JOSE". A lone listed word such as "MARIA" is kept.
        Do Until mff = 1
            mL = Len(mNombres)
            mL1 = InStr(mNombres, " ")
            ' With no space, the whole string becomes the short part and Right(..., 0) gives an
            ' empty rest, which ends the loop. Empty input also ends the loop, with both parts
            ' empty.
            If mL1 = 0 Then mL1 = mL
            mShortName = RTrim(Microsoft.VisualBasic.Left(mNombres, mL1))
            mLongName = LTrim(Microsoft.VisualBasic.Right(mNombres, mL - mL1))
            If InStr("," + mNamesList2 + ",", "," + mShortName + ",") <> 0 And Len(mLongName) <> 0 Then
                mNombres = mLongName
            Else
                mff = 1
            End If
        Loop

        'PRIMER APELLIDO
        'Condiciones por si el apellido comienza con: 
        'DE LA, DE LOS, DE MAC o DE VON
        mff = 0
        ' Particles are removed one at a time. For "DE LA CRUZ", "DE" is dropped, then "LA", which
        ' leaves `mShortPat` = "CRUZ".
        Do Until mff = 1
            mL = Len(aPaterno)
            mL1 = InStr(aPaterno, " ")
            If mL1 = 0 Then mL1 = mL
            mShortPat = RTrim(Microsoft.VisualBasic.Left(aPaterno, mL1))
            mLongPat = LTrim(Microsoft.VisualBasic.Right(aPaterno, mL - mL1))
            If InStr("," + mNamesLimit2 + ",", "," + mShortPat + ",") <> 0 And Len(mLongPat) <> 0 Then
                aPaterno = mLongPat
            Else
                mff = 1
            End If
        Loop

        'SEGUNDO APELLIDO
        'Condiciones por si el apellido comienza con: 
        'DE LA, DE LOS, DE MAC o DE VON
        mff = 0
        ' With an empty maternal surname, `mShortMat` ends up empty, which the branch after the
        ' vowel scan relies on.
        Do Until mff = 1
            mL = Len(aMaterno)
            mL1 = InStr(aMaterno, " ")
            If mL1 = 0 Then mL1 = mL
            mShortMat = RTrim(Microsoft.VisualBasic.Left(aMaterno, mL1))
            mLongMat = LTrim(Microsoft.VisualBasic.Right(aMaterno, mL - mL1))
            If InStr("," + mNamesLimit2 + ",", "," + mShortMat + ",") <> 0 And Len(mLongMat) <> 0 Then
                aMaterno = mLongMat
            Else
                mff = 1
            End If
        Loop

        'PRIMERA LETRA
        mRfc = Microsoft.VisualBasic.Left(mShortPat, 1)
        ' The scan starts at the second character and appends only the first vowel found; setting
        ' `mff` to `mP2` ends the loop. For "CRUZ", R is skipped and U is added, giving "CU". If
        ' no vowel follows the first letter, nothing is added here and the code comes out shorter.
        mP2 = Len(mShortPat)
        mff = 1
        Do While mP2 > mff
            mff = mff + 1
            mTmp2 = Mid(mShortPat, mff, 1)
            mIsIn = InStr(mVowelList, mTmp2)
            If mIsIn > 0 Then
                mRfc = RTrim(mRfc) + mTmp2
                mff = mP2
            End If
        Loop
        ' Without a maternal surname, the paternal initial is used again. After this come the name
        ' initial and the birth date as yyMMdd. For CRUZ LOPEZ JOSE born 7 March 1985, this gives
        ' "CULJ850307".
        If Len(mShortMat) = 0 Then
            'SOLO tiene UN APELLIDO
            mRfc = RTrim(mRfc) + Mid(mShortPat, 1, 1)
        Else
            'TIENE APELLIDO MATERNO
            mRfc = RTrim(mRfc) + Mid(mShortMat, 1, 1)
        End If

        'SEGUNDA LETRA
        mRfc = RTrim(mRfc) + Mid(mShortName, 1, 1)

        'TERCERA Y CUARTA LETRA ES AÑO
        mRfc = RTrim(mRfc) + Format(FechaNacimiento, "yyMMdd")

        'OBTIENE HOMONIMO CRYPTIC CODE
        mHomo = "0"
        ' Exactly 52 positions are read. Names longer than that are cut off, and past the end Mid
        ' returns an empty string, which falls to Case Else. Spaces, padding and any letter not
        ' listed (accented vowels, for example) add "00", so `mHomo` is always 1 + 52×2 = 105
        ' digits.
        For mff = 1 To 52
            mHomo = mHomo + ""
            mTmp = Mid(mNombreCompleto, mff, 1)
            Select Case mTmp
                Case "A"
                    mHomo = mHomo + "11"
                Case "B"
                    mHomo = mHomo + "12"
                Case "C"
                    mHomo = mHomo + "13"
                Case "D"
                    mHomo = mHomo + "14"
                Case "E"
                    mHomo = mHomo + "15"
                Case "F"
                    mHomo = mHomo + "16"
                Case "G"
                    mHomo = mHomo + "17"
                Case "H"
                    mHomo = mHomo + "18"
                Case "I"
                    mHomo = mHomo + "19"
                Case "J"
                    mHomo = mHomo + "21"
                Case "K"
                    mHomo = mHomo + "22"
                Case "L"
                    mHomo = mHomo + "23"
                Case "M"
                    mHomo = mHomo + "24"
                Case "N"
                    mHomo = mHomo + "25"
                Case "O"
                    mHomo = mHomo + "26"
                Case "P"
                    mHomo = mHomo + "27"
                Case "Q"
                    mHomo = mHomo + "28"
                Case "R"
                    mHomo = mHomo + "29"
                Case "S"
                    mHomo = mHomo + "32"
                Case "T"
                    mHomo = mHomo + "33"
                Case "U"
                    mHomo = mHomo + "34"
                Case "V"
                    mHomo = mHomo + "35"
                Case "W"
                    mHomo = mHomo + "36"
                Case "X"
                    mHomo = mHomo + "37"
                Case "Y"
                    mHomo = mHomo + "38"
                Case "Z"
                    mHomo = mHomo + "39"
                Case "Ñ"
                    mHomo = mHomo + "10"
                Case "&"
                    mHomo = mHomo + "10"
                Case Else
                    mHomo = mHomo + "00"
            End Select
        Next
        'CALCULA CRYPTIC CODE
        mContHm = 0
        ' Each step adds the two-digit number at one digit times the digit after it, and the pairs
        ' overlap. Example: a start of "011" gives 01*1 = 1 and then 11*1 = 11. Digits 1
        ' to 100 are read, all within the 105 that were built.
        For mff = 1 To 99
            ' Each step adds at most 99×9 = 891, so 99 steps stay below 88,210, well inside
            ' Integer.
            mContHm = mContHm + (CInt(Mid(mHomo, mff, 1)) * 10 + CInt(Mid(mHomo, mff + 1, 1))) * CInt(Mid(mHomo, mff + 1, 1))
        Next
        'CALCULA HOMONIMO
        mff = 0
        ' Only the last three digits of the sum are used, split into a quotient and a remainder by
        ' 34. Example: a sum of 12345 gives 345; 345 Mod 34 = 5, and (345 − 5)/34 = 10. The
        ' quotient can only reach 29 (from 999) and the remainder can reach 33.
        mOf = mContHm Mod 1000
        mRes = mOf Mod 34
        mOf = (mOf - mRes) / 34
        ' The loop runs twice: on pass 0 it maps the quotient and on pass 1 the remainder, each to
        ' one character.
        Do While mff <= 1
            ' Values 0–8 map to digits 1–9, and from 9 on they map to letters starting at A,
            ' skipping O, with 33 and anything above falling to "Z". The example quotient 10 and
            ' remainder 5 give "B6".
            Select Case CInt(IIf(mff = 0, mOf, mRes))
                Case 0
                    mActual = "1"
                Case 1
                    mActual = "2"
                Case 2
                    mActual = "3"
                Case 3
                    mActual = "4"
                Case 4
                    mActual = "5"
                Case 5
                    mActual = "6"
                Case 6
                    mActual = "7"
                Case 7
                    mActual = "8"
                Case 8
                    mActual = "9"
                Case 9
                    mActual = "A"
                Case 10
                    mActual = "B"
                Case 11
                    mActual = "C"
                Case 12
                    mActual = "D"
                Case 13
                    mActual = "E"
                Case 14
                    mActual = "F"
                Case 15
                    mActual = "G"
                Case 16
                    mActual = "H"
                Case 17
                    mActual = "I"
                Case 18
                    mActual = "J"
                Case 19
                    mActual = "K"
                Case 20
                    mActual = "L"
                Case 21
                    mActual = "M"
                Case 22
                    mActual = "N"
                Case 23
                    mActual = "P"
                Case 24
                    mActual = "Q"
                Case 25
                    mActual = "R"
                Case 26
                    mActual = "S"
                Case 27
                    mActual = "T"
                Case 28
                    mActual = "U"
                Case 29
                    mActual = "V"
                Case 30
                    mActual = "W"
                Case 31
                    mActual = "X"
                Case 32
                    mActual = "Y"
                Case Else
                    mActual = "Z"
            End Select
            mRfc = mRfc + mActual
            mff = mff + 1
        Loop

        ' With a vowel in the paternal surname, the result is 4 letters + 6 date digits + 2 check
        ' characters = 12 characters.
        CalculaRfcTrabajador = mRfc

    End Function

    Private Sub btnGenerarRfc_Click(sender As Object, e As EventArgs) Handles btnGenerarRfc.Click
        ' Verifica que exista el Nombre Completo
        '--------------------------------------------------------------------------------
        If (txtNombre.Text.Trim() = String.Empty) Then
            ' All three name fields must be filled before generating, and the first empty one gets
            ' focus. The code is computed by `CalculoRFCNuevo` from the trimmed values and the
            ' picker date.
            MessageBox.Show("Indique NOMBRE del Trabajador")
            txtNombre.Focus()
            Exit Sub
        End If
        ' Verifica que exista el Apellido Paterno
        '--------------------------------------------------------------------------------
        If (txtPaterno.Text.Trim() = String.Empty) Then
            MessageBox.Show("Indique A.PATERNO del Trabajador")
            txtPaterno.Focus()
            Exit Sub
        End If
        '' Verifica que exista el Apellido Materno
        ''--------------------------------------------------------------------------------
        If (txtMaterno.Text.Trim() = String.Empty) Then
            MessageBox.Show("Indique A.MATERNO del Trabajador")
            txtMaterno.Focus()
            Exit Sub
        End If
        '' GENERA EL RFC
        ''--------------------------------------------------------------------------------
        Dim mRFC As String = CalculoRFCNuevo(txtNombre.Text.Trim(), txtPaterno.Text.Trim(), txtMaterno.Text.Trim(), dtpFechaNacimiento.Value)
        txtRFC.Text = mRFC
    End Sub

    Private Sub btnExtras_Click(sender As Object, e As EventArgs) Handles btnExtras.Click
        '' Carga el objeto trabajador con la informacion para guardar datos complementarios
        ''--------------------------------------------------------------------------------
        mTRABAJADOR.ClaveCompania = _FiltroEmpresa.Trim
        ' The shared `mTRABAJADOR` object is filled from the current form fields right before the
        ' details dialog receives it, so the dialog sees any unsaved edits.
        mTRABAJADOR.Clave = txtClaveTrabajador.Text.Trim()
        mTRABAJADOR.Nombre = txtNombre.Text.Trim()
        mTRABAJADOR.Paterno = txtPaterno.Text.Trim()
        mTRABAJADOR.Materno = txtMaterno.Text.Trim()
        '' Muestra la pantalla para colectar la informacion de los datos complementarios
        ''----------------------------------------------------------------------------
        Dim fDatosComp As LORVAVEX.ZALBENO.CAPTURAS.NC120010
        fDatosComp = New NC120010(mTRABAJADOR)
        Try
            fDatosComp.ShowDialog(Me)
        Finally
            ' The modal dialog is disposed in Finally, so it is released even if showing it
            ' throws.
            fDatosComp.Dispose()
        End Try
    End Sub

    Private Sub btnInventarioRh_Click(sender As Object, e As EventArgs) Handles btnInventarioRh.Click
        Dim frmInventarioRh As LORVAVEX.ZALBENO.CAPTURAS.NC480010
        Try
            ' `mTRABAJADOR.Clave` is read as it stands and is not refreshed from the text box
            ' here. Errors are shown in a message, and Finally always restores the cursor and
            ' disposes the form if it was created.
            Cursor.Current = Cursors.WaitCursor
            frmInventarioRh = New LORVAVEX.ZALBENO.CAPTURAS.NC480010(mTRABAJADOR.Clave)
            frmInventarioRh.ClaveEmpresa = txtCompania.Text.Trim
            frmInventarioRh.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("btnInventarioRh_Click : " + ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            If (frmInventarioRh IsNot Nothing) Then
                frmInventarioRh.Dispose()
                frmInventarioRh = Nothing
            End If
        End Try
    End Sub

    Private Sub txtCurp_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtCurp.Validating
        ' While a validation is already running, cancelling keeps focus in place and prevents the
        ' message box or Focus call from triggering a nested check.
        If lValidando Then e.Cancel = True : Exit Sub
        lValidando = True

        Try
            ' When `lContinua` is False (set around the shift lookup dialog), every check is
            ' skipped.
            If Me.lContinua = True Then

                If txtCurp.Text.Trim() <> String.Empty Then
                    ' The length test uses the untrimmed text, while the duplicate lookup uses the
                    ' trimmed text. A duplicate CURP is cleared; a wrong length keeps its text.
                    ' Neither case sets e.Cancel; focus is only requested.
                    If txtCurp.Text.Length = 18 Then
                        If CLS_TRABAJADOR.ValidaCURPTrabajador(txtClaveTrabajador.Text.Trim(), txtCurp.Text.Trim(), txtCompania.Text.Trim()) Then
                            MessageBox.Show("La clave CURP indicado ya ha sido registrado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            txtCurp.Text = ""
                            txtCurp.Focus()
                        End If
                    Else
                        MessageBox.Show("La clave CURP debe ser 18 digitos.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        txtCurp.Focus()
                    End If
                Else
                    MessageBox.Show("La clave CURP debe tener informacion.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    txtCurp.Text = ""
                    txtCurp.Focus()
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("txtCurp_Validating : " + ex.Message)
        End Try
        ' The guard is cleared through BeginInvoke, so it is lifted only after the queued focus
        ' and validation messages have been processed.
        BeginInvoke(New MethodInvoker(Sub() lValidando = False))
    End Sub

    Private Sub txtUnidadMedica_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtUnidadMedica.KeyPress, txtClaveTrabajador.KeyPress, txtCuentaBanco.KeyPress, txtNumTarjeta.KeyPress, txtVig_tarjeta.KeyPress, txtCLABE.KeyPress
        Dim mKey As Int16
        mKey = Asc(e.KeyChar)
        ' A zero return marks the key as rejected, and Handled=True then stops the character from
        ' reaching the box. The same filter serves every text box in the Handles list.
        mKey = SoloNumeros(mKey, CType(sender, TextBox).Text)
        If mKey = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    Public Function SoloNumeros(ByVal Keyascii As Short, texto As String) As Short

        ' Backspace (code 8) passes through so the user can still delete; any other key passes
        ' only if it is one of the ten digits.
        If Keyascii = 8 Then
            SoloNumeros = Keyascii
        Else
            If InStr("1234567890", Chr(Keyascii)) = 0 Then
                SoloNumeros = 0
            Else
                SoloNumeros = Keyascii
            End If
        End If

    End Function

    Private Sub txtTurno_GotFocus1(sender As Object, e As EventArgs) Handles txtTurno.GotFocus

    End Sub

    Private Sub txtTurno_KeyDown1(sender As Object, e As KeyEventArgs) Handles txtTurno.KeyDown
        If (e.KeyCode = Keys.F4) Then
            ' `lContinua` is held False while the help lookup runs, so the LostFocus check does
            ' not fire when focus moves to the lookup.
            Me.lContinua = False
            Call ayudaTurnos()
            Me.lContinua = True
        End If
    End Sub

    Private Sub txtTurno_DoubleClick1(sender As Object, e As EventArgs) Handles txtTurno.DoubleClick
        Me.lContinua = False
        Call ayudaTurnos()
        Me.lContinua = True
    End Sub

    Private Sub txtTurno_LostFocus1(sender As Object, e As EventArgs) Handles txtTurno.LostFocus
        ' This handler uses the same `lValidando` guard as the CURP check but simply exits when
        ' re-entered. An empty shift key is allowed.
        If lValidando Then Exit Sub
        lValidando = True
        Try
            If Me.lContinua = True Then
                If txtTurno.Text.Trim <> String.Empty Then
                    ' Single quotes are doubled so that the typed key is read as a literal inside
                    ' the DataTable filter expression. Zero matching rows means the key is
                    ' unknown, so the field is cleared and focus is returned.
                    If dtTURNOS.Select("CLAVE_HORARIO='" + txtTurno.Text.Trim.Replace("'", "''") + "'").Length <= 0 Then
                        MessageBox.Show("Clave de Turno no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                        txtTurno.Text = ""
                        DevuelveFoco(txtTurno)
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("txtTurno_LostFocus : " + ex.Message)

        End Try
        BeginInvoke(New MethodInvoker(Sub() lValidando = False))
    End Sub

    Private Sub usrINFONAVIT_ActualizaABCInfonavit(sender As Object, e As EventArgs) Handles usrINFONAVIT.ActualizaABCInfonavit
        Try
            ' The control's values are copied straight into the form fields. Any conversion
            ' failure, such as an out-of-range index for the credit type, is caught and shown.
            Me.txtCredito.Text = usrINFONAVIT.NumCredUSR.Trim
            Me.mskFechaInicioCredito.Text = usrINFONAVIT.FechaInicioUSR
            Me.txtValorCredito.Text = usrINFONAVIT.ValorUSR
            Me.txtValorBimestre.Text = usrINFONAVIT.ValorUSR
            Me.mskFechaOtorgaCredito.Text = usrINFONAVIT.FechaOtorUSR
            Me.cmbTipoCredito.SelectedIndex = usrINFONAVIT.TipoCreditoUSR

        Catch ex As Exception
            MessageBox.Show("usrINFONAVIT_ActualizaABCInfonavit : " + ex.Message)
        End Try
    End Sub

    Private Sub FiltraPorEmpresa()
        ' The catalogs are filtered by the selected company, and some of them also by the
        ' logged-in user. `dtTURNOS` must be loaded before the shift check can work.
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login.Trim, _FiltroEmpresa.Trim)

        dtDEPTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login.Trim, _FiltroEmpresa.Trim)

        dtFACTORES = CLS_CATALOGOS.GetCatalogoTiposIntegracionPfl(gUSUARIO.Login.Trim, _FiltroEmpresa.Trim)

        dtCENTROS = CLS_CATALOGOS.GetCatalogoCentrosCostoByEmpresa(_FiltroEmpresa.Trim)

        dtTURNOS = CLS_CATALOGOS.GetCatalogoTurnosByEmpresa(_FiltroEmpresa.Trim)
        ' The first shift row, when there is one, becomes the default for both the current and new
        ' shift boxes, with DBNull turned into an empty string.
        If (dtTURNOS IsNot Nothing AndAlso dtTURNOS.Rows.Count > 0) Then
            Dim drwAUX As DataRow = dtTURNOS.Rows(CInt(0))
            Me.txtTurno.Text = CType(IIf(Not IsDBNull(drwAUX.Item("CLAVE_HORARIO")), drwAUX.Item("CLAVE_HORARIO"), ""), String)
            txtTurnoActual.Text = CType(IIf(Not IsDBNull(drwAUX.Item("CLAVE_HORARIO")), drwAUX.Item("CLAVE_HORARIO"), ""), String)
        End If

        cmbCambioPuesto.DataSource = CLS_CATALOGOS.GetCatalogoCambioPuestoByEmpresa(_FiltroEmpresa.Trim)
        cmbCambioPuesto.DisplayMember = "descripcion"
        cmbCambioPuesto.ValueMember = "CLAVE_CAUSA"
        ' `_aplica_validacion` holds "N" while the payroll-type list is bound and its first entry
        ' selected, and it returns to "S" afterwards. Setting SelectedIndex to 0 needs at least
        ' one row.
        _aplica_validacion = "N"
        cmbTipoNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login.Trim, _FiltroEmpresa.Trim)
        cmbTipoNomina.DisplayMember = "descripcion"
        cmbTipoNomina.ValueMember = "CLAVE_NOMINA"
        cmbTipoNomina.SelectedIndex = 0
        _aplica_validacion = "S"

        dtSUPERVISORES = CLS_CATALOGOS.GetRelojSupervisores(_FiltroEmpresa.Trim)
        ' The supervisor list is enabled only when rows exist, and it is then preselected by
        ' value.
        If (dtSUPERVISORES IsNot Nothing AndAlso dtSUPERVISORES.Rows.Count > 0) Then
            cmbSupervisores.Enabled = True
            cmbSupervisores.DataSource = dtSUPERVISORES
            cmbSupervisores.DisplayMember = "Nombre"
            cmbSupervisores.ValueMember = "clave_trabajador"
            cmbSupervisores.SelectedValue = "9"
        Else
            cmbSupervisores.Enabled = False
        End If

    End Sub

    Private Sub txtUnidadMedica_LostFocus(sender As Object, e As EventArgs) Handles txtUnidadMedica.LostFocus
        ' An emptied field is set back to "0", so it never stays blank; typing is already limited
        ' to digits by the KeyPress filter.
        If txtUnidadMedica.Text.Trim = "" Then txtUnidadMedica.Text = "0"
    End Sub
End Class
End Namespace
