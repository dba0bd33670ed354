' Calculates Mexican payroll perception concepts: Sunday premium, several vacation-day payments,
' vacation premium, a productivity award, other perceptions and the year-end bonus. Each method
' reads captured inputs (Cap1, Cap2, Cap3, Capturado) from the concept collection keyed by concept
' code, along with the worker's daily salary and the global parameters in gPARAMS02. It writes
' Total, Exento and Gravado back into that same collection, and for some concepts it also adds to
' companion entries such as EX21, EXEN, PGR1 or PGR2. p_21_PRIMA_VACACIONAL_ routes to one of
' three strategy methods, and the 20/20A totals must be filled before the proportional strategy
' runs. Every method catches any exception and shows it in a message box, which can leave the
' collection partly updated, and no method sets a return value.
Imports System.Math
Imports LORVAVEX.ESPIRIT.CALCULO.UTILERIAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL



Partial Public Class CLS_CRYSTAL_TORTANOR
    Implements I_FORMULARIO


#Region "p_19_PRIMA_DOMINICAL_"
    ''' <summary>
    ''' Pays the Sunday premium as days × daily salary × gPARAMS02.PrimaDominical. Each day's
    ''' exemption is capped at one UMA or one minimum wage. A nonzero Cap2 takes priority over Cap1
    ''' and bypasses every exclusion check. If Capturado is set but both captures are zero, nothing
    ''' is written.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'LOS CONCEPTOS SUJETOS A ISR SE CALCULAN DIRECTAMENTE SOBRE EL PERIODO
        'LOS CONCEPTOS EXENTOS DE ISR DEBERAN DE PRORRATEARSE EN EL CONCEPTO
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PRIMADOM_UMA As Double

            ' An uncaptured concept with both day counts at zero is skipped entirely, so Total
            ' keeps whatever value it already held.
            If mC("19").Cap1 <> 0 Or mC("19").Cap2 <> 0 Or mC("19").Capturado = True Then
                If mC("19").Cap2 <> 0 Then
                    mC("19").Total = mC("19").Cap2 * mT.SueldoDiario * gPARAMS02.PrimaDominical
                    ' Exento_UMA on the concept chooses the daily exemption base: the UMA when
                    ' True, the minimum wage when False.
                    PRIMADOM_UMA = IIf(mC("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The limit scales with the day count. For example, Total 250 for 2 days with
                    ' a daily base of 100 gives a limit of 200, so EX19 and Exento are 200 and
                    ' Gravado is 50.
                    If mC("19").Total > PRIMADOM_UMA * mC("19").Cap2 Then
                        mC("EX19").Total = PRIMADOM_UMA * mC("19").Cap2
                        mC("19").Exento = PRIMADOM_UMA * mC("19").Cap2
                        mC("19").Gravado = mC("19").Total - mC("19").Exento
                    Else
                        mC("EX19").Total = mC("19").Total
                        mC("19").Exento = mC("19").Total
                        mC("19").Gravado = mC("19").Total - mC("19").Exento
                    End If
                ElseIf mC("19").Cap1 <> 0 Then
                    'VALIDACION
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mT.TipoTrabajador.Trim & ",") <> 0 Then mC("19").Capturado = False : Exit Function
                    ' Like the worker-type check above it, this tests membership by searching for
                    ' ",key," inside the parameter string, so each list must start and end with a
                    ' comma (for example ",D1,D2,"). A match clears Capturado and leaves without
                    ' touching Total.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mT.ClaveDepartamento.Trim & ",") <> 0 Then mC("19").Capturado = False : Exit Function
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mT.ClavePuesto.Trim & ",") <> 0 Then mC("19").Capturado = False : Exit Function
                    ' Workers whose first or second rest day is "DOMINGO" get no premium. This
                    ' compares the exact uppercase text after trimming.
                    If mT.Descanso1.Trim = "DOMINGO" Or mT.Descanso2.Trim = "DOMINGO" Then mC("19").Capturado = False : Exit Function
                    ' Apart from the exclusion checks above, the Cap1 path does the same as the
                    ' Cap2 path: premium rate × daily salary × days, then the per-day exemption
                    ' cap.
                    mC("19").Total = mC("19").Cap1 * mT.SueldoDiario * gPARAMS02.PrimaDominical
                    PRIMADOM_UMA = IIf(mC("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If mC("19").Total > PRIMADOM_UMA * mC("19").Cap1 Then
                        mC("EX19").Total = PRIMADOM_UMA * mC("19").Cap1
                        mC("19").Exento = PRIMADOM_UMA * mC("19").Cap1
                        mC("19").Gravado = mC("19").Total - mC("19").Exento
                    Else
                        mC("EX19").Total = mC("19").Total
                        mC("19").Exento = mC("19").Total
                        mC("19").Gravado = mC("19").Total - mC("19").Exento
                    End If
                End If
            End If
        Catch ex As Exception
            ' Swallows the error after showing it. Any fields already assigned before the failure
            ' stay in the collection.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function


#End Region

    ''' <summary>
    ''' Pays vacation days, either from captured input or from the day count already held in
    ''' DVAC.Total. The amount is always fully taxable.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' When captured, Cap1 is a day count multiplied by the daily salary and mirrored into
            ' DVAC.Cap1. When Cap1 is zero, Cap2 is taken as a ready-made amount.
            If mC("20").Capturado = True Then
                If mC("20").Cap1 <> 0 Then
                    mC("20").Total = mC("20").Cap1 * mT.SueldoDiario
                    mC("DVAC").Cap1 = mC("20").Cap1
                Else
                    mC("20").Total = mC("20").Cap2
                End If
            Else
                ' Without a capture, the days come from DVAC.Total. For example, 6 days × 400
                ' gives a Total of 2400 and Cap1 of 6. If DVAC.Total is zero or negative, Total is
                ' left as it was.
                If mC("DVAC").Total > 0 Then
                    mC("20").Total = mT.SueldoDiario * mC("DVAC").Total
                    mC("20").Cap1 = mC("DVAC").Total
                End If
            End If
            ' Exento is forced to zero, so Gravado always equals Total whichever branch produced
            ' it.
            mC("20").Exento = 0
            mC("20").Gravado = mC("20").Total - mC("20").Exento
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works the same way as p_20_VACACIONES_, but for concept 20F, taking its days from DVAA and
    ''' mirroring captured days into DVAA.Cap1. The whole amount is taxable.
    ''' </summary>
    Public Function p_20F_VACACIONES_ANTICIPADAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mC("20F").Capturado = True Then
                If mC("20F").Cap1 <> 0 Then
                    mC("20F").Total = mC("20F").Cap1 * mT.SueldoDiario
                    mC("DVAA").Cap1 = mC("20F").Cap1
                Else
                    mC("20F").Total = mC("20F").Cap2
                End If
            Else
                If mC("DVAA").Total > 0 Then
                    mC("20F").Total = mT.SueldoDiario * mC("DVAA").Total
                    mC("20F").Cap1 = mC("DVAA").Total
                End If
            End If

            mC("20F").Exento = 0
            mC("20F").Gravado = mC("20F").Total - mC("20F").Exento
        Catch ex As Exception
            MessageBox.Show("p_20F_VACACIONES_ANTICIPADAS: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays concept 20C. A captured Cap1 is used directly as the amount, not as days. Otherwise the
    ''' day count in SEPVA.Total is multiplied by the daily salary and recorded in Cap1. The extra
    ''' collection parameters are not read.
    ''' </summary>
    Public Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR

            If mC("20C").Capturado = True Then
                mC("20C").Total = mC("20C").Cap1
            Else
                ' If SEPVA.Total is zero, Total and Cap1 both become zero, unlike p_20, which
                ' leaves Total untouched in that case.
                Dim DVACA As Double = mC("SEPVA").Total
                mC("20C").Cap1 = DVACA
                mC("20C").Total = DVACA * mT.SueldoDiario
            End If
            mC("20C").Exento = 0
            mC("20C").Gravado = mC("20C").Total - mC("20C").Exento
        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try
    End Function

#Region "p_21_PRIMA_VACACIONAL_"

    ''' <summary>
    ''' Entry point for the vacation premium. A captured concept is priced and capped here against a
    ''' 15-day limit with no annual carry-over and no addition to EXEN. Otherwise the work goes to
    ''' the strategy named by gPARAMS02.TipoPrimaVacacional.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO
            Dim mCA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim PV_UMA_ANUAL As Double

            '2010 Prima Vacacioanal

            PV_UMA_ANUAL = IIf(mC("21").Exento_UMA, (gPARAMS02.UMA_Diario * 15), (gPARAMS02.SalarioMinimoDf * 15))

            ' Capture order: Cap1 days × salary × the worker's f_pvaca percentage, then Cap2 as a
            ' fixed amount, else zero. For example, 10 days × 300 × 25% gives 750.
            If mC("21").Capturado = True Then
                If mC("21").Cap1 <> 0 Then
                    mC("21").Total = (mC("21").Cap1 * mT.SueldoDiario) * (mT.f_pvaca / 100)
                ElseIf mC("21").Cap2 <> 0 Then
                    mC("21").Total = mC("21").Cap2
                Else
                    mC("21").Total = 0
                End If

                ' EX21 is reset first so that a zero Total leaves no stale exempt amount. Exento
                ' and Gravado, however, are only rewritten when Total is nonzero.
                mC("EX21").Total = 0
                If mC("21").Total <> 0 Then
                    ' Amounts below the 15-day limit are fully exempt. Otherwise the exemption is
                    ' exactly the limit and the excess is taxable.
                    If PV_UMA_ANUAL > mC("21").Total Then
                        mC("EX21").Total = mC("21").Total
                        mC("21").Exento = mC("21").Total
                        mC("21").Gravado = mC("21").Total - mC("21").Exento
                    Else
                        mC("EX21").Total = PV_UMA_ANUAL
                        mC("21").Exento = PV_UMA_ANUAL
                        mC("21").Gravado = mC("21").Total - mC("21").Exento
                    End If
                End If

            ElseIf gPARAMS02.TipoPrimaVacacional = "P" Then
                ' "P", "A" and "C" pick the proportional, anniversary or captured-amount strategy.
                ' Any other value leaves concept 21 unchanged.
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mT, mP, mC, mCA)
            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mT, mP, mC, mCA)
            ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(mT, mP, mC, mCA)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Proportional vacation premium, taken as a percentage of the vacation pay already calculated
    ''' in concepts 20 and 20A. Those concepts must therefore be computed before this runs. The
    ''' exemption comes from the remaining annual allowance when the annual collection is supplied.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO
            Dim mCA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim mCONC_ANUAL As CLS_CONCEPTO
            Dim mEXEN_A_ACUM As Double
            Dim PV_UMA_ANUAL As Double

            '2010 Prima Vacacioanal

            PV_UMA_ANUAL = IIf(mC("21").Exento_UMA, (gPARAMS02.UMA_Diario * 15), (gPARAMS02.SalarioMinimoDf * 15))

            Dim PGR_GRAVADOS As CLS_CONCEPTO
            If mC("21").Capturado = True Then
                If mC("21").Cap1 <> 0 Then
                    mC("21").Total = (mC("21").Cap1 * mT.SueldoDiario) * (mT.f_pvaca / 100)
                ElseIf mC("21").Cap2 <> 0 Then
                    mC("21").Total = mC("21").Cap2
                ElseIf mC("21").Cap3 <> 0 Then
                    ' Cap3 is a percentage applied to the combined 20 and 20A totals. For example,
                    ' (2000 + 1000) × 30/100 = 900.
                    mC("21").Total = (mC("20").Total + mC("20A").Total) * (mC("21").Cap3 / 100)
                Else
                    mC("21").Total = 0
                End If
            Else
                ' The default path uses the worker's f_pvaca percentage and stores the combined
                ' day counts of 20 and 20A in Cap1.
                mC("21").Total = (mC("20").Total + mC("20A").Total) * (mT.f_pvaca / 100)
                mC("21").Cap1 = mC("20").Cap1 + mC("20A").Cap1
            End If

            ' With annual data available, the exemption is whatever remains of the yearly 15-day
            ' limit after the EX21 amounts already accumulated.
            If mCA Is Nothing = False Then
                'VACA 2.0
                mCONC_ANUAL = mCA("EX21")
                ' At the first period of the exercise the full limit is available. Later periods
                ' subtract the annual EX21 accumulation. When the two values print as the same
                ' text, the remainder is set to exactly zero rather than subtracted, so no tiny
                ' floating-point leftover survives.
                If mP.IsAnioInicio Then
                    mEXEN_A_ACUM = PV_UMA_ANUAL
                Else
                    If PV_UMA_ANUAL.ToString = mCONC_ANUAL.AcumuladoAnual.ToString Then
                        mEXEN_A_ACUM = 0
                    Else
                        mEXEN_A_ACUM = PV_UMA_ANUAL - mCONC_ANUAL.AcumuladoAnual
                    End If
                End If
                ' A negative remainder, meaning the limit was already exceeded earlier in the
                ' year, is clamped so that nothing more is exempt.
                If mEXEN_A_ACUM < 0 Then mEXEN_A_ACUM = 0

                ' Three cases: the remainder covers the whole premium; only part of it (for
                ' example a remainder of 300 against 750 gives Exento 300 and Gravado 450); or
                ' none of it.
                If mEXEN_A_ACUM > mC("21").Total Then
                    mC("EX21").Total = mC("21").Total
                    mC("21").Exento = mC("21").Total
                    mC("21").Gravado = mC("21").Total - mC("21").Exento
                ElseIf mEXEN_A_ACUM > 0 Then
                    mC("EX21").Total = mEXEN_A_ACUM
                    mC("21").Exento = mEXEN_A_ACUM
                    mC("21").Gravado = mC("21").Total - mC("21").Exento
                Else
                    mC("EX21").Total = 0
                    mC("21").Exento = 0
                    mC("21").Gravado = mC("21").Total - mC("21").Exento
                End If
            Else
                'VACA 1.0
                If PV_UMA_ANUAL > mC("21").Total Then
                    mC("EX21").Total = mC("21").Total
                    PGR_GRAVADOS = mC("PGR1") : PGR_GRAVADOS.Total += mC("21").Total - PV_UMA_ANUAL
                    mC("21").Exento = mC("21").Total
                    mC("21").Gravado = mC("21").Total - mC("21").Exento
                Else
                    mC("EX21").Total = PV_UMA_ANUAL
                    mC("21").Exento = PV_UMA_ANUAL
                    mC("21").Gravado = mC("21").Total - mC("21").Exento
                End If
            End If

            ' EX21 is added to the running EXEN total on every successful run, so calling this
            ' twice in one period counts the exemption twice.
            Dim EXEN As CLS_CONCEPTO = mC("EXEN") : EXEN.Total += mC("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays the vacation premium only in the period whose accumulation window contains the worker's
    ''' hiring anniversary in the current exercise. The exemption follows the same annual-limit
    ''' rules as the proportional strategy.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'DIA ANIVERSARIO PRIMA VACACIONAL
        Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mT As CLS_TRABAJADORc = mTRABAJADOR
        Dim mP As CLS_PERIODO = mPERIODO
        Dim mCA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
        Dim mCONC_ANUAL As CLS_CONCEPTO
        Dim FechaAniversario As Date
        Dim mYear As Integer = 0
        Dim mOtroMes As Integer = 0
        Dim mEXEN_A_ACUM As Double
        Dim PV_UMA_ANUAL As Double
        Dim FechaAniversarioPrima As String
        Dim FechaInicio As Date
        Dim FechaFin As Date
        Dim FechaPeriodoAcumulaPrima As Boolean = False

        Try

            PV_UMA_ANUAL = IIf(mC("21").Exento_UMA, (gPARAMS02.UMA_Diario * 15), (gPARAMS02.SalarioMinimoDf * 15))
            ' A FechaIngreso equal to Date.MinValue means it is unset, and FechaAlta is used
            ' instead.
            FechaAniversario = IIf(mT.FechaIngreso = Date.MinValue, mT.FechaAlta, mT.FechaIngreso)

            'validaciones
            If mP.IsBisiesto = False And FechaAniversario.Day.ToString = "29" And FechaAniversario.Month.ToString = "2" Then
                ' A 29 February hire date becomes 28 February in non-leap exercises, so the
                ' anniversary string below stays a valid date. The shifted value is also used in
                ' the hire-date comparison.
                FechaAniversario = FechaAniversario.AddDays(-1)
            End If

            'Fecha considerada para el aniversario de la prima vacacional
            FechaAniversarioPrima = FechaAniversario.Day.ToString & "/" & FechaAniversario.Month.ToString & "/" & mP.Ejercicio.ToString.Trim

            'Criterio para el acumulado de dias de vacaciones
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                'acumula x periodo anterior
                FechaInicio = mP.FechaInicial
                ' With "PA", the window is the payroll period itself, and every period may pay.
                FechaFin = mP.FechaFinal
                FechaPeriodoAcumulaPrima = True
            End If
            ' With "IM" or "FM", the window is the whole accumulation month. Only the month's
            ' first period (IM) or last period (FM) is allowed to pay. Any other frequency value
            ' never pays.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                ' These date strings are built as day/month/year and parsed through the current
                ' culture, so a culture that reads month first would misread them.
                FechaInicio = "1/" & mP.MesAcumula & "/" & mP.Ejercicio
                FechaFin = CDate(mP.Dias_Mes & "/" & mP.MesAcumula & "/" & mP.Ejercicio)
                If mP.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then FechaPeriodoAcumulaPrima = True
                If mP.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then FechaPeriodoAcumulaPrima = True
            End If

            ' f_vaca supplies the vacation day count and f_pvaca the premium percentage.
            mYear = mT.f_vaca
            mOtroMes = mT.f_pvaca

            Dim PGR_GRAVADOS As CLS_CONCEPTO

            ' Pays only when the window is active, the worker was hired before the window opens,
            ' and the anniversary falls inside it. For example, hired 15/3/2015 with exercise 2024
            ' gives an anniversary of 15/3/2024, which lies inside a 11/3/2024–25/3/2024 period.
            If FechaPeriodoAcumulaPrima And FechaAniversario < FechaInicio And FechaInicio <= CDate(FechaAniversarioPrima) And FechaFin >= CDate(FechaAniversarioPrima) Then

                ' For example, 12 days × 500 × 25/100 = 1500, with Cap1 set to 12.
                mC("21").Total = mYear * mT.SueldoDiario * (mOtroMes / 100)
                mC("21").Cap1 = mYear

                ' Same annual-allowance logic as the proportional strategy: full limit in the
                ' first period, otherwise limit minus accumulated EX21, clamped at zero.
                If mCA Is Nothing = False Then
                    'VACA 2.0
                    mCONC_ANUAL = mCA("EX21")
                    If mP.IsAnioInicio Then
                        mEXEN_A_ACUM = PV_UMA_ANUAL
                    Else

                        If PV_UMA_ANUAL.ToString.Trim = mCONC_ANUAL.AcumuladoAnual.ToString.Trim Then
                            mEXEN_A_ACUM = 0
                        Else
                            mEXEN_A_ACUM = PV_UMA_ANUAL - mCONC_ANUAL.AcumuladoAnual
                        End If

                    End If
                    If mEXEN_A_ACUM < 0 Then mEXEN_A_ACUM = 0
                    If mEXEN_A_ACUM > mC("21").Total Then
                        mC("EX21").Total = mC("21").Total
                        mC("21").Exento = mC("21").Total
                        mC("21").Gravado = mC("21").Total - mC("21").Exento
                    ElseIf mEXEN_A_ACUM > 0 Then
                        mC("EX21").Total = mEXEN_A_ACUM
                        mC("21").Exento = mEXEN_A_ACUM
                        mC("21").Gravado = mC("21").Total - mC("21").Exento
                    Else
                        mC("EX21").Total = 0
                        mC("21").Exento = 0
                        mC("21").Gravado = mC("21").Total - mC("21").Exento
                    End If
                Else
                    'VACA 1.0
                    If mC("21").Total > PV_UMA_ANUAL Then
                        ' Without annual data, the part above the 15-day limit is also added to
                        ' PGR1.Total.
                        mC("EX21").Total = PV_UMA_ANUAL
                        PGR_GRAVADOS = mC("PGR1") : PGR_GRAVADOS.Total += mC("21").Total - PV_UMA_ANUAL
                        mC("21").Exento = PV_UMA_ANUAL
                        mC("21").Gravado = mC("21").Total - mC("21").Exento
                    Else
                        mC("EX21").Total = mC("21").Total
                        mC("21").Exento = mC("21").Total
                        mC("21").Gravado = mC("21").Total - mC("21").Exento
                    End If
                End If
            End If

            ' This runs even when the anniversary test fails, so whatever EX21 already holds is
            ' added to EXEN.
            Dim EXEN As CLS_CONCEPTO = mC("EXEN") : EXEN.Total += mC("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation premium from captured values. Cap1 days × salary × Cap2 percent is used when both
    ''' are nonzero; otherwise Cap3 is taken as the amount. The exemption is then capped as in the
    ''' other strategies.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try


            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO
            Dim mCA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim mCONC_ANUAL As CLS_CONCEPTO
            Dim mEXEN_A_ACUM As Double
            Dim PV_UMA_ANUAL As Double


            '2010 Prima Vacacioanal
            PV_UMA_ANUAL = IIf(mC("21").Exento_UMA, (gPARAMS02.UMA_Diario * 15), (gPARAMS02.SalarioMinimoDf * 15))

            ' Reached from the dispatcher, Capturado is False, so only a nonzero Cap3 triggers a
            ' recalculation. Otherwise Total keeps its earlier value and only the exemption split
            ' is redone.
            If mC("21").Capturado = True Or mC("21").Cap3 <> 0 Then

                ' For example, Cap1 = 10, Cap2 = 25 and a salary of 300 give 750. If either
                ' capture is zero, Cap3 is used, which may be zero when reached through Capturado.
                If mC("21").Cap1 <> 0 AndAlso mC("21").Cap2 <> 0 Then
                    mC("21").Total = (mC("21").Cap1 * mT.SueldoDiario) * (mC("21").Cap2 / 100)
                Else
                    mC("21").Total = mC("21").Cap3
                End If

            End If

            If mCA Is Nothing = False Then
                mCONC_ANUAL = mCA("EX21")
                If mP.IsAnioInicio Then
                    mEXEN_A_ACUM = PV_UMA_ANUAL
                Else
                    ' Unlike the other strategies, this subtraction has no text-equality shortcut.
                    ' Any negative result is clamped on the next line.
                    mEXEN_A_ACUM = PV_UMA_ANUAL - mCONC_ANUAL.AcumuladoAnual
                End If
                If mEXEN_A_ACUM < 0 Then mEXEN_A_ACUM = 0
                If mEXEN_A_ACUM > mC("21").Total Then
                    mC("EX21").Total = mC("21").Total
                    mC("21").Exento = mC("21").Total
                    mC("21").Gravado = mC("21").Total - mC("21").Exento
                ElseIf mEXEN_A_ACUM > 0 Then
                    mC("EX21").Total = mEXEN_A_ACUM
                    mC("21").Exento = mEXEN_A_ACUM
                    mC("21").Gravado = mC("21").Total - mC("21").Exento
                Else
                    mC("EX21").Total = 0
                    mC("21").Exento = 0
                    mC("21").Gravado = mC("21").Total - mC("21").Exento
                End If

            Else
                ' Without annual data, a single 15-day limit applies, and nothing is added to
                ' PGR1.
                If PV_UMA_ANUAL > mC("21").Total Then
                    mC("EX21").Total = mC("21").Total
                    mC("21").Exento = mC("21").Total
                    mC("21").Gravado = mC("21").Total - mC("21").Exento
                Else
                    mC("EX21").Total = PV_UMA_ANUAL
                    mC("21").Exento = PV_UMA_ANUAL
                    mC("21").Gravado = mC("21").Total - mC("21").Exento
                End If
            End If

            ' As in the other strategies, EX21 is always added to EXEN, whether or not Total was
            ' recalculated.
            Dim EXEN As CLS_CONCEPTO = mC("EXEN") : EXEN.Total += mC("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

#End Region


    ''' <summary>
    ''' A captured productivity award takes Cap1 as its amount. An uncaptured one keeps its existing
    ''' Total. Either way the whole amount is taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mC("22").Capturado = True Then
                mC("22").Total = mC("22").Cap1
            End If

            mC("22").Exento = 0
            mC("22").Gravado = mC("22").Total - mC("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as the productivity award, applied to concept 29: Cap1 is the amount when
    ''' captured, and the result is fully taxable.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try


            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mC("29").Capturado = True Then
                mC("29").Total = mC("29").Cap1
            End If

            mC("29").Exento = 0
            mC("29").Gravado = mC("29").Total - mC("29").Exento
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function



#Region "p_30_aguinaldo"
    ''' <summary>
    ''' Year-end bonus: priced from days or a captured amount, then exempt up to 30 days of UMA or
    ''' minimum wage, less what EX30 already accumulated in the year. mANUALES must contain EX30,
    ''' because it is read without a Nothing check. Overridable, so a derived formula class can
    ''' replace it.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'LOS CONCEPTOS SUJETOS A ISR SE CALCULAN DIRECTAMENTE SOBRE EL PERIODO
        'LOS CONCEPTOS EXENTOS DE ISR DEBERAN DE PRORRATEARSE EN EL CONCEPTO
        Try

            Dim AGUI_UMA As Double

            ' Captured order is Cap1 days × salary, then Cap2 as an amount, else zero. Uncaptured,
            ' Cap1 days × salary is still applied, so an uncaptured Cap1 of zero gives zero.
            If mCONCEPTOS("30").Capturado = True Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                'Esto es si sabes que va a salir parcial ej pensionados
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            'AGUINALDO
            AGUI_UMA = IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' Same text-equality shortcut as the vacation premium: when the annual accumulation
            ' prints the same as the limit, the remaining exemption is exactly zero.
            If CStr(AGUI_UMA) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                AGUI_UMA = 0
            Else
                AGUI_UMA = AGUI_UMA - mANUALES("EX30").AcumuladoAnual
            End If
            ' A limit already exceeded earlier in the year yields a negative remainder, which is
            ' floored to zero.
            AGUI_UMA = IIf(AGUI_UMA <= 0, 0, AGUI_UMA)
            ' For example, a remaining limit of 2000 against a bonus of 5000 gives EX30 and Exento
            ' of 2000 and a taxable part of 3000.
            If mCONCEPTOS("30").Total > AGUI_UMA Then
                mCONCEPTOS("EX30").Total = AGUI_UMA
                ' PGR2 accumulates the taxable part, Total minus EX30. In the fully exempt branch
                ' the same statement adds zero.
                Dim PGR_GRAVADOS As CLS_CONCEPTO = mCONCEPTOS("PGR2") : PGR_GRAVADOS.Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = AGUI_UMA
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                Dim PGR_GRAVADOS As CLS_CONCEPTO = mCONCEPTOS("PGR2") : PGR_GRAVADOS.Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
#End Region


End Class
