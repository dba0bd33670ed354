' Computes one worker's final-settlement payroll by filling entries of a concept collection keyed
' by code, driven step by step from ProcesarCalculoFiniquito: day counts first, then earnings,
' then totals, then deductions and provisions, then cash totals. Most earnings follow one pattern.
' A captured entry takes Cap1, Cap2 or Cap3 as given; otherwise the amount is derived from
' SueldoDiario, the termination record, balances or absence tables. The result is then split into
' Exento and Gravado against a ceiling that is a multiple of gPARAMS02.UMA_Diario or
' gPARAMS02.SalarioMinimoDf. Many taxed parts are added into PGR1, which d_51_ISPT_FIN_ projects
' into a tax amount. Exempt amounts are also written to EX-prefixed entries that other steps here
' read back, such as EX10 and EX17 in the overtime ceiling and EX44 across the two savings-fund
' steps.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

''' <summary>
''' This is the final-settlement version of CLS_BRISATIX. Each method sets Total, Exento and
''' Gravado on entries of the concept collection, keyed by concept code. Many methods read
''' entries filled by earlier ones, so the call order in ProcesarCalculoFiniquito matters. Each
''' method catches its own exceptions and shows them in a message box, so a failing step leaves
''' its concept as it was and the run goes on; a step that passes its error on ends the run, and
''' ProcesarCalculoFiniquito passes it to its caller.
''' </summary>
Public Class CLS_BRISATIX_fin
    Inherits CLS_BRISATIX

    ''' <summary>
    ''' Holds the filter expression for the DataTable.Select call that follows each assignment.
    ''' Every use rebuilds it just before selecting, so its value carries no meaning from one method
    ''' to another. Absence filters write dates as #MM/dd/yyyy# literals, while the incapacity
    ''' filter compares fecha against dd/MM/yyyy text.
    ''' </summary>
    Private OPERACION As String


#Region "PERCEPCIONES"

    ''' <summary>
    ''' Pays pending days only when DPEND is captured with a nonzero Cap1. Those days, scaled by
    ''' 1.1666 when the period category starts with S, become both DPEND.Total and 05.Cap1, and
    ''' 05.Total is the days times SueldoDiario. Example: Cap1 4 in an S period gives 4.6664 days,
    ''' and with SueldoDiario 300 that pays 1,399.92. When DPEND is not captured, 05.Total is left
    ''' as it was, and that value is what gets added into PGR1.
    ''' </summary>
    Public Function p_05_DiasPendientesFIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try


            With mCONCEPTOS

                ' DPEND is cleared on every run, so an uncaptured entry reads zero days in the
                ' later bonus, voucher, canteen and tax day counts that add DPEND.
                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        ' Only the first letter of the period category is tested. The factor is
                        ' applied to the day count, so 05.Cap1 records the scaled days rather than
                        ' the captured ones.
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" Then .Item("DPEND").Total = .Item("DPEND").Total * 1.1666
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If

                ' The full 05 amount goes into PGR1 because Exento is forced to zero right after,
                ' leaving all of it taxed.
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DiasPendientesFIN : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Splits overtime for concepts 10, 17 and 18 into exempt and taxed parts under one shared
    ''' ceiling, taking them in that order. Each later concept only gets the ceiling left after
    ''' EX10, and for 18 also after EX17. Cap1 with no Cap2 is priced from SueldoDiario; Cap2 with
    ''' no Cap1 is used as the amount. Workers earning at most SalarioMinimoDf have every amount
    ''' fully exempt, and nothing is added to PGR1 for them. Concept 11 is priced at a triple hourly
    ''' rate and is always fully taxed.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim LimiteHorasExt As Double

            With mCONCEPTOS

                ' Only 10, 11 and EX10 are reset here. Entries 17, 18, EX17 and EX18 keep whatever
                ' totals they held when their concept is not captured.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' vcan doubles the ceiling when 10.Cap1 is 9 or more: Cap1 8 gives 1 and Cap1 9
                ' gives 2. It is taken from concept 10 even when only 17 or 18 are captured, so
                ' their ceiling also follows 10's count.
                Dim vcan As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)

                'tope

                If .Item("10").Capturado Then

                    ' When Cap1 and Cap2 are both nonzero, or both zero, neither branch runs and
                    ' 10.Total stays at the zero set above. Example: SueldoDiario 400 and Cap1 6
                    ' give 400/8 = 50 per hour, doubled to 100, times 6 = 600.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then

                        .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1

                    End If

                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then

                        .Item("10").Total = .Item("10").Cap2

                    End If


                    ' The ceiling is five daily units, UMA or minimum wage as picked by the
                    ' concept's Exento_UMA flag, times vcan. With a daily unit of 100, vcan 1
                    ' gives 500 and vcan 2 gives 1,000.
                    LimiteHorasExt = (IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5) * vcan

                    ' At or below the minimum wage the whole amount is exempt, and EX10 mirrors
                    ' it, so none of it reaches PGR1.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Half of the overtime is exempt while that half fits under the ceiling;
                        ' otherwise only the ceiling is exempt. Ceiling 500 and Total 600: the
                        ' half is 300, so 300 is exempt and 300 taxed. Total 1,200: the half is
                        ' 600, over the ceiling, so 500 is exempt and 700 taxed.
                        If (.Item("10").Total / 2) <= LimiteHorasExt Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = LimiteHorasExt
                            .Item("PGR1").Total += (.Item("10").Total - LimiteHorasExt)
                            .Item("10").Exento = LimiteHorasExt
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If


                    End If

                End If

                If .Item("11").Capturado Then

                    ' Triple-rate hours: SueldoDiario/8 times 3 per hour, all taxed and all added
                    ' to PGR1. This runs whenever 11 is captured, so a zero Cap1 yields zero.
                    .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                End If

                ' Same shape as concept 10, but each Cap1 unit is priced at a full SueldoDiario
                ' doubled rather than at an hourly rate.
                If .Item("17").Capturado Then

                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then

                        ' Example: SueldoDiario 400 and Cap1 2 give 400 × 2 × 2 = 1,600.
                        .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1

                    End If

                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then

                        .Item("17").Total = .Item("17").Cap2

                    End If


                    LimiteHorasExt = (IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5) * vcan

                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The half of 17 is tested together with what 10 already took from the
                        ' same ceiling. Ceiling 500, EX10 300, 17.Total 600: 300 + 300 exceeds
                        ' 500, so EX17 becomes 200 and 400 of the 600 is added to PGR1.
                        If (.Item("17").Total / 2 + .Item("EX10").Total) <= LimiteHorasExt Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' In this branch the exempt part is whatever ceiling is left after
                            ' EX10, and the rest of 17 is taxed.
                            .Item("EX17").Total = LimiteHorasExt - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = LimiteHorasExt - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If

                    End If

                End If

                If .Item("18").Capturado Then

                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then

                        .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1

                    End If

                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then

                        .Item("18").Total = .Item("18").Cap2

                    End If


                    LimiteHorasExt = (IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5) * vcan

                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' For 18 the ceiling already used by both EX10 and EX17 is counted, so 18
                        ' only receives what the two earlier concepts left.
                        If ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total) <= LimiteHorasExt Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += (.Item("18").Total / 2)
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = LimiteHorasExt - (.Item("EX10").Total) - (.Item("EX17").Total)
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = LimiteHorasExt - (.Item("EX10").Total) - (.Item("EX17").Total)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If

                        ' Keeps EX18 from going negative when 10 and 17 have already used up the
                        ' ceiling.
                        If .Item("EX18").Total <= 0 Then
                            .Item("EX18").Total = 0
                        End If

                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works out proportional vacation pay 20A and, from it, the premium entry 21 with its exempt
    ''' split. A captured 20A takes Cap2 as money or Cap1 as days times SueldoDiario. Otherwise,
    ''' unless the settlement key is EXTRA, the days served since the last hire anniversary (or
    ''' Dias_AntiguedadVig) less counted absences are prorated over PrestacionVacaciones per 365
    ''' days. The day figure is added to DVAC and stored in 20A.Cap1, which
    ''' p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_ reads later. The exempt part of 21 is capped at 15
    ''' daily units, less EX21 already accumulated in the year.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        With mTRABAJADOR

            With mCONCEPTOS
                Try

                    Dim t_vacaciones As CLS_CONCEPTO

                    Dim dias As Integer
                    Dim fecha As Date
                    Dim prestdiario As Double
                    Dim prestacion As Double
                    Dim prestacionmonto As Double
                    Dim prop As Double
                    Dim FechaAntiguedad As Date

                    Dim Exento As Double
                    Dim ExentoAnual As Double
                    Dim menosexento As Double

                    Dim AusentismoF As Integer
                    Dim AusentismoI As Integer

                    ' The string is converted using the current culture. Day and month are
                    ' both 01, so it gives January 1 of the termination year under
                    ' day-first or month-first settings. The hire date replaces it when it is
                    ' later.
                    FechaAntiguedad = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                    If mFINIQUITO.FechaIngreso >= FechaAntiguedad Then FechaAntiguedad = mFINIQUITO.FechaIngreso

                    Dim dtAUSENTISMOS As DataTable = mTRABAJADOR.GetAusentismos

                    If Not dtAUSENTISMOS Is Nothing Then

                        ' DataTable filter expressions read #...# date literals as month/day/year,
                        ' so this format does not depend on the machine's culture.
                        OPERACION = "(fecha_ausentismo>=#" & Format(FechaAntiguedad, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        AusentismoF = dtAUSENTISMOS.Select(OPERACION).Length

                        OPERACION = "(fecha_ausentismo>=#" & Format(FechaAntiguedad, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                        AusentismoI = dtAUSENTISMOS.Select(OPERACION).Length

                    End If

                    If .Item("20A").Capturado Then

                        ' The captured branches are money in Cap2 only, days in Cap1 only, or both
                        ' zero to clear. Captured days also go into DVAC and 21.Cap1, so the
                        ' premium uses the same days. When both Cap1 and Cap2 are nonzero, no
                        ' branch runs and 20A keeps its earlier total.
                        If .Item("20A").Cap2 <> 0 And .Item("20A").Cap1 = 0 Then

                            .Item("20A").Total = .Item("20A").Cap2

                        ElseIf .Item("20A").Cap1 <> 0 And .Item("20A").Cap2 = 0 Then

                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Total += .Item("20A").Cap1
                            .Item("21").Cap1 = .Item("20A").Cap1

                        ElseIf .Item("20A").Cap1 = 0 And .Item("20A").Cap2 = 0 Then

                            .Item("20A").Total = 0
                            .Item("DVAC").Total = 0
                            .Item("21").Cap1 = 0

                        End If

                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        ' For captured vacation pay the premium is set right here as the pay times
                        ' f_pvaca percent. Example: 3,000 at 25 gives 750, which the exempt split
                        ' at the end then divides.
                        If .Item("20A").Total <> 0 Then
                            .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                            .Item("21").Total = .Item("20A").Total * (mTRABAJADOR.f_pvaca / 100)
                        End If

                    Else

                        ' A settlement key of EXTRA skips the derived vacation pay entirely,
                        ' leaving 20A and 21 as they were before this step.
                        If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then

                            Dim SumaVacaciones As Double = 0

                            ' The count starts at the last hire anniversary. If the termination
                            ' date falls before it, the anniversary a year earlier is used, so the
                            ' span stays inside the current service year.
                            fecha = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                            If mFINIQUITO.FechaBaja < fecha Then
                                fecha = DateAdd(DateInterval.Year, -1, fecha)
                            End If

                            ' The +1 counts both ends of the span. Anniversary March 1 to
                            ' termination March 10 gives 10 days.
                            dias = DateDiff(DateInterval.Day, fecha, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1

                            ' A positive Dias_AntiguedadVig replaces the counted span as the
                            ' number of days served.
                            If mTRABAJADOR.Dias_AntiguedadVig > 0 Then
                                dias = mTRABAJADOR.Dias_AntiguedadVig
                            End If

                            ' Factor types CE, SA, SE and CH subtract only the F/P/X/S absences.
                            ' Other factor types subtract both counts, but only on payroll types
                            ' 3, 5 and 6; for any other payroll type they subtract nothing.
                            If mTRABAJADOR.TipoFactor <> "CE" And
                               mTRABAJADOR.TipoFactor <> "SA" And
                               mTRABAJADOR.TipoFactor <> "SE" And
                               mTRABAJADOR.TipoFactor <> "CH" Then

                                If mPERIODO.TipoNomina = "3" Or mPERIODO.TipoNomina = "5" Or mPERIODO.TipoNomina = "6" Then dias = dias - (AusentismoF + AusentismoI)

                            Else
                                dias = dias - AusentismoF
                            End If

                            ' Daily accrual example: PrestacionVacaciones 12 gives 12/365 ≈ 0.0329
                            ' days per day served. Over 100 days that is ≈ 3.29 days, and at
                            ' SueldoDiario 300 about 986 of pay.
                            prestdiario = mTRABAJADOR.PrestacionVacaciones / 365

                            ' SumaVacaciones is zero at this point, so prop ends up as just the
                            ' accrued days.
                            prop = SumaVacaciones
                            prop += prestdiario * dias

                            prestacionmonto = prop * mTRABAJADOR.SueldoDiario
                            menosexento = .Item("20A").Total

                            prestacion = mTRABAJADOR.PrestacionPrimaVacacional / 100


                            ' DVAC is increased rather than replaced, so days added by earlier
                            ' steps are kept. d_51_ISPT_FIN_ counts DVAC among its taxable days.
                            .Item("DVAC").Total += prop
                            .Item("20A").Cap1 = prop
                            .Item("20A").Total = prestacionmonto
                            .Item("PGR1").Total += prestacionmonto
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                            ' A captured premium uses Cap1 days at f_pvaca first, then Cap2 as
                            ' the percentage of the vacation pay, then Cap3 as a fixed amount.
                            If .Item("21").Capturado Then

                                If .Item("21").Cap1 <> 0 Then

                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)

                                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca

                                ElseIf .Item("21").Cap2 <> 0 Then

                                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap2 / 100)


                                ElseIf .Item("21").Cap3 <> 0 Then

                                    .Item("21").Total = .Item("21").Cap3

                                End If

                            Else

                                ' An uncaptured premium uses the same accrued days at f_pvaca
                                ' percent of their pay. Example: 3.29 days × 300 × 25% ≈ 246.6.
                                .Item("21").Cap1 = prop
                                .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                .Item("21").Total = (prop * mTRABAJADOR.SueldoDiario) * (mTRABAJADOR.f_pvaca / 100)


                            End If


                        End If

                    End If


                    ' The exempt split runs whenever 21 has a positive total here. That covers a
                    ' premium set from captured 20A, one derived above, or a value 21 already
                    ' held.
                    If .Item("21").Total > 0 Then

                        '21
                        Exento = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                        If Not mANUALES Is Nothing Then

                            t_vacaciones = mANUALES.Item("EX21")

                            ' When the period is flagged as the start of the year, the full
                            ' ceiling is available. Otherwise EX21's annual accumulation is taken
                            ' off: a ceiling of 1,500 with 900 already accrued leaves 600. A
                            ' negative remainder is then raised to zero.
                            If mPERIODO.IsAnioInicio Then
                                ExentoAnual = Exento
                            Else
                                ExentoAnual = Exento - t_vacaciones.AcumuladoAnual
                            End If

                            If ExentoAnual < 0 Then ExentoAnual = 0

                            ' If what remains exceeds the premium, the whole premium is exempt.
                            ' Otherwise only the remainder is exempt and the rest goes into PGR1.
                            ' Example: premium 750 against 600 left gives 600 exempt and 150
                            ' taxed.
                            If ExentoAnual > .Item("21").Total Then

                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = ExentoAnual
                                .Item("PGR1").Total += (.Item("21").Total - ExentoAnual)
                                .Item("21").Exento = ExentoAnual
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If


                        Else

                            ' Without annual data the full 15-unit ceiling applies, with no
                            ' earlier accumulation taken off.
                            If .Item("21").Total > Exento Then
                                .Item("EX21").Total = Exento
                                .Item("PGR1").Total += (.Item("21").Total - Exento)
                                .Item("21").Exento = Exento
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If

                        End If

                    End If

                Catch ex As Exception
                    MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)

                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Pays the remaining vacation balance as days times SueldoDiario. All of it is taxed, and none
    ''' of it is added to PGR1 here. Days come from 20B.Cap1 when captured; otherwise, only when
    ''' PagaVac is SI, they come from the first gdtVACACIONESSALDOS row matching the worker key. An
    ''' uncaptured entry with no matching row, or with PagaVac other than SI, ends with zero days
    ''' and a zero total.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mFINIQUITO As CLS_FINIQUITO)


        Try

            'con vacaciones de cajita

            Dim oRows() As System.Data.DataRow
            Dim nSaldo As Integer = 0
            Dim nPrestVac As Integer = 0
            Dim nDuracionVac As Integer = 0


            With mCONCEPTOS

                With .Item("20B")

                    If .Capturado Then

                        nSaldo = .Cap1

                    Else

                        If mFINIQUITO.PagaVac = "SI" Then

                            oRows = MOD_TABLAS.gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")

                            If oRows.Length > 0 Then

                                ' SALDO, PRESTACION and DURACION are stored in Integer variables,
                                ' so VB rounds any fractional value to a whole number on
                                ' assignment.
                                nSaldo = oRows(0).Item("SALDO")
                                nPrestVac = oRows(0).Item("PRESTACION")
                                nDuracionVac = oRows(0).Item("DURACION")

                                .Cap1 = nSaldo
                                .Cap2 = nPrestVac
                                .Cap3 = nDuracionVac
                            End If

                        End If

                    End If

                    ' These assignments run on every path. On the captured path they clear Cap2
                    ' and Cap3 to zero and keep Cap1 as the captured days.
                    .Cap1 = nSaldo
                    .Cap2 = nPrestVac
                    .Cap3 = nDuracionVac

                    .Total = nSaldo * mTRABAJADOR.SueldoDiario
                    .Exento = 0
                    .Gravado = .Total

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Settles premium 21 after p_20A has run. A captured 21 is recomputed: Cap3 as an amount
    ''' first, then Cap1 as days at f_pvaca, then Cap2 as a percent of 20 plus 20A. Its exempt part
    ''' is the lesser of the total and 15 daily units, with no annual accumulation taken off. An
    ''' uncaptured 21 outside EXTRA settlements is handed to the proportional method.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                                mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mFINIQUITO As CLS_FINIQUITO)

        Try

            With mCONCEPTOS

                If .Item("21").Capturado Then
                    ' All three captures at zero clear the premium. Otherwise the first nonzero of
                    ' Cap3, Cap1 and Cap2 wins, which differs from the order p_20A applies to the
                    ' same entry.
                    If .Item("21").Cap1 = 0 And .Item("21").Cap2 = 0 And .Item("21").Cap3 = 0 Then
                        .Item("21").Total = 0
                        .Item("21").Cap2 = 0
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = .Item("21").Cap3
                    ElseIf .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * (mTRABAJADOR.f_pvaca / 100)
                        .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap2 / 100)
                    End If

                    Dim MontoMenor As Double
                    ' The ceiling is 15 daily units picked by 21.Exento_UMA. Unlike p_20A's split,
                    ' nothing already exempted this year is subtracted here.
                    MontoMenor = IIf(.Item("21").Exento_UMA, (gPARAMS02.UMA_Diario * 15), (gPARAMS02.SalarioMinimoDf * 15))

                    ' Example: ceiling 1,500 and total 2,000 give 1,500 exempt and 500 taxed,
                    ' while a total of 900 is wholly exempt. The taxed part is not added to PGR1
                    ' here.
                    If .Item("21").Total > MontoMenor Then
                        .Item("EX21").Total = MontoMenor
                        .Item("21").Exento = MontoMenor
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                Else

                    ' EXTRA settlements get no derived premium, so 21 keeps whatever p_20A left in
                    ' it.
                    If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then

                        If .Item("21").Capturado Then

                            .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                            p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                        Else

                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                        End If

                    End If


                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Derives premium 21 from the vacation days p_20A stored in 20A.Cap1, so it must run after
    ''' p_20A. With days, it pays days × SueldoDiario × f_pvaca%. Without days, it takes f_pvaca% of
    ''' the 20 and 20A totals and keeps that base in Cap3. The exempt split uses the 15-unit ceiling
    ''' less EX21's annual accumulation when annual data is passed, and the bare ceiling when it is
    ''' not.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                                mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                Dim MontoMenor As Double
                MontoMenor = IIf(.Item("21").Exento_UMA, (gPARAMS02.UMA_Diario * 15), (gPARAMS02.SalarioMinimoDf * 15))

                Dim vacacionesPRIMA As CLS_CONCEPTO
                Dim Exento21Anual As Double

                ' A zero here, as after an EXTRA settlement or a 20A captured as money, switches
                ' to the percentage-of-pay form.
                Dim DiasProporc_Vaca As Double = .Item("20A").Cap1

                If DiasProporc_Vaca <> 0 Then
                    ' Example: 3.29 days, SueldoDiario 300 and f_pvaca 25 give about 246.6, with
                    ' Cap1 3.29, Cap2 25 and Cap3 0.
                    .Item("21").Total = DiasProporc_Vaca * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = DiasProporc_Vaca
                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                    .Item("21").Cap3 = 0.0
                Else
                    ' Example: 20.Total 1,000 plus 20A.Total 2,000 at 25% gives 750, and Cap3
                    ' records the 3,000 base.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = 0.0
                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                    .Item("21").Cap3 = .Item("20").Total + .Item("20A").Total

                End If

                '21
                If Not mCONCEPTOSANUALES Is Nothing Then

                    vacacionesPRIMA = mCONCEPTOSANUALES.Item("EX21")

                    If mPERIODO.IsAnioInicio Then
                        Exento21Anual = MontoMenor
                    Else
                        Exento21Anual = MontoMenor - vacacionesPRIMA.AcumuladoAnual
                    End If
                    If Exento21Anual < 0 Then Exento21Anual = 0

                    ' There are three outcomes. A remaining ceiling above the total makes it all
                    ' exempt. A positive remainder at or below the total makes that remainder
                    ' exempt. Nothing left makes it all taxed. Taxed parts are not added to PGR1
                    ' in this method.
                    If Exento21Anual > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf Exento21Anual > 0 Then
                        .Item("EX21").Total = Exento21Anual
                        .Item("21").Exento = Exento21Anual
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = 0.0
                        .Item("21").Exento = 0.0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If


                Else

                    If .Item("21").Total > MontoMenor Then
                        .Item("EX21").Total = MontoMenor
                        .Item("21").Exento = MontoMenor
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sets the year-end payment 30. A captured entry pays Cap1 days times SueldoDiario, or else
    ''' Cap2 as money. Otherwise, unless the key is EXTRA, the days from January 1 of the
    ''' termination year (or the later hire date) to termination, inclusive and less F/P/X/S
    ''' absences, are prorated over PrestacionAguinaldo per 365 days. The exempt part is 30 daily
    ''' units less EX30's annual accumulation.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        Try
            With mTRABAJADOR

                With mCONCEPTOS

                    Dim Exento As Double

                    If .Item("30").Capturado Then

                        If .Item("30").Cap1 <> 0 Then
                            .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                        ElseIf .Item("30").Cap2 <> 0 Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0
                        End If

                    Else


                        If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then

                            ' The start-date rule matches the one in p_20A, so both steps count
                            ' the same span.
                            Dim FechaAntiguedad As Date = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                            If mFINIQUITO.FechaIngreso >= FechaAntiguedad Then FechaAntiguedad = mFINIQUITO.FechaIngreso

                            Dim nAusentismos As Integer = 0

                            Dim dtAUSENTISMOS As DataTable = mTRABAJADOR.GetAusentismos
                            If Not dtAUSENTISMOS Is Nothing Then

                                OPERACION = "(fecha_ausentismo>=#" & Format(FechaAntiguedad, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                                nAusentismos = dtAUSENTISMOS.Select(OPERACION).Length

                            End If

                            If Not MOD_TABLAS.gdtINCAPACIDADES Is Nothing Then

                                OPERACION = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "') and (fecha>='" & Format(FechaAntiguedad, "dd/MM/yyyy") & "' and fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"
                                Dim nIncapacidades As Integer = MOD_TABLAS.gdtINCAPACIDADES.Select(OPERACION).Length

                            End If

                            Dim dias As Integer
                            Dim prestacionmonto As Double

                            Dim prestdiario As Double
                            Dim prop As Integer


                            ' Example: hired before the year and terminated March 31 in a non-leap
                            ' year gives 90 days; 2 absences leave 88. PrestacionAguinaldo 15
                            ' gives 15/365 × 88 ≈ 3.62 days, and at 300 a day about 1,085.
                            dias = DateDiff(DateInterval.Day, FechaAntiguedad, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1 - nAusentismos
                            prestdiario = mTRABAJADOR.PrestacionAguinaldo / 365
                            prop = dias
                            prestacionmonto = prestdiario * prop * mTRABAJADOR.SueldoDiario

                            ' Cap1 stores the prorated days, not the raw day span, so it reads
                            ' like the captured days form.
                            .Item("30").Cap1 = prestdiario * prop
                            .Item("30").Total = prestacionmonto

                        End If

                    End If

                    ' The ceiling is 30 daily units picked by 30.Exento_UMA. A unit of 100 gives
                    ' 3,000, and with 1,000 already exempt this year, 2,000 remains.
                    Exento = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                    'exento
                    Exento = Exento - mANUALES.Item("EX30").AcumuladoAnual
                    Exento = IIf(Exento < 0, 0, Exento)

                    ' A total above the remainder makes the remainder exempt. A total below it is
                    ' wholly exempt. With nothing left, all of it is taxed. The taxed part is not
                    ' added to PGR1 here.
                    If .Item("30").Total > Exento And Exento > 0 Then
                        .Item("EX30").Total = Exento
                        .Item("30").Exento = Exento
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                    ElseIf .Item("30").Total < Exento And Exento > 0 Then
                        .Item("EX30").Total = .Item("30").Total
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                    ElseIf Exento = 0 Then
                        .Item("EX30").Total = 0
                        .Item("30").Exento = 0
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets indemnity 32 with no exempt split. A captured entry, when the key is not F05, takes
    ''' Cap1 days × SueldoDiario, else Cap2, else Cap3. Otherwise the first nonzero of
    ''' AntiguedadMonto, IndemnizacionMeses × 30 days, IndeminizacionDias and AntiguedadDias is
    ''' used, and Cap1 ends holding days. Under key F05 the daily rate comes from 32.Cap3 instead of
    ''' SueldoDiario, whether or not the entry is captured.
    ''' </summary>
    Public Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mFINIQUITO As CLS_FINIQUITO)
        Try


            With mCONCEPTOS.Item("32")

                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then

                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    If mFINIQUITO.ClaveFiniquito <> "F05" Then

                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' Money given directly is converted back into days: 9,000 at 300 a day
                            ' is 30 days. When every termination field is zero, 32 keeps its
                            ' earlier total.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months count as 30 days each: 3 months at 300 gives 90 days and
                            ' 27,000.
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If

                    Else

                        ' Same precedence as the branch above, but with 32.Cap3 as the daily rate.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * .Cap3
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * .Cap3
                        End If

                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 32A. A captured entry takes Cap1, else Cap2, as money. Otherwise the days are
    ''' AntiguedadDias/365 × Antiguedad × 365, which equals AntiguedadDias × Antiguedad, paid at
    ''' SueldoDiario. Example: 20 × 5 = 100 days, at 300 that is 30,000. The whole amount is taxed
    ''' and is added into PGR3.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try


            With mCONCEPTOS

                Dim Exento As Double = (IIf(.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 20)

                If mCONCEPTOS.Item("32A").Capturado Then

                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If

                Else

                    mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadDias / 365 * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)

                End If

                .Item("PGR3").Total += .Item("32A").Total

                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies a captured 32B.Cap1 into its total. An uncaptured entry is left untouched, and Exento
    ''' and Gravado are not set here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Seniority premium 33 uses a daily rate of SueldoDiario capped at two daily units, UMA or
    ''' minimum wage as picked by AplicaUma. A captured entry pays Cap1 days at that rate, or else
    ''' Cap2 as money. The derived amount runs only when Antiguedad is at least 15, as
    ''' PrimaAntiguedad days per year × Antiguedad × the capped rate. Example: a unit of 100 caps
    ''' the rate at 200, so SueldoDiario 300 uses 200, and 12 days × 16 years × 200 = 38,400. Below
    ''' 15 an uncaptured entry keeps its earlier total.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc,
                                                  mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mFINIQUITO As CLS_FINIQUITO)


        Try


            Dim MontoMenor As Double
            MontoMenor = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario * 2, gPARAMS02.SalarioMinimoDf * 2)

            With mCONCEPTOS.Item("33")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        If mTRABAJADOR.SueldoDiario > MontoMenor Then
                            .Total = .Cap1 * MontoMenor
                        Else
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                Else
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        If mTRABAJADOR.SueldoDiario > MontoMenor Then
                            .Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Total = MontoMenor * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                        Else
                            .Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                        End If
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Punctuality bonus 40. A captured entry takes the first nonzero of Cap1 to Cap3. Otherwise
    ''' the qualifying days are DVIG, 20.Cap1, DPEND, DIASC, DIASZ and SEPD, capped first and then
    ''' reduced by DINCAP, DIASJ, DIASR, DIASS and DIASX, floored at zero. Those days are paid at
    ''' SueldoDiario times PremioPuntualidadCp for CategoriaFactor C, or PremioPuntualidadSp
    ''' otherwise. All of the bonus is taxed.
    ''' </summary>
    Public Function p_40_PremioPuntualidad_fin(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        'par 23 h
        Try

            Dim MontoMenor As Double
            MontoMenor = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS.Item("40")

                Dim DiasBonoPremio As Double
                Dim TotalDiasBono As Double
                Dim SueldoDiaNuevo As Double
                Dim FactorBono As Double

                ' Categories starting with Q allow 15 days; every other category allows 6.
                DiasBonoPremio = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    FactorBono = gPARAMS02.PremioPuntualidadCp
                Else
                    FactorBono = gPARAMS02.PremioPuntualidadSp
                End If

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
                    TotalDiasBono = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("20").Cap1 + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DIASZ").Total + mCONCEPTOS.Item("SEPD").Total)
                    ' The cap applies before the deductions. Example: 17 qualifying days are
                    ' capped at 15; less 2 DINCAP that leaves 13; at 300 a day and factor 0.1 the
                    ' bonus is 390.
                    TotalDiasBono = IIf(TotalDiasBono > DiasBonoPremio, DiasBonoPremio, TotalDiasBono)
                    'valido para el 14 diciembre 2011
                    TotalDiasBono = TotalDiasBono - mCONCEPTOS.Item("DINCAP").Total - mCONCEPTOS.Item("DIASJ").Total - mCONCEPTOS.Item("DIASR").Total - mCONCEPTOS.Item("DIASS").Total - mCONCEPTOS.Item("DIASX").Total
                    TotalDiasBono = IIf(TotalDiasBono < 0, 0, TotalDiasBono)

                    SueldoDiaNuevo = mTRABAJADOR.SueldoDiario * TotalDiasBono

                    .Total = SueldoDiaNuevo * FactorBono

                    ' Tested after the amount is worked out, so any positive DIASF plus DIASS sets
                    ' the bonus to zero regardless of the days left.
                    If mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASS").Total > 0 Then .Total = 0

                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad_fin : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Attendance bonus 41 counts days the same way as p_40. It prices them at the daily UMA or
    ''' minimum wage, picked by AplicaUma, instead of SueldoDiario. The factor is PremioAsistenciaCp
    ''' for CategoriaFactor C and PremioAsistenciaSp otherwise. No absence type cancels it outright.
    ''' Example: 13 days × 100 × 0.1 = 130.
    ''' </summary>
    Public Function p_41_PremioAsistencia_Fin(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            Dim MontoMenor As Double
            MontoMenor = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS.Item("41")
                Dim DiasBonoAsistencia As Double
                Dim TotalDiasBonoAsi As Double
                Dim SueldoDiaNuevoAsi As Double
                DiasBonoAsistencia = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)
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
                    TotalDiasBonoAsi = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("20").Cap1 + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DIASZ").Total + mCONCEPTOS.Item("SEPD").Total)
                    TotalDiasBonoAsi = IIf(TotalDiasBonoAsi > DiasBonoAsistencia, DiasBonoAsistencia, TotalDiasBonoAsi)
                    TotalDiasBonoAsi = TotalDiasBonoAsi - mCONCEPTOS.Item("DINCAP").Total - mCONCEPTOS.Item("DIASJ").Total - mCONCEPTOS.Item("DIASR").Total - mCONCEPTOS.Item("DIASS").Total - mCONCEPTOS.Item("DIASX").Total
                    TotalDiasBonoAsi = IIf(TotalDiasBonoAsi < 0, 0, TotalDiasBonoAsi)

                    SueldoDiaNuevoAsi = MontoMenor * TotalDiasBonoAsi

                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Total = SueldoDiaNuevoAsi * gPARAMS02.PremioAsistenciaCp
                    Else
                        .Total = SueldoDiaNuevoAsi * gPARAMS02.PremioAsistenciaSp
                    End If

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia_Fin : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Worker savings-fund payout 44 is treated as wholly exempt, and it sets EX44, which p_44A
    ''' then adds to, so p_44 has to run first. A captured entry takes the first nonzero of Cap1 to
    ''' Cap3. Otherwise the payout is balance 54, when present, plus the current 42 total.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mCONCEPTOS.Item("44")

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

                    ' A captured amount is taken as entirely exempt.
                    .Exento = .Total

                    mCONCEPTOS.Item("EX44").Total = .Exento

                Else

                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo

                    End If
                    ' The current period's 42 contribution is added to both the total and the
                    ' exempt part, so the payout stays wholly exempt.
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total

                    ' EX44 is assigned here rather than added to, which resets it before p_44A
                    ' adds the company part.
                    mCONCEPTOS.Item("EX44").Total = .Exento

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Company savings-fund payout 44A mirrors p_44, but with balance 54A. It also adds the current
    ''' 42 total. It adds its exempt amount onto EX44, so once both steps have run, EX44 holds the
    ''' sum of the two payouts.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        Try

            With mCONCEPTOS.Item("44A")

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

                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total += .Exento

                Else

                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo

                    End If

                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Food vouchers 45. The allowed days are DVIG, DFXV, DPEND and DIASC, less the absence and
    ''' incapacity entries listed below, and nothing is set when that comes to zero or less. The
    ''' ceiling is 30.4 daily units rounded to a whole amount, prorated by the allowed days over the
    ''' days in the month of FechaInicial, and rounded again. A captured entry pays Cap1; otherwise
    ''' the pay is SueldoDiario × days × a voucher factor, rounded and held to the ceiling. The
    ''' exempt part is limited to the ceiling and is also written to EX49 and to 49's split.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            ' TIPO FINIQUITO PERIODO



            With mCONCEPTOS

                Dim DiasVales As Double
                Dim VALOR_vALE As Double
                Dim MontoVales As Double
                Dim TopeVales As Double

                ' Negative day entries would raise the count, so the subtractions rely on every
                ' listed entry being zero or more.
                DiasVales = .Item("DVIG").Total + .Item("DFXV").Total + .Item("DPEND").Total + .Item("DIASC").Total
                DiasVales = DiasVales - .Item("DINCAP").Total - .Item("DIASF").Total - .Item("DIASJ").Total - .Item("DIASM").Total - .Item("DIAST").Total - .Item("DIASP").Total - .Item("DIASR").Total - .Item("DIASS").Total - .Item("DIASX").Total

                If DiasVales > 0 Then

                    ' dbDias is the length, 28 to 31 days, of the month that FechaInicial falls
                    ' in.
                    Dim dbDias As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    TopeVales = (IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30.4)

                    ' Rounding rule: a fraction above 0.5 rounds up, and exactly 0.5 or below
                    ' rounds down. Example: a unit of 102 gives 102 × 30.4 = 3,100.8, which
                    ' becomes 3,101.
                    If (TopeVales - CDbl(Decimal.Truncate(TopeVales))) > 0.5 Then
                        TopeVales = Decimal.Truncate(TopeVales) + 1
                    Else
                        TopeVales = Decimal.Truncate(TopeVales)
                    End If

                    ' Prorated by allowed days over the month's length: 3,101/30 × 12 days =
                    ' 1,240.4, which becomes 1,240 by the same rule.
                    TopeVales = (TopeVales / dbDias) * DiasVales

                    If (TopeVales - CDbl(Decimal.Truncate(TopeVales))) > 0.5 Then
                        TopeVales = Decimal.Truncate(TopeVales) + 1
                    Else
                        TopeVales = Decimal.Truncate(TopeVales)
                    End If

                    ' A nonzero Cap1 is treated as a capture even when the Capturado flag is off.
                    If .Item("45").Capturado Or .Item("45").Cap1 <> 0 Then

                        .Item("45").Total = .Item("45").Cap1
                        MontoVales = IIf(.Item("45").Total <= TopeVales, .Item("45").Total, TopeVales)
                        .Item("45").Exento = MontoVales
                        .Item("45").Gravado = .Item("45").Total - MontoVales

                        ' 49.Total is not set here, so its Gravado is computed from whatever total
                        ' it already holds, less this exemption.
                        .Item("EX49").Total = MontoVales
                        .Item("49").Exento = MontoVales
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                    Else

                        MontoVales = 0

                        .Item("45").Total = 0
                        VALOR_vALE = 0
                        ' TipoTrabajador starting with S uses ValesDespensaSp; any other type uses
                        ' ValesDespensaCp.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            VALOR_vALE = gPARAMS02.ValesDespensaSp
                        Else
                            VALOR_vALE = gPARAMS02.ValesDespensaCp
                        End If

                        ' Example: 300 × 12 days × 0.1 = 360. That is under a 1,240 ceiling, so
                        ' 360 is paid and all of it is exempt.
                        MontoVales = (mTRABAJADOR.SueldoDiario * DiasVales * VALOR_vALE)

                        If MontoVales - CDbl(Decimal.Truncate(MontoVales)) > 0.5 Then
                            MontoVales = Decimal.Truncate(MontoVales) + 1
                        Else
                            MontoVales = Decimal.Truncate(MontoVales)
                        End If


                        If MontoVales > TopeVales Then
                            MontoVales = TopeVales
                        End If

                        .Item("45").Total = MontoVales

                        ' After the ceiling clamp above, this always equals the total, so Gravado
                        ' on this path is zero.
                        MontoVales = IIf(.Item("45").Total <= TopeVales, .Item("45").Total, TopeVales)

                        .Item("45").Exento = MontoVales
                        .Item("45").Gravado = .Item("45").Total - MontoVales

                        .Item("EX49").Total = MontoVales
                        .Item("49").Exento = MontoVales
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                    End If

                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Cash-box payout 49Y. A captured entry takes the first nonzero of Cap1, Cap2 and Cap3, else
    ''' zero. An uncaptured entry is filled from the balance collection. No exempt split is made.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mCONCEPTOS.Item("49Y")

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

                    If Not mSALDOS.Item("49Y") Is Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Interest payout 49Z changes only when captured, taking the first nonzero capture or zero.
    ''' Otherwise it keeps its earlier total.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        Try

            With mCONCEPTOS.Item("49Z")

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

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 818 takes Cap1. Otherwise it pays only when annual concept 60 has a nonzero
    ''' accumulation, as three daily salaries capped at 350. Example: SueldoDiario 100 gives 300,
    ''' and 150 gives 350. The uncaptured path reads mANUALES directly, so a Nothing collection ends
    ''' in the message box.
    ''' </summary>
    Public Function p_818_UNIFORME_(mTRABAJADOR As CLS_TRABAJADORc,
                  mPERIODO As CLS_PERIODO,
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("818").Capturado Then
                    .Item("818").Total = .Item("818").Cap1
                Else
                    'paga vale si trabajó un año
                    If mANUALES.Item("60").AcumuladoAnual <> 0 Then
                        'tope
                        .Item("818").Total = IIf((mTRABAJADOR.SueldoDiario * 3) < 350, mTRABAJADOR.SueldoDiario * 3, 350)
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_818_UNIFORME_ : " & ex.Message)
        End Try


    End Function

#End Region

#Region "DEDUCCIONES"

    ''' <summary>
    ''' Computes tax by projection. The period's taxed income in PGR1 is scaled up to DiasProyecta
    ''' days, or at month end the month's accumulated PGR1 plus this one is used. That base is
    ''' looked up in tables 113 and 115, and the results are scaled back down to the period's days.
    ''' After subtracting the credit, a positive result goes to 51 and anything else to 51A.
    ''' ProcesarCalculoFiniquito calls d_51_ISPT_ProyectaSUBSMen_FIN rather than this method.
    ''' </summary>
    Public Overridable Function d_51_ISPT_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mITVAC, mDIAS, mIsn, mImp, mCr, mSu, mLI, mExv, mCEX, mIEX, mCF, mSB As Double
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim DiasProyecta As Double = gPARAMS02.DiasProyecta

                    ' mDIAS is DVIG + DVAC + DPEND for this period. It is both the divisor for
                    ' projecting the base and the multiplier for bringing tax and credit back to
                    ' period size.
                    mDIAS = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total

                    Dim acumDias As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                    Dim ISSET As Double

                    If mPERIODO.IsMesFin Then
                        ISSET = (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total)
                    Else
                        If mDIAS > 0 Then
                            ' Example: PGR1 3,000 over 10 days with DiasProyecta 30.4 projects to
                            ' 9,120. With no days the base is zero.
                            ISSET = (.Item("PGR1").Total / mDIAS * DiasProyecta)
                        Else
                            ISSET = 0
                        End If
                    End If

                    'Ajuste 

                    If .Item("PGR1").Cap1 <> 0 Then
                        ' A nonzero Cap1, Cap2 or Cap3 on PGR1 replaces the taxed total, in that
                        ' order of precedence. It always re-projects by days, even at month end.
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        ISSET = (.Item("PGR1").Total / mDIAS * DiasProyecta)
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        ISSET = (.Item("PGR1").Total / mDIAS * DiasProyecta)
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        ISSET = (.Item("PGR1").Total / mDIAS * DiasProyecta)
                    End If
                    'Cuota Excedente Grupo 113 ISN
                    Dim reg13 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ISSET)
                    'Cuota Excedente Grupo 114 IMP
                    Dim reg14 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ISSET)
                    'Cuota Excedente Grupo 115 ce
                    Dim reg15 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ISSET)
                    mLI = reg13.LimiteInferior
                    mCF = reg13.CuotaFija
                    mIEX = reg13.Excedente / 100
                    ' Tax is the fixed fee plus (base − lower limit) × marginal percent. Example:
                    ' limit 8,000, fee 500, rate 20% on a base of 9,120 gives 500 + 1,120 × 0.2 =
                    ' 724. Scaled back, 724/30.4 × 10 ≈ 238.16.
                    mIsn = mCF + (ISSET - mLI) * mIEX
                    .Item("IMP1").Total = mIsn / DiasProyecta * mDIAS
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    End If
                    .Item("SUBS").Total = 0
                    mSB = reg15.CuotaFija
                    ' The credit is table 115's fixed fee for the same base, scaled by the same
                    ' days-over-DiasProyecta ratio. A captured CRED replaces it.
                    .Item("CRED").Total = mSB / DiasProyecta * mDIAS
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    End If
                    Dim ImpCred As Double = .Item("IMP1").Total - .Item("CRED").Total

                    ' A net of zero falls to the else branch, leaving both 51 and 51A at zero.
                    If ImpCred > 0 Then
                        .Item("51").Total = ImpCred
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = ImpCred
                    End If

                    'ajuste de cantidad y total
                    If .Item("51").Capturado Then .Item("51").Total = .Item("51").Cap1
                    ' Captured 51 and 51A are applied last, so a manual value overrides the sign
                    ' rule above.
                    If .Item("51A").Capturado Then .Item("51A").Total = .Item("51A").Cap1
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_FIN_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Hands the whole tax calculation to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC, passing along
    ''' the AplicaPagoSubs flag it receives. An error there is shown, and the run continues with
    ''' whatever the tax entries hold.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, AplicaPagoSubs As Boolean)

        Try

            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Worker social-security deduction 52. A captured entry takes Cap1. Otherwise the newest
    ''' dbPORCIMSS row gives the percentages, applied to SueldoIntegrado over a day base. There are
    ''' five parts: the wage's excess over three daily units at cpt%, the full wage at pdt% and
    ''' crpt%, and the wage capped at ivst and cvst daily units at ivt% and cvt%. For workers at or
    ''' below SalarioMinimoDf the sum goes to PCOSM and 52 is set to zero.
    ''' </summary>
    Public Function d_52_Imss_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            Dim t_52 As CLS_CONCEPTO
            Dim rowsPORIMSS() As DataRow
            Dim rowPORIMSS As DataRow

            Dim uExcedente, pdt, crpt, ivt, cvt, pips As Double

            Dim bconfianza As Boolean

            Dim vSalarioMinimo_Imss As Double
            ' The daily unit is UMA when 52.AplicaUma is SI and the minimum wage otherwise. It is
            ' both the base of the three-unit threshold and of the caps.
            vSalarioMinimo_Imss = (IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

            Dim cvst As Integer
            Dim ivst As Integer

            vSalarioMinimo_Imss = (IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

            With mTRABAJADOR

                Dim dbDias As Double = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim diasimsspago As Double
                diasimsspago = (mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASP").AcumuladoMensual)
                diasimsspago = diasimsspago - (mANUALES.Item("DIASM").AcumuladoMensual + mANUALES.Item("DIAST").AcumuladoMensual)

                Dim nDiasPagoMater As Double

                If nDiasPagoMater >= 7 Then

                    diasimsspago = diasimsspago - 7

                Else

                    diasimsspago = 0

                End If

                Dim mPSaux As Double = mCONCEPTOS.Item("DAUS").Total
                diasimsspago += mPSaux

                diasimsspago = IIf(diasimsspago < 0, 0, diasimsspago)
                diasimsspago = 0
                Dim diastrab As Double = 0
                diastrab = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DFXV").Total + mCONCEPTOS.Item("DPXP").Total + mCONCEPTOS.Item("DIASZ").Total

                bconfianza = (dbDias = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza)

                t_52 = mCONCEPTOS.Item("52")

                ' The base days are DNOM, DPEND, DIASC, SEPD, DFXV, DPXP and DIASZ, less DINCAP,
                ' DIASM and DIAST. The three unsuffixed bases below come out equal.
                Dim diasbase As Double = diastrab - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                Dim diasbaseExcedente As Double = diastrab - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                Dim diasbasePatronal As Double = diastrab - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)

                ' The P-suffixed bases also subtract DAUS days, so only the ivt and cvt parts
                ' exclude absence days.
                Dim diasbaseExcedenteP As Double = diastrab - mPSaux - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                Dim diasbasePatronalP As Double = diastrab - mPSaux - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)

                If t_52.Capturado Then

                    t_52.Total = t_52.Cap1

                Else

                    Dim vSalBaseImss As Double
                    vSalBaseImss = .SueldoIntegrado

                    'esta busqueda se realiza por registro patronal, NO desglosado porque ya en el motor se tiene los porcentajes totales
                    rowsPORIMSS = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                    If rowsPORIMSS.Length > 0 Then

                        rowPORIMSS = rowsPORIMSS(0)

                        'VARIABLE
                        ' ENF / MATERN / ESPECIE
                        uExcedente = IIf(Not IsDBNull(rowPORIMSS.Item("cpt")), rowPORIMSS.Item("cpt"), 0)

                        ' PENS. / GARANTIA DE VIDA
                        pdt = IIf(Not IsDBNull(rowPORIMSS.Item("pdt")), rowPORIMSS.Item("pdt"), 0)

                        ' GUARDERIA
                        crpt = IIf(Not IsDBNull(rowPORIMSS.Item("crpt")), rowPORIMSS.Item("crpt"), 0)

                        'VARIABLE
                        ' CESANTIA / VEJEZ TRABAJO
                        ivt = IIf(Not IsDBNull(rowPORIMSS.Item("ivt")), rowPORIMSS.Item("ivt"), 0)

                        ' CESANTIA / VEJEZ TRABAJO L.I.F.
                        cvt = IIf(Not IsDBNull(rowPORIMSS.Item("cvt")), rowPORIMSS.Item("cvt"), 0)
                        ' cvst and ivst are Integer, so a fractional cap from the table is rounded
                        ' to a whole number of units.
                        cvst = IIf(Not IsDBNull(rowPORIMSS.Item("cvst")), rowPORIMSS.Item("cvst"), 0)
                        ivst = IIf(Not IsDBNull(rowPORIMSS.Item("ivst")), rowPORIMSS.Item("ivst"), 0)

                    End If

                    ' Example: SueldoIntegrado 500, a unit of 100, cpt 1.1 and 10 days give (500 −
                    ' 300) × 0.011 × 10 = 22. A wage below three units gives a negative value that
                    ' is floored at zero.
                    Dim pirt As Double = (vSalBaseImss - (vSalarioMinimo_Imss * 3)) * (uExcedente / 100) * diasbase

                    If pirt < 0 Then pirt = 0

                    Dim ppdt As Double = vSalBaseImss * (pdt / 100) * diasbaseExcedente

                    Dim pcrt As Double = vSalBaseImss * (crpt / 100) * diasbasePatronal

                    Dim pivt As Double

                    ' Example: ivst 25 with a unit of 100 caps the wage at 2,500 a day.
                    ' SueldoIntegrado 500 is below that, so the part is 500 × ivt% × the P base
                    ' days.
                    If .SueldoIntegrado >= (ivst * vSalarioMinimo_Imss) Then

                        pivt = (vSalarioMinimo_Imss * ivst * (ivt / 100)) * (diasbaseExcedenteP)

                    Else

                        pivt = (.SueldoIntegrado * (ivt / 100)) * (diasbaseExcedenteP)

                    End If

                    Dim pcvt As Double

                    If .SueldoIntegrado >= (cvst * vSalarioMinimo_Imss) Then

                        pcvt = (vSalarioMinimo_Imss * cvst * (cvt / 100)) * (diasbasePatronalP)

                    Else

                        pcvt = (.SueldoIntegrado * (cvt / 100)) * (diasbasePatronalP)

                    End If

                    If pirt < 0 Then pirt = 0

                    ' At or below the minimum wage the worker's share is recorded in PCOSM instead
                    ' of 52. 52A is cleared only on the other branch.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                        mCONCEPTOS.Item("52").Total = 0
                        mCONCEPTOS.Item("PCOSM").Total = pirt + ppdt + pcrt + pivt + pcvt

                    Else

                        mCONCEPTOS.Item("52").Total = pirt + ppdt + pcrt + pivt + pcvt
                        mCONCEPTOS.Item("52A").Total = 0

                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_52_Imss_fin : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Food-voucher deduction 53 takes a captured Cap1; otherwise it equals 45.Total, so it
    ''' reflects whatever p_45_ValesDespensa_FIN last set.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                       mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS.Item("53")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    .Total = mCONCEPTOS.Item("45").Total
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Savings-fund return 54B. A captured entry takes the first nonzero of Cap1 to Cap3. Otherwise
    ''' it is balances 54 and 54A plus twice the current 42 total, less what 54B has already
    ''' accumulated this year. Example: 5,000 + 5,000 + 2 × 200 − 1,000 = 9,400.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        Try

            Dim FAHORRO54B As Double = mANUALES.Item("54B").AcumuladoAnual

            With mCONCEPTOS.Item("54B")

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

                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + (mCONCEPTOS.Item("42").Total * 2) - FAHORRO54B
                    End If


                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Housing-credit deduction 56. A captured entry takes the first nonzero capture. When
    ''' Tipo_mov_infonavit is 1, the deduction is zero. Credit types 1 to 4 derive a day count, then
    ''' charge type 1 and 4 a percent of SueldoIntegrado × days, type 2 a monthly amount prorated by
    ''' days in the month, and type 3 a multiple of the daily unit spread over Dias_Bim. Other
    ''' credit types leave 56 unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim dias As Double
        Dim sueldo As Double

        Dim DiasMesTrab As Double = 0
        Dim AusentismosF As Integer
        Dim AusentismosXVac As String
        Dim Qna As Double

        Dim ValorRecord As Double = 0

        Try

            With mTRABAJADOR

                Qna = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)

                With mCONCEPTOS.Item("56")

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

                        If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                                If mTRABAJADOR.InfonavitProporcional = True Then

                                    ' With proportional credit, the days are DiasCalculoInfonavit
                                    ' plus DFXV, less absence rows dated from FechaIniciaCredito
                                    ' to the period's end.
                                    DiasMesTrab = mTRABAJADOR.DiasCalculoInfonavit + mCONCEPTOS.Item("DFXV").Total

                                    ' gdtFALTAS rows of types F, O, P, R and S are counted first,
                                    ' then gdtINCAPACIDADES rows of types I, M and T are added.
                                    ' Both filters compare against dd/MM/yyyy text.
                                    AusentismosXVac = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                                    "(fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and " &
                                    "(tipo IN ('F','O','P','R','S'))"

                                    Dim drFALTAS As DataRow() = MOD_TABLAS.gdtFALTAS.Select(AusentismosXVac)

                                    AusentismosF = drFALTAS.Length
                                    AusentismosXVac = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"

                                    Dim drIncapacidad As DataRow() = MOD_TABLAS.gdtINCAPACIDADES.Select(AusentismosXVac)
                                    AusentismosF += drIncapacidad.Length

                                    dias = DiasMesTrab - AusentismosF
                                    ' A negative result is floored at zero, so heavy absence
                                    ' yields no deduction instead of a refund.
                                    If dias <= 0 Then dias = 0

                                Else

                                    ' Without proportional credit, the days are the period's DVIG,
                                    ' DIASC, DPEND, SEPD, DFXV and 20.Cap1, less DAUS and DINCAP,
                                    ' with no floor.
                                    dias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DFXV").Total
                                    dias = dias + mCONCEPTOS.Item("20").Cap1
                                    dias = dias - (mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DINCAP").Total)

                                End If

                                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                                    ' VB converts the date text to a Date using the current
                                    ' culture for this comparison. Credits granted on or before
                                    ' that cutoff get their percentage from a wage-band table, and
                                    ' later credits use ValorCredito directly as the percent.
                                    If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then

                                        Dim SalVSM As Double = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                        Dim VSMcalculado As Double = mTRABAJADOR.SueldoIntegrado / SalVSM

                                        Dim RegDesc As DataRow()
                                        ' The band test is lower < value ≤ upper on
                                        ' SueldoIntegrado in daily units; 450 with a unit of 100
                                        ' is 4.5. ValorCredito 20, 25 or 30 picks the matching
                                        ' column, and any other value is used as the percent
                                        ' itself. If no band matches, ValorRecord stays zero.
                                        RegDesc = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & VSMcalculado & " AND Rango_superior >= " & VSMcalculado)
                                        If RegDesc.Length > 0 Then
                                            If mTRABAJADOR.ValorCredito = 20 Then
                                                ValorRecord = CDbl(RegDesc(0).Item("20%"))
                                            ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                                ValorRecord = CDbl(RegDesc(0).Item("25%"))
                                            ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                                ValorRecord = CDbl(RegDesc(0).Item("30%"))
                                            Else
                                                ValorRecord = mTRABAJADOR.ValorCredito
                                            End If
                                        End If

                                    Else

                                        ValorRecord = mTRABAJADOR.ValorCredito

                                    End If
                                    ' Example: 20% of 450 × 14 days = 1,260.
                                    .Total = ((ValorRecord * (mTRABAJADOR.SueldoIntegrado * dias)) / 100)
                                    sueldo = mTRABAJADOR.SueldoIntegrado
                                    Dim porcentaje As Double
                                    porcentaje = ValorRecord / 100

                                ElseIf mTRABAJADOR.TipoCredito = 2 Then

                                    If Qna > 0 Then
                                        ' Type 2 spreads ValorCredito over the days in the
                                        ' period's month. Example: 3,000/30 × 14 days = 1,400.
                                        .Total = ((mTRABAJADOR.ValorCredito / Qna) * dias)
                                        Dim cuota As Double = (mTRABAJADOR.ValorCredito / 30)
                                    Else
                                        .Total = 0
                                    End If

                                ElseIf mTRABAJADOR.TipoCredito = 3 Then

                                    Dim sman As Double = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    ' Type 3: a unit of 100 × ValorCredito 15 × 2 gives 3,000,
                                    ' spread over Dias_Bim 61 and times 14 days ≈ 688.52.
                                    .Total = ((sman * mTRABAJADOR.ValorCredito * 2) / mPERIODO.Dias_Bim) * dias

                                    Dim cuota As Double = ((sman * mTRABAJADOR.ValorCredito) / 30)

                                End If

                            End If

                        Else

                            .Total = 0

                        End If

                    End If

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavit_fin : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Canteen deduction 59. A captured entry takes Cap1, else zero. Otherwise the days (DVIG,
    ''' 20.Cap1, DPEND, DIASC, DIASZ) are capped at 15 for Q categories or 6 otherwise, then reduced
    ''' by DINCAP, DFXV, DIASM and DIAST, and stored in Cap2. The charge is gPARAMS02.Alimentos per
    ''' day, applied only when DescuentoComedor is on.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_Fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mTRABAJADOR

                Dim SalMinimoDF As Double = (IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                Dim Qna As Integer = (IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 6))

                Dim DiasComedor As Integer

                With mCONCEPTOS.Item("59")

                    ' Cleared first so that a captured zero, or an uncaptured worker who does not
                    ' use the canteen, ends at zero.
                    .Total = 0
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        Else
                            .Total = 0
                        End If
                    Else
                        ' DiasComedor is Integer, so a fractional day total is rounded when it is
                        ' assigned.
                        DiasComedor = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("20").Cap1 + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DIASZ").Total)

                        DiasComedor = IIf(DiasComedor > Qna, Qna, DiasComedor)

                        DiasComedor = DiasComedor - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DFXV").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)

                        .Cap2 = DiasComedor
                        Dim strTIPOCOM As String = ""

                        Dim drDATOSextra As DataRow() = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")

                        If drDATOSextra.Length > 0 Then
                            ' A missing row or a null uso_comedor leaves the text empty, which
                            ' counts as using the canteen, because only a leading N opts out.
                            strTIPOCOM = IIf(Not IsDBNull(drDATOSextra(0).Item("uso_comedor")), drDATOSextra(0).Item("uso_comedor"), "")
                        End If

                        If gPARAMS02.DescuentoComedor And Mid(strTIPOCOM.Trim.ToUpper, 1, 1) <> "N" Then
                            .Total = (gPARAMS02.Alimentos * DiasComedor)
                        End If

                    End If


                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_Fin : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts incapacity days DINCAP from I-type gdtFALTAS rows for the worker. The window is the
    ''' cut dates when TipoCorteIncapacidades is A, and the period dates otherwise. It runs only
    ''' when DINCAP is not captured and PagoVigencia is NO; otherwise an uncaptured DINCAP is left
    ''' as it was.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim strFiltro As String

            With mTRABAJADOR
                Dim dbAUSENTISMOStope As Integer = 0
                With mCONCEPTOS

                    If .Item("DINCAP").Capturado Then

                        .Item("DINCAP").Total = .Item("DINCAP").Cap1

                    Else

                        If gPARAMS02.PagoVigencia = "NO" Then

                            Dim fini As Date
                            Dim ffin As Date
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                fini = mPERIODO.FechaCorteInicial
                                ffin = mPERIODO.FechaCorteFinal
                            Else
                                fini = mPERIODO.FechaInicial
                                ffin = mPERIODO.FechaFinal
                            End If

                            ' A last movement inside the window moves the start to that date, so
                            ' incapacity before it is not counted.
                            If mTRABAJADOR.FechaUltimoMov >= fini And mTRABAJADOR.FechaUltimoMov <= ffin Then fini = mTRABAJADOR.FechaUltimoMov

                            strFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format$(fini, "dd/MM/yyyy") & "' and fha194<='" & Format(ffin, "dd/MM/yyyy") & "') and (tipo ='I')"

                            Dim drFALTAS As DataRow() = MOD_TABLAS.gdtFALTAS.Select(strFiltro)
                            dbAUSENTISMOStope = drFALTAS.Length

                            ' In S categories, 6 or more rows are recorded as 7 days: 6 rows give
                            ' 7, and 5 stay 5. The count goes to both Cap1 and Total.
                            If Mid(mPERIODO.Categoria.Trim, 1, 1) = "S" And dbAUSENTISMOStope >= 6 Then
                                dbAUSENTISMOStope = 7
                            End If

                            .Item("DINCAP").Cap1 = dbAUSENTISMOStope
                            .Item("DINCAP").Total = dbAUSENTISMOStope

                        End If

                    End If

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Days worked DVIG. A captured entry, or a nonzero Cap1, takes Cap1. Otherwise it is
    ''' DiasTrabajados less DVAC. When PagoConfianza is on, at month end, and TipoTrabajador is not
    ''' SA, a period of at least 15 days with more than 15 worked is held to 15 less DVAC. The
    ''' result is floored at zero.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mTRABAJADOR

                With mPERIODO

                    With mCONCEPTOS
                        ' A nonzero Cap1 counts as a capture even when the Capturado flag is off.
                        If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        ElseIf gPARAMS02.PagoConfianza Then

                            'diciembre 2011 de confianza domingo es pagado

                            If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then

                                ' Example: DiasTrabajados 16 and DVAC 3 in a 16-day period give 12
                                ' rather than 13.
                                If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                    .Item("DVIG").Total = 15 - .Item("DVAC").Total
                                Else
                                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                                End If

                            Else
                                .Item("DVIG").Total = (mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total)

                            End If

                        Else
                            .Item("DVIG").Total = (mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total)
                        End If
                        If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts the worker's absences of types F, I, O, P, R, S and PE between FechaCorteInicial and
    ''' FechaCorteFinal and stores the count in DAUS. It then subtracts them from DVIG, floored at
    ''' zero, so it has to run after DVIG is set. Running it twice would subtract the absences
    ''' twice.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim fechaInicioPeriodoAnterior As Date
            Dim fechaFinPeriodoAnterior As Date

            With mTRABAJADOR

                With mCONCEPTOS

                    With mPERIODO

                        Dim mes, anio As Integer

                        mes = CInt(.FechaCorteFinal.Month.ToString) - 1
                        anio = .FechaCorteFinal.Year.ToString

                        If mes <= 0 Then
                            mes = 12
                            anio = anio - 1
                        End If

                        fechaInicioPeriodoAnterior = CDate("23/" & mes & "/" & anio)
                        fechaFinPeriodoAnterior = CDate("22/" & .FechaCorteFinal.Month.ToString & "/" & .FechaCorteFinal.Year.ToString)

                        'buscar por ausentismos
                        Dim dtAUSENTISMOS As DataTable = mTRABAJADOR.GetAusentismos
                        Dim nAUSENTISMOS As Integer = 0

                        If Not dtAUSENTISMOS Is Nothing Then

                            OPERACION = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                            nAUSENTISMOS = dtAUSENTISMOS.Select(OPERACION).Length

                        End If


                        ' DAUS is overwritten rather than added to. With no absence table it
                        ' becomes zero, and DVIG is then left unchanged.
                        mCONCEPTOS.Item("DAUS").Total = 0
                        mCONCEPTOS.Item("DAUS").Total = nAUSENTISMOS

                        'quitar, dias iguales que no trabaja sin cobrar.
                        mCONCEPTOS.Item("DVIG").Total -= mCONCEPTOS.Item("DAUS").Total

                        If mCONCEPTOS.Item("DVIG").Total < 0 Then mCONCEPTOS.Item("DVIG").Total = 0

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Net cash: TOTA is PERC − DEDU rounded to a whole amount. The fraction goes to REDO and is
    ''' added to DEDU, so PERC − DEDU still equals TOTA. Example: 1,234.56 gives TOTA 1,235 and REDO
    ''' −0.44, and DEDU drops by 0.44.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try


            With mCONCEPTOS

                .Item("TOTA").Total = (.Item("PERC").Total - (.Item("DEDU").Total))
                ' Math.Round without a mode rounds halves to even, so 1,234.50 gives 1,234 and
                ' 1,235.50 gives 1,236.
                Dim ENTERO As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim DECIMALES As Double = .Item("TOTA").Total - ENTERO
                DECIMALES = Math.Round(DECIMALES, 2)

                .Item("REDO").Total = (DECIMALES)
                .Item("TOTA").Total = ENTERO
                .Item("DEDU").Total += .Item("REDO").Total

            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Hands the indemnity exemptions to MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_. In
    ''' ProcesarCalculoFiniquito it runs after 32, 32A, 32B and 33 have been set.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try


    End Function


#End Region

    ''' <summary>
    ''' Runs the settlement in a fixed order: absence and day counts, base earnings, settlement
    ''' earnings, earning totals, tax and the other deductions, provisions, and finally the cash
    ''' totals. Later steps read entries filled by earlier ones, so reordering calls changes the
    ''' results.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        mFINIQUITO As CLS_FINIQUITO, LiqPrestamos As Boolean)

        Try

            ' Absence and incapacity counts come first because the day-worked, bonus, voucher,
            ' social-security and canteen steps subtract them.
            c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASJ_DiasFaltaJustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02J_DESCANSO_X_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_02K_PERMISOS_AL_50(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02L_FaltaJust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_02M_DiasPagadosMas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04A_DESPENSA_CONTRATO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Pending days are set here, before the bonus, voucher, canteen and tax steps that add
            ' DPEND into their day counts.
            p_05_DiasPendientesFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_05A_DESC_FESTIVO_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_05B_DEVOLUCION_DIAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_IncentivoProductividad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_PremioEficiencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_09_HorasNoTrabajadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' p_10_HORAS_EXTRAS_FIN splits 10, 11, 17 and 18 against a shared ceiling, and adds
            ' their taxed parts into PGR1.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            P_12A_BONOS_EJECT_2006(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            P_15A_TRANSPORTE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            P_16C_CAMAS_EXTRAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_16D_TURNO_SENCILLO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            P_17A_DESC_FECT_X_VAC_SDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'antes de procesar Vacaciones

            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO, mANUALES)

            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Premium 21 may already have been set by p_20A. This step recalculates it or splits
            ' it again, depending on whether it is captured.
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23A_SEGURO_DE_VIDA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_VACACIONES_NO_DISPONIBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_26_RembolsoResponsabilidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29A_DIF_DE_SALARIO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' The year-end payment reads EX30's annual accumulation directly, so mANUALES must be
            ' present for its exempt split.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_31A_GRATIFICACION_ESPECIAL(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_35_PROPINAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The indemnity exemptions are worked out only after all four of 32, 32A, 32B and 33
            ' are set.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Bonuses 40 and 41 read DVIG, DPEND, SEPD, 20.Cap1 and the absence day counts filled
            ' earlier in the run.
            p_40_PremioPuntualidad_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40A_DESPENSA_C_MONTO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia_Fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_44 assigns EX44 and p_44A adds to it, so the two must stay in this order.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_47_REMBOLSO_GAS_MEDI(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_48_INDEM_X_RIESGO_ENFE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_57A_FONACOT2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_818_UNIFORME_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ' p_890Z_AJUSTE_ runs both before and after fnAplicaPercepciones, so the adjustment
            ' also applies to what that step changes.
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Earning totals are formed after every earning step and before the tax step, which
            ' reads the taxed base.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'ISR
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' Tax takes the AplicaPagoSubs flag from the termination record.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)


            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' The social-security step reads DAUS, DNOM, DINCAP and the other day entries filled
            ' in the first block of calls.
            d_52_Imss_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53A_CUOTA_SIND_EXTRAORD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53B_C_SINDICAL_ORDINARIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53C_CUOTASINDPRODEFUNCION(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' The housing-credit deduction runs before its adjustment and complement steps, which
            ' follow it directly.
            d_56_CreditoInfonavit_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_59_COMEDOREMPLEADOS_Fin(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_67B_DEUDORES_DIVERSOS2(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_73_CuotaEMME_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC is recomputed after the deductions and provisions, then DEDU is formed, before
            ' the cash totals are produced.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception

            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            ' A bare Throw rethrows the same exception with its original stack trace.
            Throw
        End Try

    End Sub

End Class
