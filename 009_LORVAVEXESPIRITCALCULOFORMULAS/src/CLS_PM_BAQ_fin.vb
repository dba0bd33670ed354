' Settlement calculation routines for payroll concepts. Each routine reads and writes entries of a
' concept collection keyed by code strings such as "10", "EX10", "PGR1" and "DVIG", through their
' Cap1 to Cap3, Capturado, Total, Exento and Gravado fields. Captured values generally override
' computed ones. Computed amounts draw on the worker's daily wage, the settlement record, the
' global parameters in gPARAMS02, and shared tables such as gdtVACACIONESSALDOS, gdtINCAPACIDADES
' and gdtFALTAS. Many routines add into PGR1, EXEN or EX44 with += and read day counts or totals
' set by others, so ProcesarCalculoFiniquito fixes the order: day counts, perceptions, exempt and
' taxable totals, tax and deductions, provisions, then final totals. Each routine here catches its
' own errors and shows them in a message box, so the pass continues with whatever values were
' left.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

''' <summary>
''' Inherits CLS_PM_BAQ. The routines receive the worker, period, concept and settlement objects as
''' arguments instead of holding them, so the single field below is the only state the class
''' declares itself.
''' </summary>
Public Class CLS_PM_BAQ_fin
    Inherits CLS_PM_BAQ

    Dim OPERACION As String


    '----------------------------------------------------------------------------------------
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes overtime for concept 10 (hours at double rate), concept 11 (hours at triple
        ' rate), and concepts 17 and 18 (day-based), and splits each into exempt and taxable
        ' parts. The exempt parts of 10, 17 and 18 share one cap. They are processed in that
        ' order, and each later one can use only what EX10 and EX17 left. Taxable parts are added
        ' to the running PGR1 total, which this method never resets.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Totals are reset so a rerun does not carry old amounts. EX18 is not
                    ' reset here.
                    .Item("10").Total = 0
                    .Item("11").Total = 0
                    .Item("EX10").Total = 0
                    .Item("EX17").Total = 0
                    Dim tipo__ As Integer, Impo_, Base__ As Double

                    ' tipo__ doubles the cap when concept 10 has 9 or more captured hours. Cap1 of
                    ' 6 gives 1 and a cap of 5 daily values; Cap1 of 12 gives 2 and a cap of 10.
                    ' The same tipo__ is reused for the caps of concepts 17 and 18.
                    tipo__ = IIf(.Item("10").Cap1 < 9, 1, 2)
                    If .Item("10").Capturado Then

                        ' When Cap2 is zero, Cap1 is hours: Total = SueldoDiario / 8 × 2 × hours.
                        ' A 400 daily wage and 3 hours give 50 × 2 × 3 = 300. When both Cap1 and
                        ' Cap2 are non-zero, neither line applies and Total stays at the zero set
                        ' above.
                        If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * (.Item("10").Cap1)
                        ' When Cap1 is zero, Cap2 is taken as the amount itself, with no rate
                        ' applied.
                        If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then .Item("10").Total = (.Item("10").Cap2)
                        ' The cap is one daily value (UMA_Diario when Exento_UMA is set, else
                        ' SalarioMinimoDf) times 5 times tipo__. With a daily value of 100 and
                        ' tipo__ 1, the cap is 500.
                        Base__ = CDbl(IIf(.Item("10").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)) * 5 * tipo__
                        ' A worker earning at or below SalarioMinimoDf has the whole amount
                        ' exempt, and nothing is added to PGR1. The cap is not applied in this
                        ' case.
                        If mTRABAJADOR.SueldoDiario <= MOD_GLOBAL.gPARAMS02.SalarioMinimoDf Then
                            .Item("EX10").Total = .Item("10").Total
                            .Item("10").Exento = .Item("10").Total
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else

                            ' Above the minimum, half the amount is exempt as long as that half
                            ' fits in the cap. With Base__ 500, a Total of 300 gives exempt 150
                            ' and adds 150 to PGR1. A Total of 1200 has a half of 600, so exempt
                            ' is 500 and PGR1 gains 700.
                            If .Item("10").Total / 2 <= Base__ Then
                                .Item("EX10").Total = (.Item("10").Total / 2)
                                .Item("PGR1").Total += (.Item("10").Total) / 2
                                .Item("10").Exento = (.Item("10").Total) / 2
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            Else
                                .Item("EX10").Total = Base__
                                .Item("PGR1").Total += (.Item("10").Total - Base__)
                                .Item("10").Exento = Base__
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            End If
                        End If



                    End If

                    ' Concept 11 ignores Cap2 and reads Cap1 as hours at three times the hourly
                    ' rate. None of it is exempt, so the full amount goes to PGR1. For example, a
                    ' daily wage of 400 and 2 hours give 400 / 8 × 3 × 2 = 300.
                    If .Item("11").Capturado Then
                        .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1


                        .Item("PGR1").Total += .Item("11").Total
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                    End If


                    If .Item("17").Capturado Then
                        ' For concept 17, Cap1 counts whole days paid at twice the daily wage, so
                        ' 1 day at 400 gives 800. Cap2 alone is a direct amount. Concept 17's
                        ' Total is not reset at the top, so with both counts set it keeps its
                        ' prior value.
                        If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then .Item("17").Total = (mTRABAJADOR.SueldoDiario) * 2 * .Item("17").Cap1


                        If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then .Item("17").Total = .Item("17").Cap2

                        ' The cap is recomputed from concept 17's own Exento_UMA flag, but tipo__
                        ' still comes from concept 10's hours.
                        Base__ = CDbl(IIf(.Item("17").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)) * 5 * tipo__

                        ' The same minimum-wage rule as for concept 10 applies: the whole amount
                        ' is exempt and nothing goes to PGR1.
                        If mTRABAJADOR.SueldoDiario <= MOD_GLOBAL.gPARAMS02.SalarioMinimoDf Then
                            .Item("EX17").Total = .Item("17").Total
                            .Item("17").Exento = .Item("17").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' The cap is shared, so half of concept 17 is tested together with
                            ' EX10. With Base__ 500, EX10 300 and a Total of 600, 300 + 300
                            ' exceeds 500. EX17 becomes the 200 that is left, and PGR1 gains 400.
                            If .Item("17").Total / 2 + .Item("EX10").Total <= Base__ Then
                                .Item("EX17").Total = (.Item("17").Total) / 2
                                .Item("PGR1").Total += (.Item("17").Total) / 2
                                .Item("17").Exento = (.Item("17").Total) / 2
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            Else
                                .Item("EX17").Total = (Base__ - .Item("EX10").Total)
                                .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                                .Item("17").Exento = (Base__ - .Item("EX10").Total)
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            End If
                        End If
                    End If

                    If .Item("18").Capturado Then
                        ' Concept 18 uses concept 17's formulas: Cap1 is days at twice the daily
                        ' wage, and Cap2 alone is the amount.
                        If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then .Item("18").Total = (mTRABAJADOR.SueldoDiario) * 2 * .Item("18").Cap1
                        If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then .Item("18").Total = .Item("18").Cap2
                        Base__ = CDbl(IIf(.Item("18").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)) * 5 * tipo__

                        If mTRABAJADOR.SueldoDiario <= MOD_GLOBAL.gPARAMS02.SalarioMinimoDf Then
                            .Item("EX18").Total = .Item("18").Total
                            .Item("18").Exento = .Item("18").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' The cap test adds both EX10 and EX17, so concept 18 must follow
                            ' them. With Base__ 500, EX10 150 and EX17 200, 150 is left. A Total
                            ' of 400 has a half of 200, which does not fit, so EX18 becomes 150
                            ' and PGR1 gains 250.
                            If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= Base__ Then
                                .Item("EX18").Total = (.Item("18").Total) / 2
                                .Item("PGR1").Total += (.Item("18").Total) / 2
                                .Item("18").Exento = (.Item("18").Total) / 2
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            Else
                                .Item("EX18").Total = (Base__ - .Item("EX10").Total - .Item("EX17").Total)
                                .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                                .Item("18").Exento = (Base__ - .Item("EX10").Total - .Item("EX17").Total)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            End If
                            ' If EX10 and EX17 together already reach Base__, the subtraction
                            ' above gives zero or less. Only the EX18 total is then floored at
                            ' zero, and this floor sits in the above-minimum branch only.
                            If .Item("EX18").Total <= 0 Then .Item("EX18").Total = 0
                        End If
                    End If


                End With

            End With
        Catch ex As Exception
            ' A failure stops the method where it is: concepts already updated keep their new
            ' values, and later ones are untouched. The message is shown and the caller continues
            ' with the next step.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Base As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Runs when concept 19 has either count set or is marked captured. Cap2 is
                    ' checked first and skips the exclusion checks that the Cap1 path applies.
                    ' When both counts are zero but Capturado is set, neither branch runs and the
                    ' concept keeps its prior values.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then

                        If .Item("19").Cap2 <> 0 Then '------ ingresa el total del premio a pagar 
                            ' Cap2 is used as a count of Sundays: Total = count × SueldoDiario ×
                            ' PrimaDominical. For example, 2 × 400 × 0.25 = 200.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * MOD_GLOBAL.gPARAMS02.PrimaDominical
                            Base = IIf(.Item("19").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                            ' Each Sunday exempts up to one daily value of Base. With Base 150 and
                            ' 2 Sundays the limit is 300. A Total of 200 is exempt in full; a
                            ' Total of 450 gives exempt 300 and adds 150 to PGR1.
                            If .Item("19").Total > Base * .Item("19").Cap2 Then
                                .Item("EX19").Total = Base * .Item("19").Cap2
                                .Item("PGR1").Total += (.Item("19").Total - Base * .Item("19").Cap2)
                                .Item("19").Exento = Base * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If


                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' The worker type, department key and post key are each searched for
                            ' with InStr inside a parameter string, so a match anywhere in that
                            ' string counts. A match clears Capturado and leaves the method
                            ' without touching Total or EX19.
                            If InStr(MOD_GLOBAL.gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(MOD_GLOBAL.gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(MOD_GLOBAL.gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' A worker whose first or second rest day, after trimming, is exactly
                            ' "DOMINGO" gets no Sunday premium.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' Uses the same formula and exemption split as the Cap2 path, with
                            ' Cap1 as the count of Sundays.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * MOD_GLOBAL.gPARAMS02.PrimaDominical
                            Base = IIf(.Item("19").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > Base * .Item("19").Cap1 Then
                                .Item("EX19").Total = Base * .Item("19").Cap1
                                .Item("PGR1").Total += (.Item("19").Total - Base * .Item("19").Cap1)
                                .Item("19").Exento = Base * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If

                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Computes proportional vacation pay for the settlement. Captured values win. Otherwise
        ' the days are computed from dates, or looked up in a table for settlement key "F09", then
        ' paid at SueldoDiario and treated as fully taxable. The resulting day count is also
        ' published to DVAC and may seed concept 21.
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    Dim dias_ As Integer, HD__ As Double
                    If .Item("20A").Capturado Then
                        ' When captured, Cap1 is days at the daily wage; otherwise Cap2 is the
                        ' amount. Cap1 of 3 at 400 gives 1200. Cap1 stays as captured and feeds
                        ' DVAC below.
                        If .Item("20A").Cap1 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("20A").Total = .Item("20A").Cap2
                        End If
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    Else
                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                            Dim CAP_Proporcional As Double = 0
                            Dim M_Aniversario As Date
                            ' The span starts at the anniversary returned by fnUltimoAniversario.
                            ' When that date falls after FechaBaja, it is moved back one year so
                            ' the counted span never starts after the termination date.
                            M_Aniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                            If mFINIQUITO.FechaBaja < M_Aniversario Then M_Aniversario = DateAdd(DateInterval.Year, -1, M_Aniversario)
                            ' The day count is inclusive, so the anniversary itself counts and an
                            ' exit on the anniversary date gives 1 day.
                            dias_ = DateDiff(DateInterval.Day, M_Aniversario, mFINIQUITO.FechaBaja) + 1
                            ' Days earned per calendar day are the yearly entitlement / 365. With
                            ' 12 days of entitlement and 73 days elapsed, 12 / 365 × 73 = 2.4
                            ' days; at 400 a day the amount is 960.
                            HD__ = mTRABAJADOR.PrestacionVacaciones / 365
                            CAP_Proporcional += HD__ * dias_

                            Dim _IMPORTE_ As Double = (CAP_Proporcional) * (mTRABAJADOR.SueldoDiario)

                            Dim BASE As Double = .Item("20A").Total

                            Dim P__PRIMA_VACAC As Double = _IMPORTE_ * (mTRABAJADOR.PrestacionPrimaVacacional / 100)
                            ' Cap1 now holds the proportional days (2.4 in the example), which
                            ' DVAC and concept 21 read below.
                            .Item("20A").Cap1 = CAP_Proporcional
                            .Item("20A").Total = _IMPORTE_
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                            Dim dias_Ingreso As Integer
                            ' Full years of service are the inclusive days between hire and
                            ' termination, integer-divided by 365, so 800 days give 2 years.
                            dias_Ingreso = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1

                            dias_Ingreso \= 365

                            dias_Ingreso = Convert.ToInt32(Math.Truncate(CDec(dias_Ingreso)))

                            ' Less than one full year is looked up as year 1, so the lookup never
                            ' uses zero years.
                            dias_Ingreso = IIf(dias_Ingreso <= 0, 1, dias_Ingreso)
                            Dim CAP_ADI As Double = 0
                            Dim rowADI As DataRow
                            Dim TABLA_ADI As DataTable
                            ' Days come from FactoresDiferentes, keyed by the company and the year
                            ' count. When no usable table comes back, both the days and the amount
                            ' stay 0.
                            TABLA_ADI = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", dias_Ingreso)
                            If TABLA_ADI IsNot Nothing AndAlso TABLA_ADI.Rows.Count > 0 Then
                                ' Only the first row returned is used. A table with no rows
                                ' is treated like no table.
                                rowADI = TABLA_ADI.Rows(0)
                                ' A null VACACIONES_DIF value is read as 0 days.
                                CAP_ADI = IIf(IsDBNull(rowADI("VACACIONES_DIF")) = False, rowADI("VACACIONES_DIF"), 0)

                            End If
                            .Item("20A").Cap1 = CAP_ADI
                            ' The amount is the looked-up days × SueldoDiario, all of it taxable.
                            ' For example, 14 days at 400 give 5600.
                            .Item("20A").Total = CAP_ADI * mTRABAJADOR.SueldoDiario
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        End If
                    End If

                    ' DVAC receives the vacation day count. In the captured Cap2 case, Cap1 can be
                    ' 0, so DVAC is 0 even though an amount is paid.
                    mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1


                    ' Seeds concept 21 with the same vacation days and marks it captured, but only
                    ' when 21 has no captured flag, no Cap3 and no Cap1. A premium routine that
                    ' branches on Capturado, such as p_21_PRIMA_VACACIONAL_FIN_ below, then takes
                    ' its captured path with these days.
                    If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                        If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                            mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                            mCONCEPTOS.Item("21").Capturado = True
                        End If
                    End If

                Catch ex As Exception
                    MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
                End Try
            End With
        End With
    End Function
    '----------------------------------------------------------------------------------------
    Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO) _
                                        As Object
        ' Pays out the pending vacation balance. A captured Cap1 is the day count. Otherwise, when
        ' PagaVac is "SI", the balance, entitlement and duration come from the first
        ' gdtVACACIONESSALDOS row for the worker key. The days are paid at SueldoDiario and are
        ' fully taxable.
        Try

            With mTRABAJADOR
                With mFINIQUITO
                    With mCONCEPTOS
                        Dim rows() As DataRow
                        Dim trab_dias_ As Integer = 0
                        Dim trab_prestacion_ As Integer = 0
                        Dim trab_duracion_ As Integer = 0
                        If .Item("20B").Capturado Then
                            ' With a captured count, entitlement and duration stay 0, so the
                            ' writes below clear Cap2 and Cap3.
                            trab_dias_ = .Item("20B").Cap1
                        Else
                            If mFINIQUITO.PagaVac = "SI" Then
                                rows = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
                                If rows.Length > 0 Then
                                    ' These columns are assigned to Integer variables. A null
                                    ' value in any of them cannot be converted, and the Catch
                                    ' reports the error before concept 20B is updated.
                                    trab_dias_ = rows(0).Item("SALDO")
                                    trab_prestacion_ = rows(0).Item("PRESTACION")
                                    trab_duracion_ = rows(0).Item("DURACION")
                                    .Item("20B").Cap1 = trab_dias_
                                    .Item("20B").Cap2 = trab_prestacion_
                                    .Item("20B").Cap3 = trab_duracion_
                                End If
                            End If
                        End If
                        ' These writes run on every path. With no matching row, or with PagaVac
                        ' other than "SI", all three fields end as 0 and so does the amount.
                        .Item("20B").Cap1 = trab_dias_
                        .Item("20B").Cap2 = trab_prestacion_
                        .Item("20B").Cap3 = trab_duracion_

                        ' For example, a balance of 5 days at a daily wage of 400 pays 2000, all
                        ' of it in Gravado.
                        .Item("20B").Total = trab_dias_ * mTRABAJADOR.SueldoDiario
                        .Item("20B").Exento = 0
                        .Item("20B").Gravado = .Item("20B").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            ' Concept 21 takes the captured route when it is flagged or when Cap3
                            ' is non-zero. Before that route runs, Cap2 is overwritten with the
                            ' worker's f_pvaca value, so a captured Cap2 is not kept. Unflagged
                            ' cases go to the proportional routine.
                            If mCONCEPTOS.Item("21").Capturado Or mCONCEPTOS.Item("21").Cap3 <> 0 Then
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
    '----------------------------------------------------------------------------------------
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim fecha_ing__ As Date
        Dim dias_ As Integer, indcapac_ As Integer, FrmTotal_ As Double
        Dim factor_, FrmImporte_ As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A captured Cap1 or Cap2 is taken as the amount itself, Cap1 first. This
                    ' differs from concepts 20A and 32, where Cap1 counts days. The exempt split
                    ' below runs for captured and computed amounts alike.
                    If .Item("30").Capturado Then
                        If .Item("30").Cap1 <> 0 Then
                            .Item("30").Total = .Item("30").Cap1
                        Else
                            If .Item("30").Cap2 <> 0 Then
                                .Item("30").Total = .Item("30").Cap2
                            Else
                                .Item("30").Total = 0
                            End If
                        End If
                    Else
                        ' ----------------- Fecha de Ingreso en el Año Actual 
                        fecha_ing__ = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString

                        ' The counted span starts on 1 January of the termination year, or on the
                        ' hire date when that is later. The literal "01/01/" reads the same in
                        ' day-first and month-first cultures.
                        If mFINIQUITO.FechaIngreso >= fecha_ing__ Then '------------ Omite los ausentismos anteriores al ingreso 
                            fecha_ing__ = mFINIQUITO.FechaIngreso
                        End If
                        Dim ausentismos_ As DataTable
                        Dim strCriterio__ As String, _aus_, _inc_ As Integer

                        ' ----------------- Verifica si tiene ausentimos el trabajador en el el tipo 'F','P','X','S' 

                        _aus_ = 0
                        _inc_ = 0
                        ausentismos_ = mTRABAJADOR.GetAusentismos
                        If ausentismos_ IsNot Nothing Then
                            ' Counts absences of types F, P, X and S within the span, one per row.
                            ' The dates go into the filter as #MM/dd/yyyy# literals, the form
                            ' DataTable expressions expect.
                            strCriterio__ = "(fecha_ausentismo>=#" & Format(fecha_ing__, "MM/dd/yyyy") & "#) AND " & "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & "(tipo_ausentismo IN ('F','P','X','S'))"
                            _aus_ = ausentismos_.Select(strCriterio__).Length
                        End If
                        If gdtINCAPACIDADES IsNot Nothing Then
                            ' Counts incapacity rows in the shared gdtINCAPACIDADES table for this
                            ' worker key within the same span. When neither table is present, both
                            ' counts stay 0.
                            strCriterio__ = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "') and " & "(fecha>='" & Format(fecha_ing__, "dd/MM/yyyy") & "' and fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"
                            _inc_ = gdtINCAPACIDADES.Select(strCriterio__).Length
                        End If

                        ' Payable days are the inclusive span minus absences and incapacities.
                        ' From 1 January to 31 March of a non-leap year the span is 90 days; 3
                        ' absences and 2 incapacities leave 85.
                        dias_ = DateDiff(DateInterval.Day, fecha_ing__, mFINIQUITO.FechaBaja) + 1 - (_aus_ + _inc_)

                        ''------ factor de aguinaldo 
                        factor_ = mTRABAJADOR.PrestacionAguinaldo / 365
                        indcapac_ = dias_
                        ' The factor is the yearly aguinaldo days / 365. With 15 days, 85 payable
                        ' days give 15 / 365 × 85 ≈ 3.49 days in Cap1, and at 400 a day a Total of
                        ' about 1397.
                        FrmTotal_ = factor_ * indcapac_ * (mTRABAJADOR.SueldoDiario)
                        .Item("30").Cap1 = factor_ * indcapac_
                        .Item("30").Total = FrmTotal_
                    End If

                    ' The exemption cap is 30 daily values of UMA or SalarioMinimoDf, minus the
                    ' EX30 already accumulated this year, floored at 0. With a daily value of 100
                    ' and 1000 already accumulated, 2000 remains.
                    FrmImporte_ = IIf(.Item("30").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario * 30, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 30)
                    FrmImporte_ -= mANUALES.Item("EX30").AcumuladoAnual
                    FrmImporte_ = IIf(FrmImporte_ < 0, 0, FrmImporte_)

                    ' When Total equals the remaining cap exactly, all of it is exempt.
                    ' Nothing is added to PGR1 here.
                    If .Item("30").Total > FrmImporte_ And FrmImporte_ > 0 Then
                        ' Continuing the example with 2000 remaining: a Total of 2500 gives exempt
                        ' 2000 and taxable 500, while a Total of 1397 is exempt in full.
                        .Item("EX30").Total = FrmImporte_
                        .Item("30").Exento = FrmImporte_
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf .Item("30").Total <= FrmImporte_ And FrmImporte_ > 0 Then
                        .Item("EX30").Total = .Item("30").Total
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf FrmImporte_ = 0 Then
                        ' With no cap left, the whole amount is taxable.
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
    '----------------------------------------------------------------------------------------
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Sets the indemnity amount only; this method sets no Exento or Gravado. A captured Cap1
        ' counts days at SueldoDiario, Cap2 is an amount, and with neither the Total is 0.
        Try
            With mCONCEPTOS
                If .Item("32").Capturado Then
                    If .Item("32").Cap1 <> 0 Then
                        .Item("32").Total = .Item("32").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Item("32").Cap2 <> 0 Then
                            .Item("32").Total = .Item("32").Cap2
                        Else
                            .Item("32").Total = 0
                        End If
                    End If
                Else
                    ' When not captured, the settlement record supplies the first non-zero of
                    ' amount, months and days, in that order. If all three are zero, the concept
                    ' is left as it was.
                    If mFINIQUITO.IndemnizacionMonto <> 0 Then
                        ' Cap1 is back-computed as days, so 12000 at a daily wage of 400 gives 30.
                        ' A zero daily wage makes this Double division give infinity rather than
                        ' raise an error.
                        .Item("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                        .Item("32").Total = mFINIQUITO.IndemnizacionMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' A month counts as 30 days, so 3 months at 400 a day give 90 days and
                        ' 36000.
                        .Item("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Item("32").Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Item("32").Cap1 = mFINIQUITO.IndeminizacionDias
                        .Item("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim Bas__, Dias_ As Double
        Try
            With mCONCEPTOS
                Bas__ = IIf(.Item("32A").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                ' When captured, Cap1 counts days at SueldoDiario, otherwise Cap2 is an amount,
                ' otherwise the Total is 0. The lines at the end mark the whole result as taxable.
                If .Item("32A").Capturado Then
                    If .Item("32A").Cap1 <> 0 Then
                        .Item("32A").Total = (mTRABAJADOR.SueldoDiario * .Item("32A").Cap1)

                    ElseIf .Item("32A").Cap2 <> 0 Then
                        .Item("32A").Total = .Item("32A").Cap2
                    Else
                        .Item("32A").Total = 0
                    End If
                Else
                    ' The same formula runs for settlement key "F03" and again for an Antiguedad
                    ' of 15 or more. When both hold, the second pass writes identical values over
                    ' the first. When neither holds, Total keeps its prior value.
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        Dias_ = mFINIQUITO.AntiguedadDias
                        ' Years are AntiguedadDias / 365. A fractional part of 0.49 or more rounds
                        ' up to the next whole year; otherwise the unrounded value is kept. 1650
                        ' days give 4.52, rounded to 5; 1600 days give 4.38, kept as is.
                        Dias_ /= 365
                        Dim new_var As Double
                        new_var = Convert.ToDouble(Math.Truncate(CDec(Dias_)))
                        If Dias_ - new_var >= 0.49 Then
                            Dias_ = Math.Truncate(CDec(Dias_)) + 1
                        Else
                            Dias_ = (mFINIQUITO.AntiguedadDias / 365)
                        End If
                        ' Cap1 is the years × Antiguedad × 365, and Total is Cap1 × SueldoDiario.
                        ' For example, 5 years with an Antiguedad of 2 give 5 × 730 = 3650 in
                        ' Cap1.
                        .Item("32A").Cap1 = Dias_ * (mTRABAJADOR.Antiguedad * 365)
                        .Item("32A").Total = (mTRABAJADOR.SueldoDiario * .Item("32A").Cap1)
                    End If
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        Dias_ = mFINIQUITO.AntiguedadDias
                        Dias_ /= 365
                        Dim new_var As Double
                        new_var = Convert.ToDouble(Math.Truncate(CDec(Dias_)))
                        If Dias_ - new_var >= 0.49 Then
                            Dias_ = Math.Truncate(CDec(Dias_)) + 1
                        Else
                            Dias_ = (mFINIQUITO.AntiguedadDias / 365)
                        End If
                        .Item("32A").Cap1 = Dias_ * (mTRABAJADOR.Antiguedad * 365)
                        .Item("32A").Total = (mTRABAJADOR.SueldoDiario * .Item("32A").Cap1)
                    End If

                End If

                ' Whatever path was taken, the whole Total is marked taxable.
                .Item("32A").Exento = 0
                .Item("32A").Gravado = .Item("32A").Total - .Item("32A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured Cap1 is used, as the amount; otherwise Total keeps its previous
                ' value. No exempt or taxable split is set here.
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim BASE__ As Double
            With mCONCEPTOS
                ' BASE__ is UMA_Diario when the concept's AplicaUma text is "SI", else
                ' SalarioMinimoDf. This is a text flag, unlike the Boolean Exento_UMA used above.
                ' The daily wage used is capped at twice BASE__.
                BASE__ = IIf(.Item("33").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                If .Item("33").Capturado Then
                    If .Item("33").Cap1 <> 0 Then
                        ' A captured Cap1 counts days at the capped wage: with BASE__ 100 and a
                        ' daily wage of 400, each day pays 200. Cap2 is a plain amount.
                        If mTRABAJADOR.SueldoDiario > BASE__ * 2 Then
                            .Item("33").Total = (.Item("33").Cap1 * (BASE__ * 2))
                        Else
                            .Item("33").Total = (.Item("33").Cap1 * mTRABAJADOR.SueldoDiario)
                        End If
                    ElseIf .Item("33").Cap2 <> 0 Then
                        .Item("33").Total = .Item("33").Cap2
                    Else
                        .Item("33").Total = 0
                    End If
                Else
                    If mTRABAJADOR.SueldoDiario > BASE__ * 2 Then
                        .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' The computed amount is capped wage × PrimaAntiguedad × Antiguedad, with
                        ' PrimaAntiguedad kept in Cap1. A capped wage of 200, a PrimaAntiguedad of
                        ' 12 and an Antiguedad of 5 give 12000.
                        .Item("33").Total = BASE__ * 2 * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    Else
                        .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad)
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' A captured Cap1 is the amount. Either way, the current Total is added to PGR1
                ' and marked fully taxable, including a value written earlier by
                ' p_41C_PREMIO_ASISTENCIA_CC_FIN_. Calling this twice adds the amount to PGR1
                ' twice.
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If

                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' When captured, Cap2 is preferred over Cap1 as the amount, and the amount is also
                ' copied to concept 53E. The current Total is added to PGR1 as fully taxable
                ' whether or not it was captured.
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If

                    .Item("53E").Total = .Item("41A").Total

                End If

                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A captured Cap1 counts days at SueldoDiario, so 2 days at 400 give 800. The
                    ' same amount is copied into concept 40B with its exempt and taxable parts,
                    ' but 40B is not added to PGR1 here; only 41C's Total is added below.
                    If .Item("41C").Capturado Then
                        .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If

                    .Item("PGR1").Total += .Item("41C").Total
                    .Item("41C").Exento = 0
                    .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' Liquidation for concept 44, fully exempt. When captured, the first non-zero of Cap1,
            ' Cap2 and Cap3 is the amount. Otherwise the amount is the "54" balance plus this
            ' period's concept 42 Total, so a balance of 5000 and 200 give 5200.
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
                    .Exento = .Total
                    ' EX44 is assigned here, not added to. This method must therefore run before
                    ' p_44A_LiquidacionFondoAhorroEmpresa, which adds its own exempt amount to
                    ' EX44.
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else

                    ' When the "54" balance is Nothing, Total and Exento keep what they held, and
                    ' the concept 42 amount is added on top of that.
                    If mSALDOS.Item("54") IsNot Nothing Then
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
    '----------------------------------------------------------------------------------------
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' Mirrors concept 44 for concept 44A, using the "54A" balance and the same concept 42
            ' Total. Its exempt amount is added to EX44, so EX44 ends as the sum of both
            ' liquidations.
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

                    If mSALDOS.Item("54A") IsNot Nothing Then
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
    '----------------------------------------------------------------------------------------
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            ' Vouchers: derives the payable days, an exemption cap and the amount. It then posts
            ' the exempt part to EX49, EXEN and concept 49, and the taxable part to PGR1.
            Dim imp_ As Double, imp_base As Double, dias_ As Integer
            With mPERIODO
                Dim _mes_ = .MesAcumula
                Dim _ejercicio_ = .Ejercicio

                With mTRABAJADOR
                    CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(.Clave.Trim, _ejercicio_, _mes_)
                    CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(.Clave.Trim, _ejercicio_, _mes_)
                End With

                With mCONCEPTOS
                    ' Days are DNOM when non-zero, else DVIG; with both zero the count is 0. SEPD
                    ' and DPEND days are then added. dias_ is an Integer, so fractional day totals
                    ' are rounded on assignment, with halves going to even.
                    If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                        dias_ = .Item("DVIG").Total
                    ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                        dias_ = (.Item("DNOM").Total)
                    ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                        dias_ = (.Item("DNOM").Total)
                    End If
                    dias_ = (dias_ + .Item("SEPD").Total + .Item("DPEND").Total)

                    ' The cap works out to one daily value per payable day (30 daily values / 30 ×
                    ' days), so a daily value of 100 and 15 days give 1500.
                    imp_base = CDbl(IIf(.Item("45").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)) * 30
                    imp_base = imp_base / 30 * dias_

                    '----------- Importe proporcional de vales de despensa
                    imp_ = 0
                    .Item("45").Total = imp_


                    ' A captured Cap1 is the amount. Otherwise the amount is SueldoDiario × days ×
                    ' a factor chosen by whether the worker type starts with "S". For example, 400
                    ' × 15 × 0.1 = 600.
                    If .Item("45").Capturado Then
                        imp_ = (.Item("45").Cap1)
                    Else
                        Dim factor__ As Double
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            factor__ = gPARAMS02.ValesDespensaSp
                        Else
                            factor__ = gPARAMS02.ValesDespensaCp
                        End If
                        imp_ = (mTRABAJADOR.SueldoDiario) * dias_ * factor__
                    End If
                    .Item("45").Total = imp_

                    ' The exempt split runs only for a non-zero amount with no Cap2. Otherwise
                    ' EX49, EXEN, PGR1 and concept 49 are left alone.
                    If imp_ <> 0 And (.Item("45").Cap2 = 0) Then

                        If imp_base > 0 Then
                            If imp_ + mANUALES.Item("45").AcumuladoMensual > imp_base Then
                                imp_ = imp_base
                            End If
                        End If

                        If (imp_ - Convert.ToDouble(Math.Truncate(CDec(imp_)))) > 0.5 Then
                            imp_ = Math.Truncate(CDec(imp_)) + 1
                        Else
                            imp_ = Math.Truncate(CDec(imp_))
                        End If


                        Dim IMPORTE_EXENTO_ As Double
                        ' The exempt part is the full amount while amount plus the month's
                        ' accumulated total stays within the cap. Otherwise it is what is left
                        ' of the cap after the month's accumulated total.
                        IMPORTE_EXENTO_ = IIf((.Item("45").Total + mANUALES.Item("45").AcumuladoMensual) <= imp_base, .Item("45").Total, Math.Max(0, imp_base - mANUALES.Item("45").AcumuladoMensual))

                        ' Example: a cap of 1500, with 1000 already accumulated this month and a
                        ' Total of 600, is exceeded. EX49 gets 500, which is also added to EXEN,
                        ' and the other 100 goes to PGR1.
                        .Item("EX49").Total = IMPORTE_EXENTO_
                        .Item("EXEN").Total += .Item("EX49").Total
                        .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)
                        .Item("49").Exento = IMPORTE_EXENTO_
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN " & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mANUALES
                    With mPERIODO
                        With mCONCEPTOS
                            ' Computes the complement for concept 45A, fully taxable and added to
                            ' PGR1. The Total is reset first, so an uncaptured concept contributes
                            ' 0.
                            .Item("45A").Total = 0
                            mTRABAJADOR.LoadKardexBasico()
                            Dim base As Double
                            base = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                            Dim dias_ As Double, dias_act_ As Double
                            ' Days for the proration are DVIG + DVAC + SEPD + DPEND − DAUS +
                            ' DIASO, so the day routines must run first.
                            dias_ = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                            dias_ -= .Item("DAUS").Total
                            dias_ += .Item("DIASO").Total

                            dias_act_ = (mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual)
                            dias_act_ -= mANUALES.Item("DAUS").AcumuladoMensual
                            dias_act_ += mANUALES.Item("DIASO").AcumuladoMensual

                            ' The cap is 30 daily values of UMA or SalarioMinimoDf, chosen by the
                            ' AplicaUma text, rounded to whole units with Math.Round's default
                            ' halves-to-even rule.
                            Dim BASE__ As Double = CDbl(IIf(.Item("45A").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)) * 30
                            BASE__ = Math.Round(BASE__, 0)
                            If .Item("45A").Capturado Then
                                If .Item("45A").Cap2 <> 0 Then
                                    .Item("45A").Total = .Item("45A").Cap2
                                Else
                                    ' Without Cap2, the captured Cap1 is a 30-day amount, prorated
                                    ' by days and capped. Cap1 of 900 over 15 days gives 450; a
                                    ' Cap1 above the cap over 30 days is cut to the cap.
                                    .Item("45A").Total = (.Item("45A").Cap1) / 30 * dias_
                                    If .Item("45A").Total > BASE__ Then
                                        .Item("45A").Total = BASE__
                                    End If
                                End If
                            End If
                            .Item("PGR1").Total += .Item("45A").Total
                            .Item("45A").Exento = 0
                            .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' A captured Cap1 is the amount; otherwise the "64" balance is taken when present. No
            ' exempt or taxable split is set, and with neither source the Total keeps its prior
            ' value.
            With mCONCEPTOS.Item("49Y")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    If mSALDOS.Item("64") IsNot Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' Only a captured Cap1 sets the amount; an uncaptured concept keeps its prior Total.
            With mCONCEPTOS.Item("49Z")
                If .Capturado Then
                    .Total = .Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                               ByVal AplicaPagoSubs As Boolean)
        ' Delegates the tax for the settlement to CalculaISRFiniquitoIncisoC, passing the subsidy
        ' flag through. The method is Overridable, so a derived class can replace the whole step.
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' A captured Cap1 is the deduction. Otherwise it mirrors concept 45's Total, with a
            ' negative Total turned into 0.
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    If .Item("45").Total < 0 Then
                        .Item("53").Total = 0
                    Else
                        .Item("53").Total = .Item("45").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim FNOT As Double
            ' FNOT is the annual total already accumulated for concept 54B, and it is subtracted
            ' from the refund below.
            FNOT = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS
                With mCONCEPTOS.Item("54B")
                    ' When captured, the first non-zero of Cap1, Cap2 and Cap3 is the amount.
                    ' Otherwise, when the "54" balance exists, the amount is both balances plus
                    ' twice concept 42 minus FNOT, for example 5000 + 5000 + 2 × 200 − 1000 =
                    ' 9400.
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
                        If mSALDOS.Item("54") IsNot Nothing Then
                            .Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + (mCONCEPTOS.Item("42").Total * 2) - FNOT
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim BASE__ As Double

                    BASE__ = IIf(.Item("58").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                    ' The Total is reset, so workers outside the rules below pay nothing. A
                    ' captured Cap1 wins; otherwise only category "S" workers with DVIG days pay.
                    .Item("58").Total = 0
                    If .Item("58").Capturado Then
                        .Item("58").Total = .Item("58").Cap1
                    ElseIf .Item("DVIG").Total <> 0 Then
                        ' A non-zero CuotaSindicalMonto is charged as a flat amount. Only when it
                        ' is zero is 3% of the daily wage per net day charged instead.
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" And MOD_GLOBAL.gPARAMS02.CuotaSindicalMonto <> 0 Then
                            .Item("58").Total = MOD_GLOBAL.gPARAMS02.CuotaSindicalMonto
                        ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            Dim dias_ As Double
                            ' Net days are DVIG + DPEND − DAUS. 15 days at 400 give 400 × 0.03 ×
                            ' 15 = 180.
                            dias_ = .Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total
                            .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * dias_
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Applies only to the two company keys checked and to category "S" workers
                    ' with at least one payroll day. When not captured, it charges what is missing
                    ' to reach 69 for the month: 40 already taken gives 29. At 69 or more, Total
                    ' is left as it was.
                    If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") Then
                        If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then
                            If mCONCEPTOS.Item("58A").Capturado Then
                                mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                            ElseIf mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Follows the same rules as concept 58A with a monthly target of 5, so 2
                    ' already taken gives 3.
                    If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") Then
                        If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then
                            If mCONCEPTOS.Item("58B").Capturado Then
                                mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                            ElseIf mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Charged only when concept 56 has a non-zero Total; otherwise 0. When not
                ' captured, it is PolizaSeguroInfonavit less the bimonthly accumulated amount,
                ' floored at 0, so a policy of 15 with 10 already taken gives 5.
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        .Item("66").Total = .Item("66").Cap1
                    Else
                        If mANUALES.Item("66").AcumuladoBimestral < MOD_GLOBAL.gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = MOD_GLOBAL.gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                        Else
                            .Item("66").Total = 0
                        End If
                    End If
                Else
                    .Item("66").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------------------------
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim fecha_ini__ As Date, fecha_fin__ As Date
                        Dim ausentismos_ As DataTable
                        Dim strCriterio__ As String
                        Dim total_aus As Integer = 0

                        ' Incapacity days come from a captured Cap1 or from a count of type 'I'
                        ' absences in a window. With TipoCorteIncapacidades "A" the window is the
                        ' period's cut dates; otherwise it is the period's start and end dates.
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            ' Define periodo para tomar el ausentismo 
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                fecha_ini__ = .FechaCorteInicial
                                fecha_fin__ = .FechaCorteFinal
                            Else
                                fecha_ini__ = .FechaInicial
                                fecha_fin__ = .FechaFinal
                            End If
                            ' A last movement date inside the window moves the window start to
                            ' that date, so earlier absences are not counted.
                            If mTRABAJADOR.FechaUltimoMov >= fecha_ini__ And mTRABAJADOR.FechaUltimoMov <= fecha_fin__ Then '------------ Fecha menor del ausentismo 
                                fecha_ini__ = mTRABAJADOR.FechaUltimoMov
                            End If


                            ' --------------------------------- Verifica Ausentismos
                            ausentismos_ = mTRABAJADOR.GetAusentismos
                            If ausentismos_ IsNot Nothing Then

                                strCriterio__ = "(fecha_ausentismo>=#" & Format(fecha_ini__, "MM/dd/yyyy") & "#) AND " & "(fecha_ausentismo<=#" & Format(fecha_fin__, "MM/dd/yyyy") & "#) AND " & "(tipo_ausentismo IN ('I'))"
                                total_aus = ausentismos_.Select(strCriterio__).Length
                            End If

                            ' Each matching row counts as one day. With no absence table the count
                            ' stays 0.
                            mCONCEPTOS.Item("DINCAP").Total = total_aus
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim fecha_ini__ As Date, fecha_fin__ As Date
                        Dim strCriterio__ As String
                        Dim total_aus As Integer = 0
                        ' A captured Cap1 wins. Otherwise days are counted only when PagoVigencia
                        ' is "NO"; in any other case DIASF keeps its prior values.
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' Define periodo para tomar el ausentismo 
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    fecha_ini__ = .FechaCorteInicial
                                    fecha_fin__ = .FechaCorteFinal
                                Else
                                    fecha_ini__ = .FechaInicial
                                    fecha_fin__ = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= fecha_ini__ And mTRABAJADOR.FechaUltimoMov <= fecha_fin__ Then '------------ Fecha menor del ausentismo 
                                    fecha_ini__ = mTRABAJADOR.FechaUltimoMov
                                End If


                                strCriterio__ = "(cve146='" & mTRABAJADOR.Clave.Trim & "')"
                                total_aus = gdtFALTAS.Select(strCriterio__).Length
                                ' For ClaveTipoNomina "1", the count of gdtFALTAS rows for the
                                ' worker key is capped at 6, so 8 rows give 6. The result is
                                ' written to both Cap1 and Total.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And total_aus > 6 Then
                                    total_aus = 6
                                End If
                                mCONCEPTOS.Item("DIASF").Cap1 = total_aus
                                mCONCEPTOS.Item("DIASF").Total = total_aus
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Computes days worked. A non-zero Cap1 or the captured flag uses Cap1.
                        ' Otherwise the result is DiasTrabajados less DVAC, so DVAC must already
                        ' be set.
                        If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        Else
                            If gPARAMS02.PagoConfianza Then
                                If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
                                    ' Under PagoConfianza, for worker types other than "SA" in a
                                    ' month-end period, a period of 15 days or more with over 15
                                    ' days worked is capped at 15. With 16 days worked and 2
                                    ' vacation days, this gives 13.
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
                        ' A negative result, from more vacation days than days worked, becomes 0.
                        If .Item("DVIG").Total < 0 Then
                            .Item("DVIG").Total = 0
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR

                Dim dtAus As DataTable
                Dim Criterio As String
                Dim Dias_ As Integer

                With mCONCEPTOS
                    With mPERIODO

                        Dim mes_ As Integer
                        Dim aniodia_ As Integer
                        mes_ = CInt(.FechaCorteFinal.Month.ToString) - 1
                        aniodia_ = CInt(.FechaCorteFinal.Year.ToString)
                        If mes_ <= 0 Then
                            mes_ = 12
                            aniodia_ -= 1
                        End If
                        Dim inicio__ = CDate("23" & "/" & mes_ & "/" & aniodia_)
                        Dim fin__ = CDate("22" & "/" & .FechaCorteFinal.Month.ToString & "/" & .FechaCorteFinal.Year.ToString)
                        dtAus = mTRABAJADOR.GetAusentismos
                        If dtAus IsNot Nothing Then
                            ' Counts absences of types F, I, O, P, R, S and PE between the
                            ' period's cut dates, one per row. With no table, Dias_ keeps its
                            ' default of 0.
                            Criterio = "(fecha_ausentismo>=#" & Format(.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & "(fecha_ausentismo<=#" & Format(.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))" ' BASE ASEGURADA
                            Dias_ = dtAus.Select(Criterio).Length
                        End If

                        mCONCEPTOS.Item("DAUS").Total = 0
                        mCONCEPTOS.Item("DAUS").Total = Dias_
                        ' Absences are subtracted from DVIG and the result is floored at 0. DVIG
                        ' must be set first, and calling this twice subtracts the absences twice.
                        mCONCEPTOS.Item("DVIG").Total -= mCONCEPTOS.Item("DAUS").Total
                        If mCONCEPTOS.Item("DVIG").Total < 0 Then
                            mCONCEPTOS.Item("DVIG").Total = 0
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ENTERO__ As Double
        Dim DEC_ As Double
        Try
            With mCONCEPTOS
                ' Net pay is PERC − DEDU, rounded to whole units with halves going to even. The
                ' difference goes to REDO and is added to DEDU, so PERC − DEDU again equals the
                ' rounded net. For example, 1234.56 rounds to 1235, REDO is −0.44 and DEDU drops
                ' by 0.44.
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                ENTERO__ = Math.Round(.Item("TOTA").Total, 0)
                DEC_ = .Item("TOTA").Total - ENTERO__
                DEC_ = Math.Round(DEC_, 2)
                .Item("REDO").Total = DEC_
                .Item("TOTA").Total = ENTERO__
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Delegates to EXENTOS_INDEMNIZACION_G_ with the same three arguments. The driver
            ' calls it right after the Totals of concepts 32, 32A, 32B and 33 are set.
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
    '-------------------------------------------------------------------------------------------------
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            ' Runs in a fixed order because the steps read totals written by earlier ones. Day
            ' counts come first, since pay routines read DVIG, DVAC, DAUS and the like. SEPD is
            ' computed only for "SEMANAL" periods.
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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
            If mPERIODO.Categoria.Trim = "SEMANAL" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
            ' Perceptions follow. The "F" argument is passed to the routines that take a mode
            ' flag.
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
            p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' From here on, several routines add taxable parts to PGR1 with +=, so PGR1
            ' accumulates across these calls until the PGR1 total step below.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_20A must run before p_20B and the premium step, because it sets DVAC and may seed
            ' concept 21's Cap1 and captured flag.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Runs after concepts 32, 32A, 32B and 33 have their Totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' The fund step runs before concepts 44 and 44A because both add concept 42's Total.
            ' Concept 44 runs before 44A because it assigns EX44 and 44A adds to it.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' Vouchers are computed before c_49_PREVISION_SOCIAL_ and before the totals below.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC, EXEN and PGR1 are summed before deductions and the tax step that follows.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' The tax step uses the settlement's AplicaPagoSubs flag.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' d_56 and d_66 run only when at least one day worked remains in DVIG after the
            ' absences were subtracted.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Provisions come next. PERC and DEDU are then recalculated, so the deductions added
            ' above are included before the final steps.
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' Errors from steps that do not catch their own are shown here, and the remaining
            ' steps of the pass are skipped.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
