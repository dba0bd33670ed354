' Payroll totals for the class, computed concept by concept: each routine takes a worker, a period
' and a collection of concepts looked up by key, and writes Total, Cap1 and related fields in
' place rather than returning a value. Later steps read totals that earlier steps leave behind, so
' calls need order: DEDU before CHEQ and TOTA, EXEN before its deductible split, and CHEQ before
' the foreign currency step. Rates and key lists come from the global gPARAMS02. Each routine
' catches its own exceptions, shows them in a message box and returns, so a failed step leaves
' whatever totals were already written.
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT


Partial Public Class CLS_REEF28
    Implements I_FORMULARIO


    ''' <summary>
    ''' Rebuilds DEDU from scratch each run so that repeated calculation does not accumulate; REDO
    ''' is only zeroed here.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTOS("DEDU").Total = 0
            mCONCEPTOS("REDO").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                ' A concept is summed only when its type code, after trimming, is exactly "D"
                ' (case-sensitive), it is flagged to totalize and it holds a nonzero amount.
                If (mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza) And mCONCEPTO.Total <> 0 Then
                    mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            ' The error is shown and swallowed; the caller cannot tell that DEDU may be partly
            ' summed.
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Net pay for card or cheque workers; expects DEDU already computed. For example, PERC 10,000
    ''' and DEDU 2,500 give CHEQ 7,500. For any other pay type CHEQ keeps its previous value.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If (UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                With mCONCEPTOS
                    .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Like the CHEQ step, but it subtracts concepts 51, 59 and 65 plus REDO instead of DEDU. If
    ''' this runs after the DEDU step, REDO is 0 unless something in between sets it.
    ''' </summary>
    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If (UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cash counterpart of the CHEQ step: PERC minus DEDU goes to TOTA only when the pay type is
    ''' EFECTIVO, ignoring case and surrounding spaces.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If (UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO") Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " + ex.Message)
        End Try

    End Function

    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The net is computed once, before any target is cleared, and is assigned to
                ' exactly one of the three totals chosen by pay type.
                Dim mTOTAL = .Item("PERC").Total - (.Item("DEDU").Total)

                ' All three targets are cleared first, so a worker whose pay type changed keeps no
                ' stale amount, and an unrecognised pay type leaves all three at 0. Card pay goes
                ' to TARJ here, not to CHEQ as in the first version.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If (UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA") Then
                    .Item("TARJ").Total = mTOTAL
                ElseIf (UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                    .Item("CHEQ").Total = mTOTAL
                ElseIf (UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO") Then
                    .Item("TOTA").Total = mTOTAL
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " + ex.Message)
        End Try

    End Function

    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim MEXENTO As Double = 0

            For Each mCONCEPTO In mCONCEPTOS
                ' Concept 49 adds its exempt part even when it is not a perception or its total is
                ' zero; other concepts need type "P" and a nonzero total.
                If (mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0) Or mCONCEPTO.Clave.Trim = "49" Then
                    MEXENTO += mCONCEPTO.Exento
                End If
            Next
            ' EXEN is overwritten, not added to, so rerunning gives the same result.
            mCONCEPTOS("EXEN").Total = MEXENTO
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Splits EXEN into a deductible part and the remainder; must run after the EXEN step.
    ''' </summary>
    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' With a zero factor, EXDED and EXNDE are not touched and keep any earlier values.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    ' FactorSubcidio is a percentage. For example, EXEN 1,000 with factor 53 gives
                    ' EXDED 530 and EXNDE 470.
                    Dim mFACTOR As Double = gPARAMS02.FactorSubcidio / 100
                    Dim mDEDU As Double = .Item("EXEN").Total * mFACTOR
                    Dim mEXEN As Double = .Item("EXEN").Total - mDEDU

                    .Item("EXDED").Total = mDEDU
                    .Item("EXNDE").Total = mEXEN
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only adds the error handler around GENERA_PERCEPCION_GRAVADA_, which does the actual work on
    ''' the same collection.
    ''' </summary>
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " + ex.Message)
        End Try

    End Function

    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            Dim MCVE2 As String

            ' Both accumulators are reset so that the loop below sums from zero.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                ' Wrapping the key in commas stops partial matches: key "0" becomes ",0,", which
                ' is not found in ",01,02,".
                MCVE2 = "," & mCONCEPTO.Clave.Trim & ","

                ' Each key is wrapped in commas and the list, without spaces, gets a leading comma
                ' before the lookup, so every key in the Conceptos2pSn list must also end with a comma.
                If (InStr("," & gPARAMS02.Conceptos2pSn.Replace(" ", ""), MCVE2) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0) And mCONCEPTO.Totaliza Then
                    ' InStr returns a match position, and VB's And is bitwise with True as -1, so
                    ' the whole condition is nonzero only when the key is found and the other
                    ' three tests hold. The rate is applied as stored: with a rate of 0.02, a
                    ' 5,000 total adds 100 to 2%SN and 5,000 to the base B2%N.
                    mCONCEPTOS("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += mCONCEPTO.Total
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence day counts into their concepts and
    ''' clears the net pay field for the pay type.
    ''' </summary>
    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' The else branch covers every pay type other than card or cheque, including empty,
            ' and only TOTA is cleared there.
            If (UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " + ex.Message)
        End Try

    End Function

    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim MDIAS As Double = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                Dim MDDFP As Double = mCONCEPTOS("50").Total
                Dim MTOTX As Double

                ' Nothing happens unless 01A has some captured amount.
                If mCONCEPTOS("01A").Cap1 <> 0 Or mCONCEPTOS("01A").Cap2 <> 0 Or mCONCEPTOS("01A").Cap3 <> 0 Then

                    ' Cap1 is a foreign amount converted with TipoCambio; Cap3 is taken as is. If
                    ' only Cap2 is set, the 01A total is not changed and MTOTX stays 0. For
                    ' example, Cap1 = 1,000 with TipoCambio 20 gives 01A 20,000 and MTOTX 10,000.
                    If mCONCEPTOS("01A").Cap1 <> 0 Then
                        mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio
                        MTOTX = mCONCEPTOS("01A").Total / 2
                    ElseIf mCONCEPTOS("01A").Cap3 <> 0 Then
                        mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap3
                        MTOTX = mCONCEPTOS("01A").Total / 2
                    End If

                    ' A captured 61 amount wins in the order Cap1, Cap2, Cap3; only when none is
                    ' set is it derived from half of 01A.
                    If mCONCEPTOS("61").Cap1 <> 0 Then
                        mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap1
                    ElseIf mCONCEPTOS("61").Cap2 <> 0 Then
                        mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap2
                    ElseIf mCONCEPTOS("61").Cap3 <> 0 Then
                        mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap3
                    Else
                        ' With MTOTX 10,000 and 65A 1,500, 61 becomes 8,500. Storing it into Cap1,
                        ' marking it captured and recording an incidence makes later runs take the
                        ' Cap1 branch instead of recomputing it.
                        mCONCEPTOS("61").Total = MTOTX - mCONCEPTOS("65A").Total
                        mCONCEPTOS("61").Cap1 = mCONCEPTOS("61").Total
                        mCONCEPTOS("61").Capturado = True
                        mCONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If


                    ' Cap1 is overwritten with itself minus CHEQ, so the subtraction applies to
                    ' whatever Cap1 holds on entry. CHEQ must already be set by a net pay step.
                    If mCONCEPTOS("50").Cap1 <> 0 Then
                        mCONCEPTOS("50").Cap1 = mCONCEPTOS("50").Cap1 - mCONCEPTOS("CHEQ").Total
                        mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1
                        mCONCEPTOS("50").Capturado = True
                        mCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf mCONCEPTOS("50").Cap2 <> 0 Then
                        mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap2
                    ElseIf mCONCEPTOS("50").Cap3 <> 0 Then
                        mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap3
                    Else
                        ' With no captured 50, it is derived from 61 minus CHEQ (for example,
                        ' 8,500 minus 3,000 gives 5,500) and stored as a captured incidence, like
                        ' 61 above.
                        mCONCEPTOS("50").Cap1 = mCONCEPTOS("61").Total - mCONCEPTOS("CHEQ").Total
                        mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1
                        mCONCEPTOS("50").Capturado = True
                        mCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " + ex.Message)
        End Try
    End Function

    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                Dim MESTYETU As Boolean = InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) <> 0
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills perceptions that still have a zero total; perceptions already computed elsewhere are
    ''' skipped, including their exempt and taxable parts.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal Operacion As String)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS
                ' Here the type test ignores case, unlike the totals functions above, which
                ' compare "P" and "D" exactly.
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then

                    ' A captured perception takes the first nonzero of Cap1, Cap2 and Cap3, or 0.
                    ' Uncaptured ones stay at 0.
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If

                    mCONCEPTO.Exento = 0
                    ' Only class NORMAL is fully taxable; any other class gets Gravado 0. IIf
                    ' returns Object, hence CDbl.
                    mCONCEPTO.Gravado = CDbl(IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0))
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " + ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Adds the taxable part of one concept (Total minus Exento) to PGR1, PGR2 or PGR3, chosen by
    ''' its Reglamento value. For example, Total 3,000, Exento 1,200 and Reglamento 79 add 1,800 to
    ''' PGR3. Other values add nothing, and the targets are never reset here, so the caller must
    ''' zero them before a pass.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Select Case mCONCEPTO.Reglamento
                Case 86
                    mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 80
                    mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " + ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' A captured deduction takes the first nonzero capture, or 0. An uncaptured one is
    ''' recalculated by fnCALCULaSALDoCONCEPTo only when AplicaSaldos is set and the concept carries
    ''' a balance. Otherwise its Total is left as found.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal AplicaSaldos As Boolean,
                                        ByVal Operacion As String)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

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
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If

                    ' Exento and Gravado are cleared for every deduction, captured or not.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso relative to the current date, at
    ''' midnight.
    ''' </summary>
    Function fnUltimoAniversario(ByVal FechaIngreso As Date) As DateTime
        ' kDIA actually holds the month and kMES the day, so the strings below are built as
        ' day/month/year.
        Dim kDIA As Integer = FechaIngreso.Month
        Dim kMES As Integer = FechaIngreso.Day
        Dim kFIN As String

        ' Feb 29 in a non-leap year becomes Feb 28, so ParseExact does not fail.
        If kDIA = 2 And kMES = 29 Then
            If Not Date.IsLeapYear(Date.Now.Year) Then
                kFIN = kMES - 1 & "/" & kDIA & "/" & Date.Now.Year.ToString
            Else
                kFIN = kMES & "/" & kDIA & "/" & Date.Now.Year.ToString
            End If
        Else
            kFIN = kMES & "/" & kDIA & "/" & Date.Now.Year.ToString
        End If

        ' The date string is parsed as day/month/year whatever the current culture.
        Dim FechaFin As Date = DateTime.ParseExact(kFIN, "d/M/yyyy", Globalization.CultureInfo.InvariantCulture)
        ' If this year's date is already past by DateDiff's day count, it is the answer. Otherwise
        ' the same date one year back is used: an August 15 start checked in March returns August
        ' 15 of the previous year.
        If DateDiff(DateInterval.Day, FechaFin, CDate(Date.Now)) > 0 Then
            fnUltimoAniversario = FechaFin
        Else
            ' The leap year check is repeated for the previous year, because the Feb 28
            ' substitution depends on that year and not on the current one.
            If kDIA = 2 And kMES = 29 Then
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    kFIN = kMES - 1 & "/" & kDIA & "/" & (Date.Now.Year - 1).ToString
                Else
                    kFIN = kMES & "/" & kDIA & "/" & (Date.Now.Year - 1).ToString
                End If
            Else
                kFIN = kMES & "/" & kDIA & "/" & (Date.Now.Year - 1).ToString
            End If
            FechaFin = DateTime.ParseExact(kFIN, "d/M/yyyy", Globalization.CultureInfo.InvariantCulture)
            fnUltimoAniversario = FechaFin
        End If
    End Function


End Class
