' Computes one worker's payroll for one period by writing the Total fields of a shared concept
' collection indexed by code, such as "PERC", "DEDU" and "CHEQ". ProcesarCalculoNomina is the
' entry point. It counts days first. In operation mode "A" it then runs the earnings, fills in
' captured amounts, sums earnings, runs deductions behind a gate, and adds provisions. In every
' mode it finally rebuilds the earnings and deduction totals and splits the net by payment type.
' Later steps read totals written by earlier ones, so the call order is part of the calculation.
' Most helpers here catch any exception, show it in a message box and return, so the rest of the
' run goes on.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_SISTEMA
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Partial Public Class CLS_SOLBENO
    Implements I_FORMULARIO
    ''' <summary>
    ''' Recomputes three accumulators from scratch. "2%SN" takes each listed earning times
    ''' gPARAMS02._2PorcientoSobreNomina, and "B2%N" takes the same earnings as a base. "BIETU"
    ''' takes every concept in gPARAMS02.ConceptosIETU, whatever its type. Resetting first lets the
    ''' routine run again without double counting. Example: listed earnings of 1000 and 500 with a
    ''' rate of 0.02 give B2%N = 1500 and 2%SN = 30.
    ''' </summary>
    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("2%SN").Total = 0.0#
            mCONCEPTOS("B2%N").Total = 0.0#
            mCONCEPTOS("BIETU").Total = 0.0#
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' Keys are matched whole, spaces aside, between a leading and a trailing comma, so
                ' every key in Conceptos2pSn, including the last, must end with a comma.
                Dim ClaveConcepto As String = mCONCEPTO.Clave.Trim & ","
                ' InStr yields a position, or zero when the key is absent. And-ing it with the
                ' Boolean tests (True being -1) is bitwise, so the result is nonzero only when the
                ' key is found and all three tests hold. Only earnings ("P") marked Totaliza with
                ' a nonzero total count.
                If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & ClaveConcepto) And _
                    mCONCEPTO.TipoConcepto.Trim = "P" And _
                    mCONCEPTO.Total <> 0.0# And _
                    mCONCEPTO.Totaliza) Then
                    mCONCEPTOS("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += mCONCEPTO.Total
                End If
                ' Here a comma is added on both sides of the IETU list, so its last key needs no
                ' trailing comma. Matching is still whole-key, so "A1" does not match "A10".
                If InStr("," & gPARAMS02.ConceptosIETU.Replace(" ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") > 0 Then
                    mCONCEPTOS("BIETU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            ' On any exception the message is shown and the accumulators keep the partial sums
            ' reached so far.
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds "PERC" as the sum of earnings marked Totaliza, and "NOGR" as the sum of earnings of
    ''' class "AJUSTE" whether or not they totalize, so one concept can land in both. The entry
    ''' point calls this twice, before the deduction gate and again at the end, and the reset at the
    ''' top makes each call a fresh sum.
    ''' </summary>
    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("PERC").Total = 0.0#
            mCONCEPTOS("NOGR").Total = 0.0#
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total += mCONCEPTO.Total
                End If
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds "DEDU" from scratch as the sum of deductions ("D") marked Totaliza; deductions not
    ''' marked Totaliza are left out even when nonzero.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DEDU").Total = 0.0#
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits the net pay, PERC minus DEDU, into one of "TARJ", "CHEQ" or "TOTA" by the worker's
    ''' payment type, and records any overdraft in "SGIRO". It relies on PERC and DEDU having just
    ''' been rebuilt, so it runs after c_PERC_PERCEPCIONES_ and c_DEDU_DEDUCCIONES_.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Neto As Double = .Item("PERC").Total - .Item("DEDU").Total
                ' The overdraft is recalculated, and CreaSobreGiro called, only when there are
                ' deductions; with DEDU at 0, SGIRO keeps its earlier value. Example: PERC 5000
                ' and DEDU 5300 give Neto -300, so SGIRO becomes 300; PERC 5000 and DEDU 4000 give
                ' SGIRO 0.
                If .Item("DEDU").Total <> 0 Then
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, Neto, mPERIODO.Clave.Trim)
                    If Neto < 0 Then
                        Dim SGN As Double = Neto * -1
                        .Item("SGIRO").Total = SGN
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If
                ' A captured Cap1 overrides the computed overdraft, even when no deductions were
                ' found.
                If .Item("SGIRO").Capturado Then
                    .Item("SGIRO").Total = .Item("SGIRO").Cap1
                End If
                ' The three payment outputs are cleared first so that only the one matching the
                ' payment type ends up set.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' The type is trimmed and compared case-insensitively; any type other than
                ' TARJETA, CHEQUE or EFECTIVO leaves all three outputs at 0. Neto is written
                ' unchanged, even when negative, and SGIRO is not subtracted from it.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Neto
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Used when the worker's payroll is not calculated: only the three payment outputs are
    ''' cleared, and every other concept keeps its stored total.
    ''' </summary>
    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("CHEQ").Total = 0.0#
            mCONCEPTOS("TOTA").Total = 0.0#
            mCONCEPTOS("TARJ").Total = 0.0#
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds the taxable part of one concept, Total minus Exento, to "PGR1", "PGR2" or "PGR3" by its
    ''' Reglamento code; any other code adds nothing. Example: Reglamento 86 with Total 1000 and
    ''' Exento 300 adds 700 to PGR2. It only accumulates, so the three totals grow from whatever
    ''' they hold when it is first called.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80 ' P
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86 ' V
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79 'O
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Fills in earnings that no earlier routine computed. It must run before c_PERC_PERCEPCIONES_
    ''' so that captured amounts reach PERC.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                ' Only "P" concepts whose Total is still 0 are touched, so amounts already set by
                ' the p_ routines stand. A captured one takes the first nonzero of Cap1, Cap2 and
                ' Cap3; e.g. Cap1 0 and Cap2 150 give 150.
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0.0# Then
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0.0#
                        End If
                    End If
                    mCONCEPTO.Exento = 0.0#
                    ' For each touched earning Exento is cleared and Gravado follows Total only
                    ' when ClaseCon is exactly "NORMAL", compared without trimming and
                    ' case-sensitively; any other class gets 0.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Prepares deductions before the d_ routines run. Unlike fnAplicaPercepciones, it touches
    ''' every "D" concept whatever its current Total. A captured one is overwritten with the first
    ''' nonzero of Cap1, Cap2 and Cap3, or with 0 when all three are 0.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0.0#
                        End If
                    Else
                        ' An uncaptured deduction gets its amount from fnCALCULaSALDoCONCEPTo only
                        ' when AplicaSaldos is True and the concept keeps a balance; otherwise its
                        ' Total is left as it was.
                        If AplicaSaldos = True AndAlso mCONCEPTO.IsManejaSaldo = True Then
                            Call fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                        End If
                    End If
                    ' Every deduction ends with Exento and Gravado at 0, captured or not.
                    mCONCEPTO.Exento = 0.0#
                    mCONCEPTO.Gravado = 0.0#
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso, at midnight, that lies at least one
    ''' whole day before now. It builds this year's date and falls back to last year's when that
    ''' date has not yet passed by a full day. Example: FechaIngreso 15/3/2010 gives 15/3 of last
    ''' year when today is 10/1, and 15/3 of this year when today is 20/6.
    ''' </summary>
    Function fnUltimoAniversario(ByVal FechaIngreso As Date) As DateTime
        Dim Aniversario As Date
        Dim mFechaAnivers As String
        Dim mMES As Integer = FechaIngreso.Month
        Dim mDIA As Integer = FechaIngreso.Day
        Dim mFechaResultado As Date
        Dim RESULTADO As Integer
        ' A 29 February start has no anniversary in a common year, so 28 February is used then;
        ' the fallback applies the same rule to the previous year.
        If mMES = 2 And mDIA = 29 Then
            If Date.IsLeapYear(Now.Year) = False Then
                mFechaAnivers = mDIA - 1 & "/" & mMES & "/" & Now.Year.ToString
            Else
                mFechaAnivers = mDIA & "/" & mMES & "/" & Now.Year.ToString
            End If
        Else
            mFechaAnivers = mDIA & "/" & mMES & "/" & Now.Year.ToString
        End If
        ' The string is built as day/month/year and is parsed with that exact layout.
        Aniversario = DateTime.ParseExact(mFechaAnivers, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        mFechaResultado = Aniversario
        RESULTADO = DateDiff(DateInterval.Day, Aniversario, Now)
        ' DateDiff counts whole days, so zero or less means this year's date is still ahead or is
        ' today. In that case the previous year's anniversary is built instead.
        If RESULTADO <= 0 Then
            If mMES = 2 And mDIA = 29 Then
                If Date.IsLeapYear(Now.Year - 1) = False Then
                    mFechaAnivers = mDIA - 1 & "/" & mMES & "/" & Now.Year - 1
                Else
                    mFechaAnivers = mDIA & "/" & mMES & "/" & Now.Year - 1
                End If
            Else
                mFechaAnivers = mDIA & "/" & mMES & "/" & Now.Year - 1
            End If
            mFechaResultado = DateTime.ParseExact(mFechaAnivers, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
        fnUltimoAniversario = mFechaResultado
    End Function
    ''' <summary>
    ''' Runs the full calculation for one worker and period, writing into mCONCEPTOS. When
    ''' CalcularNomina is False only the payment outputs are cleared. Any exception is shown and
    ''' then rethrown, so unlike the helpers in this file the caller sees the failure.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            If mTRABAJADOR.CalcularNomina = True Then
                ' Con estq funcion se calculan todos los dias del trabajador para el perido (Faltas, Vacaciones , Incapacidades, etc)
                Call c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The seventh-day count runs only for periods whose trimmed category is exactly
                ' SEMANAL.
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    Call c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' Percepciones  -------------------------------------------------------------------
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                    ' Everything from here through the 2% tax runs only when the first character
                    ' of gPARAMS02.Modo_Operacion is "A". In any other mode, captured earnings and
                    ' deductions are not applied, and the final totals are summed from whatever
                    ' the concepts already hold.
                    Call p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        ' Septimo dia
                        Call p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If
                    ' 02 Faltas 
                    Call p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' 02 Incap. 
                    Call p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' 03 Comisiones
                    Call p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' 04 Cuartos Extras
                    Call p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' 05 Dias Pendientes
                    Call p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' 10 Horas Extras 
                    Call p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    ' 15 Turnos Dobles 
                    Call p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' 19 Prima dominical
                    Call p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' 20 VACACIONES
                    Call p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' 21 PRIMA VACACIONAL
                    Call p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' 29 Otras percepciones
                    Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' 40 Premio 
                    Call p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '41 Premio Asistencia
                    Call p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' 42 FONDO AHORRO
                    Call p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    ' 45 Vales Despensa
                    Call p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' incapacidad
                    Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Captured earnings are filled in after every p_ routine and before PERC is
                    ' summed, so both computed and captured amounts are counted.
                    Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    ' PERC is summed here so the gate below can test it. Deductions run only when
                    ' PERC is nonzero and DNOM or DVAC is nonzero; otherwise no deduction routine
                    ' runs, and DEDU later sums whatever deduction totals are already stored.
                    Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Exeptuadas
                    Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' fecha verificaicon 29-11-2016
                    If mCONCEPTOS("PERC").Total <> 0 And (mCONCEPTOS("DNOM").Total <> 0 Or mCONCEPTOS("DVAC").Total <> 0) Then
                        ' Deducciones Fiscales ------------------------------------------------------------
                        Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                        ' With Tabla_Ispt "99", gPARAMS02.ISPTProyectaPeriodo picks the income tax
                        ' routine by its value 1, 2 or 3, and any other value runs none of them.
                        ' Every other table uses d_51_ISPT_SegunTabla.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1
                                    Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2
                                    Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3
                                    Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            End Select
                        Else
                            Call d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If
                        ' Caculo de Isa por Indemnizacion 
                        Call d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' Calculo de isr por ajuste anual exento 
                        Call d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' Caculo Reglamento 86 LISR
                        Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Call d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Call d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    ' Provisiones
                    Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The 2% tax comes after every earning is final, since it sums the earnings'
                    ' totals.
                    Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' Both sums are rebuilt after deductions and provisions, in every operation mode.
                ' The net worked out in c_CHEQ_NOMINA_ELECTRONICA2_ therefore reflects every
                ' change made since the first PERC sum.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' Si no se calcula la nomina
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_NOMINA_BASE.ProcesarCalculo : " & ex.Message)
            Throw
        End Try
    End Sub
End Class
