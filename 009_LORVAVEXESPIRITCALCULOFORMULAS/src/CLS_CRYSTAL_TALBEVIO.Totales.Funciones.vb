' Payroll total formulas: each c_ function takes a worker, a period and the concept collection,
' which is indexed by concept key, and writes summary concepts such as DEDU, CHEQ, TARJ, TOTA,
' EXEN and 2%SN from other concepts' totals and captured amounts. The functions share state only
' through that collection and gPARAMS02, so call order matters. DEDU must be filled before the
' net-pay routing that subtracts it, and EXEN before c_EXEN_DEDUCIBLE_ splits it. Each routine
' catches its own exceptions and shows them in a message box, so a missing key stops that
' routine's remaining assignments without stopping the caller. The protected subs resolve captured
' amounts and accumulate taxable parts, and fnUltimoAniversario finds the most recent work
' anniversary.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_CRYSTAL_TALBEVIO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Rebuilds DEDU from zero as the sum of every deduction ("D") concept flagged Totaliza, so
    ''' repeated runs do not accumulate. Concepts not flagged Totaliza, or of any other type, do not
    ''' count toward the sum.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mMCONCEPTOS As CLS_CONCEPTO
            mCONCEPTOS("DEDU").Total = 0
            For Each mMCONCEPTOS In mCONCEPTOS
                If mMCONCEPTOS.TipoConcepto.Trim = "D" And mMCONCEPTOS.Totaliza Then
                    mCONCEPTOS("DEDU").Total += mMCONCEPTOS.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Net pay is PERC minus DEDU, so both must already hold this run's totals. The amount goes to
    ''' exactly one payment concept, chosen by the worker's payment type without regard to case or
    ''' surrounding spaces. For example, PERC 10000 and DEDU 2500 with type "tarjeta " gives TARJ
    ''' 7500, with CHEQ and TOTA at 0. An unrecognized type leaves all three at 0.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Suma As Double = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = Suma
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Suma
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Suma
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same routing as c_CHEQ_NOMINA_ELECTRONICA_, plus overdraft handling whenever any deduction
    ''' exists.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Suma As Double = .Item("PERC").Total - .Item("DEDU").Total
                Dim Sobregiro As Double = 0

                ' SGIRO is set only when DEDU is nonzero and otherwise keeps its previous value.
                ' CreaSobreGiro receives the signed net for the worker, sequence and period. For
                ' example, PERC 1000 and DEDU 1300 gives Suma -300, so SGIRO becomes 300 while the
                ' chosen payment concept still receives -300.
                If Not .Item("DEDU").Total = 0 Then
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, Suma, mPERIODO.Clave.Trim)
                    If Suma < 0 Then
                        Sobregiro = Suma * -1
                        .Item("SGIRO").Total = Sobregiro
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = Suma
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Suma
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Suma
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " + ex.Message)
        End Try

    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only card and cheque payments get CHEQ1. It is PERC minus the combined totals of
            ' concepts 51, 59, 65 and REDO, and for other payment types CHEQ1 keeps its earlier
            ' value.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " + ex.Message)
        End Try

    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Cash payment gets TOTA = PERC - DEDU. For other payment types TOTA is left as it
            ' was, not zeroed.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " + ex.Message)
        End Try

    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mMCONCEPTOS As CLS_CONCEPTO
            Dim Suma As Double = 0

            ' Exempt amounts are taken from perceptions with a nonzero total. Concept 49 is always
            ' included regardless of its type or total. EXEN is overwritten with the sum rather
            ' than added to.
            For Each mMCONCEPTOS In mCONCEPTOS
                If (mMCONCEPTOS.TipoConcepto.Trim = "P" And Not mMCONCEPTOS.Total = 0.0) Or (mMCONCEPTOS.Clave.Trim = "49") Then
                    Suma += (mMCONCEPTOS.Exento)
                End If
            Next
            mCONCEPTOS("EXEN").Total = Suma
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " + ex.Message)
        End Try

    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' FactorSubcidio is a percentage. For example, EXEN 2000 with factor 30 gives
                ' EXDED 600 and EXNDE 1400, so the two parts always add back to EXEN. With factor
                ' 0 both concepts keep their previous values.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim Porciento As Double = gPARAMS02.FactorSubcidio / 100
                    Dim Exento As Double = (.Item("EXEN").Total) * Porciento
                    Dim ExentoNoDeducible As Double = (.Item("EXEN").Total) - Exento
                    .Item("EXDED").Total = Exento
                    .Item("EXNDE").Total = ExentoNoDeducible
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " + ex.Message)
        End Try

    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' All work happens in GENERA_PERCEPCION_GRAVADA_; this wrapper only adds the
            ' message-box error report.
            Call GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " + ex.Message)
        End Try

    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mMCONCEPTOS As CLS_CONCEPTO
            Dim Conceptos As String
            ' The three accumulators are reset before the loop because the loop only adds to them.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0

            mCONCEPTOS("BIETU").Total = 0

            For Each mMCONCEPTOS In mCONCEPTOS
                ' Enclosing the key in commas means a key matches only as a whole entry of the
                ' list, spaces stripped, so Conceptos2pSn is expected as comma-terminated keys.
                ' InStr returns 0 when the key is absent, which acts as False.
                Conceptos = mMCONCEPTOS.Clave.Trim & ","
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & Conceptos) And (mMCONCEPTOS.TipoConcepto.Trim = "P") And (mMCONCEPTOS.Total <> 0) And mMCONCEPTOS.Totaliza Then
                    ' _2PorcientoSobreNomina is applied as a multiplier, so B2%N holds the base
                    ' and 2%SN holds base times rate. For example, listed perceptions of 5000 and
                    ' 3000 with rate 0.02 give B2%N 8000 and 2%SN 160.
                    mCONCEPTOS("2%SN").Total += mMCONCEPTOS.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += mMCONCEPTOS.Total
                End If

                ' BIETU matches whole comma-separated keys, without the type or Totaliza checks
                ' used for 2%SN.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mMCONCEPTOS.Clave.Trim & ",") Then
                    mCONCEPTOS("BIETU").Total += mMCONCEPTOS.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " + ex.Message)
        End Try

    End Function
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copies the worker's disability and absence day counts into concepts DINCAP and
                ' DAUS so they appear as concept totals.
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

                ' Zeroes the payment concept that matches the payment type. Card or cheque clears
                ' CHEQ, and any other type, including unrecognized ones, clears TOTA.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = 0
                Else
                    .Item("TOTA").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " + ex.Message)
        End Try

    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mPERIODO

                Dim Dia As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))

                Dim ChequeSimple As Double = mCONCEPTOS.Item("50").Total
                Dim Pagosextranjeros As Double
                Dim CapturadoTipoCambio As Double

                With mCONCEPTOS

                    ' Nothing happens unless concept 01A has at least one nonzero capture.
                    If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then

                        ' Cap1 is converted at gPARAMS02.TipoCambio, and Cap3 is taken as already
                        ' converted. If only Cap2 is set, the 01A total stays unchanged and
                        ' CapturadoTipoCambio stays 0. Half of the converted amount is the base
                        ' for concept 61.
                        If .Item("01A").Cap1 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            CapturadoTipoCambio = .Item("01A").Total / 2
                        ElseIf .Item("01A").Cap3 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap3
                            CapturadoTipoCambio = .Item("01A").Total / 2
                        End If

                        ' A captured 61 wins, using the first nonzero of Cap1, Cap2 and Cap3.
                        ' Otherwise 61 is half of 01A minus 65A. For example, Cap1 100 at rate 20
                        ' gives 01A 2000, and with 65A at 150, 61 becomes 850.
                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3
                        Else
                            'se calcula el concepto 61 gravado 
                            Pagosextranjeros = CapturadoTipoCambio - .Item("65A").Total
                            .Item("61").Total = Pagosextranjeros
                            ' The computed value is stored as a capture and marked Capturado, with
                            ' an incidence recorded for the worker, so it is treated as captured
                            ' from then on.
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                        ' Concept 50 is the net of 61 after CHEQ. A captured Cap1 is reduced by
                        ' CHEQ and rewritten in place, so a second run starts from the reduced
                        ' value. Without captures, 61 at 850 and CHEQ at 300 give 50 = 550, which
                        ' is saved as a captured incidence.
                        If .Item("50").Cap1 <> 0 Then
                            .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf .Item("50").Cap2 <> 0 Then
                            .Item("50").Total = .Item("50").Cap2
                        ElseIf .Item("50").Cap3 <> 0 Then
                            .Item("50").Total = .Item("50").Cap3
                        Else
                            .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                    End If
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " + ex.Message)
        End Try

    End Function
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mMCONCEPTOS As CLS_CONCEPTO
            For Each mMCONCEPTOS In mCONCEPTOS
                Dim X As Boolean = False
                X = InStr(gPARAMS02.ConceptosIETU, mMCONCEPTOS.Clave.Trim)
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Resolves perception amounts before any formulas run.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)


        Try

            Dim mMCONCEPTOS As CLS_CONCEPTO

            For Each mMCONCEPTOS In mCONCEPTOS
                ' Comparing a numeric Total with Nothing is the same as comparing it with 0, so
                ' only perceptions without an amount yet are touched.
                If (mMCONCEPTOS.TipoConcepto.Trim.ToUpper = "P") And (mMCONCEPTOS.Total = Nothing) Then
                    ' A captured concept takes its first nonzero capture in the order Cap1, Cap2,
                    ' Cap3, or 0 if all are zero. An uncaptured concept keeps its zero total.
                    If mMCONCEPTOS.Capturado Then
                        'PRIORIDAD 1 CAPTURADO EN EL PERIODO
                        If mMCONCEPTOS.Cap1 <> 0 Then
                            mMCONCEPTOS.Total = mMCONCEPTOS.Cap1
                        ElseIf mMCONCEPTOS.Cap2 <> 0 Then
                            mMCONCEPTOS.Total = mMCONCEPTOS.Cap2
                        ElseIf mMCONCEPTOS.Cap3 <> 0 Then
                            mMCONCEPTOS.Total = mMCONCEPTOS.Cap3
                        Else
                            mMCONCEPTOS.Total = 0
                        End If
                    End If

                    ' Exempt resets to 0. Only concepts of class NORMAL are fully taxable; other
                    ' classes get Gravado 0.
                    mMCONCEPTOS.Exento = 0
                    mMCONCEPTOS.Gravado = IIf(mMCONCEPTOS.ClaseCon = "NORMAL", mMCONCEPTOS.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " + ex.Message)

        End Try

    End Sub
    ''' <summary>
    ''' Adds the taxable part (Total minus Exento) of one concept to PGR1, PGR2 or PGR3, selected by
    ''' its Reglamento code 80, 86 or 79. Any other code contributes nothing. The targets are only
    ''' added to, so they must be reset elsewhere for each run.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Select Case mCONCEPTO.Reglamento
                Case 80 'PGR1
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86 'PGR2
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79 'PGR3
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Resolves every deduction ("D") concept. A captured amount takes priority, using the first
    ''' nonzero of Cap1, Cap2 and Cap3. Otherwise, balance-managed concepts are computed by
    ''' fnCALCULaSALDoCONCEPTo only when AplicaSaldos is true. Deductions always end with Exento and
    ''' Gravado at 0.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

        Try

            Dim mMCONCEPTOS As CLS_CONCEPTO
            For Each mMCONCEPTOS In mCONCEPTOS
                If (mMCONCEPTOS.TipoConcepto.Trim.ToUpper = "D") Then
                    '------------------------------------------------------------------------------
                    'PRIORIDAD 1 CAPTURADO EN EL PERIODO
                    '------------------------------------------------------------------------------
                    If mMCONCEPTOS.Capturado Then
                        If mMCONCEPTOS.Cap1 <> 0 Then
                            mMCONCEPTOS.Total = mMCONCEPTOS.Cap1
                        ElseIf mMCONCEPTOS.Cap2 <> 0 Then
                            mMCONCEPTOS.Total = mMCONCEPTOS.Cap2
                        ElseIf mMCONCEPTOS.Cap3 <> 0 Then
                            mMCONCEPTOS.Total = mMCONCEPTOS.Cap3
                        Else
                            mMCONCEPTOS.Total = 0
                        End If
                    ElseIf AplicaSaldos AndAlso mMCONCEPTOS.IsManejaSaldo Then
                        Call fnCALCULaSALDoCONCEPTo(mMCONCEPTOS, mSALDOS, Operacion)
                    End If
                    mMCONCEPTOS.Exento = 0
                    mMCONCEPTOS.Gravado = 0
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that falls strictly before now. For
    ''' example, an entry date of 15/3/2010 gives 15/3 of this year once that day has passed, and
    ''' 15/3 of last year before it, or on the day itself, because DateDiff then gives 0.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime
        Dim FechaInicialAniversario As DateTime
        Dim StrFechaInicialAniversario As String

        Dim Mes As Integer = FechaIngreso.Month
        Dim Dia As Integer = FechaIngreso.Day

        ' A 29 February entry date becomes 28 February in non-leap years, since 29/2 would not
        ' parse there.
        If (Mes = 2 And Dia = 29) Then
            If DateTime.IsLeapYear(DateTime.Now.Year) Then
                StrFechaInicialAniversario = Dia & "/" & Mes & "/" & DateTime.Now.Year.ToString
            Else
                StrFechaInicialAniversario = (Dia - 1) & "/" & Mes & "/" & DateTime.Now.Year.ToString
            End If
        Else
            StrFechaInicialAniversario = Dia & "/" & Mes & "/" & DateTime.Now.Year.ToString
        End If

        ' The string is day/month/year, and it is read with that exact pattern, independent of
        ' the current culture.
        FechaInicialAniversario = DateTime.ParseExact(StrFechaInicialAniversario, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        Dim Dias As Integer = DateDiff(DateInterval.Day, FechaInicialAniversario, DateTime.Now)

        If (Dias > 0) Then
            Return FechaInicialAniversario
        Else
            ' The previous-year date repeats the same leap-year adjustment, now using the prior
            ' year.
            If (Mes = 2 And Dia = 29) Then
                If DateTime.IsLeapYear(DateTime.Now.Year - 1) Then
                    StrFechaInicialAniversario = Dia & "/" & Mes & "/" & (DateTime.Now.Year - 1).ToString
                Else
                    StrFechaInicialAniversario = (Dia - 1) & "/" & Mes & "/" & (DateTime.Now.Year - 1).ToString
                End If
            Else
                StrFechaInicialAniversario = Dia & "/" & Mes & "/" & (DateTime.Now.Year - 1).ToString
            End If

            Return DateTime.ParseExact(StrFechaInicialAniversario, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function



End Class
