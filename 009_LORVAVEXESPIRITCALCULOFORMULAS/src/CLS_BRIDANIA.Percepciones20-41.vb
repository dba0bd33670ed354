' Computes payroll amounts for concept keys "20", "21", "22", "29", "30", "31", "40" and "41" in a
' worker's concept collection, writing each concept's Total and usually splitting it into Exento
' and Gravado. Each method first honours captured values (Capturado, Cap1 to Cap3) and otherwise
' derives the amount from the worker's SueldoDiario, the global parameters in gPARAMS02, or other
' concepts already filled in the same collection, such as "DVAC", "20", "20A", "DNOM", "DVIG",
' "DAUS" and "DPEND", so those must be computed first. Exempt ceilings are multiples of UMA_Diario
' or SalarioMinimoDf, chosen per concept, and for "21" and "30" they are reduced by the yearly
' accumulation read from an annual collection. p_21_PRIMA_VACACIONAL_ hands uncaptured premiums to
' one of three variants. Every method catches any exception and shows it in a message box, so a
' failure leaves concepts partly updated instead of stopping the caller.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_BRIDANIA
    Implements I_FORMULARIO

#Region "FORMULAS 20 AL 22"

    ''' <summary>
    ''' When "20" is captured, Cap1 is a number of days paid at SueldoDiario and is copied to
    ''' "DVAC".Cap1; with Cap1 zero, Cap2 is taken as a fixed amount. When not captured, the days
    ''' come from "DVAC".Total: 6 days at 500.00 gives 3000.00, and Cap1 records the 6. If nothing
    ''' is captured and "DVAC".Total is zero, Total keeps whatever it held. Nothing is exempt, so
    ''' Gravado equals Total.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0.0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        If .Item("DVAC").Total > 0.0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If
                    .Item("20").Exento = 0.0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch EX As Exception
            MessageBox.Show("p_20_VACACIONES_: " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured Cap1 is days times SueldoDiario times the worker's percentage f_pvaca: 6 days at
    ''' 500.00 with 25 gives 750.00; otherwise Cap2 is a fixed amount. This captured branch sets
    ''' only Total and leaves Exento and Gravado as they were. Uncaptured premiums, including their
    ''' exempt split, go to the variant named by TipoPrimaVacacional ("P", "A" or "C"); any other
    ''' value leaves the concept untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mExentoPrima As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                If mCONCEPTOS.Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives the premium from the vacation pay already stored in "20" and "20A". A captured Cap3
    ''' is a percentage of those totals: 3000.00 plus 0 with Cap3 of 25 gives 750.00.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The yearly exempt ceiling is 15 daily UMA when Exento_UMA is set, otherwise 15
                ' daily minimum wages.
                Dim mExentoPrima As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                Dim mEXENTO_PRIMA As Double
                Dim mexentoEx_Anual As CLS_CONCEPTO

                If mCONCEPTOS.Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    ' Uncaptured: f_pvaca percent of the combined vacation totals, with Cap1
                    ' holding the combined vacation days.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If

                ' Reset first so that a zero Total or a missing annual collection leaves no exempt
                ' part.
                .Item("EX21").Total = 0
                If .Item("21").Total > 0 Then
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        mexentoEx_Anual = mCONCEPTOSANUALES.Item("EX21")

                        ' At the start of the year the full ceiling is available; later it is the
                        ' ceiling minus the EX21 amount accumulated so far. With a ceiling of
                        ' 1500.00 and 1200.00 accumulated, 300.00 remains, so a Total of 750.00
                        ' splits into 300.00 exempt and 450.00 taxed.
                        If mPERIODO.IsAnioInicio Then
                            mEXENTO_PRIMA = mExentoPrima
                        Else
                            ' The two Doubles are compared by their string forms, so values that
                            ' print the same leave nothing exempt.
                            If mExentoPrima.ToString() = mexentoEx_Anual.AcumuladoAnual.ToString Then
                                mEXENTO_PRIMA = 0
                            Else
                                mEXENTO_PRIMA = mExentoPrima - mexentoEx_Anual.AcumuladoAnual
                            End If
                        End If

                        ' The accumulation can exceed the ceiling, so a negative remainder is
                        ' clamped to zero.
                        If mEXENTO_PRIMA < 0 Then mEXENTO_PRIMA = 0
                        .Item("EX21").Total = IIf(.Item("21").Total < mEXENTO_PRIMA, .Item("21").Total, mEXENTO_PRIMA)
                    End If
                End If
                .Item("21").Exento = .Item("EX21").Total
                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the premium only in the window that contains the worker's anniversary in the current
    ''' exercise, using vacation days and premium percentage looked up by seniority in
    ''' dbTIPOSINTEGRACION. Unlike the proportional variant, it also adds its exempt part to "EXEN".
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mEXENTO_PRIMA As Double
                Dim mexentoEx_Anual As CLS_CONCEPTO
                Dim mdrPRIMA() As DataRow
                Dim mExentoPrima As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' An unset FechaIngreso compares equal to Nothing, so FechaAlta is used instead.
                Dim mFECHAINGRESO As Date = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                Dim mANTIGUEDAD As Double
                Dim mDIAS_VACACIONES As Integer = 0
                Dim mPORCENTAJE_PRIMA As Integer = 0
                Dim mFECHADECORTE As String
                Dim mFINICIO As Date
                Dim mFFINAL As Date
                Dim mVIGENCIA As Boolean = False
                Dim mDIAS As Integer

                ' In a non-leap exercise a hire date on day 29 of month 2 moves back one day so
                ' the anniversary string below names a real date.
                If Not (mPERIODO.IsBisiesto) And mFECHAINGRESO.Day.ToString = "29" And mFECHAINGRESO.Month.ToString = "2" Then
                    mFECHAINGRESO = mFECHAINGRESO.AddDays(-1)
                End If

                ' Built in day/month/year order; the CDate calls below read it correctly only
                ' under a culture that orders dates that way.
                mFECHADECORTE = mFECHAINGRESO.Day.ToString & "/" & mFECHAINGRESO.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim

                ' With "PA" the window is the period itself and is always in force.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    mFINICIO = mPERIODO.FechaInicial
                    mFFINAL = mPERIODO.FechaFinal
                    mVIGENCIA = True
                End If
                ' With "IM" or "FM" the window is the whole accumulation month, from day 1 to
                ' Dias_Mes, in force only in the month's first period for "IM" or its last for
                ' "FM". Any other frequency leaves mVIGENCIA false, so nothing is paid and EX21
                ' stays zero.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    mFINICIO = CDate("1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                    mFFINAL = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then mVIGENCIA = True
                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then mVIGENCIA = True
                End If

                .Item("EX21").Total = 0
                ' Pays only if the window is in force, the hire date precedes the window start and
                ' the anniversary falls inside the window; otherwise Total keeps its prior value.
                If mVIGENCIA And mFECHAINGRESO < mFINICIO And mFINICIO <= CDate(mFECHADECORTE) And mFFINAL >= CDate(mFECHADECORTE) Then
                    ' Seniority is counted in 365-day years up to two months before the period
                    ' start, truncated, then increased by one: 1900 days gives 5.2, then 5, then
                    ' 6.
                    mANTIGUEDAD = (DateDiff(DateInterval.Day, mFECHAINGRESO, mPERIODO.FechaInicial.AddMonths(-2)) / 365)
                    mANTIGUEDAD = CDbl(Decimal.Truncate(CDec(mANTIGUEDAD)))
                    mANTIGUEDAD = mANTIGUEDAD + 1

                    ' Filters by worker type and seniority, with single quotes doubled for the
                    ' filter syntax. With no matching row, days and percentage stay zero and Total
                    ' becomes zero.
                    mdrPRIMA = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mANTIGUEDAD & "'")

                    If mdrPRIMA.Length > 0 Then
                        mDIAS_VACACIONES = mdrPRIMA(0).Item("dias_vacaciones")
                        mPORCENTAJE_PRIMA = mdrPRIMA(0).Item("porcentaje_prima")
                    End If

                    ' 12 days at 500.00 with a 25 percent premium gives 1500.00; Cap1 keeps the 12
                    ' days.
                    .Item("21").Total = mDIAS_VACACIONES * mTRABAJADOR.SueldoDiario * (mPORCENTAJE_PRIMA / 100)
                    .Item("21").Cap1 = mDIAS_VACACIONES

                    ' For ClaveCompania "009" the amount becomes a per-day figure over 365 days,
                    ' kept in Cap3, and Total is that figure times mDIAS.
                    If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                        .Item("21").Cap3 = .Item("21").Total / 365
                        mDIAS = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(mFECHAINGRESO.Day.ToString & "/" & mFECHAINGRESO.Month.ToString & "/" & Date.Now.Year)) And mPERIODO.FechaFinal >= CDate(mFECHAINGRESO.Day.ToString & "/" & mFECHAINGRESO.Month.ToString & "/" & Date.Now.Year)
                        .Item("21").Total = .Item("21").Cap3 * mDIAS
                    End If

                    ' Same remaining-ceiling rule as the proportional variant, except the string
                    ' forms are trimmed before being compared.
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        mexentoEx_Anual = mCONCEPTOSANUALES.Item("EX21")

                        If mPERIODO.IsAnioInicio Then
                            mEXENTO_PRIMA = mExentoPrima
                        Else
                            If mExentoPrima.ToString().Trim() = mexentoEx_Anual.AcumuladoAnual.ToString.Trim Then
                                mEXENTO_PRIMA = 0
                            Else
                                mEXENTO_PRIMA = mExentoPrima - mexentoEx_Anual.AcumuladoAnual
                            End If
                        End If

                        If mEXENTO_PRIMA < 0 Then mEXENTO_PRIMA = 0
                        .Item("EX21").Total = IIf(.Item("21").Total < mEXENTO_PRIMA, .Item("21").Total, mEXENTO_PRIMA)
                    End If
                End If
                .Item("21").Exento = .Item("EX21").Total
                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                ' Adds rather than assigns, so running this method twice in one calculation counts
                ' the exempt part twice in "EXEN".
                .Item("EXEN").Total += .Item("EX21").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap3 acts as the amount even when the concept is not flagged captured. Cap1 days with Cap2
    ''' as the percentage apply only when both are nonzero; if neither Capturado nor Cap3 is set,
    ''' Total keeps its prior value.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mExentoPrima As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                Dim mEXENTO_PRIMA As Double
                Dim mexentoEx_Anual As CLS_CONCEPTO

                If .Item("21").Capturado Or .Item("21").Cap3 <> 0.0 Then
                    If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If

                ' The exempt split runs whatever the Total; a zero Total gives zero exempt through
                ' the minimum below.
                .Item("EX21").Total = 0
                If Not mCONCEPTOSANUALES Is Nothing Then
                    mexentoEx_Anual = mCONCEPTOSANUALES.Item("EX21")

                    If mPERIODO.IsAnioInicio Then
                        mEXENTO_PRIMA = mExentoPrima
                    Else
                        ' Subtracts the accumulation directly, with no string-equality check; a
                        ' negative result is clamped next.
                        mEXENTO_PRIMA = mExentoPrima - mexentoEx_Anual.AcumuladoAnual
                    End If

                    If mEXENTO_PRIMA < 0 Then mEXENTO_PRIMA = 0
                    .Item("EX21").Total = IIf(.Item("21").Total < mEXENTO_PRIMA, .Item("21").Total, mEXENTO_PRIMA)
                End If
                .Item("21").Exento = .Item("EX21").Total
                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                ' Accumulates into "EXEN" like the anniversary variant.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 whether or not the concept is flagged
    ''' captured; if all are zero Total is left unchanged. Fully taxed.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "FORMULAS 29 AL 31"

    ''' <summary>
    ''' Same precedence as "22", with the Total also added to the running "PGR1" sum, so calling it
    ''' twice in one calculation adds it twice there.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                .Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is days at SueldoDiario in both branches; only a captured concept may fall back to Cap2
    ''' as a fixed amount. The exempt ceiling is 30 daily UMA or minimum wages, less the annual EX30
    ''' accumulation. mANUALES is read without a Nothing check, so a missing annual collection ends
    ''' in the message box after Total is set.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If
            End With

            ' With a ceiling of 3000.00 and 1000.00 accumulated, 2000.00 remains; a Total of
            ' 5000.00 splits into 2000.00 exempt and 3000.00 taxed.
            Dim mExentoAguinaldo As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            mExentoAguinaldo = mExentoAguinaldo - mANUALES.Item("EX30").AcumuladoAnual
            mExentoAguinaldo = IIf(mExentoAguinaldo < 0, 0, mExentoAguinaldo)
            If mExentoAguinaldo = 0 Then mExentoAguinaldo = 0
            mCONCEPTOS.Item("30").Exento = IIf(mCONCEPTOS.Item("30").Total < mExentoAguinaldo, mCONCEPTOS.Item("30").Total, mExentoAguinaldo)
            mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            ' The exempt part of this calculation is mirrored into "EX30".
            mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total changes only when captured, taking the first nonzero of Cap1 to Cap3, or zero;
    ''' otherwise the existing Total is split. The ceiling of 15 daily UMA or minimum wages has no
    ''' annual deduction, so it applies in full each calculation.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31").Capturado Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                End If
            End With
            Dim mExentoP_T_U As Double = IIf(mCONCEPTOS.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            mCONCEPTOS.Item("31").Exento = IIf(mCONCEPTOS.Item("31").Total < mExentoP_T_U, mCONCEPTOS.Item("31").Total, mExentoP_T_U)
            mCONCEPTOS.Item("31").Gravado = mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("31").Exento
            mCONCEPTOS.Item("EX31").Total = mCONCEPTOS.Item("31").Exento
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "FORMULAS 40 Y 41"

    ''' <summary>
    ''' The daily reference is UMA_Diario when AplicaUma is "SI", otherwise SalarioMinimoDf. Despite
    ''' its name, mLim_Exento caps the computed Total at that reference times the "DNOM" days, and
    ''' Exento stays zero.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mSD As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mSDIMSS As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mDNOM As Double = mCONCEPTOS.Item("DNOM").Total
            Dim mLim_Exento As Double = (mSD * mDNOM)
            With mCONCEPTOS.Item("40")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Paid days are "DVIG" minus "DAUS" plus "DPEND". Category "C" uses Cp as a
                    ' factor of the reference or Cc as a flat amount; others use Sp as a factor or
                    ' Sc spread over 15 days. Reference 200.00, Sp 0.1 and 14 paid days give
                    ' 280.00; Sc 300.00 with 14 days also gives 280.00.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            .Total = mSD * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = mSD * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                        End If
                    End If
                    ' The cap applies only to computed amounts, never to captured ones. If no
                    ' parameter is positive, the previous Total is kept and then capped.
                    If .Total >= mLim_Exento Then .Total = mLim_Exento
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors the punctuality premium with the attendance parameters, except that for non-"C"
    ''' workers the Sc amount spread over 15 days is tried before the Sp factor, the reverse of the
    ''' order used for "40".
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mSD As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mSDIMSS As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mDNOM As Double = mCONCEPTOS.Item("DNOM").Total
            Dim mLim_Exento As Double = (mSD * mDNOM)
            With mCONCEPTOS.Item("41")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            .Total = mSD * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = mSD * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                        End If
                    End If
                    ' Reference 200.00 with 15 "DNOM" days caps the computed premium at 3000.00.
                    If .Total >= mLim_Exento Then .Total = mLim_Exento
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

#End Region

End Class
