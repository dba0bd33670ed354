' Computes the figures of a termination settlement run and writes them into a concept collection
' keyed by short codes. Each concept receives Total, Cap, Exento and Gravado values taken from the
' worker, the period, the settlement record, the yearly accumulations and the savings balances.
' ProcesarCalculoFiniquito fixes the order: day counts first, then earnings with their exempt
' splits, then earnings and taxable totals, and only when total earnings are positive the tax,
' deductions, provisions and final totals. The concept collection is the shared state, so later
' steps read totals that earlier ones wrote, such as the running taxable sums PGR1, PGR2 and PGR3,
' the day counts DVIG, DVAC and DPEND, concept 42 for savings and concept 45 for the voucher
' deduction. Every method here traps its own exceptions and shows a message box, so a failure
' leaves that concept partly filled and the run carries on.
Imports System.Math
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CATALOGOS

Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS


''' <summary>
''' Settlement variant of CLS_DRYCLEAN. Its methods are declared as Function but never assign a
''' return value, so callers get Nothing. Every result is written into the concept objects of the
''' collection passed in, and the caller reads them there after the call. Concepts are addressed by
''' string code through Item, so a code missing from the collection raises inside the method's Try
''' and is reported only through the message box.
''' </summary>
Public Class CLS_DRYCLEAN_fin
    Inherits CLS_DRYCLEAN

    Private OPERACION As String


    ''' <summary>
    ''' Fills the pending days DPEND and their pay, concept 05. DPEND is cleared and then refilled
    ''' only from a captured, nonzero Cap1. Concept 05 then holds the days in Cap1 and days times
    ''' SueldoDiario in Total, all of it taxable. Example: Cap1 6 in a period whose category starts
    ''' with "S" gives 6 × 1.1666 = 6.9996 days; with SueldoDiario 300 the Total is 2099.88.
    ''' </summary>
    Public Function p_05_DiasPendientesFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                Dim _DIAS_AGUINALDO As Double
                Dim _AGUINALDO_DIARIO As Double
                Dim _DIAS_AGUINALDO_AUSTENTISMOS As Double
                Dim _DIAS_PENDIENTES As Integer
                Dim _FACTOR_VAC As Double


                '-------------------- DIAS PENDIENTES ----------------------------'
                .Item("DPEND").Total = 0

                ' When DPEND is not captured, or is captured with Cap1 0, DPEND stays at the 0
                ' just set and concept 05 is not recalculated.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1

                        ' SOLO PENDIENTES
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" Then ' ADMIN
                            ' The 1.1666 factor applies only when the first character of the
                            ' period category is "S". Every other category keeps the captured days
                            ' unchanged.
                            .Item("DPEND").Total = .Item("DPEND").Total * 1.1666
                        End If

                        .Item("05").Cap1 = .Item("DPEND").Total
                        ' Concept 05 takes the scaled day count, so the factor also raises the
                        ' pay. Example: 6.9996 days at 300 a day.
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If

                ' This method never resets concept 05's Total. When DPEND was not captured,
                ' whatever 05 already holds is still added to the taxable sum PGR1.
                With .Item("PGR1")
                    .Total = .Total + mCONCEPTOS.Item("05").Total
                End With


                ' Concept 05 has no exempt part, so Gravado always equals Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_05_DiasPendientesFIN : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes overtime concepts 10, 11, 17 and 18 and their exempt mirrors EX10, EX17 and EX18.
    ''' Concepts 10, 17 and 18 share one exempt allowance of base × 5 × FactorHrs, where the base is
    ''' the daily UMA or the minimum wage according to each concept's flag. Concept 10 uses the
    ''' allowance first, 17 gets what EX10 left, and 18 gets what EX10 and EX17 left, so the three
    ''' blocks must keep this order. Only the taxable share of each amount goes into PGR1. Concept
    ''' 11 is wholly taxable.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TiempoExtra As CLS_TIEMPoEXTRA_COLLECTION
            Dim Trabajador As CLS_TRABAJADOR

            With mCONCEPTOS
                Trabajador = mTRABAJADOR


                ' Only 10, 11 and EX10 are cleared here. Concepts 17, 18, EX17 and EX18 keep any
                ' earlier value when their concept is not captured or when neither capture rule
                ' below applies.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                Dim FactorHrs As Integer

                ' FactorHrs depends only on concept 10's Cap1, even for 17 and 18. Fewer than 9
                ' units give 1 and 9 or more give 2, which doubles every allowance. Example: Cap1
                ' 8 gives 1; Cap1 10 gives 2.
                FactorHrs = IIf(.Item("10").Cap1 < 9, 1, 2)


                ' ************     HRS DOBLE
                Dim _MONTO_EX10 As Double
                Dim _HORAS_PERMITIDAS10 As Double
                If .Item("10").Capturado Then

                    ' Cap1 is a count of hours priced at twice an hourly rate taken from an 8-hour
                    ' day, and Cap2 is a direct amount. If both or neither are set, Total stays at
                    ' the 0 set above. Example: SueldoDiario 400 and Cap1 3 give 400 / 8 × 2 × 3 =
                    ' 300.
                    If (.Item("10").Cap1 <> 0) And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = Trabajador.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If
                    If (.Item("10").Cap1 = 0) And (.Item("10").Cap2 <> 0) Then
                        .Item("10").Total = .Item("10").Cap2
                    End If


                    ' IIf evaluates both arguments before choosing. Exento_UMA True takes the
                    ' daily UMA from gPARAMS02, and False takes the minimum wage.
                    _MONTO_EX10 = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Example: a base of 100 with FactorHrs 1 gives an allowance of 500; with
                    ' FactorHrs 2 it gives 1000.
                    _HORAS_PERMITIDAS10 = _MONTO_EX10 * 5 * FactorHrs
                    ' A worker whose SueldoDiario does not exceed the base gets the whole amount
                    ' exempt, and nothing is added to PGR1, however large the amount.
                    If Trabajador.SueldoDiario <= _MONTO_EX10 Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Above the base, half the amount is exempt as long as that half fits the
                        ' allowance, and the other half is taxable. Example: Total 300 and
                        ' allowance 500 give 150 exempt and 150 added to PGR1.
                        If .Item("10").Total / 2 <= _HORAS_PERMITIDAS10 Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total / 2)
                            .Item("10").Exento = (.Item("10").Total / 2)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' When half the amount exceeds the allowance, the exemption stops at
                            ' the allowance. Example: Total 1200 and allowance 500 give EX10 500,
                            ' Gravado 700, and 700 added to PGR1.
                            .Item("EX10").Total = _HORAS_PERMITIDAS10
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total - _HORAS_PERMITIDAS10)
                            .Item("10").Exento = (_HORAS_PERMITIDAS10)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If

                    End If

                End If

                ' ************ 3 HORAS 
                If .Item("11").Capturado Then

                    ' Concept 11 prices Cap1 hours at three times the hourly rate SueldoDiario / 8
                    ' and has no exemption. Example: SueldoDiario 400 and Cap1 2 give 300.
                    .Item("11").Total = Trabajador.SueldoDiario / 8 * 3 * .Item("11").Cap1

                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                End If


                ' ************     HRS TRIPLE
                Dim _MONTO_EX17 As Double
                Dim _HORAS_PERMITIDAS17 As Double

                If .Item("17").Capturado Then
                    If (.Item("17").Cap1 <> 0) And .Item("17").Cap2 = 0 Then
                        ' Unlike concept 10, Cap1 here is multiplied by twice the whole
                        ' SueldoDiario rather than by an hourly rate. Example: SueldoDiario 400
                        ' and Cap1 1.5 give 1200.
                        .Item("17").Total = Trabajador.SueldoDiario * 2 * .Item("17").Cap1
                    End If

                    If (.Item("17").Cap1 = 0) And (.Item("17").Cap2 <> 0) Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    ' Concept 17 picks its own base through its own Exento_UMA flag, but still
                    ' uses concept 10's FactorHrs.
                    _MONTO_EX17 = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    _HORAS_PERMITIDAS17 = _MONTO_EX17 * 5 * FactorHrs
                    If Trabajador.SueldoDiario <= _MONTO_EX17 Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The allowance is shared, so half of 17 plus what EX10 already took must
                        ' fit inside it. Example: allowance 500, EX10 150 and Total 800 give 400 +
                        ' 150 = 550, which exceeds 500, so EX17 becomes 350 and 450 goes to PGR1.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= _HORAS_PERMITIDAS17 Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total / 2)
                            .Item("17").Exento = (.Item("17").Total / 2)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' EX17 receives only the part of the allowance that EX10 did not use,
                            ' and the remainder of 17 is taxable.
                            .Item("EX17").Total = _HORAS_PERMITIDAS17 - .Item("EX10").Total
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = (_HORAS_PERMITIDAS17 - .Item("EX10").Total)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If

                End If

                '' *******    HORAS FESTIVAS
                Dim _MONTO_EX18 As Double
                Dim _HORAS_PERMITIDAS18 As Double
                If .Item("18").Capturado Then
                    If (.Item("18").Cap1 <> 0) And .Item("18").Cap2 = 0 Then
                        ' Concept 18 is priced the same way as 17: twice SueldoDiario per unit of
                        ' Cap1, or Cap2 as a direct amount.
                        .Item("18").Total = Trabajador.SueldoDiario * 2 * .Item("18").Cap1
                    End If

                    If (.Item("18").Cap1 = 0) And (.Item("18").Cap2 <> 0) Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    _MONTO_EX18 = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    _HORAS_PERMITIDAS18 = _MONTO_EX18 * 5 * FactorHrs

                    If Trabajador.SueldoDiario <= _MONTO_EX18 Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' The test counts both EX10 and EX17 against the allowance built from
                        ' concept 18's own base. Example: allowance 500, EX10 150, EX17 300 and
                        ' Total 200 give 100 + 450 = 550, which exceeds 500, so EX18 is 50 and
                        ' PGR1 gains 150.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= _HORAS_PERMITIDAS18 Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total / 2)
                            .Item("18").Exento = (.Item("18").Total / 2)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = _HORAS_PERMITIDAS18 - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = (_HORAS_PERMITIDAS18 - .Item("EX10").Total - .Item("EX17").Total)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' A zero or negative EX18 is replaced with 0.01, but only in EX18's Total.
                        ' Concept 18's Exento and Gravado keep the value computed above, and this
                        ' floor is reached only when the salary is above the base.
                        If .Item("EX18").Total <= 0 Then
                            .Item("EX18").Total = 0.01
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes proportional vacation pay (20A), its premium (21) and the premium's exempt part
    ''' (EX21). A captured 20A uses Cap1 days or a Cap2 amount. Otherwise, unless the settlement key
    ''' is "EXTRA", days accrue from the last anniversary to the leave date at PrestacionVacaciones
    ''' / 365 a day, are added to the stored balance, and are priced at SueldoDiario. The premium's
    ''' exempt split against a 15-day minimum-wage allowance runs whenever 21 ends positive,
    ''' whichever path set it.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim Periodo As CLS_PERIODO = mPERIODO
        Dim Anuales As CLS_COLLECTION_CONCEPTOS = mANUALES
        Dim _DIAS_PROPORCIONALES As Integer
        Dim _VACA_CORRESPONDE As Date
        Dim FechaInicio As Date

        Try
            ' The year is the leave date's. 01/01 reads the same whether the culture puts
            ' the day or the month first.
            FechaInicio = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString()
            ' Absences are counted from January 1 of the leave year, or from the hire date when
            ' the worker joined later in that year.
            If mFINIQUITO.FechaIngreso >= FechaInicio Then
                FechaInicio = mFINIQUITO.FechaIngreso
            End If

            Dim dtAUSENTISMOS As DataTable = Trabajador.GetAusentismos()
            Dim filtroAusentismo As String
            Dim _DIAS_AUSENTISMOS As Integer
            Dim _DIAS_AUSENTISMOS_I As Integer
            If dtAUSENTISMOS IsNot Nothing Then
                ' DataTable.Select reads #...# date literals in month/day/year order, so the
                ' bounds are formatted MM/dd/yyyy whatever the current culture. Both bounds are
                ' inclusive.
                filtroAusentismo = "(fecha_ausentismo>=#" + Format(FechaInicio, "MM/dd/yyyy") + "#) AND " +
                                                           "(fecha_ausentismo<=#" + Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") + "#) AND " +
                                                           "(tipo_ausentismo IN ('F','P','X','S'))"
                _DIAS_AUSENTISMOS = dtAUSENTISMOS.Select(filtroAusentismo).Length
                filtroAusentismo = "(fecha_ausentismo>=#" + Format(FechaInicio, "MM/dd/yyyy") + "#) AND " +
                                                          "(fecha_ausentismo<=#" + Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") + "#) AND " +
                                                          "(tipo_ausentismo IN ('I'))"
                _DIAS_AUSENTISMOS_I = dtAUSENTISMOS.Select(filtroAusentismo).Length
            End If
            With Conceptos
                If .Item("20A").Capturado Then
                    ' With captured days, the pay is Cap1 times SueldoDiario, and the days are
                    ' copied to DVAC and to 21's Cap1. Cap2 is a direct amount with no day count.
                    ' With neither set, Total is 0.
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Total = .Item("20A").Cap1
                        .Item("21").Cap1 = .Item("20A").Cap1
                    ElseIf .Item("20A").Cap2 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap2
                    Else
                        .Item("20A").Total = 0
                    End If

                    ' The captured vacation amount is fully taxable, and the premium is always
                    ' recomputed here as f_pvaca percent of it. Example: 6 days × 300 = 1800, and
                    ' f_pvaca 25 gives a premium of 450.
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                    .Item("21").Total = .Item("20A").Total * (mTRABAJADOR.f_pvaca / 100)
                Else
                    ' With the "EXTRA" key and no capture, neither 20A nor 21 is set here, so both
                    ' keep their prior values. The exempt split below still runs on any positive
                    ' 21.
                    If mFINIQUITO.ClaveFiniquito.Trim() <> "EXTRA" Then
                        Dim _DIAS_VACACIONES_TRABAJADOR As Double = CLS_TRABAJADORc.GetSaldoDiasVacaciones(mTRABAJADOR.Clave.Trim())
                        Dim _FIN_ULTIMO_ANIVERSARIO As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        ' The date from fnUltimoAniversario moves back one year when it falls
                        ' after the leave date. The inclusive day count then runs from that
                        ' anniversary to the leave date, so an anniversary on the leave date
                        ' itself gives 1.
                        If mFINIQUITO.FechaBaja < _FIN_ULTIMO_ANIVERSARIO Then
                            _FIN_ULTIMO_ANIVERSARIO = DateAdd(DateInterval.Year, -1, _FIN_ULTIMO_ANIVERSARIO)
                        End If
                        _DIAS_PROPORCIONALES = DateDiff(DateInterval.Day, _FIN_ULTIMO_ANIVERSARIO, mFINIQUITO.FechaBaja) + 1
                        ' A positive Dias_AntiguedadVig replaces the counted days outright, before
                        ' absences are subtracted.
                        If mTRABAJADOR.Dias_AntiguedadVig > 0 Then _DIAS_PROPORCIONALES = mTRABAJADOR.Dias_AntiguedadVig
                        ' For a TipoFactor other than CE, SA, SE or CH, both absence counts are
                        ' subtracted, but only for nómina types 3, 5 and 6. For those four
                        ' factors, only the F, P, X and S count is subtracted, in every nómina
                        ' type.
                        If mTRABAJADOR.TipoFactor <> "CE" And mTRABAJADOR.TipoFactor <> "SA" And mTRABAJADOR.TipoFactor <> "SE" And mTRABAJADOR.TipoFactor <> "CH" Then
                            If mPERIODO.TipoNomina = "3" Or mPERIODO.TipoNomina = "5" Or mPERIODO.TipoNomina = "6" Then
                                _DIAS_PROPORCIONALES = _DIAS_PROPORCIONALES - (_DIAS_AUSENTISMOS + _DIAS_AUSENTISMOS_I)
                            End If
                        Else ' DRYCLEAN
                            _DIAS_PROPORCIONALES = _DIAS_PROPORCIONALES - _DIAS_AUSENTISMOS
                        End If
                        Dim PRestacionVacaciones As Double = mTRABAJADOR.PrestacionVacaciones / 365
                        Dim DiasVacPend As Double = _DIAS_VACACIONES_TRABAJADOR
                        ' Example: PrestacionVacaciones 12 and 146 proportional days accrue 12 /
                        ' 365 × 146 = 4.8 days. With a balance of 2 that makes 6.8 days, and
                        ' SueldoDiario 300 gives 2040.
                        DiasVacPend = DiasVacPend + (PRestacionVacaciones * _DIAS_PROPORCIONALES)
                        Dim _IMPORTEVAC_PROPORCIONAL As Double = DiasVacPend * mTRABAJADOR.SueldoDiario
                        Dim _IMPORTEAGUI_PROPORCIONAL As Double = .Item("20A").Total * (mTRABAJADOR.PrestacionPrimaVacacional / 100)
                        ' The accrued days overwrite DVAC, which p_45_ValesDespensa_FIN and the
                        ' tax projection later read as day counts, and also overwrite 20A's Cap1.
                        .Item("DVAC").Total = DiasVacPend
                        .Item("20A").Cap1 = DiasVacPend
                        .Item("20A").Total = _IMPORTEVAC_PROPORCIONAL

                        ' The whole accrued vacation pay is taxable and goes into PGR1.
                        .Item("PGR1").Total = .Item("PGR1").Total + _IMPORTEVAC_PROPORCIONAL

                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                        ' - P R I M A   V A C A C I O N A L -
                        '------------------------------------------------------------------------------
                        If .Item("21").Capturado Then
                            If .Item("21").Cap1 <> 0 Then
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                            ElseIf .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                            ElseIf .Item("21").Cap3 <> 0 Then
                                .Item("21").Total = .Item("21").Cap3
                            End If
                        Else
                            .Item("21").Cap1 = DiasVacPend
                            .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                            ' Example: 6.8 days × 300 × 25 / 100 = 510, with Cap1 set to 6.8 and
                            ' Cap2 to 25.
                            .Item("21").Total = DiasVacPend * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                        End If
                    End If
                End If
                '     ' - E X E N T O   P R I M A   V A C A C I O N A L -
                '------------------------------------------------------------------------------
                If .Item("21").Total > 0 Then
                    Dim _MONTO_EX21 As Double = GetSalarioMinimo_(Trabajador, Periodo) * 15
                    Dim _MONTO_EX21_GRAVADO As Double
                    If Not Anuales Is Nothing Then
                        Dim _CONCEPTO_EX21 As CLS_CONCEPTO = Anuales.Item("EX21")
                        If Periodo.IsAnioInicio Then
                            _MONTO_EX21_GRAVADO = _MONTO_EX21
                        Else
                            _MONTO_EX21_GRAVADO = _MONTO_EX21 - _CONCEPTO_EX21.AcumuladoAnual
                        End If

                        If _MONTO_EX21_GRAVADO < 0 Then
                            _MONTO_EX21_GRAVADO = 0
                        End If

                        ' A premium equal to the room goes to the other branch, and the result is
                        ' the same: all of it is exempt.
                        If _MONTO_EX21_GRAVADO > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = _MONTO_EX21_GRAVADO
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("21").Total - _MONTO_EX21_GRAVADO)
                            .Item("21").Exento = (_MONTO_EX21_GRAVADO)
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    Else
                        '' inician con su primer vacacional
                        If .Item("21").Total > _MONTO_EX21 Then
                            ' Without a yearly collection, the full 15-day allowance applies with
                            ' no deduction for earlier exemptions. Example: allowance 3000 and
                            ' premium 3500 give 500 taxable.
                            .Item("EX21").Total = _MONTO_EX21
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("21").Total - _MONTO_EX21)
                            .Item("21").Exento = (_MONTO_EX21)
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    End If


                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes the vacation premium (21) on its own. A captured 21 is priced by Cap1 days at
    ''' f_pvaca percent, by Cap1 days at a Cap2 percent, or as a Cap3 amount. It is then split
    ''' against 15 days of GetSalarioMinimo_ without deducting premium exempted earlier in the year.
    ''' An uncaptured 21 is handed to the proportional routine together with the yearly collection,
    ''' unless the settlement key is "EXTRA".
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            With mCONCEPTOS
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                        .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = .Item("21").Cap3
                    End If


                    ' Example: GetSalarioMinimo_ 200 gives an allowance of 3000. A premium of 3500
                    ' gives EX21 3000 and adds 500 to PGR1, while a premium of 2800 would be
                    ' wholly exempt.
                    Dim _MONTO_EX21 As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                    If .Item("21").Total > _MONTO_EX21 Then
                        .Item("EX21").Total = _MONTO_EX21
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("21").Total - _MONTO_EX21)
                        .Item("21").Exento = (_MONTO_EX21)
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    End If
                Else
                    ' With the "EXTRA" key nothing is computed, and 21 and EX21 keep their values.
                    If mFINIQUITO.ClaveFiniquito.Trim() <> "EXTRA" Then
                        If .Item("21").Capturado Then
                            .Item("21").Cap2 = mTRABAJADOR.f_pvaca

                            p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        Else
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        End If
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the proportional annual bonus, concept 30, and its exempt part EX30. The taxable
    ''' excess is added to PGR2 rather than PGR1. A captured 30 uses Cap1 days × SueldoDiario or a
    ''' Cap2 amount. Otherwise the bonus accrues at PrestacionAguinaldo / 365 per counted day. The
    ''' exempt split runs on every path, including the "EXTRA" key, where 30 keeps its earlier
    ''' Total.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            With mCONCEPTOS
                Dim Trabajador As CLS_TRABAJADOR = mTRABAJADOR


                ' - D I A S   A G U I N A L D O -
                '------------------------------------------------------------------------------
                If .Item("30").Capturado Then
                    ' A captured concept with neither Cap1 nor Cap2 set is forced to 0, so the
                    ' exempt split below produces zeros.
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * Trabajador.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' The automatic calculation runs only when the key isn't EXTRA. Days run
                    ' from January 1 of the leave year, or the hire date if later,
                    ' to the leaving date inclusive, minus F, P, X and S absences. A positive
                    ' Dias_AntiguedadVig replaces the day count before absences are
                    ' subtracted.
                    If mFINIQUITO.ClaveFiniquito.Trim() <> "EXTRA" Then
                        Dim FechaInicio As Date = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString()
                        Dim _DIAS_PROPORCIONALES As Integer
                        If mFINIQUITO.FechaIngreso >= FechaInicio Then
                            FechaInicio = mFINIQUITO.FechaIngreso
                        End If
                        Dim filtroAusentismo As String
                        Dim _DIAS_AUSENTISMOS As Integer
                        Dim dtAUSENTISMOS As DataTable = Trabajador.GetAusentismos()
                        If dtAUSENTISMOS IsNot Nothing Then
                            filtroAusentismo = "(fecha_ausentismo>=#" + Format(FechaInicio, "MM/dd/yyyy") + "#) AND " +
                                                                       "(fecha_ausentismo<=#" + Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") + "#) AND " +
                                                                       "(tipo_ausentismo IN ('F','P','X','S'))"
                            _DIAS_AUSENTISMOS = dtAUSENTISMOS.Select(filtroAusentismo).Length
                        End If
                        _DIAS_PROPORCIONALES = DateDiff(DateInterval.Day, FechaInicio, mFINIQUITO.FechaBaja) + 1
                        If mTRABAJADOR.Dias_AntiguedadVig > 0 Then _DIAS_PROPORCIONALES = mTRABAJADOR.Dias_AntiguedadVig
                        _DIAS_PROPORCIONALES = _DIAS_PROPORCIONALES - _DIAS_AUSENTISMOS
                        ' Example: PrestacionAguinaldo 15 and 73 days give 15 / 365 × 73 = 3 bonus
                        ' days, which are stored in Cap1, and SueldoDiario 300 gives a Total of
                        ' 900.
                        Dim PResAguinaldo As Double = mTRABAJADOR.PrestacionAguinaldo / 365
                        Dim DiasAguiCapturados As Integer = _DIAS_PROPORCIONALES
                        Dim ImporteAgui As Double = PResAguinaldo * DiasAguiCapturados * mTRABAJADOR.SueldoDiario
                        .Item("30").Cap1 = (PResAguinaldo * DiasAguiCapturados)
                        .Item("30").Total = ImporteAgui
                    End If
                End If

                ' The exempt allowance is 30 days of GetSalarioMinimo_, less the EX30 already
                ' accumulated this year, floored at 0. mANUALES is read without a Nothing check;
                ' an exception here is caught after 30's Total is set but before EX30 is touched.
                ' Example: 200 × 30 = 6000 with 4000 accumulated leaves 2000, so a bonus of 2500
                ' gives EX30 2000 and adds 500 to PGR2.
                Dim _MONTO_EX30 As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                _MONTO_EX30 = _MONTO_EX30 - mANUALES.Item("EX30").AcumuladoAnual
                _MONTO_EX30 = IIf(_MONTO_EX30 < 0, 0, _MONTO_EX30)
                If .Item("30").Total > _MONTO_EX30 Then
                    .Item("EX30").Total = _MONTO_EX30
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = _MONTO_EX30
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' When the bonus fits the allowance, all of it is exempt and PGR2 gains zero.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes indemnity concept 32 as an amount, with its day equivalent in Cap1; no exempt or
    ''' taxable split happens here. Outside settlement key F05, a captured concept uses Cap1 days ×
    ''' SueldoDiario, a Cap2 amount or a Cap3 amount. Otherwise the settlement record supplies the
    ''' figure, in the order AntiguedadMonto, IndemnizacionMeses × 30 days, IndeminizacionDias, then
    ''' AntiguedadDias. With key F05 that record path is always taken, and Cap3 replaces
    ''' SueldoDiario as the daily rate.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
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
                        ' Only the first nonzero source is used. Example: IndemnizacionMeses 3
                        ' gives Cap1 90 and, with SueldoDiario 300, a Total of 27000.
                        ' AntiguedadMonto 15000 with SueldoDiario 300 gives Cap1 50. If every
                        ' source is 0, the concept keeps its earlier values.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto

                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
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
                        ' With key F05, Cap3 is read as the daily rate, so it has to hold a rate
                        ' before these formulas give a meaningful amount. Example:
                        ' IndeminizacionDias 45 with Cap3 320 gives 14400.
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
            MessageBox.Show("p_32_Indemnizacion : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 32A, which is fully taxable and added to PGR3. A captured Cap1 or Cap2 is
    ''' taken as the amount itself, not as days. Otherwise the day count is AntiguedadDias / 365 ×
    ''' Antiguedad × 365, which equals AntiguedadDias × Antiguedad, priced at SueldoDiario.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try

            With mCONCEPTOS
                Dim _SALARIO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                If mCONCEPTOS.Item("32A").Capturado Then
                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If
                Else

                    ' Example: AntiguedadDias 20 and Antiguedad 4 give 20 / 365 × 1460 = 80 days;
                    ' with SueldoDiario 300 the Total is 24000.
                    mCONCEPTOS.Item("32A").Cap1 = ((mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365))
                    mCONCEPTOS.Item("32A").Total = (mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365)) * (mTRABAJADOR.Antiguedad * 365)

                End If

                ' The amount is added to PGR3 on every path, captured or not, including a captured
                ' 0.
                .Item("PGR3").Total = .Item("PGR3").Total + .Item("32A").Total


                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 32B only from a captured Cap1. Otherwise 32B keeps its value, and no exempt
    ''' split or taxable sum is touched.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 33 with the daily rate capped at twice GetSalarioMinimo_. A captured Cap1
    ''' is a day count priced at that capped rate, and Cap2 is an amount. When not captured, 33 is
    ''' computed only when Antiguedad is at least 15, as PrimaAntiguedad days per year × capped rate
    ''' × Antiguedad; below 15 it keeps its earlier value. No exempt split is done here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            Dim _SALARIO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            With mCONCEPTOS
                If .Item("33").Capturado Then
                    If .Item("33").Cap1 <> 0 Then
                        ' The comparison is strict, but a salary of exactly twice the minimum
                        ' gives the same rate either way. Example: minimum 200 and salary 500 give
                        ' a rate of 400, and Cap1 12 gives 4800.
                        If mTRABAJADOR.SueldoDiario > (_SALARIO * 2) Then
                            .Item("33").Total = .Item("33").Cap1 * (_SALARIO * 2)
                        Else
                            .Item("33").Total = .Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If

                    ElseIf .Item("33").Cap2 <> 0 Then
                        .Item("33").Total = .Item("33").Cap2
                    Else
                        .Item("33").Total = 0
                    End If
                Else
                    If mTRABAJADOR.Antiguedad >= 15 Then

                        If mTRABAJADOR.SueldoDiario > (_SALARIO * 2) Then
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            ' Example: rate 400, PrimaAntiguedad 12 and Antiguedad 16 give 400 ×
                            ' 12 × 16 = 76800, with Cap1 set to 12.
                            .Item("33").Total = ((_SALARIO * 2) * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                        Else
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                        End If

                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the worker's savings payout, concept 44, which is wholly exempt. A captured concept
    ''' takes Cap1, Cap2 or Cap3, in that order. An uncaptured one is balance 54 plus concept 42's
    ''' current Total. EX44 is assigned here, and p_44A_LiquidacionFondoAhorroEmpresa adds to it, so
    ''' this method must run first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("44")
                If .Capturado Then

                    ' liquidacion captura (Actualizar Saldos)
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
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' When balance 54 is missing, Total and Exento keep their earlier values and
                    ' concept 42 is still added on top. Example: balance 5000 and concept 42 of
                    ' 250 give 5250, all of it exempt.
                    If Not mSALDOS.Item("54") Is Nothing Then

                        ' liquidacion cuando el fin sea el ultimo bimestre
                        .Total = mSALDOS.Item("54").Saldo()
                        .Exento = mSALDOS.Item("54").Saldo()
                    End If

                    .Total = .Total + mCONCEPTOS.Item("42").Total
                    .Exento = .Exento + mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the company side of the savings payout, concept 44A, in the same way as
    ''' p_44_LiquidacionFondoAhorroTrabajador. It is balance 54A plus concept 42's Total (the same
    ''' concept 42 the worker side adds), and it is wholly exempt. The exempt amount is added to
    ''' EX44 rather than replacing it.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                    ' Accumulates onto the EX44 value that p_44_LiquidacionFondoAhorroTrabajador
                    ' assigned. Example: EX44 5250 plus a captured 3000 gives 8250.
                    mCONCEPTOS.Item("EX44").Total = mCONCEPTOS.Item("EX44").Total + .Exento

                Else
                    If Not mSALDOS.Item("54A") Is Nothing Then

                        ' liquidacion cuando el fin sea el ultimo bimestre
                        .Total = mSALDOS.Item("54A").Saldo()
                        .Exento = mSALDOS.Item("54A").Saldo()
                    End If

                    .Total = .Total + mCONCEPTOS.Item("42").Total
                    .Exento = .Exento + mCONCEPTOS.Item("42").Total

                    mCONCEPTOS.Item("EX44").Total = mCONCEPTOS.Item("EX44").Total + .Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the voucher amount, concept 45, and its exempt part, which is written to EX49, to
    ''' 49's Exento and into the EXEN running total. A captured Cap1 is a direct amount. Otherwise
    ''' the amount is SueldoDiario × days × a factor from gPARAMS02, with the days taken from DVIG +
    ''' DVAC. Either way the amount is capped at 30 days of GetSalarioMinimo_ rounded to a whole
    ''' number, and then rounded to a whole number itself.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' - D I A S   D E   V A L E S   D E   D E S P E N S A -
                '------------------------------------------------------------------------------
                Dim _DIAS_VALES As Integer = .Item("DVIG").Total + .Item("DVAC").Total

                ' 30 DIAS DE DESPENSA
                Dim _MONTO_EX45 As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30
                ' Math.Round with no mode rounds halves to the even neighbour. Example: 6000.5
                ' becomes 6000 and 6001.5 becomes 6002.
                _MONTO_EX45 = Round(_MONTO_EX45, 0)
                Dim _IMPORTE_VALES As Double = 0
                .Item("45").Total = 0

                ' 30 DIAS DE CAPTURA POR CONTRATO
                If .Item("45").Capturado Then
                    _IMPORTE_VALES = .Item("45").Cap1
                Else

                    ' A TipoTrabajador whose first character is "S" takes ValesDespensaSp; every
                    ' other type takes ValesDespensaCp. Example: SueldoDiario 300, 15 days and a
                    ' factor of 0.1 give 450.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "S" Then
                        Dim _FACTOR_DESPENSA_SP As Double = gPARAMS02.ValesDespensaSp
                        _IMPORTE_VALES = mTRABAJADOR.SueldoDiario * _DIAS_VALES * _FACTOR_DESPENSA_SP
                    Else
                        Dim _FACTOR_DESPENSA_CP As Double = gPARAMS02.ValesDespensaCp
                        _IMPORTE_VALES = mTRABAJADOR.SueldoDiario * _DIAS_VALES * _FACTOR_DESPENSA_CP
                    End If

                End If

                ' The cap applies to captured amounts too. Example: a captured 7000 against a cap
                ' of 6000 becomes 6000.
                If _IMPORTE_VALES > _MONTO_EX45 Then
                    _IMPORTE_VALES = _MONTO_EX45
                End If
                ' Only a fraction above one half rounds up, so exactly .5 drops. Decimal.Truncate
                ' receives the Double converted to Decimal. Example: 450.5 becomes 450 and 450.51
                ' becomes 451.
                If (_IMPORTE_VALES - Decimal.Truncate(_IMPORTE_VALES)) > 0.5 Then
                    _IMPORTE_VALES = Decimal.Truncate(_IMPORTE_VALES) + 1
                Else
                    _IMPORTE_VALES = Decimal.Truncate(_IMPORTE_VALES)
                End If

                .Item("45").Total = _IMPORTE_VALES
                ' After capping, the amount never exceeds the whole-number cap, and rounding up
                ' cannot pass it. So EX49 equals 45's Total, and the taxable remainder added to
                ' PGR1 is 0.
                Dim _IMPORTE_VALES_GRAVADO As Double = IIf(.Item("45").Total <= _MONTO_EX45, .Item("45").Total, _MONTO_EX45)
                .Item("EX49").Total = _IMPORTE_VALES_GRAVADO
                ' EXEN is a running sum, so the voucher exemption is added to whatever earlier
                ' routines put there.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX49").Total
                .Item("PGR1").Total = .Item("PGR1").Total + (.Item("45").Total - .Item("EX49").Total)
                .Item("49").Exento = _IMPORTE_VALES_GRAVADO
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim() & "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 49Y. A captured concept takes Cap1, Cap2 or Cap3, in that order. An
    ''' uncaptured one takes savings balance 64 when present and otherwise keeps its value. No
    ''' exempt split or taxable sum is touched.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Y")
                If .Capturado Then
                    ' LIQUIDACION 
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else ' liquidacion en automatico
                    ' LIQUIDACION CAJA AHORRO
                    If Not mSALDOS.Item("64") Is Nothing Then
                        .Total = mSALDOS.Item("64").Saldo()
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 49Z only when it is captured, taking Cap1, Cap2 or Cap3, in that order. An
    ''' uncaptured 49Z keeps its earlier value.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Z")
                If .Capturado Then

                    ' LIQUIDACION 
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
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes tax on a projected base. Taxable PGR1 is scaled to DiasProyecta days; at month end,
    ''' the month's accumulated PGR1 plus the current one is used unscaled. The table-113 tariff on
    ''' that base is scaled back to the days of the run, and table 115's CuotaFija, scaled the same
    ''' way, becomes the credit CRED. The net goes to 51 when positive and otherwise to 51A as a
    ''' negative amount, and captured values then override PGR1, IMP1, CRED, 51 and 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim Periodo As CLS_PERIODO = mPERIODO
                Dim Anuales As CLS_COLLECTION_CONCEPTOS = mANUALES


                Dim _DIAS_PROYECCION As Double = gPARAMS02.DiasProyecta

                Dim _SUELDO_OPERATIVO As Double
                ' The base days are DVIG + DVAC + DPEND, so those concepts must already be filled.
                ' Example: PGR1 3000 over 15 days with DiasProyecta 30.4 gives 3000 / 15 × 30.4 =
                ' 6080.
                Dim _DIAS_BASE As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                Dim _DIAS_ACUMULADOS As Double = Anuales.Item("DVIG").AcumuladoMensual + Anuales.Item("DVAC").AcumuladoMensual + Anuales.Item("DPEND").AcumuladoMensual
                Dim _BASE_GRAVADO As Double



                If Periodo.IsMesFin Then
                    _BASE_GRAVADO = Anuales.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total

                Else
                    ' With no base days the base is 0, so the tariff runs on the lowest table row.
                    If _DIAS_BASE > 0 Then
                        _BASE_GRAVADO = .Item("PGR1").Total / _DIAS_BASE * _DIAS_PROYECCION

                    Else
                        _BASE_GRAVADO = 0
                    End If
                End If

                '  --CAPTURADO------------------------
                If .Item("PGR1").Cap1 <> 0 Then

                    ' A nonzero capture replaces PGR1 and is always projected by days, even at
                    ' month end, where the uncaptured path uses the monthly sum instead.
                    .Item("PGR1").Total = .Item("PGR1").Cap1

                    _BASE_GRAVADO = .Item("PGR1").Total / _DIAS_BASE * _DIAS_PROYECCION

                ElseIf .Item("PGR1").Cap2 <> 0 Then

                    .Item("PGR1").Total = .Item("PGR1").Cap2

                    _BASE_GRAVADO = .Item("PGR1").Total / _DIAS_BASE * _DIAS_PROYECCION

                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    _BASE_GRAVADO = .Item("PGR1").Total / _DIAS_BASE * _DIAS_PROYECCION
                End If

                '  ********** Deducción ISPT Cálculo anual ********************************************************************
                Dim _TABLA_IMPUESTOS_113 As CLS_TABLAS_IMPUESTOS
                Dim _TABLA_IMPUESTOS_114 As CLS_TABLAS_IMPUESTOS
                Dim _TABLA_IMPUESTOS_115 As CLS_TABLAS_IMPUESTOS

                _TABLA_IMPUESTOS_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(_BASE_GRAVADO)
                _TABLA_IMPUESTOS_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(_BASE_GRAVADO)
                _TABLA_IMPUESTOS_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(_BASE_GRAVADO)

                Dim _LIMITE_INFERIOR As Double = _TABLA_IMPUESTOS_113.LimiteInferior
                Dim _CUOTA_FIJA1 As Double = _TABLA_IMPUESTOS_113.CuotaFija
                Dim _PORCENTAJE_S_EXEDENTE As Double = _TABLA_IMPUESTOS_113.Excedente / 100
                ' The tariff is (base − LimiteInferior) × Excedente percent + CuotaFija. Example:
                ' base 6080, LimiteInferior 5000, Excedente 10 and CuotaFija 300 give 408, which
                ' scales back to 408 / 30.4 × 15 ≈ 201.32.
                Dim _ISR_CALCULADO As Double = (((_BASE_GRAVADO - _LIMITE_INFERIOR) * _PORCENTAJE_S_EXEDENTE) + _CUOTA_FIJA1)

                .Item("IMP1").Total = (_ISR_CALCULADO / _DIAS_PROYECCION) * _DIAS_BASE

                '***** CAPTURADO
                If .Item("IMP1").Capturado Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If
                End If

                ' SUBS is forced to 0, so only CRED offsets IMP1 in the net below.
                .Item("SUBS").Total = 0

                ' ********    subsidio ********************************************************************
                Dim _CUOTA_FIJA2 As Double = _TABLA_IMPUESTOS_115.CuotaFija
                ' CRED's Cap overrides apply whenever a Cap field is nonzero; they do not check
                ' Capturado.
                .Item("CRED").Total = (_CUOTA_FIJA2 / _DIAS_PROYECCION) * _DIAS_BASE

                '***** CAPTURADO
                If .Item("CRED").Cap1 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf .Item("CRED").Cap2 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf .Item("CRED").Cap3 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap3
                End If


                ' Example: IMP1 201.32 and CRED 150 give 51 = 51.32 and 51A = 0. With CRED 250, 51
                ' becomes 0 and 51A becomes −48.68.
                Dim _ISPT_CREDITO As Double = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                If _ISPT_CREDITO > 0 Then
                    .Item("51").Total = _ISPT_CREDITO
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = _ISPT_CREDITO
                End If

                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                ' Like CRED, 51A takes any nonzero Cap field without checking Capturado.
                If .Item("51A").Cap1 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap1
                ElseIf .Item("51A").Cap2 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap2
                ElseIf .Item("51A").Cap3 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap3
                End If



            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_FIN_ (" & mTRABAJADOR.Clave.Trim() & "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes settlement tax on the month's cumulative base. Unless PGR1 is captured, the base is
    ''' the current PGR1 plus PGR1 already accumulated this month. The table-113 tariff on that
    ''' base, less the IMP1 already accumulated this month, gives IMP1, and table 115's CuotaFija
    ''' less the accumulated CRED gives CRED. A negative net turns all of IMP1 into credit, a
    ''' negative IMP1 is carried in concept 800, and captured values are applied last.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' en esta function proyecta lo calculado hasta el mes, e inserta acumulado ya que en el mes se proyecto y de la proyeccion se obtendra el subsidio
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim Periodo As CLS_PERIODO = mPERIODO
                Dim Anuales As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim _SECUENCIAS_RESTANTES As Integer = Periodo.SecuenciasMes - Periodo.SecuenciaActual + 1

                Dim p_ISPT_MENSUAL As Double
                Dim _ISR_CALCULADO As Double

                '****************************************************************
                '       INICIA EL PROCESO DE CALCULO ISPT GRAVADO ANUAL
                '****************************************************************
                Dim _BASE_GRAVADO As Double

                ' A captured PGR1 uses Cap1 alone as the whole monthly base, with no accumulated
                ' amount added; a Cap1 of 0 gives a base of 0.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1

                    _BASE_GRAVADO = .Item("PGR1").Total
                Else

                    _BASE_GRAVADO = .Item("PGR1").Total + Anuales.Item("PGR1").AcumuladoMensual

                End If

                ' CalculoISPT
                Dim _TABLA_IMPUESTOS_113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(_BASE_GRAVADO)
                Dim _TABLA_IMPUESTOS_114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(_BASE_GRAVADO)
                Dim _TABLA_IMPUESTOS_115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(_BASE_GRAVADO)

                If .Item("IMP1").Capturado Then
                    .Item("IMP1").Total = .Item("IMP1").Cap1
                Else
                    Dim _LIMITE_INFERIOR As Double = _TABLA_IMPUESTOS_113.LimiteInferior
                    Dim _CUOTA_FIJA1 As Double = _TABLA_IMPUESTOS_113.CuotaFija
                    Dim _PORCENTAJE_S_EXEDENTE As Double = _TABLA_IMPUESTOS_113.Excedente / 100

                    ' Example: a base of 9000 (3000 now plus 6000 earlier), LimiteInferior 8000,
                    ' Excedente 15 and CuotaFija 600 give 750. With 400 already accumulated, IMP1
                    ' is 350.
                    _ISR_CALCULADO = (((_BASE_GRAVADO - _LIMITE_INFERIOR) * _PORCENTAJE_S_EXEDENTE) + _CUOTA_FIJA1)
                    .Item("IMP1").Total = _ISR_CALCULADO - Anuales.Item("IMP1").AcumuladoMensual
                End If

                ' ***** subsidio *****

                If .Item("CRED").Capturado Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                Else
                    Dim _CUOTA_FIJA2 As Double = _TABLA_IMPUESTOS_115.CuotaFija

                    ' Example: CuotaFija 200 with 150 accumulated gives CRED 50, so 51 becomes 300
                    ' and 51A stays 0.
                    .Item("CRED").Total = _CUOTA_FIJA2 - Anuales.Item("CRED").AcumuladoMensual
                End If

                Dim _ISPT_CREDITO As Double = .Item("IMP1").Total - (.Item("CRED").Total)

                If _ISPT_CREDITO > 0 Then
                    .Item("51").Total = _ISPT_CREDITO
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = _ISPT_CREDITO
                End If

                '******** PROCESO REGLAMENTO ART. 86
                If .Item("51A").Total <> 0 Then
                    ' When the net is negative, neither 51 nor 51A carries it. Example: IMP1 100
                    ' and CRED 130 give 51A −30; then 51 and 51A become 0 and CRED becomes 100, so
                    ' the two cancel.
                    .Item("51").Total = 0 ' SIN CREDITO AL SALARIO
                    .Item("51A").Total = 0
                    .Item("CRED").Total = .Item("IMP1").Total ' TODO EL SPT SE CONVIERTE EN DE SUBSIDIO
                End If

                '******** SPT NEGTATIVA POR NO REPORTAR EMPRESA PERCEPCION REAL DEL TRABAJADOR
                If .Item("IMP1").Total < 0 Then
                    ' A negative IMP1, meaning the month's accumulated IMP1 exceeds the tariff on
                    ' the cumulative base, is carried as a positive amount in concept 800, and
                    ' both 51 and 51A are zeroed.
                    .Item("800").Total = .Item("IMP1").Total * -1
                    .Item("51").Total = 0 ' SIN CREDITO AL SALARIO
                    .Item("51A").Total = 0
                End If

                ' Captured overrides come in this order, so a captured 51A, which comes later,
                ' wins over a captured 51 and sets 51 to 0.
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado Then
                    .Item("51A").Total = .Item("51A").Cap1
                    .Item("51").Total = 0 ' SIN CREDITO AL SALARIO
                End If

                ' The IMP1 and CRED captures are applied again, so they hold even after the
                ' negative-net step rewrote CRED.
                If .Item("IMP1").Capturado Then
                    .Item("IMP1").Total = .Item("IMP1").Cap1
                End If

                If .Item("CRED").Capturado Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" + mTRABAJADOR.Clave.Trim() + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the voucher deduction, concept 53, from a captured Cap1, or otherwise as a copy of
    ''' concept 45's Total. It must therefore run after p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            If Conceptos.Item("53").Capturado Then
                Conceptos.Item("53").Total = Conceptos.Item("53").Cap1
            Else
                Conceptos.Item("53").Total = Conceptos.Item("45").Total

            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 54B. A captured concept takes Cap1, Cap2 or Cap3, in that order. Otherwise
    ''' it is balance 54 + balance 54A (0 when absent) + twice concept 42's Total, minus 54B already
    ''' accumulated this year. Example: 5000 + 5000 + 2 × 250 − 1000 = 9500. Without balance 54
    ''' nothing changes, even when 54A exists.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' mANUALES is read before anything else, so a missing yearly collection ends the
            ' method in the catch with 54B untouched.
            Dim _DEVOLUCION_AF As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")
                Dim COnceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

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
                        .Total = mSALDOS.Item("54").Saldo() + If(mSALDOS.Item("54A") IsNot Nothing, mSALDOS.Item("54A").Saldo(), 0) + COnceptos.Item("42").Total * 2 - _DEVOLUCION_AF
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO

            Dim _DIAS_FALTAS As Integer = 0
            With Conceptos
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' BUSCAR EN FALTAS CON CLAVE INCAPACIDAD I
                        Dim _FILTRO As String
                        Dim _FECHA_INICIO As Date
                        Dim _FECHA_FIN As Date
                        ' TipoCorteIncapacidades "A" uses the period's cut dates; every other
                        ' value uses the period's own start and end.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            _FECHA_INICIO = Periodo.FechaCorteInicial
                            _FECHA_FIN = Periodo.FechaCorteFinal
                        Else
                            _FECHA_INICIO = Periodo.FechaInicial
                            _FECHA_FIN = Periodo.FechaFinal
                        End If
                        ' A last movement date inside the window moves the start forward. Example:
                        ' in a window running from day 1 to day 15 with the last movement on day
                        ' 10, only days 10 to 15 are counted.
                        If Trabajador.FechaUltimoMov >= _FECHA_INICIO And Trabajador.FechaUltimoMov <= _FECHA_FIN Then
                            _FECHA_INICIO = Trabajador.FechaUltimoMov
                        End If
                        ' The worker key is trimmed before matching, and the bounds go into the
                        ' filter as quoted dd/MM/yyyy strings.
                        _FILTRO = "(cve146='" & Trabajador.Clave.Trim() & "') and " &
                                   "(fha194>='" & Format(_FECHA_INICIO, "dd/MM/yyyy") & "' and " &
                                   "fha194<='" & Format(_FECHA_FIN, "dd/MM/yyyy") & "') and " &
                                   "(tipo ='I')"


                        _DIAS_FALTAS = gdtFALTAS.Select(_FILTRO).Length

                        ' For categories starting with "S", 6 or more incapacity days become 7.
                        ' Example: 6 or 9 days give 7, while 5 stays 5.
                        If Mid(Periodo.Categoria.Trim(), 1, 1) = "S" And _DIAS_FALTAS >= 6 Then
                            _DIAS_FALTAS = 7
                        End If

                        .Item("DINCAP").Cap1 = _DIAS_FALTAS
                        .Item("DINCAP").Total = _DIAS_FALTAS

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes worked days, DVIG. A captured DVIG, or any nonzero Cap1, gives Cap1. Otherwise DVIG
    ''' is DiasTrabajados less DVAC, except under PagoConfianza for a TipoTrabajador other than "SA"
    ''' in a month-end period with at least 15 period days and more than 15 worked days, where it is
    ''' 15 less DVAC. Negative results become 0, and DVAC must already be set.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A nonzero Cap1 is enough even when Capturado is False, and a captured Cap1 of 0
            ' gives 0.
            If Conceptos.Item("DVIG").Cap1 <> 0 Or Conceptos.Item("DVIG").Capturado Then
                Conceptos.Item("DVIG").Total = Conceptos.Item("DVIG").Cap1

            Else
                If gPARAMS02.PagoConfianza Then
                    If Trabajador.TipoTrabajador.Trim() <> "SA" And Periodo.IsMesFin Then

                        ' siempre ausentismos
                        If Periodo.Dias >= 15 And Trabajador.DiasTrabajados > 15 Then
                            ' Example: 16 worked days in a 16-day month-end period with DVAC 3
                            ' gives 15 − 3 = 12. With 15 worked days the other branch applies and
                            ' also gives 12.
                            Conceptos.Item("DVIG").Total = 15 - Conceptos.Item("DVAC").Total
                        Else
                            Conceptos.Item("DVIG").Total = Trabajador.DiasTrabajados - Conceptos.Item("DVAC").Total

                        End If
                    Else

                        ' siempre ausentismos
                        Conceptos.Item("DVIG").Total = Trabajador.DiasTrabajados() - Conceptos.Item("DVAC").Total
                    End If

                Else


                    ' siempre ausentismos
                    Conceptos.Item("DVIG").Total = Trabajador.DiasTrabajados() - Conceptos.Item("DVAC").Total

                End If
            End If

            If Conceptos.Item("DVIG").Total < 0 Then
                Conceptos.Item("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim() & "): " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts absence days, DAUS: rows of types F, I, O, P, R, S and PE between the period's cut
    ''' dates, both inclusive. The count is stored in DAUS and subtracted from DVIG, which is then
    ''' floored at 0. DVIG must already be filled, and running this method twice subtracts the
    ''' absences twice.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO

            '-------------------- A U S E N T I S M O S --------------------------'
            Dim _MES As Integer = CInt(Periodo.FechaCorteFinal.Month.ToString()) - 1
            Dim _ANIO As Integer = Periodo.FechaCorteFinal.Year.ToString()

            If _MES <= 0 Then
                _MES = 12
                _ANIO = _ANIO - 1
            End If
            Dim CORTE_INICIAL As Date = CDate("23/" & _MES & "/" & _ANIO)
            Dim CORTE_FINAL As Date = CDate("22/" & Periodo.FechaCorteFinal.Month.ToString() & "/" & Periodo.FechaCorteFinal.Year.ToString())

            Dim dtAUSENTISMOS As DataTable = Trabajador.GetAusentismos()
            Dim filtroAusentismo As String
            Dim _DIAS_AUSENTISMOS As Integer
            ' Without an absence table the count stays 0, so DAUS is 0 and DVIG is unchanged.
            If dtAUSENTISMOS IsNot Nothing Then
                filtroAusentismo = "(fecha_ausentismo>=#" + Format(Periodo.FechaCorteInicial, "MM/dd/yyyy") + "#) AND " +
                                                           "(fecha_ausentismo<=#" + Format(Periodo.FechaCorteFinal, "MM/dd/yyyy") + "#) AND " +
                                                           "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                _DIAS_AUSENTISMOS = dtAUSENTISMOS.Select(filtroAusentismo).Length
            End If

            Conceptos.Item("DAUS").Total = 0
            Conceptos.Item("DAUS").Total = _DIAS_AUSENTISMOS

            With Conceptos.Item("DVIG")
                ' Example: DVIG 15 and 4 absence rows give 11; DVIG 3 with 4 rows gives 0.
                .Total = .Total - Conceptos.Item("DAUS").Total

                If Conceptos.Item("DVIG").Total < 0 Then
                    Conceptos.Item("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rounds net pay, TOTA = PERC − DEDU, to a whole amount and books the cents difference in
    ''' REDO. REDO is added to DEDU, so PERC − DEDU still equals the rounded TOTA. Example: 1234.56
    ''' gives TOTA 1235 and REDO −0.44, and DEDU drops by 0.44.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim _TOTA As Double

                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                ' Math.Round with no mode rounds halves to the even neighbour. Example: 1234.5
                ' gives 1234, while 1235.5 gives 1236.
                Dim _TOTA_ENTEROS As Double = Round(.Item("TOTA").Total, 0)
                Dim _TOTA_C_DEC As Double = .Item("TOTA").Total - _TOTA_ENTEROS
                _TOTA_C_DEC = Round(_TOTA_C_DEC, 2)
                .Item("REDO").Total = _TOTA_C_DEC
                .Item("TOTA").Total = _TOTA_ENTEROS
                .Item("DEDU").Total = .Item("DEDU").Total + .Item("REDO").Total


            End With


        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the indemnity exemption to EXENTOS_INDEMNIZACION_G_ with the same worker, period
    ''' and concepts, and reports any exception that escapes it in a message box.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the whole settlement for one worker in a fixed order, and each step reads totals
    ''' written by earlier ones. Day counts come first, then earnings and their exempt splits, then
    ''' earnings, exempt and taxable totals. Tax, deductions, provisions and the final totals follow
    ''' only when earnings are positive. LiqPrestamos is passed unchanged, together with the mode
    ''' "F", to fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, LiqPrestamos As Boolean)

        ' The day counts must come first: p_45_ValesDespensa_FIN reads DVIG and DVAC, and the tax
        ' step reads DVIG, DVAC and DPEND.
        Try
            ' - D E D U C C I O N E S -
            '--------------------------------------------------------------------------------------------                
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
            c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' solo incapacidades de maternidad
            c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' - P E R C E P C I O N E S -
            '------------------------------------------------------------------------------
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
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

            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04A_DESPENSA_CONTRATO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' The pending-days pay is added into PGR1 here, before the tax step reads PGR1.
            p_05_DiasPendientesFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_05A_DESC_FESTIVO_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' The settlement overtime routine clears 10, 11 and EX10 before recomputing them, so
            ' it must not run after any step that expects to keep those values.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            P_12A_BONOS_EJECT_2006(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            P_15A_TRANSPORTE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '*****    DC COMPENSACIONES   ****
            p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '*****    DC DE EVENTOS ***
            p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            P_16C_CAMAS_EXTRAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_16D_TURNO_SENCILLO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_17A_DESC_FECT_X_VAC_SDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' When it accrues days, 20A overwrites the DVAC set by c_DVAC_DiasDeVacaciones, and it
            ' must run before p_45_ValesDespensa_FIN reads DVAC.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO, mANUALES)
            p_20B_GRATIF_X_VACACIONES(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23A_SEGURO_DE_VIDA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29A_DIF_DE_SALARIO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' The bonus reads EX30's yearly accumulation from mANUALES, and its taxable excess
            ' goes into PGR2.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_31A_GRATIFICACION_ESPECIAL(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' The indemnity exemption runs after 32, 32A, 32B and 33 have their totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' *****  E X E N T A   ****
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40A_DESPENSA_C_MONTO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Concept 44 runs before 44A because 44 assigns EX44 and 44A adds to it.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)


            ' The voucher amount runs after 20A, so the voucher days include any accrued vacation
            ' days.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_47_REMBOLSO_GAS_MEDI(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_48_INDEM_X_RIESGO_ENFE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            ' *****  R E M B O L S O   N E T O   ****
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' ** PERCEPCIONES
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' *****  E X E N T O S  *****
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The taxable total is built after every earnings routine has added its share.
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Only positive earnings continue. With zero or negative earnings, the tax,
            ' deductions, provisions and final totals are not computed, and those concepts keep
            ' their previous values.
            If mCONCEPTOS.Item("PERC").Total > 0 Then
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
                ' Tax runs after the balances and deductions step and uses the completed PGR1.
                d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' The voucher deduction copies concept 45, which p_45_ValesDespensa_FIN set above.
                d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_53A_CUOTA_SIND_EXTRAORD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_53B_C_SINDICAL_ORDINARIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_53C_CUOTASINDPRODEFUNCION(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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
                ' *****  P r o v i s i o n e s *****
                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' *****  TOTAL TOTALES  *****
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Earnings are summed again here, after the provisions, and deductions are
                ' totalled before the net pay steps.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' Methods of this class that trap their own errors do not reach this handler; it sees
            ' only exceptions that escape a call.
            MessageBox.Show("ProcesarCalculoFiniquito : " + ex.Message)
        End Try
    End Sub

End Class
