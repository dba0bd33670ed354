' Computes the payroll concepts of a worker's settlement (finiquito): proportional vacation and
' aguinaldo up to FechaBaja, indemnity, seniority premium, overtime, bonuses, fund liquidations,
' voucher amounts and several union and housing deductions. Every method works on the shared
' concepts collection, keyed by concept code. Each sets Total and often splits it into Exento and
' Gravado, adding taxable portions into the running PGR1 total. Exempt caps are built from a daily
' base in gPARAMS02, UMA_Diario or SalarioMinimoDf, picked per concept by Exento_UMA or AplicaUma.
' ProcesarCalculoFiniquito fixes the call order, so later concepts read values that earlier ones
' left in the collection. Each method catches its own exceptions and shows them in a message box,
' so a failing concept keeps whatever it had already written and the run goes on.
Imports System.Data
Imports System
Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO

''' <summary>
''' Finiquito variants of concept calculations built on CLS_CRYSTAL_SFO_504;
''' ProcesarCalculoFiniquito interleaves these with many calculation members that this class does
''' not declare itself.
''' </summary>
Public Class CLS_CRYSTAL_SFO_504_fin
Inherits CLS_CRYSTAL_SFO_504

    Dim OPERACION As String

    ''' <summary>
    ''' Prices concepts 10, 11, 17 and 18 from what was captured for each. 10, 17 and 18 share a
    ''' single exempt cap: each later concept subtracts the EX amounts already granted before taking
    ''' its own share, so the blocks must stay in this order. Totals of 17 and 18 are not reset
    ''' here, so when neither of their Cap1/Cap2 rules applies they keep their previous value.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc, _
                              mPERIODO As CLS_PERIODO, _
                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        'Horas Extras Dobles Y Triples
        '10  HORAS_EXTRAS_DOBLES
        '11  HORAS_EXTRAS_TRIPLES
        '12  COMPENSACION_SALARIO

        Try
            Dim _cTRABAJADOR As CLS_TRABAJADOR

            With mCONCEPTOS
                _cTRABAJADOR = mTRABAJADOR
                ' Resets 10, 11 and EX10 so a recalculation starts clean and 17 can use the whole
                ' cap when 10 is not captured. EX17 and EX18 are not reset, so an EX17 left from
                ' an earlier run still counts against 18's cap.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                'Calcula Dobles
                '------------------------------------------------------------------------------------------------
                Dim FactorHE As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                ' FactorHE, declared just above, is 1 when concept 10's Cap1 is below 9 and 2
                ' otherwise. It multiplies the caps of 10, 17 and 18 alike, so the hours captured
                ' for 10 also size the caps of the other two.
                If .Item("10").Capturado = True Then
                    'si fue capturado el concepto, se realiza el calculo con esa cantidad capturada
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        ' Cap1 is hours at double the hourly rate, with the hourly rate taken as
                        ' SueldoDiario / 8. Example: SueldoDiario 400, Cap1 3 gives 50 × 2 × 3 =
                        ' 300. This rule applies only when Cap2 is zero.
                        .Item("10").Total = ((_cTRABAJADOR.SueldoDiario / 8) * 2) * .Item("10").Cap1
                    End If

                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        ' Cap2 is a ready amount, used only when Cap1 is zero. If both are
                        ' non-zero, Total stays at the 0 set above.
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' The cap is the chosen daily base × 5 × FactorHE. Example: base 100 and
                    ' FactorHE 2 give 1000.
                    Dim topeUmaHED As Double = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    topeUmaHED = topeUmaHED * 5 * FactorHE
                    'valida que el sueldo diario no sea mayor al maximo exento 
                    If _cTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        ' When the daily salary does not exceed SalarioMinimoDf, the whole amount
                        ' is exempt, Gravado is zero and nothing goes to PGR1, whatever the cap.
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        'sino
                        If (.Item("10").Total / 2) <= topeUmaHED Then
                            ' Otherwise half the amount is exempt as long as that half fits under
                            ' the cap, and the other half goes to PGR1. Example: Total 300, cap
                            ' 1000: EX10 150, PGR1 +150, Gravado 150.
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' When half exceeds the cap, the exempt part is exactly the cap and
                            ' everything above it is taxed. Example: Total 2400, cap 1000: EX10
                            ' 1000, PGR1 +1400.
                            .Item("EX10").Total = topeUmaHED
                            .Item("PGR1").Total += (.Item("10").Total - topeUmaHED)
                            .Item("10").Exento = topeUmaHED
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                'si fue capturado el concepto, se realiza el calculo con esa cantidad capturada
                '------------------------------------------------------------------------------------------------
                If .Item("11").Capturado Then
                    ' Concept 11 is Cap1 hours at triple the hourly rate (SueldoDiario / 8 × 3),
                    ' with no Cap2 alternative and no exempt share; the whole amount is added to
                    ' PGR1.
                    .Item("11").Total = ((_cTRABAJADOR.SueldoDiario / 8) * 3) * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                'Calcula Triples
                '------------------------------------------------------------------------------------------------
                If .Item("17").Capturado = True Then
                    'si fue capturado el concepto, se realiza el calculo con esa cantidad capturada
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Concept 17 multiplies SueldoDiario itself by 2 per Cap1 unit, not the
                        ' hourly rate. Example: SueldoDiario 400, Cap1 2 gives 1600.
                        .Item("17").Total = (_cTRABAJADOR.SueldoDiario * 2) * .Item("17").Cap1
                    End If

                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    Dim topeUmaHET As Double = IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    topeUmaHET = topeUmaHET * 5 * FactorHE
                    'valida que el sueldo diario no sea mayor al maximo exento
                    If _cTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        'sino
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= topeUmaHET Then
                            ' The half of 17 must fit in what remains of the cap after EX10.
                            ' Example: cap 1000, EX10 300, Total 800: 400 + 300 ≤ 1000, so EX17
                            ' 400 and PGR1 +400.
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' Otherwise 17 gets only the cap left after EX10. Example: cap 1000,
                            ' EX10 600, Total 1000: EX17 400, PGR1 +600.
                            .Item("EX17").Total = topeUmaHET - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = topeUmaHET - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                'Calcula tiempo doble por septimo
                '------------------------------------------------------------------------------------------------
                If .Item("18").Capturado = True Then
                    'si fue capturado el concepto, se realiza el calculo con esa cantidad capturada
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        ' Concept 18 is priced like 17, SueldoDiario × 2 per Cap1 unit, or Cap2 as
                        ' a ready amount.
                        .Item("18").Total = (_cTRABAJADOR.SueldoDiario * 2) * .Item("18").Cap1
                    End If

                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    Dim topeUmaHET18 As Double = IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    topeUmaHET18 = topeUmaHET18 * 5 * FactorHE
                    'valida que el sueldo diario no sea mayor a la cantidad maxima exenta
                    If _cTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        'sino
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= topeUmaHET18 Then
                            ' Half of 18 must fit in the cap after both EX10 and EX17 have been
                            ' taken out. Example: cap 1000, EX10 300, EX17 400, Total 500: 250 +
                            ' 700 ≤ 1000, so EX18 250.
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' Otherwise EX18 is the remainder of the cap after EX10 and EX17, and
                            ' the rest of 18 goes to PGR1. Example: cap 1000, EX10 600, EX17 300,
                            ' Total 400: EX18 100, PGR1 +300.
                            .Item("EX18").Total = topeUmaHET18 - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = topeUmaHET18 - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            ' The exception is reported and swallowed; concepts changed before the failure keep
            ' their new values.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices concept 19 as days × SueldoDiario × gPARAMS02.PrimaDominical. The exempt part is
    ''' limited to one daily base per day and anything over it goes to PGR1. Days come from Cap2,
    ''' which bypasses every exclusion rule, or else from Cap1, which is subject to them.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
                                      mPERIODO As CLS_PERIODO, _
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    ' Entry needs any of Cap1, Cap2 or Capturado. A captured concept with both
                    ' Cap1 and Cap2 at zero reaches neither branch below and computes nothing.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        ' Cap2 days are paid unconditionally; the type, department, position and
                        ' rest-day exclusions are checked only on the Cap1 path.
                        If .Item("19").Cap2 <> 0 Then
                            'Si se necesita pagar manualmente
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            Dim topeUmaPD As Double = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The exempt cap scales with the days paid. Example: base 100, Cap2 2
                            ' gives a 200 cap. A Total of 250 then gives EX19 200 and PGR1 +50; a
                            ' Total of 180 is exempt in full.
                            If .Item("19").Total > topeUmaPD * .Item("19").Cap2 Then
                                .Item("EX19").Total = topeUmaPD * .Item("19").Cap2
                                .Item("PGR1").Total += .Item("19").Total - (topeUmaPD * .Item("19").Cap2)
                                .Item("19").Exento = topeUmaPD * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' InStr looks for the worker's trimmed type anywhere inside the
                            ' parameter string, so this is a substring test. A hit unmarks the
                            ' concept and leaves the function before any amount is set.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Same substring exclusion test applied to the department key.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Same substring exclusion test applied to the position key.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Either of the worker's two rest days set to DOMINGO also excludes
                            ' the payment.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Same pricing and per-day exempt cap as the Cap2 branch, now driven
                            ' by Cap1 days.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim topeUmaPD As Double = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > topeUmaPD * .Item("19").Cap1 Then
                                .Item("EX19").Total = topeUmaPD * .Item("19").Cap1
                                .Item("PGR1").Total += .Item("19").Total - (topeUmaPD * .Item("19").Cap1)
                                .Item("19").Exento = topeUmaPD * .Item("19").Cap1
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

    ''' <summary>
    ''' Sets concept 20A, with days in Cap1 and amount in Total. The route depends on whether 20A
    ''' was captured and on whether the settlement key is F09. Afterwards the day count is copied
    ''' into DVAC, and it is handed to concept 21 when 21 was neither captured nor given a Cap3,
    ''' which decides the path p_21_PRIMA_VACACIONAL_FIN_ takes later.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, _
                                               mPERIODO As CLS_PERIODO, _
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        Dim cTRABAJADOR = mTRABAJADOR
        Dim ccCONCEPTOS = mCONCEPTOS

        Try
            'Calculo De Vacaciones Proporcion 

            'Encontramos el concpeto
            If (mCONCEPTOS.Item("20A").Capturado) Then
                'Si el concepto fue capturado

                If (mCONCEPTOS.Item("20A").Cap1 <> 0) Then
                    ' Captured: Cap1 days × SueldoDiario, or Cap2 as the amount when Cap1 is zero.
                    ' The whole amount is taxable and added to PGR1.
                    mCONCEPTOS.Item("20A").Total = (mCONCEPTOS.Item("20A").Cap1 * cTRABAJADOR.SueldoDiario)
                Else
                    mCONCEPTOS.Item("20A").Total = (mCONCEPTOS.Item("20A").Cap2)
                End If

                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("20A").Total
                mCONCEPTOS.Item("20A").Exento = 0
                mCONCEPTOS.Item("20A").Gravado = (mCONCEPTOS.Item("20A").Total - mCONCEPTOS.Item("20A").Exento)

            ElseIf (mFINIQUITO.ClaveFiniquito.Trim <> "F09") Then
                Dim DIAS As Integer
                Dim DVACAP As Double
                Dim DIAZ As Double
                Dim DIASNO As Double
                Dim SegTR As Double
                Dim IMS_TARA As Double

                ' Clearing 21 here lets the block at the end of this method give it the freshly
                ' computed 20A days.
                mCONCEPTOS.Item("21").Cap1 = 0
                mCONCEPTOS.Item("21").Capturado = False

                'Validamos Si El trabajador no tiene ningun dia de vacaciones capturadas
                '------------------------------------------------------------------------
                DVACAP = 0
                ' Starts from the anniversary date that fnUltimoAniversario returns for
                ' FechaIngreso. When FechaBaja falls before that date, the start moves back one
                ' year so the span always ends at FechaBaja.
                Dim ultimoaniver = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                If (mFINIQUITO.FechaBaja < ultimoaniver) Then
                    ultimoaniver = DateAdd(DateInterval.Year, -1, ultimoaniver)
                End If

                ' The day count includes both ends: anniversary and baja on the same day count as
                ' 1.
                DIAS = CLng(DateDiff(DateInterval.Day, ultimoaniver, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1)

                ' Vacation entitlement earned per calendar day. Example: PrestacionVacaciones 12
                ' gives 12 / 365 ≈ 0.0329 per day.
                DIAZ = cTRABAJADOR.PrestacionVacaciones / 365

                SegTR = DVACAP

                ' Proportional days = rate × DIAS, added to DVACAP, which is always 0 here.
                ' Example: 12 / 365 × 73 = 2.4 days.
                SegTR += DIAZ * DIAS

                IMS_TARA = (SegTR * cTRABAJADOR.SueldoDiario)

                DIASNO = (SegTR * (mCONCEPTOS.Item("20A").Total) * (cTRABAJADOR.PrestacionPrimaVacacional / 100))

                ' Cap1 keeps the fractional days and Total their value (2.4 × SueldoDiario 400 =
                ' 960). The whole amount is taxable and goes to PGR1.
                mCONCEPTOS.Item("20A").Cap1 = SegTR
                mCONCEPTOS.Item("20A").Total = IMS_TARA
                mCONCEPTOS.Item("PGR1").Total += IMS_TARA
                mCONCEPTOS.Item("20A").Exento = 0
                mCONCEPTOS.Item("20A").Gravado = (mCONCEPTOS.Item("20A").Total - mCONCEPTOS.Item("20A").Exento)

            ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                Dim NumAniver As Integer

                mCONCEPTOS.Item("21").Cap1 = 0
                mCONCEPTOS.Item("21").Capturado = False

                ' Whole years of service: inclusive days since FechaIngreso divided by 365 with
                ' integer division, and never less than 1. Example: 800 days give 2; 200 days give
                ' 0, which becomes 1.
                NumAniver = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                NumAniver = NumAniver \ 365
                NumAniver = Convert.ToInt32(Decimal.Truncate(NumAniver))
                NumAniver = IIf(NumAniver <= 0, 1, NumAniver)

                Dim Vacaciones_dif As Double = 0
                Dim rowVacaciones As DataRow
                ' Only the first row of the factor table is read, and a DBNull VACACIONES_DIF
                ' counts as 0. A table with no rows makes Rows(0) raise, and the method ends in
                ' its catch.
                Dim dtFactores As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", NumAniver)

                If (dtFactores IsNot Nothing) Then
                    rowVacaciones = dtFactores.Rows(0)
                    Vacaciones_dif = IIf(IsDBNull(rowVacaciones("VACACIONES_DIF")) = False, rowVacaciones("VACACIONES_DIF"), 0)

                End If

                ' On the F09 route the days come from the factor, priced at SueldoDiario. This
                ' route sets Exento and Gravado but adds nothing to PGR1.
                mCONCEPTOS.Item("20A").Cap1 = Vacaciones_dif
                mCONCEPTOS.Item("20A").Total = Vacaciones_dif * cTRABAJADOR.SueldoDiario
                mCONCEPTOS.Item("20A").Exento = 0
                mCONCEPTOS.Item("20A").Gravado = (mCONCEPTOS.Item("20A").Total - mCONCEPTOS.Item("20A").Exento)
            End If

            ' DVAC receives 20A's Cap1 on every route; on the captured route that is 0 when only
            ' Cap2 carried the amount.
            mCONCEPTOS.Item("DVAC").Total = mCONCEPTOS.Item("20A").Cap1

            ' Both computed routes cleared 21 above, so unless 21 has a Cap3 it inherits the 20A
            ' days here and becomes captured. That sends p_21_PRIMA_VACACIONAL_FIN_, which runs
            ' after this, down its captured path.
            If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    mCONCEPTOS.Item("21").Cap1 = mCONCEPTOS.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the remaining vacation balance as concept 20B: balance days × SueldoDiario, fully
    ''' taxable, with nothing added to PGR1. The days come from a captured Cap1 or, when PagaVac is
    ''' "SI", from the worker's row in gdtVACACIONESSALDOS.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc, _
                                      mPERIODO As CLS_PERIODO, _
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        Try
            Dim _ccCONCEPTOS = mCONCEPTOS
            Dim _cTRABAJADOR = mTRABAJADOR
            Dim _Finiquito = mFINIQUITO

            Dim row As DataRow()
            Dim VacacionesSaldo As Integer = 0
            Dim VacacionesPres As Integer = 0
            Dim VacacionesDur As Integer = 0

            'Calculo De Vacaciones Proporcion 
            'Encontramos el concpeto
            If (_ccCONCEPTOS.Item("20B").Capturado) Then
                'Si el concepto fue capturado
                VacacionesSaldo = _ccCONCEPTOS.Item("20B").Cap1
            Else
                If (_Finiquito.PagaVac = "SI") Then
                    ' Only the first row matching the worker key is used. With no match, or when
                    ' PagaVac is not "SI", all three values stay 0.
                    row = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & _Finiquito.ClaveTrabajador & "'")
                    If (row.Length > 0) Then
                        ' CType to Integer rounds fractional table values to whole days.
                        VacacionesSaldo = CType(row(0).Item("SALDO"), Integer)
                        VacacionesPres = CType(row(0).Item("PRESTACION"), Integer)
                        VacacionesDur = CType(row(0).Item("DURACION"), Integer)
                        'Asignamos el numero de dias de vacaciones
                        _ccCONCEPTOS.Item("20B").Cap1 = VacacionesSaldo
                        _ccCONCEPTOS.Item("20B").Cap2 = VacacionesPres
                        _ccCONCEPTOS.Item("20B").Cap3 = VacacionesDur
                    End If
                End If
            End If

            ' Written on every path. In the captured case Cap1 is written back as the Integer
            ' balance and Cap2 and Cap3 become 0.
            _ccCONCEPTOS.Item("20B").Cap1 = VacacionesSaldo
            _ccCONCEPTOS.Item("20B").Cap2 = VacacionesPres
            _ccCONCEPTOS.Item("20B").Cap3 = VacacionesDur

            'Calculamos el la cantidad de dias de vacaciones
            _ccCONCEPTOS.Item("20B").Total = (VacacionesSaldo * _cTRABAJADOR.SueldoDiario)
            _ccCONCEPTOS.Item("20B").Exento = 0

            _ccCONCEPTOS.Item("20B").Gravado = _ccCONCEPTOS.Item("20B").Total

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Picks the captured or the proportional vacation-premium calculation.
    ''' p_20A_VacacionesProporcion may have marked 21 as captured just before this runs, which sends
    ''' it to the captured branch.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
                                          mPERIODO As CLS_PERIODO, _
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        'Determinar Las Vacaciones Proporcionales
        '-----------------------------------------------------------------
        Try
            Dim _ccCONCEPTOS = mCONCEPTOS
            Dim _cTRABAJADOR = mTRABAJADOR
            Dim _cPERIODO = mPERIODO
            Dim _ctCONCEPTO9 = mCONCEPTOSANUALES

            If _ccCONCEPTOS.Item("21").Capturado Or _ccCONCEPTOS.Item("21").Cap3 <> 0 Then
                Call p_21_PRIMA_VACACIONAL_CAPTURADA_(_cTRABAJADOR, _cPERIODO, _ccCONCEPTOS, _ctCONCEPTO9)
            Else
                Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(_cTRABAJADOR, _cPERIODO, _ccCONCEPTOS, _ctCONCEPTO9)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets concept 30 from a captured amount, from days worked this year net of absences, or for
    ''' F09 from a factor table. It then splits the amount against an annual exempt limit of 30
    ''' daily bases, reduced by the EX30 already accumulated this year in the annual concepts.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc, _
                                             mPERIODO As CLS_PERIODO, _
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim _ccCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _cTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
            'INICIALIZACIÓN DE VARIABLES TEMPORALES

            With _ccCONCEPTOS
                ' When captured, Cap1 or Cap2 is taken directly as the amount; neither is
                ' multiplied by salary here.
                If .Item("30").Capturado Then
                    'Verificamos si se capturo la cantidad de Dias
                    'Determina Proporcion Trabajada
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    If (mFINIQUITO.ClaveFiniquito.Trim <> "F09") Then
                        ' The start is January 1 of the leaving year. "01/01" reads the same in
                        ' day-first and month-first cultures.
                        Dim FechaVal As Date = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                        ' Someone hired during the leaving year accrues only from FechaIngreso.
                        If (mFINIQUITO.FechaIngreso >= FechaVal) Then
                            FechaVal = mFINIQUITO.FechaIngreso
                        End If

                        ' Absences are counted one row per day; rows of types F, P, X and S
                        ' falling between the start date and FechaBaja reduce the days that
                        ' accrue.
                        Dim dtAusentismos As DataTable = _cTRABAJADOR.GetAusentismos()

                        Dim strfiltro As String

                        Dim faltas As Integer = 0
                        If dtAusentismos IsNot Nothing Then
                            ' DataTable filter date literals between # marks are read month-first,
                            ' so the dates are formatted MM/dd/yyyy whatever the machine's
                            ' culture.
                            strfiltro = "(fecha_ausentismo>=#" & Format(FechaVal, "MM/dd/yyyy") & "#) AND " & _
                                        "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                        "(tipo_ausentismo IN ('F','P','X','S'))"

                            faltas = dtAusentismos.Select(strfiltro).Length
                        End If

                        ' Inclusive day count minus the absences. Example: 100 days with 4
                        ' absences give 96.
                        Dim DiasAguinaldo As Integer = CLng(DateDiff(DateInterval.Day, FechaVal, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1) - faltas

                        ' Accrued days = PrestacionAguinaldo / 365 × days. Example: 15 / 365 × 96
                        ' ≈ 3.945 days; × SueldoDiario 400 ≈ 1578.08 in Total, and Cap1 keeps
                        ' 3.945.
                        Dim Agui_Unit As Double = _cTRABAJADOR.PrestacionAguinaldo / 365
                        Dim AGTR As Double = DiasAguinaldo
                        Dim IMS_TARA As Double = Agui_Unit * AGTR * _cTRABAJADOR.SueldoDiario

                        .Item("30").Cap1 = Agui_Unit * AGTR
                        .Item("30").Total = IMS_TARA
                    ElseIf (mFINIQUITO.ClaveFiniquito.Trim = "F09") Then

                        Dim NumAniver As Integer
                        Dim Facto_AG As Integer

                        ' Whole years of service, counted the same way as in
                        ' p_20A_VacacionesProporcion: inclusive days \ 365, at least 1.
                        NumAniver = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                        NumAniver = NumAniver \ 365
                        NumAniver = Convert.ToInt32(Decimal.Truncate(NumAniver))
                        NumAniver = IIf(NumAniver <= 0, 1, NumAniver)

                        Dim rowAguinaldo As DataRow

                        Facto_AG = 0

                        ' Facto_AG is an Integer, so a fractional AGUINALDO_DIF is rounded when
                        ' assigned. DBNull counts as 0, and a table with no rows raises inside the
                        ' Try.
                        Dim dtFactores As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", NumAniver)

                        If (dtFactores IsNot Nothing) Then
                            rowAguinaldo = dtFactores.Rows(0)
                            Facto_AG = IIf(IsDBNull(rowAguinaldo("AGUINALDO_DIF")) = False, rowAguinaldo("AGUINALDO_DIF"), 0)
                        End If
                        'Calculamos el la cantidad de dias de aguinaldo
                        .Item("30").Cap1 = Facto_AG
                        .Item("30").Total = Facto_AG * _cTRABAJADOR.SueldoDiario
                    End If
                End If

                Dim AguinaldoExentoTR As Double
                ' Exempt room = 30 daily bases minus what EX30 already accumulated this year,
                ' floored at 0. Example: base 100 gives 3000; 1000 already used leaves 2000.
                AguinaldoExentoTR = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                AguinaldoExentoTR = AguinaldoExentoTR - mANUALES.Item("EX30").AcumuladoAnual
                AguinaldoExentoTR = IIf(AguinaldoExentoTR < 0, 0, AguinaldoExentoTR)

                ' Total above the room: the room is exempt and the rest is Gravado. Example: room
                ' 2000, Total 2500: Exento 2000, Gravado 500.
                If (.Item("30").Total > AguinaldoExentoTR And AguinaldoExentoTR > 0) Then
                    .Item("EX30").Total = AguinaldoExentoTR
                    .Item("30").Exento = AguinaldoExentoTR
                    .Item("30").Gravado = (.Item("30").Total - .Item("30").Exento)
                ElseIf (.Item("30").Total <= AguinaldoExentoTR And AguinaldoExentoTR > 0) Then
                    ' Total within the room is exempt in full.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = (.Item("30").Total - .Item("30").Exento)
                ElseIf (AguinaldoExentoTR = 0) Then

                    ' With no room left, the whole amount is Gravado.
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = (.Item("30").Total - .Item("30").Exento)
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets concept 32 as days and amount. Under settlement key F05 the captured values are ignored
    ''' and the daily rate is concept 32's own Cap3 in place of SueldoDiario. For other keys a
    ''' captured concept wins; otherwise the first non-zero settlement figure is used:
    ''' AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias, then AntiguedadDias. Exento and
    ''' Gravado are not set here.
    ''' </summary>
    Public Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc, _
                               mPERIODO As CLS_PERIODO, _
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        Try
            Dim _ctCONCEPTO As CLS_CONCEPTO
            _ctCONCEPTO = mCONCEPTOS.Item("32")

            ' Captured, for keys other than F05: Cap1 is days at SueldoDiario, and Cap2 or Cap3 is
            ' a ready amount, tried in that order.
            If _ctCONCEPTO.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                If _ctCONCEPTO.Cap1 <> 0 Then
                    _ctCONCEPTO.Total = (_ctCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario)
                ElseIf _ctCONCEPTO.Cap2 <> 0 Then
                    _ctCONCEPTO.Total = (_ctCONCEPTO.Cap2)
                ElseIf _ctCONCEPTO.Cap3 <> 0 Then
                    _ctCONCEPTO.Total = (_ctCONCEPTO.Cap3)
                Else
                    _ctCONCEPTO.Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' A fixed amount is taken as given; Cap1 is back-derived as amount /
                        ' SueldoDiario so it still shows a day figure.
                        _ctCONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        _ctCONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months count as 30 days each. Example: 3 months at SueldoDiario 400 give
                        ' Cap1 90 and Total 36000.
                        _ctCONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        _ctCONCEPTO.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        _ctCONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                        _ctCONCEPTO.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        _ctCONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                        _ctCONCEPTO.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' Same precedence for F05, but priced at Cap3. Example: Cap3 500 and 90 days
                    ' give 45000. When all four figures are zero, Cap1 and Total keep their
                    ' earlier values.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        _ctCONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / _ctCONCEPTO.Cap3
                        _ctCONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        _ctCONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        _ctCONCEPTO.Total = ((mFINIQUITO.IndemnizacionMeses * 30) * _ctCONCEPTO.Cap3)
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        _ctCONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                        _ctCONCEPTO.Total = mFINIQUITO.IndeminizacionDias * _ctCONCEPTO.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        _ctCONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                        _ctCONCEPTO.Total = mFINIQUITO.AntiguedadDias * _ctCONCEPTO.Cap3
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 32A, fully taxable. A captured concept supplies its years in Cap1 and its
    ''' amount in Cap2. When the key is F03 or the worker's Antiguedad is at least 15, Cap1 and
    ''' Total are recomputed from the year count, which overwrites a captured Total as well.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc, _
                                                     mPERIODO As CLS_PERIODO, _
                                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim _cTRABAJADOR = mTRABAJADOR
            Dim _ccCONCEPTOS = mCONCEPTOS
            Dim tipoSalarioMinimo As Double
            Dim Cant_dias As Double

            Dim _Finiquito = mFINIQUITO

            tipoSalarioMinimo = IIf(_ccCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If _ccCONCEPTOS.Item("32A").Capturado Then
                'Si el concepto fue capturado se toma esa cantidad
                Cant_dias = _ccCONCEPTOS.Item("32A").Cap1
                _ccCONCEPTOS.Item("32A").Total = _ccCONCEPTOS.Item("32A").Cap2
            Else
                ' Years = AntiguedadDias / 365. A fraction of 0.49 or more rounds up to the next
                ' whole year; a smaller fraction is kept as is, not truncated. Example: 2000 days
                ' ≈ 5.479 gives 6; 1900 days ≈ 5.205 stays 5.205.
                Cant_dias = _Finiquito.AntiguedadDias
                Cant_dias = Cant_dias / 365
                If ((Cant_dias - Decimal.Truncate(Cant_dias)) >= 0.49) Then
                    Cant_dias = Decimal.Truncate(Cant_dias) + 1
                Else
                    Cant_dias = _Finiquito.AntiguedadDias / 365
                End If
            End If

            ' With zero or negative years, Cap1 and Total keep whatever the captured branch or an
            ' earlier run left, and only the Exento/Gravado split below runs.
            If Cant_dias > 0 Then

                If _Finiquito.ClaveFiniquito = "F03" Then
                    ' Cap1 = years × (worker Antiguedad × 365), priced at SueldoDiario. When both
                    ' conditions hold the second block writes the same values again.
                    _ccCONCEPTOS.Item("32A").Cap1 = (Cant_dias * (_cTRABAJADOR.Antiguedad * 365))
                    _ccCONCEPTOS.Item("32A").Total = _cTRABAJADOR.SueldoDiario * _ccCONCEPTOS.Item("32A").Cap1
                End If

                If _cTRABAJADOR.Antiguedad >= 15 Then
                    _ccCONCEPTOS.Item("32A").Cap1 = (Cant_dias * (_cTRABAJADOR.Antiguedad * 365))
                    _ccCONCEPTOS.Item("32A").Total = _cTRABAJADOR.SueldoDiario * _ccCONCEPTOS.Item("32A").Cap1
                End If

            End If

            ' No share of 32A is exempt; Gravado equals Total.
            _ccCONCEPTOS.Item("32A").Exento = 0
            _ccCONCEPTOS.Item("32A").Gravado = (_ccCONCEPTOS.Item("32A").Total - _ccCONCEPTOS.Item("32A").Exento)

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 32B is set only when captured, from Cap1 as an amount; otherwise Total is left
    ''' untouched and no exempt split is made.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
                                     mPERIODO As CLS_PERIODO, _
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim _ccCONCEPTOS = mCONCEPTOS

            If _ccCONCEPTOS.Item("32B").Capturado Then
                _ccCONCEPTOS.Item("32B").Total = _ccCONCEPTOS.Item("32B").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 33 at a daily rate of SueldoDiario capped at twice the chosen daily base. The
    ''' rate is multiplied by the captured days, or, for key F03 or a worker Antiguedad of at least
    ''' 15, by PrimaAntiguedad × rounded settlement years. Exento and Gravado are left for later
    ''' steps; c_EXENTOS_INDEMNIZACION_ is called right after these concepts.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, _
                                    mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        Try

            Dim tipoSalarioMinimo As Double
            tipoSalarioMinimo = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' Captured days are paid at the lower of SueldoDiario and twice the base.
                    ' Example: base 100 and SueldoDiario 400 give 200 per day, so Cap1 10 pays
                    ' 2000.
                    If mTRABAJADOR.SueldoDiario > (tipoSalarioMinimo * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (tipoSalarioMinimo * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then

                    ' The years come from the settlement's Antiguedad, while the condition below
                    ' uses the worker's. A fraction of 0.49 or more rounds up, smaller ones
                    ' truncate. Example: 7.6 gives 8 and 7.3 gives 7.
                    Dim PrimaAntiguedadDias As Double = mFINIQUITO.Antiguedad

                    If (PrimaAntiguedadDias - Decimal.Truncate(PrimaAntiguedadDias) >= 0.49) Then
                        PrimaAntiguedadDias = Decimal.Truncate(PrimaAntiguedadDias) + 1
                    Else
                        PrimaAntiguedadDias = Decimal.Truncate(PrimaAntiguedadDias)
                    End If

                    ' Total = capped rate × PrimaAntiguedad × years. Example: rate 200,
                    ' PrimaAntiguedad 12, 8 years give 19200; Cap1 records PrimaAntiguedad.
                    If mTRABAJADOR.SueldoDiario > (tipoSalarioMinimo * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((tipoSalarioMinimo * 2) * mFINIQUITO.PrimaAntiguedad) * PrimaAntiguedadDias
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * PrimaAntiguedadDias
                    End If
                End If

                ' Same computation for workers with at least 15 years; when key F03 also applies
                ' it simply writes the same values again.
                If mTRABAJADOR.Antiguedad >= 15 Then

                    Dim PrimaAntiguedadDias As Double = mFINIQUITO.Antiguedad

                    If (PrimaAntiguedadDias - Decimal.Truncate(PrimaAntiguedadDias) >= 0.49) Then
                        PrimaAntiguedadDias = Decimal.Truncate(PrimaAntiguedadDias) + 1
                    Else
                        PrimaAntiguedadDias = Decimal.Truncate(PrimaAntiguedadDias)
                    End If

                    If mTRABAJADOR.SueldoDiario > (tipoSalarioMinimo * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((tipoSalarioMinimo * 2) * mFINIQUITO.PrimaAntiguedad) * PrimaAntiguedadDias
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * PrimaAntiguedadDias
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
                                             mPERIODO As CLS_PERIODO, _
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             mSALDOS As CLS_SALDOS_COLLECTION, _
                                             mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                ' Only a captured Cap1 sets the amount. Otherwise Total keeps what earlier steps
                ' left and is still added to PGR1 below.
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If

                ' p_41C_PREMIO_ASISTENCIA_CC_FIN_ runs after this and can add to 40B's Total.
                ' That later amount is not added to PGR1 here.
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = (.Item("40B").Total - .Item("40B").Exento)
            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
                                           mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           mSALDOS As CLS_SALDOS_COLLECTION, _
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    ' A non-zero Cap2 wins over Cap1. The resulting amount is mirrored into 53E
                    ' only on this captured path.
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If

                    .Item("53E").Total = .Item("41A").Total
                End If

                ' Whatever Total 41A holds is added to PGR1 and treated as fully taxable.
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = (.Item("41A").Total - .Item("41A").Exento)
            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try

    End Function

    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
                                            mPERIODO As CLS_PERIODO, _
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            mSALDOS As CLS_SALDOS_COLLECTION, _
                                            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim _cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41C").Capturado Then
                    ' Cap1 days × SueldoDiario. The amount is also folded into 40B's Total and
                    ' Gravado after p_40B_PREMIO_PUNTUALIDAD_A_FIN_ has already counted 40B into
                    ' PGR1, so PGR1 receives it only once, through 41C below.
                    .Item("41C").Total = .Item("41C").Cap1 * _cTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("40B").Total + .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = (.Item("40B").Total - .Item("40B").Exento)
                End If

                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = (.Item("41C").Total - .Item("41C").Exento)
            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 44 is treated as fully exempt. It is a captured amount, taking the first non-zero
    ''' Cap, or else the worker's 54 balance plus this period's concept 42. EX44 is assigned here
    ''' and only accumulated by p_44A_LiquidacionFondoAhorroEmpresa, so this method must run first
    ''' for EX44 to hold both.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, _
                                                   mPERIODO As CLS_PERIODO, _
                                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    'Validamos si El concepto se capturo en el periodo
                    '-----------------------------------------------------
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
                    ' Assignment, not accumulation: it discards any EX44 value set earlier.
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' Without a 54 balance, Total and Exento are not reset, so concept 42 is added
                    ' onto whatever they already held.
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

    ''' <summary>
    ''' Same scheme for concept 44A, using the 54A balance plus concept 42, but adding to EX44
    ''' instead of replacing it.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, _
                                                 mPERIODO As CLS_PERIODO, _
                                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado Then
                    'Validamos si El concepto se capturo en el periodo
                    '----------------------------------------------------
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
                    ' Without a 54A balance the previous Total and Exento stay, and concept 42 is
                    ' added on top.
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

    ''' <summary>
    ''' Sets concept 45 and mirrors it into 49, where the exempt split is kept. A captured Cap1 is
    ''' exempt in full. A computed amount, SueldoDiario × days × a factor chosen by worker type, is
    ''' exempt only up to one daily base per day. Concept 45 itself gets no Exento or Gravado here.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(mTRABAJADOR As CLS_TRABAJADORc, _
                                   mPERIODO As CLS_PERIODO, _
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   mSALDOS As CLS_SALDOS_COLLECTION, _
                                   mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim _cTRABAJADOR As CLS_TRABAJADORc
        Try
            Dim _cPERIODO = mPERIODO
            _cTRABAJADOR = mTRABAJADOR
            Dim _ccCONCEPTOS = mCONCEPTOS

            Dim dias As Integer

            CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(_cTRABAJADOR.Clave.Trim, _cPERIODO.Ejercicio, _cPERIODO.MesAcumula)
            CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(_cTRABAJADOR.Clave.Trim, _cPERIODO.Ejercicio, _cPERIODO.MesAcumula)
            'Valida cual es la vigencia que va a ocupar (ANTERIOR O ACTUAL)

            If _ccCONCEPTOS.Item("DVIG").Total <> 0 And _ccCONCEPTOS.Item("DNOM").Total = 0 Then
                ' Day basis: DVIG alone, DNOM alone, or DNOM when both are non-zero. When both are
                ' zero, dias stays 0 before the additions below.
                dias = _ccCONCEPTOS.Item("DVIG").Total
            ElseIf _ccCONCEPTOS.Item("DVIG").Total = 0 And _ccCONCEPTOS.Item("DNOM").Total <> 0 Then
                dias = _ccCONCEPTOS.Item("DNOM").Total
            ElseIf _ccCONCEPTOS.Item("DVIG").Total <> 0 And _ccCONCEPTOS.Item("DNOM").Total <> 0 Then
                dias = _ccCONCEPTOS.Item("DNOM").Total
            End If

            'Ausentismos de Pago de Sueldo
            dias = dias + _ccCONCEPTOS.Item("SEPD").Total + _ccCONCEPTOS.Item("DPEND").Total

            'Calcula Tope De Vales Tabla GOB 
            Dim TopeDiario As Double = CDbl(IIf(_ccCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
            ' Multiplying by 30 and dividing by 30 cancel, so the cap is one daily base per day.
            ' Example: base 100 and 12 days give 1200.
            TopeDiario = TopeDiario / 30
            TopeDiario = TopeDiario * dias

            Dim ValeDespensa As Double = 0
            ' Cleared first so that no earlier Total survives on either path.
            _ccCONCEPTOS.Item("45").Total = ValeDespensa

            If (_ccCONCEPTOS.Item("45").Capturado = True) Then
                'Si esta capturado el Concepto
                '--------------------------------
                ValeDespensa = _ccCONCEPTOS.Item("45").Cap1
                ' A captured Cap1 is used as is and is exempt in full, with no per-day cap.
                _ccCONCEPTOS.Item("45").Total = ValeDespensa

                _ccCONCEPTOS.Item("49").Total = _ccCONCEPTOS.Item("45").Total
                _ccCONCEPTOS.Item("EX49").Total = ValeDespensa
                _ccCONCEPTOS.Item("49").Exento = ValeDespensa
                _ccCONCEPTOS.Item("49").Gravado = _ccCONCEPTOS.Item("49").Total - _ccCONCEPTOS.Item("49").Exento

            Else

                'Si se calcula el VALE DE DESPENSA Con LOS DIAS
                '-----------------------------------------------

                Dim ValeDEspensa_Aux As Double 'Monto De Vale De Despensa
                ' The first letter of the trimmed worker type chooses the factor: "S" uses
                ' ValesDespensaSp, anything else ValesDespensaCp.
                If Mid(_cTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    'Si el TR es sindicalizado
                    ValeDEspensa_Aux = gPARAMS02.ValesDespensaSp 'Toma el gobal para sindicalizados
                Else
                    'Si no es sindicalizado
                    ValeDEspensa_Aux = gPARAMS02.ValesDespensaCp 'Toma el global para no sindicalizados
                End If

                ' Example with a factor of 0.1: 400 × 12 × 0.1 = 480. The exempt part is the lower
                ' of this and the cap: 480 against a cap of 1200 is exempt in full.
                ValeDespensa = _cTRABAJADOR.SueldoDiario * dias * ValeDEspensa_Aux

                _ccCONCEPTOS.Item("45").Total = ValeDespensa

                Dim TotalValeDutil As Double = IIf(_ccCONCEPTOS.Item("45").Total <= TopeDiario, _ccCONCEPTOS.Item("45").Total, TopeDiario)

                _ccCONCEPTOS.Item("49").Total = _ccCONCEPTOS.Item("45").Total
                _ccCONCEPTOS.Item("EX49").Total = TotalValeDutil

                _ccCONCEPTOS.Item("49").Exento = TotalValeDutil
                _ccCONCEPTOS.Item("49").Gravado = _ccCONCEPTOS.Item("49").Total - _ccCONCEPTOS.Item("49").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & _cTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 45A, added in full to PGR1 and fully taxable. It is a captured Cap2 amount; or
    ''' a captured Cap1 prorated over days for company "004"; or, for company "006" category "C",
    ''' 10% of the daily salary over days summed across the current and previous months. Computed
    ''' amounts are capped at 30 daily bases.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
                                            mPERIODO As CLS_PERIODO, _
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            mSALDOS As CLS_SALDOS_COLLECTION, _
                                            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim _ccCONCEPTOS = mCONCEPTOS
            Dim _cTRABAJADOR = mTRABAJADOR
            Dim _ctCONCEPTO8 = mANUALES
            Dim _cPERIODO = mPERIODO

            ' Cleared so that companies with no matching rule end at 0.
            _ccCONCEPTOS.Item("45A").Total = 0

            'Calculea los Dias Del Mes Actual
            '----------------------------------------
            _cTRABAJADOR.LoadKardexBasico()

            ' Days in the month of the period's FechaInicial, used as the proration divisor for
            ' company "004" outside category "C".
            Dim DiasMesAct As Double = Date.DaysInMonth(Year(_cPERIODO.FechaInicial), Month(_cPERIODO.FechaInicial))
            Dim DiasMesActVigencia, DiasMesAntVigencia, DiasTotVigencia As Double

            'Calcula los dias de mes Actual
            '------------------------------------------------------
            DiasMesActVigencia = _ccCONCEPTOS.Item("DVIG").Total + _ccCONCEPTOS.Item("DVAC").Total + _ccCONCEPTOS.Item("SEPD").Total + _ccCONCEPTOS.Item("DPEND").Total
            DiasMesActVigencia = DiasMesActVigencia - _ccCONCEPTOS.Item("DAUS").Total
            DiasMesActVigencia = DiasMesActVigencia + _ccCONCEPTOS.Item("DIASO").Total

            'Calcula los dias del mes anterior
            '-----------------------------------------------------
            DiasMesAntVigencia = _ctCONCEPTO8.Item("DVIG").AcumuladoMensual + _ctCONCEPTO8.Item("DVAC").AcumuladoMensual + _ctCONCEPTO8.Item("SEPD").AcumuladoMensual + _ctCONCEPTO8.Item("DPEND").AcumuladoMensual
            DiasMesAntVigencia = DiasMesAntVigencia - _ctCONCEPTO8.Item("DAUS").AcumuladoMensual
            DiasMesAntVigencia = DiasMesAntVigencia + _ctCONCEPTO8.Item("DIASO").AcumuladoMensual

            'Total de Vigencia Dias
            DiasTotVigencia = DiasMesActVigencia + DiasMesAntVigencia

            Dim ValeComp_Exento_TR As Double
            ' Cap = 30 daily bases rounded to a whole unit. Example: base 100.4 gives 3012.
            ValeComp_Exento_TR = (IIf(_ccCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30

            ValeComp_Exento_TR = Math.Round(ValeComp_Exento_TR, 0)

            If _ccCONCEPTOS.Item("45A").Capturado Then
                'Si el concepto fue capturado en el periodo de calculo
                '------------------------------------------------------
                If _ccCONCEPTOS.Item("45A").Cap2 <> 0 Then
                    _ccCONCEPTOS.Item("45A").Total = _ccCONCEPTOS.Item("45A").Cap2
                Else
                    ' Company "004": category "C" prorates Cap1 over 30 days, others over the real
                    ' month length. Example: Cap1 600, 31-day month, 20 days ≈ 387.10. For other
                    ' companies Total stays at 0 and the cap check has no effect.
                    If _cTRABAJADOR.ClaveCompania.Trim = "004" Then
                        If _cTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            _ccCONCEPTOS.Item("45A").Total = (((_ccCONCEPTOS.Item("45A").Cap1) / 30) * (DiasMesActVigencia))
                        Else
                            _ccCONCEPTOS.Item("45A").Total = (((_ccCONCEPTOS.Item("45A").Cap1) / DiasMesAct) * (DiasMesActVigencia))
                        End If
                    End If

                    If _ccCONCEPTOS.Item("45A").Total > (ValeComp_Exento_TR) Then
                        _ccCONCEPTOS.Item("45A").Total = (ValeComp_Exento_TR)
                    End If
                End If

            ElseIf _cTRABAJADOR.ClaveCompania.Trim = "006" Then
                If _cTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    'Calcualamos la Total de VAles Despenza
                    _ccCONCEPTOS.Item("45A").Total = (_cTRABAJADOR.SueldoDiario * 0.1) * (DiasTotVigencia)

                    If _ccCONCEPTOS.Item("45A").Total > (ValeComp_Exento_TR) Then
                        _ccCONCEPTOS.Item("45A").Total = (ValeComp_Exento_TR)
                    End If
                End If
            End If

            _ccCONCEPTOS.Item("PGR1").Total += _ccCONCEPTOS.Item("45A").Total

            _ccCONCEPTOS.Item("45A").Exento = 0
            _ccCONCEPTOS.Item("45A").Gravado = (_ccCONCEPTOS.Item("45A").Total - _ccCONCEPTOS.Item("45A").Exento)

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 49Y takes the first non-zero captured Cap, or else the 64 balance. When neither
    ''' applies, Total keeps its previous value. No exempt split is made here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc, _
                                            mPERIODO As CLS_PERIODO, _
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            mSALDOS As CLS_SALDOS_COLLECTION)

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
                ElseIf mSALDOS.Item("64") IsNot Nothing Then
                    .Total = mSALDOS.Item("64").Saldo
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 49Z is set only from a captured Cap (the first non-zero one); otherwise Total is
    ''' left as it was.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc, _
                                           mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           mSALDOS As CLS_SALDOS_COLLECTION)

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
    ''' Overridable, so a subclass can replace the whole settlement tax step. The work is delegated
    ''' with AplicaPagoSubs, which ProcesarCalculoFiniquito takes from the settlement.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc, _
                                                           mPERIODO As CLS_PERIODO, _
                                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                           mANUALES As CLS_COLLECTION_CONCEPTOS, AplicaPagoSubs As Boolean)

        Try
            'Calcula el ISPT del finiquito con todo lo que pide la funcion
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 53 is a captured Cap1, or otherwise a copy of concept 45's Total floored at 0, so
    ''' p_45_ValesDespensa_FIN must run first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc, _
                                    mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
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

    ''' <summary>
    ''' Savings-fund return deduction. When not captured, it is the worker and company balances
    ''' plus twice this period's concept 42 contribution, less the 54B already deducted this
    ''' year. A missing company balance counts as 0.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, _
                                           mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim Descuento_Anual As Double = mANUALES.Item("54B").AcumuladoAnual

            With mCONCEPTOS.Item("54B")
                If .Capturado Then
                    'Validar Si El Concepto Fue Capturado O Se Calcula
                    '------------------------------------------------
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
                    ' Without a 54 balance the Total keeps its previous value, even when a 54A
                    ' balance exists. Example: 54 at 5000, 54A at 5000, concept 42 at 300 and 1000
                    ' already deducted give 10000 + 600 − 1000 = 9600.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = ((mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") IsNot Nothing, mSALDOS.Item("54A").Saldo, 0)) + (mCONCEPTOS.Item("42").Total * 2)) - Descuento_Anual
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets union dues, concept 58: a captured Cap1, or, only when DVIG is non-zero, an amount
    ''' chosen by worker category, company and branch. Every case that matches no rule ends at 0
    ''' because Total is cleared first.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
                                    mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim _ccCONCEPTOS = mCONCEPTOS
            Dim _cTRABAJADOR = mTRABAJADOR
            Dim _ctCONCEPTO8 = mANUALES

            Dim tipoSalarioMinimo As Double
            tipoSalarioMinimo = IIf(_ccCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            _ccCONCEPTOS.Item("58").Total = 0

            If _ccCONCEPTOS.Item("58").Capturado Then
                _ccCONCEPTOS.Item("58").Total = _ccCONCEPTOS.Item("58").Cap1
            Else
                If _ccCONCEPTOS.Item("DVIG").Total <> 0 Then
                    ' And binds tighter than Or. The flat CuotaSindicalMonto applies either to
                    ' category "S" workers of companies outside the listed keys when the amount is
                    ' non-zero, or to any worker of company "005" whose branch is not "005",
                    ' whatever their category.
                    If (_cTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (_cTRABAJADOR.ClaveCompania.Trim <> "001" And _cTRABAJADOR.ClaveCompania.Trim <> "002" And _cTRABAJADOR.ClaveCompania.Trim <> "003" And _cTRABAJADOR.ClaveCompania.Trim <> "004" And _cTRABAJADOR.ClaveCompania.Trim <> "006" And _cTRABAJADOR.ClaveCompania.Trim <> "012" And _cTRABAJADOR.ClaveCompania.Trim <> "009")) Or (_cTRABAJADOR.ClaveCompania.Trim = "005" And _cTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                        _ccCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        If _cTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            If _cTRABAJADOR.ClaveCompania.Trim = "003" Then
                                ' Company "003" charges 3% of the daily salary per DNOM day.
                                ' Example: 400 × 0.03 × 10 = 120.
                                _ccCONCEPTOS.Item("58").Total = (_cTRABAJADOR.SueldoDiario * 0.03) * _ccCONCEPTOS.Item("DNOM").Total
                            End If

                            If _cTRABAJADOR.ClaveCompania.Trim = "009" And _ccCONCEPTOS.Item("DNOM").Total > 0 Then
                                ' Company "009" charges twice CuotaSindicalMonto less what concept
                                ' 58A, not 58, accumulated this month.
                                _ccCONCEPTOS.Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - _ctCONCEPTO8.Item("58A").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 58A, for category "S" workers of companies "009" or "012" with at least one DNOM
    ''' day. It is a captured Cap1, or else whatever tops the month's accumulated 58A up to 69.
    ''' Example: 40 already accumulated gives 29. At 69 or more, Total is not written.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim _ccCONCEPTOS = mCONCEPTOS
            Dim _ctCONCEPTO8 = mANUALES
            Dim _cTRABAJADOR = mTRABAJADOR

            With _cTRABAJADOR
                If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso _
                   (.CategoriaFactor.Trim = "S" And _
                   _ccCONCEPTOS.Item("DNOM").Total >= 1) Then

                    If _ccCONCEPTOS.Item("58A").Capturado Then
                        _ccCONCEPTOS.Item("58A").Total = _ccCONCEPTOS.Item("58A").Cap1
                    ElseIf _ctCONCEPTO8.Item("58A").AcumuladoMensual < 69 Then
                        _ccCONCEPTOS.Item("58A").Total = 69 - _ctCONCEPTO8.Item("58A").AcumuladoMensual
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule set as concept 58A, for concept 58B with a monthly ceiling of 5. Example: 2
    ''' accumulated gives 3; at 5 or more, Total is not written.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
                                                 mPERIODO As CLS_PERIODO, _
                                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim _ccCONCEPTOS = mCONCEPTOS
            Dim _ctCONCEPTO8 = mANUALES
            Dim _cTRABAJADOR = mTRABAJADOR

            With _cTRABAJADOR
                If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso _
                   (.CategoriaFactor.Trim = "S" And _
                   _ccCONCEPTOS.Item("DNOM").Total >= 1) Then

                    If _ccCONCEPTOS.Item("58B").Capturado Then
                        _ccCONCEPTOS.Item("58B").Total = _ccCONCEPTOS.Item("58B").Cap1
                    ElseIf _ctCONCEPTO8.Item("58B").AcumuladoMensual < 5 Then
                        _ccCONCEPTOS.Item("58B").Total = 5 - _ctCONCEPTO8.Item("58B").AcumuladoMensual
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 66 applies only when concept 56 has a Total; otherwise it is 0. Captured values take
    ''' the first non-zero Cap, and all zero ends at Cap1, which is 0. Otherwise it tops the
    ''' bimonthly accumulation up to PolizaSeguroInfonavit. ProcesarCalculoFiniquito also calls it
    ''' only while DVIG is positive.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        mANUALES As CLS_COLLECTION_CONCEPTOS)
        'SEGURO VIVIENDA
        Try
            Dim _ccCONCEPTOS = mCONCEPTOS
            Dim _ctCONCEPTO8 = mANUALES

            If _ccCONCEPTOS.Item("56").Total <> 0 Then
                If _ccCONCEPTOS.Item("66").Capturado Then
                    If _ccCONCEPTOS.Item("66").Cap1 <> 0 Then
                        _ccCONCEPTOS.Item("66").Total = _ccCONCEPTOS.Item("66").Cap1
                    ElseIf _ccCONCEPTOS.Item("66").Cap2 <> 0 Then
                        _ccCONCEPTOS.Item("66").Total = _ccCONCEPTOS.Item("66").Cap2
                    ElseIf _ccCONCEPTOS.Item("66").Cap3 <> 0 Then
                        _ccCONCEPTOS.Item("66").Total = _ccCONCEPTOS.Item("66").Cap3
                    Else
                        _ccCONCEPTOS.Item("66").Total = _ccCONCEPTOS.Item("66").Cap1
                    End If
                ElseIf _ctCONCEPTO8.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                    ' Example: policy 300 and 120 already accumulated this bimester give 180; at
                    ' or above the policy the charge is 0.
                    _ccCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - _ctCONCEPTO8.Item("66").AcumuladoBimestral
                Else
                    _ccCONCEPTOS.Item("66").Total = 0
                End If
            Else
                _ccCONCEPTOS.Item("66").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 99 is set only from a captured Cap1; otherwise Total is untouched.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(mTRABAJADOR As CLS_TRABAJADORc, _
                                mPERIODO As CLS_PERIODO, _
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR As CLS_TRABAJADORc, _
                                                           mPERIODO As CLS_PERIODO, _
                                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _ccCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _cPERIODO As CLS_PERIODO = mPERIODO


            Dim FECHA_INICIO As Date
            Dim FECHA_FINAL As Date
            Dim dtAusentismos As DataTable
            Dim strFiltro As String
            Dim incapacidades As Integer = 0


            If _ccCONCEPTOS.Item("DINCAP").Capturado Then
                _ccCONCEPTOS.Item("DINCAP").Total = _ccCONCEPTOS.Item("DINCAP").Cap1
            Else
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FECHA_INICIO = _cPERIODO.FechaCorteInicial
                    FECHA_FINAL = _cPERIODO.FechaCorteFinal
                Else
                    FECHA_INICIO = _cPERIODO.FechaInicial
                    FECHA_FINAL = _cPERIODO.FechaFinal
                End If

                ' A last movement date inside the window moves its start forward, so days before
                ' that movement are not counted.
                If _cTRABAJADOR.FechaUltimoMov >= FECHA_INICIO And _cTRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then
                    FECHA_INICIO = _cTRABAJADOR.FechaUltimoMov
                End If

                'Obtenemos las incapacidades del TR
                dtAusentismos = _cTRABAJADOR.GetAusentismos()

                'Buscamos la Incapacidades dentro de la ausentimso
                If dtAusentismos IsNot Nothing Then
                    strFiltro = "(fecha_ausentismo>=#" & Format(FECHA_INICIO, "MM/dd/yyyy") & "#) AND " & _
                                "(fecha_ausentismo<=#" & Format(FECHA_FINAL, "MM/dd/yyyy") & "#) AND " & _
                                "(tipo_ausentismo IN ('I'))"

                    incapacidades = dtAusentismos.Select(strFiltro).Length
                End If

                _ccCONCEPTOS.Item("DINCAP").Total = incapacidades

            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets DIASF from a captured Cap1, or, only when PagoVigencia is "NO", from the gdtFALTAS rows
    ''' whose cve146 matches the worker key. Those rows are filtered by key alone, so the window
    ''' computed here does not limit the count. With any other PagoVigencia an uncaptured DIASF is
    ''' left unchanged.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR As CLS_TRABAJADORc, _
                                               mPERIODO As CLS_PERIODO, _
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _ccCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _cPERIODO As CLS_PERIODO = mPERIODO

            Dim FECHA_INICIO As Date
            Dim FECHA_FINAL As Date
            Dim STR As String
            Dim aux As Integer = 0

            If _ccCONCEPTOS.Item("DIASF").Capturado Then
                _ccCONCEPTOS.Item("DIASF").Total = _ccCONCEPTOS.Item("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FECHA_INICIO = _cPERIODO.FechaCorteInicial
                        FECHA_FINAL = _cPERIODO.FechaCorteFinal
                    Else
                        FECHA_INICIO = _cPERIODO.FechaInicial
                        FECHA_FINAL = _cPERIODO.FechaFinal
                    End If

                    If _cTRABAJADOR.FechaUltimoMov >= FECHA_INICIO And _cTRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then
                        FECHA_INICIO = _cTRABAJADOR.FechaUltimoMov
                    End If

                    STR = "(cve146='" & _cTRABAJADOR.Clave.Trim & "')"
                    aux = gdtFALTAS.Select(STR).Length

                    ' For nómina type "1" the count is capped at 6. Example: 8 rows give 6.
                    If _cTRABAJADOR.ClaveTipoNomina.Trim = "1" And aux > 6 Then
                        aux = 6
                    End If

                    _ccCONCEPTOS.Item("DIASF").Cap1 = aux
                    _ccCONCEPTOS.Item("DIASF").Total = aux
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVIG as days worked less DVAC, floored at 0, so DVAC must already be computed. A
    ''' captured DVIG or a non-zero Cap1 is used as given.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc, _
                                          mPERIODO As CLS_PERIODO, _
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          mSALDOS As CLS_SALDOS_COLLECTION, _
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim _cTRABAJADOR As CLS_TRABAJADORc
        Try
            '' Metodo de Pago Fortnight, Mensual, Bi-Mensual. El trabajador
            '' comienza su inicio de periodo de pago el dia de ingreso
            ''----------------------------------------------------------------
            '' DVIG -> Dias de Pago por Vigencia

            _cTRABAJADOR = mTRABAJADOR
            Dim _cPERIODO As CLS_PERIODO = mPERIODO
            Dim _ccCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If _ccCONCEPTOS.Item("DVIG").Cap1 <> 0 Or _ccCONCEPTOS.Item("DVIG").Capturado Then
                _ccCONCEPTOS.Item("DVIG").Total = _ccCONCEPTOS.Item("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza = True Then
                    If _cTRABAJADOR.TipoTrabajador.Trim <> "SA" And _cPERIODO.IsMesFin = True Then
                        ' With PagoConfianza, a worker type other than "SA", a month-end period of
                        ' at least 15 days and more than 15 days worked, the days are capped at
                        ' 15. Example: 20 worked and 3 vacation give 12, not 17.
                        If _cPERIODO.Dias >= 15 And _cTRABAJADOR.DiasTrabajados > 15 Then
                            _ccCONCEPTOS.Item("DVIG").Total = (15 - _ccCONCEPTOS.Item("DVAC").Total)
                        Else
                            _ccCONCEPTOS.Item("DVIG").Total = _cTRABAJADOR.DiasTrabajados - _ccCONCEPTOS.Item("DVAC").Total
                        End If
                    Else
                        _ccCONCEPTOS.Item("DVIG").Total = _cTRABAJADOR.DiasTrabajados - _ccCONCEPTOS.Item("DVAC").Total
                    End If
                Else
                    _ccCONCEPTOS.Item("DVIG").Total = _cTRABAJADOR.DiasTrabajados - _ccCONCEPTOS.Item("DVAC").Total
                End If
            End If

            ' The floor keeps vacation days larger than days worked from giving a negative DVIG.
            If _ccCONCEPTOS.Item("DVIG").Total < 0 Then
                _ccCONCEPTOS.Item("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & _cTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       mSALDOS As CLS_SALDOS_COLLECTION, _
                                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim _cTRABAJADOR = mTRABAJADOR

            Dim _ccCONCEPTOS = mCONCEPTOS
            Dim _cPERIODO = mPERIODO

            'CALCULA LAS VACACIONES PROPORCIONALES
            Dim mes As Integer = CInt(_cPERIODO.FechaCorteFinal.Month.ToString) - 1
            Dim ejer As Integer = CInt(_cPERIODO.FechaCorteFinal.Year.ToString)

            ''ANTERIOR
            If mes <= 0 Then
                mes = 12
                ejer = ejer - 1
            End If

            Dim fechacorteinicial As Date = CDate("23/" & mes & "/" & ejer)
            Dim fechacortefinal As Date = CDate("22/" & _cPERIODO.FechaCorteFinal.Month.ToString & "/" & _cPERIODO.FechaCorteFinal.Year.ToString)
            Dim DiasAusun As Integer
            Dim StrFiltro As String
            'Busca Los dias de Ausentismos
            Dim dtAusentismos As DataTable = _cTRABAJADOR.GetAusentismos()

            If (dtAusentismos IsNot Nothing) Then
                ' Types F, I, O, P, R, S and PE between the period's cut dates count one day per
                ' row. With no absence table DiasAusun keeps its default of 0.
                StrFiltro = "(fecha_ausentismo>=#" & Format(_cPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " &
                            "(fecha_ausentismo<=#" & Format(_cPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " &
                            "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                DiasAusun = dtAusentismos.Select(StrFiltro).Length
            End If

            _ccCONCEPTOS.Item("DAUS").Total = 0
            _ccCONCEPTOS.Item("DAUS").Total = DiasAusun

            ' DVIG is reduced in place, so it must be set before this runs, and each further run
            ' subtracts the absences again. The floor keeps it at 0 or above.
            _ccCONCEPTOS.Item("DVIG").Total -= _ccCONCEPTOS.Item("DAUS").Total

            If _ccCONCEPTOS.Item("DVIG").Total < 0 Then
                _ccCONCEPTOS.Item("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc, _
                                              mPERIODO As CLS_PERIODO, _
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Net = PERC − DEDU, rounded to a whole unit with Math.Round's default, which
                ' rounds .5 to the even number. The difference becomes REDO and is added to DEDU,
                ' so PERC − DEDU equals the rounded TOTA again. Example: 1234.56 gives TOTA 1235
                ' and REDO −0.44.
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                Dim _TOTA As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim _REDO As Double = .Item("TOTA").Total - _TOTA
                _REDO = Math.Round(_REDO, 2)

                .Item("REDO").Total = _REDO
                .Item("TOTA").Total = _TOTA
                .Item("DEDU").Total += .Item("REDO").Total
            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the exempt split of the indemnity concepts; it has to run after concepts 32 to 33
    ''' have their Totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, _
                                            mPERIODO As CLS_PERIODO, _
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the whole settlement for one worker in a fixed order. Day counters come first, then
    ''' perceptions, then the PERC, EXEN and PGR1 totals, tax and deductions, provisions, a second
    ''' round of PERC and DEDU totals, and the final steps. Many steps read values that earlier
    ''' steps left in the concepts collection, so reordering them changes results. The "F" arguments
    ''' and LiqPrestamos are passed through to the shared routines.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc, _
                                     mPERIODO As CLS_PERIODO, _
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     mSALDOS As CLS_SALDOS_COLLECTION, _
                                     mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                     mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO, _
                                     LiqPrestamos As Boolean)


        Try


            '********************* Acumulados No Imss *************************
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
            ' DVAC is counted before DVIG and DNOM; the DVIG calculation subtracts vacation days.
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The seventh-day counter runs only for SEMANAL periods whose nómina type is not "6".
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            '********************* Percepciones No Imss *************************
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
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' PGR1 starts receiving taxable overtime shares from here on, so nothing before the
            ' summary steps may reset it.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 20A must precede 21: it fills DVAC, and it can mark 21 as captured with the
            ' proportional days.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The aguinaldo exempt limit reads the annual EX30 accumulation from mANUALES.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '' Demas Funciones en Procedimientos
            '' Y concetos Anuales... todos los que no tiene PERIODO y SON muchos adicioalmente
            '' Por ello ya no se utiliza Switch
            '' Solo en el Metodo
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Runs after concepts 32, 32A, 32B and 33 so their Totals exist when the indemnity
            ' exemptions are worked out.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 41C runs after 40B and folds its amount into 40B after 40B was already counted into
            ' PGR1.
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' 45 must precede 45A and d_53_VALES_DESPENSA_FIN, and it needs DVIG, DNOM, SEPD and
            ' DPEND from the counters above.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Both savings-box concepts use captured values or saldo 64 only, so their order
            ' relative to each other does not matter.
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            '**************************************************************************************
            '************************ DEDUCCIONES FINIQUITO ***************************************
            'Evalua si son percepciones o deducciones
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Important Functions Act As Patterns
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' The subsidy flag comes from the settlement record, not from the period.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The Infonavit credit deduction is applied only when the worker has paid days left in
            ' DVIG.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' 58 runs before 58A, but it reads 58A's monthly accumulation from mANUALES, not this
            ' period's 58A.
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The housing insurance top-up also needs positive DVIG, besides its own check on
            ' concept 56.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' ************************** Provisiones 
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' *************************************** Parciales
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            '********************* Calculos Finales *************************
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' Only failures not already caught inside the individual steps reach here; any such
            ' failure stops the remaining steps.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub


End Class
