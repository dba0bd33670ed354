' Computes one worker's settlement run on top of the inherited payroll formulas. Each formula
' takes either captured values (Capturado, Cap1 to Cap3) or a computed amount, and writes Total,
' Exento and Gravado onto items of one shared concept collection looked up by string key.
' ProcesarCalculoFiniquito drives two passes over that collection. The first runs the R-suffixed
' formulas with SueldoDiario temporarily set to SueldoMensual; the second restores the daily wage,
' runs the ordinary and settlement formulas, and then recomputes tax, deductions and net pay more
' than once. Totals such as PGR1, PGR2, PGR3, EXEN, EX30, EX44 and EX49 are added into by several
' formulas, so the call order decides the results.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports ConsoftLogic
Imports System.Xml.Serialization

''' <summary>
''' Settlement formulas layered on CLS_VALVOVIA. Each formula reads and writes items of the
''' concept collection by key. Totals named PGR1, PGR2, PGR3, EXEN and EX* are accumulated
''' across formulas, so the call order in ProcesarCalculoFiniquito matters.
''' </summary>
Public Class CLS_VALVOVIA_fin
    Inherits CLS_VALVOVIA

    '--------------------------FORMULAS FINIQUITO-----------

    Private OPERACION As String

    ''' <summary>
    ''' Holds the worker's real daily wage while ProcesarCalculoFiniquito has SueldoMensual in
    ''' SueldoDiario for the first pass. It is assigned before that swap and written back before the
    ''' second pass, so every second-pass formula reads the daily figure again.
    ''' </summary>
    Private _Tsueldodiario As Double

    ''' <summary>
    ''' Prices the overtime concepts 10, 11, 17 and 18 and splits each into exempt and taxed parts.
    ''' The exempt ceiling is five times a daily limit times a factor taken from concept 10. The
    ''' limit is UMA_Diario or SalarioMinimoDf, chosen by the concept's Exento_UMA flag. Concepts 17
    ''' and 18 only get what earlier concepts left of that ceiling, so 10, 17 and 18 must be handled
    ''' in this order. Taxed parts are added into PGR1, which is not cleared here. Errors go to a
    ''' message box and are not rethrown.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Only 10, 11 and EX10 are zeroed on entry. Items 17, 18, EX17 and EX18 keep
                    ' their earlier values when their concept is not captured, and EX17 is still
                    ' read below when the ceiling for 18 is worked out.
                    .Item("10").Total = 0
                    .Item("11").Total = 0
                    .Item("EX10").Total = 0

                    Dim FactorHorasExtras As Integer
                    Dim limExento As Double
                    Dim factoresexentos As Double

                    ' The factor is 1 when concept 10's Cap1 is below 9 and 2 otherwise, and it
                    ' scales the ceiling for all three shared concepts. Example: Cap1 of 8 gives a
                    ' factor of 1; Cap1 of 9 or more doubles the ceiling.
                    FactorHorasExtras = IIf(.Item("10").Cap1 < 9, 1, 2)

                    If .Item("10").Capturado Then
                        ' Cap1 and Cap2 are alternatives. When only Cap1 is set, Total is Cap1
                        ' units at twice the hourly rate (daily wage / 8). When only Cap2 is set,
                        ' Cap2 is taken as the amount. With both or neither set, Total stays at
                        ' the zero assigned above. Example: wage 400 and Cap1 of 4 give 400 / 8 *
                        ' 2 * 4 = 400.
                        If ((Not .Item("10").Cap1 = 0) And .Item("10").Cap2 = 0) Then
                            .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1
                        End If

                        If (.Item("10").Cap1 = 0 And Not .Item("10").Cap2 = 0) Then
                            .Item("10").Total = .Item("10").Cap2
                        End If

                        ' IIf evaluates both parameters and returns the chosen one as Object,
                        ' which then converts to Double. Example: a limit of 100 with factor 1
                        ' gives factoresexentos = 100 * 5 * 1 = 500.
                        limExento = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        factoresexentos = (limExento * 5) * FactorHorasExtras

                        ' A worker whose daily wage does not exceed the limit has the whole amount
                        ' exempt, and PGR1 gains nothing from concept 10.
                        If mTRABAJADOR.SueldoDiario <= limExento Then
                            .Item("EX10").Total = .Item("10").Total
                            .Item("10").Exento = .Item("10").Total
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' Above the limit, half the amount is exempt if that half fits under
                            ' the ceiling, and the other half is taxed. If the half does not fit,
                            ' exactly the ceiling is exempt and the rest is taxed. Example: total
                            ' 1200 and ceiling 500 give a half of 600, which is over 500, so
                            ' Exento is 500, Gravado is 700 and PGR1 grows by 700.
                            If (.Item("10").Total / 2) <= factoresexentos Then
                                .Item("EX10").Total = .Item("10").Total / 2
                                .Item("PGR1").Total += (.Item("10").Total / 2)
                                .Item("10").Exento = (.Item("10").Total / 2)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            Else
                                .Item("EX10").Total = factoresexentos
                                .Item("PGR1").Total += (.Item("10").Total - factoresexentos)
                                .Item("10").Exento = factoresexentos
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            End If
                        End If
                    End If

                    ' Concept 11 is priced at three times the hourly rate per Cap1 unit and is
                    ' fully taxed, with the whole amount added to PGR1. Example: wage 400 and Cap1
                    ' of 2 give 50 * 3 * 2 = 300.
                    If .Item("11").Capturado Then
                        .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1
                        .Item("PGR1").Total += (.Item("11").Total)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                    End If

                    ' Concept 17 uses the full daily wage times 2 per Cap1 unit, not the hourly
                    ' rate, or the Cap2 amount. Its exemption follows the same pattern as concept
                    ' 10.
                    If .Item("17").Capturado Then
                        If ((Not .Item("17").Cap1 = 0) And .Item("17").Cap2 = 0) Then
                            .Item("17").Total = (mTRABAJADOR.SueldoDiario) * 2 * .Item("17").Cap1
                        End If
                        If (.Item("17").Cap1 = 0 And Not .Item("17").Cap2 = 0) Then
                            .Item("17").Total = .Item("17").Cap2
                        End If

                        ' The limit and ceiling are rebuilt from concept 17's own Exento_UMA flag,
                        ' while FactorHorasExtras still comes from concept 10.
                        limExento = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        factoresexentos = (limExento * 5) * FactorHorasExtras

                        If mTRABAJADOR.SueldoDiario <= limExento Then
                            .Item("EX17").Total = .Item("17").Total
                            .Item("17").Exento = .Item("17").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' The ceiling is shared with concept 10. Half of 17 is exempt only if
                            ' that half plus EX10 still fits; otherwise 17 gets what remains of
                            ' the ceiling. Example: ceiling 500, EX10 of 300 and a 17 total of 600
                            ' give 300 + 300 > 500, so EX17 is 200 and PGR1 grows by 400.
                            If ((.Item("17").Total / 2) + .Item("EX10").Total) <= factoresexentos Then
                                .Item("EX17").Total = (.Item("17").Total / 2)
                                .Item("PGR1").Total += (.Item("17").Total / 2)
                                .Item("17").Exento = (.Item("17").Total / 2)
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            Else
                                .Item("EX17").Total = factoresexentos - .Item("EX10").Total
                                .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                                .Item("17").Exento = factoresexentos - .Item("EX10").Total
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            End If
                        End If

                    End If

                    ' Concept 18 is priced like 17, and its exemption shares the ceiling with both
                    ' 10 and 17.
                    If .Item("18").Capturado Then
                        If ((Not .Item("18").Cap1 = 0) And .Item("18").Cap2 = 0) Then
                            .Item("18").Total = (mTRABAJADOR.SueldoDiario) * 2 * .Item("18").Cap1
                        End If
                        If (.Item("18").Cap1 = 0 And Not .Item("18").Cap2 = 0) Then
                            .Item("18").Total = .Item("18").Cap2
                        End If

                        limExento = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        factoresexentos = (limExento * 5) * FactorHorasExtras

                        If mTRABAJADOR.SueldoDiario <= limExento Then
                            .Item("EX18").Total = .Item("18").Total
                            .Item("18").Exento = .Item("18").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' Example: ceiling 500, EX10 of 300, EX17 of 200 and an 18 total of
                            ' 100 give 50 + 500 > 500. EX18 becomes 500 - 300 - 200 = 0, and all
                            ' 100 is added to PGR1.
                            If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= factoresexentos Then
                                .Item("EX18").Total = (.Item("18").Total / 2)
                                .Item("PGR1").Total += (.Item("18").Total / 2)
                                .Item("18").Exento = (.Item("18").Total / 2)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            Else
                                .Item("EX18").Total = factoresexentos - .Item("EX10").Total - .Item("EX17").Total
                                .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                                .Item("18").Exento = factoresexentos - .Item("EX10").Total - .Item("EX17").Total
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            End If

                            ' Only in the over-limit branch, a zero or negative EX18 is lifted to
                            ' 0.01. The Exento of item 18 and the amount already added to PGR1
                            ' keep the value from before this adjustment.
                            If .Item("EX18").Total <= 0 Then
                                .Item("EX18").Total = 0.01
                            End If

                        End If

                    End If
                End With
            End With

        Catch ex As Exception
            ' After this message the calculation carries on with whatever totals were written
            ' before the exception.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the vacation amount for concept 20A and seeds concept 21's day count from it. A
    ''' captured 20A uses Cap1 days at the daily wage, or else the Cap2 amount. When 20A is not
    ''' captured, the amount comes either from days accrued since the last anniversary plus the
    ''' stored day balance, or, for settlement key F09, from a factor table indexed by years of
    ''' service. Errors are shown in a message box and swallowed.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mFINIQUITO As CLS_FINIQUITO)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    ' In the captured branch Cap1 (days) wins over Cap2 (amount). Either result is
                    ' fully taxed and added to PGR1.
                    If .Item("20A").Capturado Then
                        If .Item("20A").Cap1 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        ElseIf .Item("20A").Cap2 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap2
                        Else
                            .Item("20A").Total = 0
                        End If
                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    Else

                        Dim DiasAniversario As Integer
                        Dim FechaAniversario As DateTime
                        Dim FactorProporcionVacaciones As Double
                        Dim DiasProporcion As Double
                        Dim ImporteVacaciones As Double
                        Dim PrimaVacacionalVacaciones As Double
                        Dim VacacionesGozo As Double
                        Dim decV As Double

                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                            ' decV is the worker's stored balance of unused days, which is added
                            ' to the days accrued in the current anniversary year.
                            decV = CLS_TRABAJADORc.GetSaldoDiasVacaciones(mTRABAJADOR.Clave.Trim)
                            ' If the leaving date falls before the anniversary that
                            ' fnUltimoAniversario returns, the anniversary one year earlier is
                            ' used, so the count starts from the previous anniversary.
                            FechaAniversario = fnUltimoAniversario(mTRABAJADOR.FechaIngreso)
                            If mTRABAJADOR.FechaBaja < FechaAniversario Then
                                FechaAniversario = DateAdd(DateInterval.Year, -1, FechaAniversario)
                            End If

                            ' Inclusive day count from the anniversary to the leaving date; the +
                            ' 1 counts both ends. Example: anniversary 1 March and leaving 30
                            ' March give 29 + 1 = 30 days.
                            DiasAniversario = DateDiff(DateInterval.Day, FechaAniversario, mTRABAJADOR.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1

                            ' The yearly vacation entitlement is spread over 365 days. Example: an
                            ' entitlement of 12 days and 73 days served give 73 * 12 / 365 = 2.4
                            ' days. A balance of 3 raises that to 5.4 days, paid at the daily
                            ' wage.
                            FactorProporcionVacaciones = mTRABAJADOR.PrestacionVacaciones / 365
                            DiasProporcion = DiasAniversario * FactorProporcionVacaciones

                            VacacionesGozo = DiasProporcion + decV
                            ImporteVacaciones = VacacionesGozo * mTRABAJADOR.SueldoDiario

                            PrimaVacacionalVacaciones = ImporteVacaciones * (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                            ' Cap1 receives the total days, so concept 21 can copy them at the end
                            ' of this method. The amount is fully taxed and added to PGR1.
                            .Item("20A").Cap1 = VacacionesGozo
                            .Item("20A").Total = ImporteVacaciones
                            .Item("PGR1").Total += ImporteVacaciones
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento


                        ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                            Dim anos As Integer
                            ' Counts completed years between the settlement record's own
                            ' FechaIngreso and FechaBaja, including both ends, using integer
                            ' division by 365 with a floor of 1. Example: 800 days give 2 years;
                            ' 200 days give 0, which is raised to 1.
                            anos = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                            anos = anos \ 365
                            anos = Convert.ToInt32(Decimal.Truncate(anos))
                            anos = IIf(anos <= 0, 1, anos)
                            decV = 0

                            ' Days come from VACACIONES_DIF in the first row FactoresDiferentes
                            ' returns for the company and year count. A DBNull value or a Nothing
                            ' table leaves 0 days. This branch adds nothing to PGR1.
                            Dim dtRes As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", anos)

                            If Not (dtRes Is Nothing) Then
                                Dim r As DataRow = dtRes.Rows(0)
                                decV = IIf(Not IsDBNull(r("VACACIONES_DIF")), r("VACACIONES_DIF"), 0)
                            End If


                            .Item("20A").Cap1 = decV
                            .Item("20A").Total = decV * mTRABAJADOR.SueldoDiario
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        End If

                    End If
                    ' If concept 21 has no captured Cap1, it receives 20A's days and is marked
                    ' captured. That sends p_21_PRIMA_VACACIONAL_FIN_ down its captured path. When
                    ' 20A was captured with only a Cap2 amount, the copied Cap1 is 0.
                    If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                        mCONCEPTOS.Item("21").Cap1 = mCONCEPTOS.Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                Catch ex As Exception
                    MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
                End Try
            End With

        End With
    End Function
    ''' <summary>
    ''' Same computation as p_20A_VacacionesProporcion, applied to concepts 20AR and 21R for the
    ''' first pass. The difference is that no branch adds anything to PGR1.
    ''' </summary>
    Public Function p_20A_R_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mFINIQUITO As CLS_FINIQUITO)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    If .Item("20AR").Capturado Then
                        If .Item("20AR").Cap1 <> 0 Then
                            .Item("20AR").Total = .Item("20AR").Cap1 * mTRABAJADOR.SueldoDiario
                        ElseIf .Item("20AR").Cap2 <> 0 Then
                            .Item("20AR").Total = .Item("20AR").Cap2
                        Else
                            .Item("20AR").Total = 0
                        End If
                        .Item("20AR").Exento = 0
                        .Item("20AR").Gravado = .Item("20AR").Total - .Item("20AR").Exento
                    Else
                        Dim DiasAniversario As Integer
                        Dim FechaAniversario As DateTime
                        Dim FactorProporcionVacaciones As Double
                        Dim DiasProporcion As Double
                        Dim ImporteVacaciones As Double
                        Dim PrimaVacacionalVacaciones As Double
                        Dim VacacionesGozo As Double
                        Dim decV As Double

                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                            decV = CLS_TRABAJADORc.GetSaldoDiasVacaciones(mTRABAJADOR.Clave.Trim)
                            FechaAniversario = fnUltimoAniversario(mTRABAJADOR.FechaIngreso)
                            If mTRABAJADOR.FechaBaja < FechaAniversario Then
                                FechaAniversario = DateAdd(DateInterval.Year, -1, FechaAniversario)
                            End If

                            ' Same inclusive count as in p_20A_VacacionesProporcion, but in the
                            ' first pass SueldoDiario holds the monthly wage, so the amount below
                            ' is priced at that figure.
                            DiasAniversario = DateDiff(DateInterval.Day, FechaAniversario, mTRABAJADOR.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1


                            FactorProporcionVacaciones = mTRABAJADOR.PrestacionVacaciones / 365
                            DiasProporcion = DiasAniversario * FactorProporcionVacaciones


                            VacacionesGozo = DiasProporcion + decV
                            ImporteVacaciones = VacacionesGozo * mTRABAJADOR.SueldoDiario




                            PrimaVacacionalVacaciones = ImporteVacaciones * (mTRABAJADOR.PrestacionPrimaVacacional / 100)


                            .Item("20AR").Cap1 = VacacionesGozo
                            .Item("20AR").Total = ImporteVacaciones
                            .Item("20AR").Exento = 0
                            .Item("20AR").Gravado = .Item("20AR").Total - .Item("20AR").Exento


                        ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                            Dim anos As Integer
                            ' Years of service for the F09 branch: inclusive days divided by 365
                            ' with integer division, never below 1.
                            anos = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                            anos = anos \ 365
                            anos = Convert.ToInt32(Decimal.Truncate(anos))
                            anos = IIf(anos <= 0, 1, anos)
                            decV = 0

                            Dim dtRes As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", anos)

                            If Not (dtRes Is Nothing) Then
                                Dim r As DataRow = dtRes.Rows(0)
                                decV = IIf(Not IsDBNull(r("VACACIONES_DIF")), r("VACACIONES_DIF"), 0)
                            End If

                            .Item("20AR").Cap1 = decV
                            .Item("20AR").Total = decV * mTRABAJADOR.SueldoDiario
                            .Item("20AR").Exento = 0
                            .Item("20AR").Gravado = .Item("20AR").Total - .Item("20AR").Exento

                        End If

                    End If
                    ' Seeds 21R from 20AR in the same way 21 is seeded from 20A, so
                    ' p_20A_R_VacacionesProporcion has to run before the first-pass formula for
                    ' concept 21.
                    If mCONCEPTOS.Item("21R").Cap1 = 0 And mCONCEPTOS.Item("21R").Capturado = False Then
                        mCONCEPTOS.Item("21R").Cap1 = mCONCEPTOS.Item("20AR").Cap1
                        mCONCEPTOS.Item("21R").Capturado = True
                    End If
                Catch ex As Exception
                    MessageBox.Show("p_20A_R_VacacionesProporcion : " & ex.Message)
                End Try
            End With

        End With
    End Function


    ''' <summary>
    ''' Chooses between the captured and the proportional formula for concept 21. When 21 is
    ''' captured, Cap2 is first overwritten with the worker's f_pvaca value. Because
    ''' p_20A_VacacionesProporcion marks 21 captured whenever it was uncaptured with a Cap1 of 0,
    ''' the usual settlement order lands in the captured branch.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES

                            If mCONCEPTOS.Item("21").Capturado Then
                                mCONCEPTOS.Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            Else
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 30 in one of three ways: from captured values; pro rata from
    ''' PrestacionAguinaldo days per 365 over the days in the leaving year minus certain absences;
    ''' or, for key F09, from a factor table. It then sets the exempt part to at most 30 times
    ''' GetSalarioMinimo_, less the EX30 already exempt this year. The taxed part is added to PGR2.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mTRABAJADOR
                With mCONCEPTOS


                    ' In the captured branch Cap1 is taken directly as an amount, not as days,
                    ' which differs from 20A and 32.
                    If .Item("30").Capturado Then
                        If .Item("30").Cap1 <> 0 Then
                            .Item("30").Total = .Item("30").Cap1
                        ElseIf .Item("30").Cap2 <> 0 Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0
                        End If

                    Else
                        Dim FechaInicioProcesoCalculo As Date
                        Dim DiasFaltaI As Integer

                        Dim FactorProporcinAguinaldo As Double
                        Dim DiasProporcionAguinaldo As Double
                        Dim ImporteProporcionAguinaldo As Double
                        Dim Proporcion As Integer

                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                            ' The count starts on 1 January of the leaving date's year, not
                            ' the period's year. "01/01" parses the same in any day/month
                            ' order.
                            FechaInicioProcesoCalculo = CDate("01/01/" & mTRABAJADOR.FechaBaja.Year.ToString)

                            ' A worker who joined during the leaving year is counted from the
                            ' start date instead of 1 January.
                            If mTRABAJADOR.FechaIngreso >= FechaInicioProcesoCalculo Then
                                FechaInicioProcesoCalculo = mTRABAJADOR.FechaIngreso
                            End If
                            '------Faltas Injustificadas----
                            Dim dtFaltas As DataTable = mTRABAJADOR.GetAusentismos
                            Dim DiasAusentes As Integer
                            If Not (dtFaltas Is Nothing) Then
                                ' Counts one per row the absences dated inside the window whose
                                ' type is F, P, X or S. The dates are written as MM/dd/yyyy
                                ' between # marks, the literal form that DataTable.Select expects.
                                ' With no table, DiasAusentes stays at 0.
                                Dim sFilter As String = "(fecha_ausentismo>=#" & Format(FechaInicioProcesoCalculo, "MM/dd/yyyy") & "#) AND " & _
                                                        "(fecha_ausentismo<=#" & Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                                        "(tipo_ausentismo IN ('F','P','X','S'))"
                                DiasAusentes = dtFaltas.Select(sFilter).Length
                            End If


                            ' Days from the window start to the leaving date, minus counted
                            ' absences, plus one so both ends count. If the leaving date is before
                            ' the window start, the count is set to 0. Example: window from 1
                            ' January, leaving 31 March of a non-leap year, and 4 absences give 89
                            ' - 4 + 1 = 86.
                            DiasFaltaI = DateDiff(DateInterval.Day, FechaInicioProcesoCalculo, mTRABAJADOR.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                            DiasFaltaI -= DiasAusentes

                            If mTRABAJADOR.FechaBaja >= FechaInicioProcesoCalculo Then

                                DiasFaltaI = DiasFaltaI + 1
                            Else
                                DiasFaltaI = 0
                            End If

                            ' Example: 15 bonus days a year over 86 days gives 86 * 15 / 365 ≈
                            ' 3.53 days. That fraction is stored in Cap1 and multiplied by the
                            ' daily wage. Proporcion is an Integer, but it only holds the whole
                            ' day count.
                            FactorProporcinAguinaldo = mTRABAJADOR.PrestacionAguinaldo / 365
                            Proporcion = DiasFaltaI
                            DiasProporcionAguinaldo = FactorProporcinAguinaldo * Proporcion

                            ImporteProporcionAguinaldo = DiasProporcionAguinaldo * mTRABAJADOR.SueldoDiario

                            .Item("30").Cap1 = (FactorProporcinAguinaldo * Proporcion)
                            .Item("30").Total = ImporteProporcionAguinaldo
                        Else

                            Dim anos As Integer
                            ' Completed years for key F09, computed the same way as in the
                            ' vacation methods, with a floor of 1.
                            anos = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                            anos = anos \ 365
                            anos = Convert.ToInt32(Decimal.Truncate(anos))
                            anos = IIf(anos <= 0, 1, anos)
                            Proporcion = 0

                            Dim dtRes As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", anos)

                            If Not (dtRes Is Nothing) Then
                                Dim r As DataRow = dtRes.Rows(0)
                                ' AGUINALDO_DIF is stored in the Integer Proporcion, so a
                                ' fractional factor becomes a whole number of days before it is
                                ' multiplied by the wage.
                                Proporcion = IIf(Not IsDBNull(r("AGUINALDO_DIF")), r("AGUINALDO_DIF"), 0)
                            End If

                            .Item("30").Cap1 = Proporcion
                            .Item("30").Total = Proporcion * mTRABAJADOR.SueldoDiario

                        End If

                    End If

                    ' The exempt cap is 30 times GetSalarioMinimo_, less the EX30 accumulated this
                    ' year, and never below 0. Example: a minimum of 200 gives 6000. With 5000
                    ' already exempt the cap is 1000, so a bonus of 3000 splits into 1000 exempt
                    ' and 2000 added to PGR2.
                    Dim SalarioMinimo As Double = CType(GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30, Double)
                    SalarioMinimo = SalarioMinimo - mANUALES.Item("EX30").AcumuladoAnual
                    SalarioMinimo = IIf(SalarioMinimo < 0, 0, SalarioMinimo)
                    If .Item("30").Total > SalarioMinimo Then
                        .Item("EX30").Total = SalarioMinimo
                        .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                        .Item("30").Exento = SalarioMinimo
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    Else
                        ' Under the cap the whole amount is exempt, and the PGR2 addition on the
                        ' next line is 0.
                        .Item("EX30").Total = .Item("30").Total
                        .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same computation as p_30_AguinaldoProporcion, applied to concept 30R for the first pass. It
    ''' writes the shared EX30 item and adds to PGR2 just as the second-pass version does, so PGR2
    ''' receives additions from both passes. The second-pass call then reassigns EX30.
    ''' </summary>
    Public Function p_30_R_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mTRABAJADOR
                With mCONCEPTOS


                    If .Item("30R").Capturado Then
                        If .Item("30R").Cap1 <> 0 Then
                            .Item("30R").Total = .Item("30R").Cap1
                        ElseIf .Item("30R").Cap2 <> 0 Then
                            .Item("30R").Total = .Item("30R").Cap2
                        Else
                            .Item("30R").Total = 0
                        End If

                    Else
                        Dim FechaInicioProcesoCalculo As Date
                        Dim DiasFaltaI As Integer

                        Dim FactorProporcinAguinaldo As Double
                        Dim DiasProporcionAguinaldo As Double
                        Dim ImporteProporcionAguinaldo As Double
                        Dim Proporcion As Integer

                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then


                            FechaInicioProcesoCalculo = CDate("01/01/" & mTRABAJADOR.FechaBaja.Year.ToString)

                            If mTRABAJADOR.FechaIngreso >= FechaInicioProcesoCalculo Then
                                FechaInicioProcesoCalculo = mTRABAJADOR.FechaIngreso
                            End If
                            '------Faltas Injustificadas----
                            Dim dtFaltas As DataTable = mTRABAJADOR.GetAusentismos
                            Dim DiasAusentes As Integer
                            If Not (dtFaltas Is Nothing) Then
                                Dim sFilter As String = "(fecha_ausentismo>=#" & Format(FechaInicioProcesoCalculo, "MM/dd/yyyy") & "#) AND " & _
                                                        "(fecha_ausentismo<=#" & Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                                        "(tipo_ausentismo IN ('F','P','X','S'))"
                                DiasAusentes = dtFaltas.Select(sFilter).Length
                            End If


                            DiasFaltaI = DateDiff(DateInterval.Day, FechaInicioProcesoCalculo, mTRABAJADOR.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                            DiasFaltaI -= DiasAusentes

                            If mTRABAJADOR.FechaBaja >= FechaInicioProcesoCalculo Then
                                DiasFaltaI = DiasFaltaI + 1
                            Else
                                DiasFaltaI = 0
                            End If

                            FactorProporcinAguinaldo = mTRABAJADOR.PrestacionAguinaldo / 365

                            Proporcion = DiasFaltaI
                            DiasProporcionAguinaldo = FactorProporcinAguinaldo * Proporcion
                            ImporteProporcionAguinaldo = DiasProporcionAguinaldo * mTRABAJADOR.SueldoDiario


                            .Item("30R").Cap1 = FactorProporcinAguinaldo * Proporcion
                            .Item("30R").Total = ImporteProporcionAguinaldo
                        Else

                            Dim anos As Integer
                            anos = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                            anos = anos \ 365
                            anos = Convert.ToInt32(Decimal.Truncate(anos))
                            anos = IIf(anos <= 0, 1, anos)
                            Proporcion = 0

                            Dim dtRes As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", anos)

                            If Not (dtRes Is Nothing) Then
                                Dim r As DataRow = dtRes.Rows(0)

                                Proporcion = IIf(Not IsDBNull(r("AGUINALDO_DIF")), r("AGUINALDO_DIF"), 0)

                            End If

                            .Item("30R").Cap1 = Proporcion
                            .Item("30R").Total = Proporcion * mTRABAJADOR.SueldoDiario

                        End If

                    End If

                    ' The cap subtracts only the annual EX30 accumulation, not the EX30 total
                    ' assigned in this run.
                    Dim SalarioMinimo As Double = CType(GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30, Double)
                    SalarioMinimo = SalarioMinimo - mANUALES.Item("EX30").AcumuladoAnual
                    SalarioMinimo = IIf(SalarioMinimo < 0, 0, SalarioMinimo)
                    If .Item("30R").Total > SalarioMinimo Then
                        .Item("EX30").Total = SalarioMinimo
                        .Item("PGR2").Total += (.Item("30R").Total - .Item("EX30").Total)
                        .Item("30R").Exento = SalarioMinimo
                        .Item("30R").Gravado = .Item("30R").Total - .Item("30R").Exento
                    Else
                        .Item("EX30").Total = .Item("30R").Total
                        .Item("PGR2").Total += (.Item("30R").Total - .Item("EX30").Total)
                        .Item("30R").Exento = .Item("30R").Total
                        .Item("30R").Gravado = .Item("30R").Total - .Item("30R").Exento
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_R_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 32 from captured values or from the settlement record. Outside key F05, a
    ''' captured Cap1 is days at the daily wage, and Cap2 or Cap3 is a fixed amount. Without a
    ''' capture, the first nonzero of AntiguedadMonto, IndemnizacionMeses (times 30 days),
    ''' IndeminizacionDias or AntiguedadDias sets Cap1 and Total. Under F05 the capture flag is
    ''' ignored and Cap3 replaces the daily wage. Exento, Gravado and the PGR totals are not
    ''' touched.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            With mCONCEPTOS.Item("32")

                If .Capturado = True And Not mFINIQUITO.ClaveFiniquito = "F05" Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0

                    End If
                ElseIf Not mFINIQUITO.ClaveFiniquito = "F05" Then
                    ' Example: IndemnizacionMeses of 3 and a daily wage of 500 give Cap1 = 90 days
                    ' and Total = 45000. When all four record values are 0, Cap1 and Total keep
                    ' the values they had.
                    If Not mFINIQUITO.AntiguedadMonto = 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf Not mFINIQUITO.IndemnizacionMeses = 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = ((mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario)
                    ElseIf Not mFINIQUITO.IndeminizacionDias = 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = ((mFINIQUITO.IndeminizacionDias) * mTRABAJADOR.SueldoDiario)
                    ElseIf Not mFINIQUITO.AntiguedadDias = 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = ((mFINIQUITO.AntiguedadDias) * mTRABAJADOR.SueldoDiario)
                    End If

                ElseIf mFINIQUITO.ClaveFiniquito = "F05" Then
                    ' For F05, Cap3 acts as the daily rate in every branch, including the
                    ' conversion of AntiguedadMonto into Cap1 days.
                    If Not mFINIQUITO.AntiguedadMonto = 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf Not mFINIQUITO.IndemnizacionMeses = 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = ((mFINIQUITO.IndemnizacionMeses * 30) * .Cap3)
                    ElseIf Not mFINIQUITO.IndeminizacionDias = 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = ((mFINIQUITO.IndeminizacionDias) * .Cap3)
                    ElseIf Not mFINIQUITO.AntiguedadDias = 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = ((mFINIQUITO.AntiguedadDias) * .Cap3)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 32A from captured values, or from the record's AntiguedadDias per year
    ''' times the worker's Antiguedad. The whole amount is taxed and added to PGR3.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim SalarioMinimo As Double = CType(GetSalarioMinimo_(mTRABAJADOR, mPERIODO), Double)
                If (CType(mCONCEPTOS.Item("32A").Capturado, Boolean) = True) Then
                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If
                Else
                    ' The expression (AntiguedadDias / 365) * (Antiguedad * 365) reduces to
                    ' AntiguedadDias * Antiguedad. Example: 20 days and an Antiguedad of 3 give 60
                    ' days, and Total is 60 times the daily wage.
                    mCONCEPTOS.Item("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365 * (mTRABAJADOR.Antiguedad * 365))
                    mCONCEPTOS.Item("32A").Total = ((mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)))
                End If
                ' PGR3 grows by the amount whether it was captured or computed.
                .Item("PGR3").Total += .Item("32A").Total

                mCONCEPTOS.Item("32A").Exento = 0

                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 32B changes anything: Cap1 becomes Total. Otherwise Total is left as found,
    ''' and no exempt split or PGR addition is made.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If (CType(mCONCEPTOS.Item("32B").Capturado, Boolean) = True) Then

                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 33 with the daily wage capped at twice GetSalarioMinimo_. A captured Cap1
    ''' counts days at the capped rate, and Cap2 is a fixed amount. Without a capture, Cap1 becomes
    ''' the record's PrimaAntiguedad and Total is rate times PrimaAntiguedad times Antiguedad.
    ''' Example: minimum 200 and wage 600 cap the rate at 400, so 12 days and an Antiguedad of 5
    ''' give 24000. No exempt split is made here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim SalarioMinimo As Double = CType(GetSalarioMinimo_(mTRABAJADOR, mPERIODO), Double)

            If CType(mCONCEPTOS.Item("33").Capturado, Boolean) = True Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    If CType(mTRABAJADOR.SueldoDiario, Double) > (SalarioMinimo * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (SalarioMinimo * 2)

                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario

                    End If

                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2

                Else
                    mCONCEPTOS.Item("33").Total = 0

                End If
            Else
                If mTRABAJADOR.SueldoDiario > (SalarioMinimo * 2) Then
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = (CType((SalarioMinimo * 2), Double) * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 44 from the first nonzero captured Cap, or else from saldo 54 plus concept
    ''' 42's Total. Exento follows Total in both branches. EX44 is assigned here and only added to
    ''' by p_44A_LiquidacionFondoAhorroEmpresa, so this method must run first, and p_42_FondoAhorro
    ''' must run before both.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado = True Then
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
                    ' When saldo 54 is missing, Total and Exento keep their prior values, and
                    ' concept 42's Total is still added to them.
                    If Not (mSALDOS.Item("54") Is Nothing) Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If

                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_44_LiquidacionFondoAhorroTrabajador for concept 44A and saldo 54A, adding concept
    ''' 42's Total again. EX44 is incremented rather than assigned, so it ends as the sum of both
    ''' exempt parts.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado = True Then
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
                    If Not (mSALDOS.Item("54A") Is Nothing) Then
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
    ''' Computes concept 45 from captured Cap1, or from days in force this month and the previous
    ''' one times the daily wage times a factor. The amount is capped at 30 times the rounded
    ''' minimum wage and rounded to a whole unit. The exempt part goes into EX49 and is added to
    ''' EXEN, and any excess is added to PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS

                    Try
                        Dim decDiasVigentes As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        decDiasVigentes += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        ' The day total is converted to an Int32, so a fractional day count
                        ' becomes a whole number before pricing; the nonzero check below still
                        ' uses the unconverted value.
                        Dim DiasFaltaI As Int32 = decDiasVigentes


                        ' Example: a minimum of 207.44 gives 6223.2, which Math.Round turns into
                        ' 6223.
                        Dim SalarioMinimo As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30
                        SalarioMinimo = System.Math.Round(SalarioMinimo, 0)

                        Dim ImporteValeDespensa As Double = 0
                        Dim ImporteAuxiliar As Double
                        Dim FactorDescuentoDespensa As Double

                        .Item("45").Total = 0

                        If .Item("45").Capturado Then
                            ImporteValeDespensa = .Item("45").Cap1
                        ElseIf decDiasVigentes <> 0 Then
                            ' A TipoTrabajador that starts with S uses ValesDespensaSp; any other
                            ' uses ValesDespensaCp. Example: wage 300, 30 days and a factor of 0.1
                            ' give 900.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                FactorDescuentoDespensa = gPARAMS02.ValesDespensaSp
                                ImporteValeDespensa = mTRABAJADOR.SueldoDiario * DiasFaltaI * FactorDescuentoDespensa
                            Else
                                FactorDescuentoDespensa = gPARAMS02.ValesDespensaCp
                                ImporteValeDespensa = mTRABAJADOR.SueldoDiario * DiasFaltaI * FactorDescuentoDespensa
                            End If
                        End If

                        If ImporteValeDespensa <> 0 Then

                            If ImporteValeDespensa > SalarioMinimo Then
                                ImporteValeDespensa = SalarioMinimo
                            End If

                            ' Rounds up only when the fraction is above one half, so 900.6 becomes
                            ' 901 and 900.5 becomes 900.
                            If (ImporteValeDespensa - Decimal.Truncate(CDec(ImporteValeDespensa))) > 0.5 Then
                                ImporteValeDespensa = Decimal.Truncate(CDec(ImporteValeDespensa)) + 1
                            Else
                                ImporteValeDespensa = Decimal.Truncate(CDec(ImporteValeDespensa))
                            End If

                            .Item("45").Total = ImporteValeDespensa
                            ' Total is at most the whole-number cap by this point, so
                            ' ImporteAuxiliar equals Total, the whole amount is exempt, and PGR1
                            ' gains 0.
                            ImporteAuxiliar = IIf(.Item("45").Total <= SalarioMinimo, .Item("45").Total, SalarioMinimo)

                            .Item("EX49").Total = ImporteAuxiliar
                            ' EXEN accumulates across formulas, while EX49 is assigned.
                            .Item("EXEN").Total += .Item("EX49").Total
                            .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)

                            .Item("45").Exento = ImporteAuxiliar
                            .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
                        End If

                    Catch ex As Exception
                        MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
                    End Try
                End With
            End With
        End With
    End Function

    ''' <summary>
    ''' Computes concept 49Y from the first nonzero captured Cap, or else from saldo 64's balance.
    ''' If saldo 64 is missing, Total is left as found. No exempt split is made.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Y")
                If .Capturado = True Then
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
                    If Not mSALDOS.Item("64") Is Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only captured values change concept 49Z; otherwise its Total is left as found.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Z")
                If .Capturado = True Then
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
    ''' Computes the month's tax for the settlement, and derived classes can override it. The base
    ''' is PGR1 from this run plus the PGR1 accumulated this month, or the captured PGR1 Cap1 alone.
    ''' Tax comes from the row GetTablaImpuestos113 returns and subsidy from the row
    ''' GetTablaImpuestos115 returns, each reduced by what was accumulated this month. A positive
    ''' net goes to 51; otherwise both 51 and 51A end at 0 unless captured.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        'CALCULO IMPUESTO DEL MES
                        Dim LimiteInferior As Double
                        Dim CuotaFija As Double
                        Dim FactorExcedente As Double

                        Dim BaseImpuesto As Double
                        Dim Excedente As Double
                        Dim ImporteExcedente As Double
                        Dim SumaCuotaFija As Double
                        Dim subsidio As Double
                        Dim MesesAcumular As Integer = .SecuenciasMes - .SecuenciaActual + 1

                        ' A captured PGR1 replaces the base and also overwrites PGR1's own Total,
                        ' so later readers see the captured figure.
                        If mCONCEPTOS.Item("PGR1").Capturado Then
                            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                            BaseImpuesto = mCONCEPTOS.Item("PGR1").Total
                        Else
                            '&& -- para todos los conceptos --
                            BaseImpuesto = mCONCEPTOS.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                        End If

                        Dim TablaImpuestos As CLS_TABLAS_IMPUESTOS
                        Dim TablaImpuestosSubsidio As CLS_TABLAS_IMPUESTOS
                        TablaImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseImpuesto)
                        CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseImpuesto)
                        'Obtener tabla con subsidio para el empleo que tengo vigente
                        TablaImpuestosSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseImpuesto)

                        If mCONCEPTOS.Item("IMP1").Capturado Then
                            mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1

                        Else
                            ' Tax is (base - LimiteInferior) * Excedente% + CuotaFija, less IMP1
                            ' already accumulated. Example: base 10000, lower limit 8000, rate 20
                            ' and fixed fee 1000 give 400 + 1000 = 1400 before the subtraction.
                            LimiteInferior = TablaImpuestos.LimiteInferior
                            CuotaFija = TablaImpuestos.CuotaFija
                            Excedente = TablaImpuestos.Excedente / 100
                            FactorExcedente = Excedente
                            ImporteExcedente = (BaseImpuesto - LimiteInferior) * Excedente
                            SumaCuotaFija = ImporteExcedente + CuotaFija
                            mCONCEPTOS.Item("IMP1").Total = SumaCuotaFija - mANUALES.Item("IMP1").AcumuladoMensual
                        End If

                        If mCONCEPTOS.Item("CRED").Capturado Then
                            mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1

                        Else
                            ' The subsidy is the CuotaFija of the row chosen for the same base,
                            ' less CRED already accumulated this month.
                            subsidio = TablaImpuestosSubsidio.CuotaFija
                            mCONCEPTOS.Item("CRED").Total = subsidio - mANUALES.Item("CRED").AcumuladoMensual
                        End If

                        ' Example: IMP1 of 1400 and CRED of 200 put 1200 in 51. If CRED is larger,
                        ' the negative amount is stored in 51A and then cleared by the check
                        ' below, so neither concept keeps it.
                        Dim ISPTProyecta As Double = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total


                        mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Total
                        mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Total

                        If ISPTProyecta > 0 Then
                            mCONCEPTOS.Item("51").Total = ISPTProyecta
                            mCONCEPTOS.Item("51A").Total = 0
                        Else
                            mCONCEPTOS.Item("51").Total = 0
                            mCONCEPTOS.Item("51A").Total = ISPTProyecta
                        End If

                        If mCONCEPTOS.Item("51A").Total <> 0 Then
                            mCONCEPTOS.Item("51").Total = 0
                            mCONCEPTOS.Item("51A").Total = 0
                        End If

                        ' Captured 51 or 51A values override the computed pair. Because 51A is
                        ' checked last, it wins when both are captured and 51 ends at 0.
                        If mCONCEPTOS.Item("51").Capturado = True Then
                            mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                            mCONCEPTOS.Item("51A").Total = 0
                        End If

                        If mCONCEPTOS.Item("51A").Capturado = True Then
                            mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                            mCONCEPTOS.Item("51").Total = 0
                        End If


                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Deduction 53 takes its captured Cap1, or else the Total of concept 45, so it must run after
    ''' p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("53")
                If .Capturado = True Then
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
    ''' Computes 54B from the first nonzero captured Cap. Otherwise, when saldo 54 exists, it is
    ''' saldo 54 plus saldo 54A (0 if missing) plus twice concept 42, minus the 54B accumulated this
    ''' year. Example: 5000 + 5000 + 2 * 300 - 1000 = 9600. Without saldo 54, Total stays as found.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim Acumulado As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0

                    End If
                ElseIf Not mSALDOS.Item("54") Is Nothing Then
                    .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") Is Nothing, 0, mSALDOS.Item("54A").Saldo) + (mCONCEPTOS.Item("42").Total * 2) - Acumulado
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only a captured 99 sets its Total, from Cap1; otherwise the existing Total is kept.
            With mCONCEPTOS.Item("99")
                If .Capturado = True Then
                    .Total = .Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function
    '---------------------------------------CALCULOS CONCEPTOS CALCULADOS
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Sets DVIG from captured Cap1, or from DiasTrabajados minus DVAC. With PagoConfianza on,
        ' a month-end period of at least 15 days for a worker whose type is not SA and who worked
        ' over 15 days gives 15 minus DVAC. Example: 20 days worked and 2 vacation days give 13.
        ' Negative results are raised to 0.
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("DVIG").Capturado Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1

                    Else
                        If gPARAMS02.PagoConfianza Then

                            If Not mTRABAJADOR.TipoTrabajador.Trim = "SA" And mPERIODO.IsMesFin Then
                                If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                    .Item("DVIG").Total = 15 - .Item("DVAC").Total
                                Else
                                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                                End If
                            Else
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                        End If

                    End If

                    If .Item("DVIG").Total < 0 Then
                        .Item("DVIG").Total = 0
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim FechaInicio As Date
                        Dim FechaFin As Date
                        ' January's previous month wraps to December of the prior year, so the
                        ' 23rd-to-22nd dates stay valid.
                        Dim auxMes As Integer = CInt(.FechaCorteFinal.Month.ToString) - 1
                        Dim auxAño As Integer = CInt(.FechaCorteFinal.Year.ToString)

                        If auxMes <= 0 Then
                            auxMes = 12
                            auxAño = auxAño - 1
                        End If

                        FechaInicio = New Date(auxAño, auxMes, 23)
                        FechaFin = New Date(.FechaCorteFinal.Year, .FechaCorteFinal.Month, 22)
                        Dim DiasAusentismos As Integer


                        Dim dtFalt As DataTable = mTRABAJADOR.GetAusentismos
                        If Not (dtFalt Is Nothing) Then
                            ' Counts one per row the absences of types F, I, O, P, R, S and PE
                            ' between the period's FechaCorteInicial and FechaCorteFinal, using
                            ' the MM/dd/yyyy literals that DataTable.Select expects.
                            Dim sFilter As String = "(fecha_ausentismo>=#" & Format(.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                                                    "(fecha_ausentismo<=#" & Format(.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                                                    "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                            DiasAusentismos = dtFalt.Select(sFilter).Length
                        End If
                        mCONCEPTOS.Item("DAUS").Total = 0
                        mCONCEPTOS.Item("DAUS").Total = DiasAusentismos
                        ' DAUS is assigned, but DVIG is reduced by it, so each call subtracts
                        ' again. DVIG is floored at 0 afterwards.
                        With mCONCEPTOS.Item("DVIG")
                            .Total -= CType(mCONCEPTOS.Item("DAUS").Total, Double)

                            If mCONCEPTOS.Item("DVIG").Total < 0 Then
                                mCONCEPTOS.Item("DVIG").Total = 0
                            End If

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Net pay is PERC minus DEDU, rounded to whole units with Math.Round (ties go to
                ' the even number). The rounding difference is stored in REDO and added to DEDU,
                ' so PERC - DEDU equals the rounded TOTA. Example: 1234.56 - 200 = 1034.56 gives
                ' TOTA 1035, REDO -0.44 and DEDU 199.56.
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                Dim auxTotal, auxREDO As Double
                auxTotal = System.Math.Round(.Item("TOTA").Total, 0)


                auxREDO = .Item("TOTA").Total - auxTotal
                auxREDO = System.Math.Round(auxREDO, 2)
                .Item("REDO").Total = auxREDO

                .Item("TOTA").Total = auxTotal
                .Item("DEDU").Total += .Item("REDO").Total


            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function


    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Delegates the exempt split for the indemnity concepts to EXENTOS_INDEMNIZACION_G_
            ' and reports any exception in a message box.
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function


    Public Function c_AEBE_APOYO_BECAS_ESTUDIO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("AEBE").Capturado Then
                    .Item("AEBE").Total = .Item("AEBE").Cap1
                Else
                    ' Takes the first-pass net amounts (TOTAR plus CHEQR) minus the second-pass
                    ' ones (TOTA plus CHEQ), unless captured. Example: 12000 + 0 - (9000 + 500) =
                    ' 2500. It therefore needs both passes' totals to be final.
                    .Item("AEBE").Total = (.Item("TOTAR").Total + .Item("CHEQR").Total) - (.Item("TOTA").Total + .Item("CHEQ").Total)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_AEBE_APOYO_BECAS_ESTUDIO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the whole settlement on one set of collections. The first pass runs the R formulas at
    ''' the monthly wage. The second pass restores the daily wage and runs the ordinary and
    ''' settlement formulas, the exempt and taxed totals, tax, deductions and net pay, then rebuilds
    ''' totals and tax a second time. Order matters throughout because formulas read totals that
    ''' earlier ones wrote or accumulated. Unlike the formulas, this method rethrows after showing
    ''' the message.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mFINIQUITO As CALCULO.FINIQUITOS.CLS_FINIQUITO,
                                        ByVal LiqPrestamos As Boolean)

        Try

            ' From here until the restore at the start of pass two, every formula that reads
            ' SueldoDiario sees SueldoMensual.
            _Tsueldodiario = mTRABAJADOR.SueldoDiario
            mTRABAJADOR.SueldoDiario = mTRABAJADOR.SueldoMensual

            'PASO 1 calculos del R1 y R2
            c_DIASF_R_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DPXP_R_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_R_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_R_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_R_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_R_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_R_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASC_R_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_R_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_R_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAC_R_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_R_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_R_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            p_01_R_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")


            ' When Modo_Operacion starts with C, the R formula for concept 01A is added to the
            ' first pass.
            If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then

                p_01A_R_AsimiladoSalario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            End If


            p_02A_R_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02B_R_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02C_R_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02D_R_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02E_R_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02F_R_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02G_R_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02H_R_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02I_R_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02P_R_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_03_R_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_R_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_R_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_10_R_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10A_R_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_10C_R_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_R_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_R_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_R_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_R_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_R_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_R_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_R_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_R_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Runs before the first-pass concept 21 formula so that 21R can be seeded with 20AR's
            ' days.
            p_20A_R_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_R_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_R_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_R_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_R_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_R_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Adds its taxed part to PGR2 and assigns EX30 in this pass; the second-pass call
            ' reassigns EX30 and adds to PGR2 again.
            p_30_R_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            p_31_R_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32B_R_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_42_R_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
            p_43_R_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_45_R_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' The percepciones step runs before the PERC total is built for the first pass, and
            ' the saldos and deducciones step follows it.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            c_PERC_R_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

            d_53_R_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            d_53A_R_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53B_R_CUOTA_SINDICAL_B_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_53C_R_CUOTA_SINDICAL_C_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            d_54_R_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_54D_R_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56_R_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_R_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_R_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            d_60A_R_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_R_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_65A_R_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65B_R_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65C_R_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65F_R_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            d_68_R_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            d_84_R_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            d_85_R_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_86_R_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            d_90_R_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DEDU_R_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_R_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'PASO 2 calculos del normal
            mTRABAJADOR.SueldoDiario = _Tsueldodiario

            ' The real daily wage is back in place from here. The day counters are rebuilt with
            ' the non-R formulas so the second pass starts from its own counts.
            c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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

            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Runs after the earlier percepciones and before any PGR1 reader, so its taxed parts
            ' feed the tax base.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Must precede p_21_PRIMA_VACACIONAL_FIN_, which decides its path from whether concept
            ' 21 was marked captured here.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Writes EX30 and adds its taxed part to PGR2 before the exempt and taxed totals are
            ' built below.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The indemnity concepts 32, 32A, 32B and 33 get their Totals here, and
            ' c_EXENTOS_INDEMNIZACION_ is called only after all of them.
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Must come before 44 and 44A, which both add concept 42's Total into their amounts.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")


            ' LIQUIDACION FONDO DE AHORRO
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' Sets concept 45 and EX49 before d_53_VALES_DESPENSA_FIN copies 45 as a deduction.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Perceptions, exempt amounts and the PGR1 base are rebuilt here so the tax formula
            ' below reads them.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")


            ' ISPTProyectaPeriodo selects the tax formula; any value other than 1, 2 or 3 runs
            ' none of them.
            Select Case gPARAMS02.ISPTProyectaPeriodo
                Case 1
                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 2
                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 3
                    d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End Select
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' When Modo_Operacion starts with A, concept 52 is computed in this pass.
            If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            ' Runs after p_45_ValesDespensa_FIN so the uncaptured deduction equals this pass's
            ' concept 45.
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' When Modo_Operacion starts with A, the provision concepts are computed.
            If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "F")

            ' After the prevision social step, perceptions, exempt amounts and PGR1 are rebuilt
            ' and tax is computed again on them. With option 3, that second call reassigns 51 and
            ' 51A.
            c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Select Case gPARAMS02.ISPTProyectaPeriodo

                Case 1
                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 2
                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 3
                    d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End Select
            ' Deductions and the CHEQ amount are rebuilt after the second tax calculation so that
            ' net pay reflects it.
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "F")


            ' Further rounds of DEDU and CHEQ follow, ending with DEDU.
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "F")
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Runs once the second pass's TOTA and CHEQ are final, comparing them with the first
            ' pass's TOTAR and CHEQR.
            c_AEBE_APOYO_BECAS_ESTUDIO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' The message is shown and the exception is then rethrown, so the caller sees the
            ' failure.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            Throw
        End Try
    End Sub

End Class
