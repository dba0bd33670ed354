' Computes the amounts of a termination settlement on top of CLS_NASAF. Each method reads one
' concept's captured inputs (Capturado, Cap1 to Cap3) from the concept collection. It writes that
' concept's Total and, for many percepciones, its Exento and Gravado split. It adds taxable parts
' to running items such as PGR1 and exempt parts to EX-prefixed items. ProcesarCalculoFiniquito
' sets the order: day-count control items first, then percepciones, then deductions and tax, then
' provisions and final totals. Later steps read what earlier ones wrote: concept 21 depends on
' 20A, 44 and 44A on 42, and 53 on 45. Caps and rates come from the global gPARAMS02 parameters.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' The Function members give back no value. Their results are the fields they write on the
''' collections passed in. Each traps its own errors in a message box, so the caller goes on with
''' whatever totals were set before the failure.
''' </summary>
Public Class CLS_NASAF_fin
    Inherits CLS_NASAF

    Dim OPERACION As String

    Public Sub New()
        MyBase.New()

    End Sub

#Region "PERCEPCIONES"

#Region "10   HORAS_EXTRAS"

    ''' <summary>
    ''' Prices overtime concepts 10 (double), 11 (triple), 17 and 18, and splits them into exempt
    ''' and taxable parts. Concepts 10, 17 and 18 share one exempt cap. EX10 and EX17 record how
    ''' much of the cap earlier concepts used, so 17 and 18 can only take what is left. The taxable
    ''' parts are added to PGR1. The period and overtime collection arguments are not read here.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADOR

                TRABAJADOR = mTRABAJADOR

                ' Zeroing 10 and EX10 first matters because 17 and 18 subtract EX10 from the
                ' shared cap. A value left from an earlier run would shrink their exemption.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                Dim factor As Integer
                ' The factor is 1 when concept 10's Cap1 is below 9 and 2 otherwise. It comes from
                ' concept 10 and is reused for the caps of 17 and 18. Example: Cap1 6 gives 1, and
                ' Cap1 12 gives 2.
                factor = IIf(.Item("10").Cap1 < 9, 1, 2)
                'Horas Extras dobles
                If .Item("10").Capturado = True Then
                    ' Cap1 is taken as hours and Cap2 as a ready amount. When both or neither are
                    ' non-zero, neither branch runs and Total stays at the zero set above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        ' The hourly rate is a day's wage over 8 hours, doubled. Example: daily
                        ' wage 400 and 6 hours give 50 × 2 × 6 = 600.
                        .Item("10").Total = (TRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' Cap is 5 days of UMA or minimum wage (chosen by Exento_UMA), times the
                    ' factor. Example: daily base 100 with factor 1 gives 500, and with factor 2
                    ' gives 1,000.
                    Dim mExentoUmaHrs As Double = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * factor
                    ' A worker earning at or below the minimum wage gets the whole amount exempt,
                    ' and nothing goes to PGR1.
                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ElseIf (.Item("10").Total / 2) <= mExentoUmaHrs Then
                        .Item("EX10").Total = (.Item("10").Total / 2)
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total / 2)
                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' The half exceeds the cap, so only the cap is exempt. Example: total
                        ' 1,200 and cap 500 give half 600 > 500, so 500 is exempt and PGR1 grows
                        ' by 700.
                        .Item("EX10").Total = mExentoUmaHrs
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total - mExentoUmaHrs)
                        .Item("10").Exento = mExentoUmaHrs
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If
                End If

                'Horas Extras triples
                If .Item("11").Capturado = True Then
                    ' Triple overtime pays the hourly rate times 3 and is fully taxable. Example:
                    ' daily wage 400 and 2 hours give 50 × 3 × 2 = 300, all added to PGR1.
                    .Item("11").Total = (TRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If


                'TIEMPo EXTRA - retardos
                If .Item("17").Capturado = True Then
                    ' Unlike concept 10, Cap1 here multiplies the full daily wage, not the hourly
                    ' rate. Example: daily wage 400 and Cap1 1 give 800.
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = TRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    Dim mExentoUmaHrs As Double = IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * factor
                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    ElseIf (.Item("17").Total / 2) + .Item("EX10").Total <= mExentoUmaHrs Then
                        .Item("EX17").Total = (.Item("17").Total / 2)
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total / 2)
                        .Item("17").Exento = .Item("17").Total / 2
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Only the cap left after EX10 is exempt. Example: cap 500, EX10 300 and
                        ' total 600 give 300 + 300 > 500, so 200 is exempt and 400 goes to PGR1.
                        .Item("EX17").Total = mExentoUmaHrs - .Item("EX10").Total
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total - .Item("EX17").Total)
                        .Item("17").Exento = mExentoUmaHrs - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                End If

                'Horas Extras dobles (Descanso)
                If .Item("18").Capturado = True Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        ' Like concept 17, Cap1 multiplies the doubled full daily wage. Cap2 is
                        ' taken as a ready amount when Cap1 is zero.
                        .Item("18").Total = TRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    Dim mExentoUmaHrs As Double = IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * factor
                    ' The minimum-wage test matches the one for 10 and 17, so the whole amount is
                    ' exempt and PGR1 is untouched.
                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Concept 18 competes for the cap with both EX10 and EX17. Example: cap
                        ' 1,000, EX10 300, EX17 200 and total 800 give 400 + 500 = 900 ≤ 1,000, so
                        ' 400 is exempt.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= mExentoUmaHrs Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' The exempt part is what the cap leaves after EX10 and EX17. Example:
                            ' cap 500, EX10 300, EX17 200 and total 600 give 0 exempt and 600
                            ' added to PGR1.
                            .Item("EX18").Total = mExentoUmaHrs - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = mExentoUmaHrs - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' Floors EX18 at zero when 10 and 17 have already used more than the cap.
                        ' This test sits inside the above-minimum-wage branch and touches only
                        ' EX18's Total.
                        If .Item("EX18").Total <= 0 Then
                            .Item("EX18").Total = 0
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            ' The error is shown and swallowed, so concepts after the failing line keep whatever
            ' values they had.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "19   PRIMA_DOMINICAL"

    ''' <summary>
    ''' Pays the Sunday premium (concept 19): days times daily wage times the
    ''' gPARAMS02.PrimaDominical rate. Each day can exempt one day of UMA or minimum wage, and any
    ''' excess goes to PGR1. Cap2 days are paid directly. Cap1 days pass first through exclusion
    ''' lists and a Sunday-rest check, which can cancel the concept.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc

            TRABAJADOR = mTRABAJADOR

            With mCONCEPTOS
                ' Any non-zero capture or the Capturado flag enters the block. When none is set,
                ' concept 19 is left as it stood.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                    If .Item("19").Cap2 <> 0 Then
                        ' Example: Cap2 2, daily wage 400 and rate 0.25 give 200. With a daily
                        ' base of 100 the cap is 100 × 2 = 200. Since 200 is not above 200, the
                        ' whole amount is exempt.
                        .Item("19").Total = .Item("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim mExentoUmaplaneada As Double
                        mExentoUmaplaneada = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Only the part above one exempt base per day is taxable. Example: total
                        ' 500 and cap 200 give EX19 200 and add 300 to PGR1.
                        If .Item("19").Total > (mExentoUmaplaneada * .Item("19").Cap2) Then
                            .Item("EX19").Total = (mExentoUmaplaneada * .Item("19").Cap2)
                            .Item("PGR1").Total = .Item("PGR1").Total + _
                            (.Item("19").Total - (mExentoUmaplaneada * .Item("19").Cap2))
                            .Item("19").Exento = (mExentoUmaplaneada * .Item("19").Cap2)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ' Cap2 has priority. Cap1 is used only when Cap2 is zero, and only this path
                    ' applies the exclusions below.
                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' InStr tests whether the trimmed worker type occurs anywhere in the
                        ' parameter string. A match clears Capturado and leaves the method with
                        ' concept 19's Total unchanged.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, TRABAJADOR.TipoTrabajador.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        ' The same substring test runs against the excluded departments list, with
                        ' the same early exit.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, TRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        ' Excluded job positions are checked the same way, after worker type and
                        ' department.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, TRABAJADOR.ClavePuesto.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        ' A worker whose first or second rest day is DOMINGO gets no premium. The
                        ' match is exact after trimming.
                        If TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        ' Cap1 days are priced and split exactly as in the Cap2 branch above.
                        ' Example: Cap1 3, daily wage 300 and rate 0.25 give 225. With a daily
                        ' base of 100 the cap is 300, so all 225 is exempt.
                        .Item("19").Total = .Item("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim mExentoUmaplaneada As Double
                        mExentoUmaplaneada = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > (mExentoUmaplaneada * .Item("19").Cap1) Then
                            .Item("EX19").Total = (mExentoUmaplaneada * .Item("19").Cap1)
                            .Item("PGR1").Total = .Item("PGR1").Total + _
                            (.Item("19").Total - (mExentoUmaplaneada * .Item("19").Cap1))
                            .Item("19").Exento = (mExentoUmaplaneada * .Item("19").Cap1)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

#End Region

#Region "20A VACACIONES PROPORCION"

    ''' <summary>
    ''' Computes proportional vacation pay (concept 20A) and publishes the vacation days into DVAC
    ''' and, when concept 21 is free, into 21's Cap1. The result decides whether
    ''' p_21_PRIMA_VACACIONAL_FIN_ takes its captured path, so this method must run before it. A
    ''' captured value wins. Otherwise the F09 settlement key reads days from a factor table, and
    ''' other keys accrue days since the last anniversary.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            If CONCEPTOS.Item("20A").Capturado = True Then
                ' A non-zero Cap1 is read as days at the daily wage, otherwise Cap2 as an amount.
                ' Either way the total is fully taxable and added to PGR1.
                If CONCEPTOS.Item("20A").Cap1 <> 0 Then
                    CONCEPTOS.Item("20A").Total = CONCEPTOS.Item("20A").Cap1 * TRABAJADOR.SueldoDiario
                Else
                    CONCEPTOS.Item("20A").Total = CONCEPTOS.Item("20A").Cap2
                End If
                CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Total + CONCEPTOS.Item("20A").Total
                CONCEPTOS.Item("20A").Exento = 0
                CONCEPTOS.Item("20A").Gravado = CONCEPTOS.Item("20A").Total - CONCEPTOS.Item("20A").Exento
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    Dim mTotalVacacion As Double = 0
                    Dim FInicioAniversario As DateTime = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    ' When the leaving date falls before the anniversary returned for the hire
                    ' date, the start moves back one year. The count then begins at an anniversary
                    ' not after the leaving date.
                    If mFINIQUITO.FechaBaja < FInicioAniversario Then FInicioAniversario = DateAdd(DateInterval.Year, -1, FInicioAniversario)
                    ' The +1 counts both ends, so leaving on the anniversary itself gives 1 day.
                    Dim dias As Integer = DateDiff(DateInterval.Day, FInicioAniversario, mFINIQUITO.FechaBaja) + 1
                    Dim dvac As Double = TRABAJADOR.PrestacionVacaciones / 365
                    Dim dAuxvac As Double = mTotalVacacion
                    ' Days earned are the yearly vacation entitlement over 365 times days elapsed.
                    ' Example: entitlement 12 and 120 days give about 3.945 days. At a daily wage
                    ' of 400 that is about 1,578.08.
                    dAuxvac = dAuxvac + dvac * dias
                    Dim vacaciones As Double = dAuxvac * TRABAJADOR.SueldoDiario
                    CONCEPTOS.Item("20A").Cap1 = dAuxvac
                    CONCEPTOS.Item("20A").Total = vacaciones
                    CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Total + vacaciones
                    CONCEPTOS.Item("20A").Exento = 0
                    CONCEPTOS.Item("20A").Gravado = CONCEPTOS.Item("20A").Total - CONCEPTOS.Item("20A").Exento

                    ' Clearing concept 21 lets the block after the branches copy the vacation days
                    ' just computed into 21's Cap1 and mark it captured.
                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' Integer division drops the fraction, so only whole years count. For
                    ' example, 548 days is 1.501, which gives 1 year, as does 547. The
                    ' result is forced to at least 1 year before the lookup.
                    Dim mAnios As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    ' Example of the branch: 1,200 days inclusive gives 3 years, which selects the
                    ' factor row for 3 years.
                    mAnios = mAnios \ 365
                    mAnios = Convert.ToInt32(Decimal.Truncate(mAnios))
                    mAnios = IIf(mAnios <= 0, 1, mAnios)

                    Dim mDiasvacaciones As Double = 0
                    ' The first row's VACACIONES_DIF gives the vacation days, and a DBNull value
                    ' counts as 0. A returned table with no rows makes Rows(0) throw, so the catch
                    ' reports it and DVAC and concept 21 are not updated.
                    Dim dtFactores As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mAnios)
                    If dtFactores IsNot Nothing Then
                        Dim fDifrw As DataRow = dtFactores.Rows(0)
                        mDiasvacaciones = IIf(IsDBNull(fDifrw.Item("VACACIONES_DIF")) = False, fDifrw.Item("VACACIONES_DIF"), 0)
                    End If

                    ' Unlike the other branch, this one adds nothing to PGR1 and does not clear
                    ' concept 21 first.
                    CONCEPTOS.Item("20A").Cap1 = mDiasvacaciones
                    CONCEPTOS.Item("20A").Total = mDiasvacaciones * TRABAJADOR.SueldoDiario
                    CONCEPTOS.Item("20A").Exento = 0
                    CONCEPTOS.Item("20A").Gravado = CONCEPTOS.Item("20A").Total - CONCEPTOS.Item("20A").Exento

                End If
            End If

            ' DVAC carries the vacation days, and p_45A_ComplementoVales_FIN_ adds it to its day
            ' count. On the captured Cap2 path Cap1 may be 0, and DVAC is then 0.
            mCONCEPTOS.Item("DVAC").Total = CONCEPTOS.Item("20A").Cap1

            ' Concept 21 takes the vacation days only when it has no Cap3, no Cap1 and no capture
            ' of its own. Setting Capturado here sends p_21_PRIMA_VACACIONAL_FIN_ down its
            ' captured path.
            If (mCONCEPTOS.Item("21").Cap3 = 0) And (mCONCEPTOS.Item("21").Capturado = False) Then
                If (mCONCEPTOS.Item("21").Cap1 = 0) And (mCONCEPTOS.Item("21").Capturado = False) Then
                    mCONCEPTOS.Item("21").Cap1 = CONCEPTOS.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

#End Region

#Region "20B  LIQUIDACION DE SALDO DE VACACIONES"

    ''' <summary>
    ''' Pays out the remaining vacation balance (concept 20B) at the daily wage, all of it taxable.
    ''' The balance is either captured in Cap1, or read from gdtVACACIONESSALDOS when the settlement
    ''' says PagaVac is SI. The balance, entitlement and duration are written back into Cap1 to
    ''' Cap3.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim Saldo_Vacaciones As Integer = 0
                Dim Prestacion_Vacaciones As Integer = 0
                Dim Duracion_Vacaciones As Integer = 0

                If .Item("20B").Capturado = True Then
                    ' The Integer local rounds any fraction in Cap1. Entitlement and duration stay
                    ' 0 on this path, so Cap2 and Cap3 are overwritten with 0 below.
                    Saldo_Vacaciones = .Item("20B").Cap1
                Else
                    If mFINIQUITO.PagaVac = "SI" Then
                        ' The first row whose CLAVE_TRABAJADOR matches is used. With no match,
                        ' balance, entitlement and duration stay 0, and the total comes out 0.
                        Dim ds As DataRow() = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
                        If ds.Length > 0 Then
                            Saldo_Vacaciones = ds(0)("SALDO")
                            Prestacion_Vacaciones = ds(0)("PRESTACION")
                            Duracion_Vacaciones = ds(0)("DURACION")

                            .Item("20B").Cap1 = Saldo_Vacaciones
                            .Item("20B").Cap2 = Prestacion_Vacaciones

                            .Item("20B").Cap3 = Duracion_Vacaciones
                        End If
                    End If
                End If

                ' These writes run on every path and make Cap1 to Cap3 match the locals. Example:
                ' a balance of 6 days at a daily wage of 400 gives a total of 2,400, all taxable.
                ' This method does not add it to PGR1.
                .Item("20B").Cap1 = Saldo_Vacaciones
                .Item("20B").Cap2 = Prestacion_Vacaciones

                .Item("20B").Cap3 = Duracion_Vacaciones
                .Item("20B").Total = Saldo_Vacaciones * mTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

#End Region

#Region "21   PRIMA_VACACIONAL_FIN"

    ''' <summary>
    ''' Chooses between the two vacation-premium calculations for concept 21. The captured path runs
    ''' when Capturado is set or Cap3 is non-zero, which p_20A_VacacionesProporcion may have
    ''' arranged. That path first stores the worker's f_pvaca in Cap2. The other path is the
    ''' proportional calculation.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODO1 As CLS_PERIODO = mPERIODO
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                If .Item("21").Capturado = True Or .Item("21").Cap3 <> 0 Then
                    CONCEPTOS.Item("21").Cap2 = mTRABAJADOR1.f_pvaca
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR1, mPERIODO1, CONCEPTOS, CONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR1, mPERIODO1, CONCEPTOS, CONCEPTOSANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

#End Region

#Region "30 AGUINALDO PROPORCION"

    ''' <summary>
    ''' Computes the proportional year-end bonus (concept 30) and its exempt part. The exempt cap is
    ''' 30 days of UMA or minimum wage, less the exempt amount already accumulated this year in
    ''' EX30. The cap is applied after whichever branch set the total, including captured amounts.
    ''' This method adds nothing to PGR1.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
        Try

            If CONCEPTOS.Item("30").Capturado = True Then
                ' Captured Cap1 and Cap2 are both read as ready amounts, not days. Cap1 wins when
                ' both are set.
                If CONCEPTOS.Item("30").Cap1 <> 0 Then
                    CONCEPTOS.Item("30").Total = CONCEPTOS.Item("30").Cap1
                ElseIf CONCEPTOS.Item("30").Cap2 <> 0 Then
                    CONCEPTOS.Item("30").Total = CONCEPTOS.Item("30").Cap2
                Else
                    CONCEPTOS.Item("30").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    Dim mPeriodoI As DateTime
                    ' January 1 of the leaving year. The "01/01/"
                    ' string reads the same in day-first and month-first cultures.
                    mPeriodoI = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                    ' A worker hired during the leaving year counts from the hire date instead.
                    If mFINIQUITO.FechaIngreso >= mPeriodoI Then mPeriodoI = mFINIQUITO.FechaIngreso
                    Dim ausentismo As DataTable = TRABAJADOR.GetAusentismos
                    ' The count stays 0 when the worker has no absence table, so no days are
                    ' deducted.
                    Dim cont As Integer
                    If ausentismo IsNot Nothing Then
                        ' DataTable expressions take date literals between # signs in
                        ' month/day/year order. Each matching row of types F, P, X or S removes
                        ' one day.
                        Dim mQuery0 As String = "(fecha_ausentismo>=#" & Format(mPeriodoI, "MM/dd/yyyy") & "#) AND " & _
                                                "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                                "(tipo_ausentismo IN ('F','P','X','S'))"
                        cont = ausentismo.Select(mQuery0).Length
                    End If

                    Dim mDias As Integer
                    mDias = DateDiff(DateInterval.Day, mPeriodoI, mFINIQUITO.FechaBaja)
                    mDias = mDias - cont
                    ' The +1 counts both ends of the range. A leaving date before the start gives
                    ' 0 days and a zero bonus. Example: a 100-day difference with 4 absences gives
                    ' 100 − 4 + 1 = 97 days.
                    If mFINIQUITO.FechaBaja >= mPeriodoI Then mDias += 1 Else mDias = 0
                    Dim dagui As Double = TRABAJADOR.PrestacionAguinaldo / 365
                    Dim dias As Integer = mDias
                    ' Example: bonus entitlement 15, 97 days and daily wage 400 give 15 / 365 × 97
                    ' ≈ 3.986 days, or about 1,594.52.
                    Dim dAguinaldo As Double = dagui * dias * TRABAJADOR.SueldoDiario
                    CONCEPTOS.Item("30").Cap1 = dagui * dias
                    CONCEPTOS.Item("30").Total = dAguinaldo
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' Years are counted as in the F09 vacation branch. At least 1 year is used for
                    ' the lookup.
                    Dim mAnios As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    mAnios = mAnios \ 365
                    mAnios = Convert.ToInt32(Decimal.Truncate(mAnios))
                    mAnios = IIf(mAnios <= 0, 1, mAnios)

                    Dim mDiasvacaciones As Integer = 0
                    Dim dtFactores As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mAnios)
                    If dtFactores IsNot Nothing Then
                        Dim fDifrw As DataRow = dtFactores.Rows(0)
                        ' AGUINALDO_DIF goes into an Integer, so a fractional day count is
                        ' rounded. An empty returned table makes Rows(0) throw into the catch
                        ' before the exempt split runs.
                        mDiasvacaciones = IIf(IsDBNull(fDifrw.Item("AGUINALDO_DIF")) = False, fDifrw.Item("AGUINALDO_DIF"), 0)
                    End If

                    CONCEPTOS.Item("30").Cap1 = mDiasvacaciones
                    CONCEPTOS.Item("30").Total = mDiasvacaciones * TRABAJADOR.SueldoDiario

                End If

            End If

            ' Example: daily base 100 gives 3,000. With 1,000 already exempt this year, 2,000
            ' remains, and a negative remainder is floored to 0.
            Dim mMontoExento_30 As Double = IIf(CONCEPTOS.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            mMontoExento_30 = mMontoExento_30 - mANUALES.Item("EX30").AcumuladoAnual
            mMontoExento_30 = IIf(mMontoExento_30 < 0, 0, mMontoExento_30)

            ' Since the cap is never negative after the floor, these three branches cover every
            ' case. Example: total 2,500 and cap 2,000 give 2,000 exempt and 500 taxable.
            If CONCEPTOS.Item("30").Total > mMontoExento_30 And mMontoExento_30 > 0 Then
                CONCEPTOS.Item("EX30").Total = mMontoExento_30
                CONCEPTOS.Item("30").Exento = mMontoExento_30
                CONCEPTOS.Item("30").Gravado = CONCEPTOS.Item("30").Total - CONCEPTOS.Item("30").Exento

            ElseIf CONCEPTOS.Item("30").Total <= mMontoExento_30 And mMontoExento_30 > 0 Then
                CONCEPTOS.Item("EX30").Total = CONCEPTOS.Item("30").Total
                CONCEPTOS.Item("30").Exento = CONCEPTOS.Item("30").Total
                CONCEPTOS.Item("30").Gravado = CONCEPTOS.Item("30").Total - CONCEPTOS.Item("30").Exento

            ElseIf mMontoExento_30 = 0 Then
                CONCEPTOS.Item("EX30").Total = 0
                CONCEPTOS.Item("30").Exento = 0
                CONCEPTOS.Item("30").Gravado = CONCEPTOS.Item("30").Total - CONCEPTOS.Item("30").Exento

            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

#End Region

#Region "32 INDEMNIZACION"

    ''' <summary>
    ''' Sets the indemnity amount (concept 32) with no exempt split. c_EXENTOS_INDEMNIZACION_ runs
    ''' after the indemnity concepts in ProcesarCalculoFiniquito. With settlement key F05 the
    ''' captured values are ignored, and Cap3 serves as the daily rate instead of the worker's daily
    ''' wage.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            'Indemnizacion
            With mCONCEPTOS.Item("32")
                If .Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' Captured Cap1 is days at the daily wage, while Cap2 or Cap3 is a ready
                    ' amount, in that order.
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
                        ' Sources are tried in order: amount, months, indemnity days, then
                        ' seniority days. When all four are zero, Cap1 and Total keep their
                        ' earlier values.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months count as 30 days each. Example: 3 months at a daily wage of
                            ' 400 give Cap1 90 and Total 36,000.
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
                        ' Same priority as above, but prices days with the captured Cap3 rate.
                        ' Example: 90 days with Cap3 350 give 31,500.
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
    ''' Computes concept 32A from seniority, fully taxable, and adds it to PGR3 rather than PGR1.
    ''' The uncaptured calculation runs for settlement key F03. It runs again when the worker's
    ''' Antiguedad is 15 or more, and the second run overwrites the first with the same formula.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mDias As Double
            If mCONCEPTOS.Item("32A").Capturado Then
                ' Captured Cap1 and Cap2 are ready amounts, Cap1 first. With neither set, the
                ' total is 0.
                If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                Else
                    mCONCEPTOS.Item("32A").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mDias = mFINIQUITO.AntiguedadDias
                    mDias = mDias / 365
                    ' Years round up to the next whole number when the fraction is at least 0.49;
                    ' otherwise the exact fraction is kept. Example: 1,642 days is 4.4986 years,
                    ' which gives 5. 1,600 days is 4.3836, which stays 4.3836.
                    If mDias - Convert.ToDouble(Decimal.Truncate(mDias)) >= 0.49 Then
                        mDias = Convert.ToDouble(Decimal.Truncate(mDias) + 1)
                    Else
                        mDias = mFINIQUITO.AntiguedadDias / 365
                    End If
                    ' Cap1 becomes the rounded years times the worker's Antiguedad times 365, and
                    ' the total is that times the daily wage.
                    mCONCEPTOS.Item("32A").Cap1 = mDias * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
                ' The seniority test uses the worker's Antiguedad, while the day count comes from
                ' the settlement's AntiguedadDias.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mDias = mFINIQUITO.AntiguedadDias
                    mDias = mDias / 365
                    If mDias - Convert.ToDouble(Decimal.Truncate(mDias)) >= 0.49 Then
                        mDias = Convert.ToDouble(Decimal.Truncate(mDias) + 1)
                    Else
                        mDias = mFINIQUITO.AntiguedadDias / 365
                    End If
                    mCONCEPTOS.Item("32A").Cap1 = mDias * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If
            ' The total is added to PGR3 on every path. When neither uncaptured condition holds,
            ' that is whatever 32A's Total already held.
            CONCEPTOS.Item("PGR3").Total = CONCEPTOS.Item("PGR3").Total + CONCEPTOS.Item("32A").Total
            mCONCEPTOS.Item("32A").Exento = 0 '0 Y NO EXENTO_UMA ES LO MISMO
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets the retirement bonus (concept 32B). Otherwise its Total is left as
    ''' it was, with no exempt split.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado = True Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "33 PRIMA ANTIGUEDAD"
    ''' <summary>
    ''' Computes the seniority premium (concept 33). The daily base is capped at twice the UMA or
    ''' minimum wage, with AplicaUma SI selecting UMA. The premium is that base times the
    ''' PrimaAntiguedad days per year times rounded years. It sets no exempt or taxable split.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim mExentoUMA As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS.Item("33").Capturado = True Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' Example: daily base 100 makes the cap 200. A daily wage of 400 then pays 200
                    ' per Cap1 day, while a wage of 180 pays 180.
                    If mTRABAJADOR.SueldoDiario > mExentoUMA * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (mExentoUMA * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If

            Else
                Dim mAntigue As Double
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mAntigue = mFINIQUITO.Antiguedad
                    ' Years round up when the fraction is at least 0.49 and down otherwise.
                    ' Example: 7.6 gives 8, and 7.3 gives 7.
                    If mAntigue - Convert.ToDouble(Decimal.Truncate(mAntigue)) >= 0.49 Then
                        mAntigue = Convert.ToDouble(Decimal.Truncate(mAntigue) + 1)
                    Else
                        mAntigue = Convert.ToDouble(Decimal.Truncate(mAntigue))
                    End If
                    If mTRABAJADOR.SueldoDiario > mExentoUMA * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Example: capped base 200, PrimaAntiguedad 12 and 8 years give 19,200.
                        ' Cap1 stores the days per year, not the total days.
                        mCONCEPTOS.Item("33").Total = (mExentoUMA * 2) * mFINIQUITO.PrimaAntiguedad * mAntigue
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mAntigue
                    End If
                End If
                ' This second test uses the worker's Antiguedad, while the years come from the
                ' settlement's Antiguedad. It recomputes the same figures as the F03 branch.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mAntigue = mFINIQUITO.Antiguedad
                    If mAntigue - Convert.ToDouble(Decimal.Truncate(mAntigue)) >= 0.49 Then
                        mAntigue = Convert.ToDouble(Decimal.Truncate(mAntigue) + 1)
                    Else
                        mAntigue = Convert.ToDouble(Decimal.Truncate(mAntigue))
                    End If
                    If mTRABAJADOR.SueldoDiario > mExentoUMA * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mExentoUMA * 2) * mFINIQUITO.PrimaAntiguedad * mAntigue
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mAntigue
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "40B PREMIO_PUNTUALIDAD_A_FIN"

    ''' <summary>
    ''' Takes the punctuality bonus (concept 40B) from a captured Cap1 and adds it fully taxable to
    ''' PGR1. The PGR1 sum and split run even when nothing is captured, using whatever Total 40B
    ''' holds, such as a value copied in by p_41C_PREMIO_ASISTENCIA_CC_FIN_.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("40B").Capturado = True Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("40B").Total

                .Item("40B").Exento = 0 'Es imposible exentar 
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

#End Region

    '41A - Premio Asistencia PorNomina
    '40C - Premio puntualidad PorNomina
    '41B - Premio puntualidad CC
    '41C - Premio Asistencia CC

#Region "41A PREMIO_ASISTENCIA_A_FIN"

    ''' <summary>
    ''' Takes the attendance bonus (concept 41A) from Cap2 when non-zero, else Cap1, and mirrors it
    ''' into 53E. It is added to PGR1 as fully taxable whether or not it was captured in this run.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado = True Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41A").Total

                .Item("41A").Exento = 0 'Es posible exentar 
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "41C PREMIO_ASISTENCIA_CC_FIN_"

    ''' <summary>
    ''' Prices attendance bonus 41C as Cap1 days at the daily wage. It overwrites concept 40B's
    ''' total and split with the same amount. Only 41C's own total is added to PGR1 here.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41C").Capturado = True Then
                    .Item("41C").Total = .Item("41C").Cap1 * TRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0 'Es imposible exentar PUNTUALIDAD
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41C").Total

                .Item("41C").Exento = 0 'Es imposible exentar
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

#Region " DEDUCCIONES"

    ''' <summary>
    ''' Sets the savings-fund payout (concept 44) as fully exempt. It assigns, rather than adds to,
    ''' EX44, so it must run before p_44A_LiquidacionFondoAhorroEmpresa, which adds on top. The
    ''' uncaptured path needs concept 42 from p_42_FondoAhorro computed first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado = True Then
                    ' Captured caps are tried Cap1, Cap2, Cap3, and the first non-zero one is a
                    ' ready amount.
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
                    ' Without a saldo for 54, Total and Exento keep their earlier values before
                    ' concept 42 is added. Example: saldo 5,000 and concept 42 of 250 give 5,250,
                    ' all exempt.
                    If Not mSALDOS.Item("54") Is Nothing Then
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
    ''' Does the same as p_44_LiquidacionFondoAhorroTrabajador for the saldo keyed 54A, but adds to
    ''' EX44. EX44 therefore ends as the sum of both funds. Example: 5,250 from concept 44 plus
    ''' 5,000 + 250 here gives EX44 10,500.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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

#Region "45 Vales Despensa"

    ''' <summary>
    ''' Computes the grocery voucher amount (concept 45) from paid days, a rate chosen by worker
    ''' type and the daily wage. It records the exempt part against a cap of one UMA or minimum wage
    ''' per paid day, net of this month's accumulated amount. The exempt part is posted to EX49,
    ''' EXEN and concept 49, and the rest goes to PGR1. The day items must already be set by the
    ''' control steps.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim mTRABAJADORVigenteMesAnterior As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
            Dim mTRABAJADORVigente As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)

            Dim mDiasPagar45 As Integer
            ' DNOM wins whenever it is non-zero. DVIG is used only when DNOM is zero, and with
            ' both zero the days start at 0. The Integer local rounds fractional day totals.
            If CONCEPTOS.Item("DVIG").Total <> 0 And CONCEPTOS.Item("DNOM").Total = 0 Then
                mDiasPagar45 = CONCEPTOS.Item("DVIG").Total
            ElseIf CONCEPTOS.Item("DVIG").Total = 0 And CONCEPTOS.Item("DNOM").Total <> 0 Then
                mDiasPagar45 = CONCEPTOS.Item("DNOM").Total
            ElseIf CONCEPTOS.Item("DVIG").Total <> 0 And CONCEPTOS.Item("DNOM").Total <> 0 Then
                mDiasPagar45 = CONCEPTOS.Item("DNOM").Total
            End If
            mDiasPagar45 = mDiasPagar45 + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total

            ' Multiplying by 30 and dividing by 30 cancel, leaving one daily base per paid day.
            ' Example: base 100 and 15 days give a cap of 1,500.
            Dim mExentoUMA45 As Double = IIf(CONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
            mExentoUMA45 = mExentoUMA45 / 30
            mExentoUMA45 = mExentoUMA45 * mDiasPagar45

            Dim mTotalValesDespensa As Double = 0
            CONCEPTOS.Item("45").Total = mTotalValesDespensa

            If CONCEPTOS.Item("45").Capturado = True Then
                mTotalValesDespensa = CONCEPTOS.Item("45").Cap1
            Else
                Dim mValor As Double
                ' A worker type starting with S uses ValesDespensaSp, anything else
                ' ValesDespensaCp. Example: daily wage 400, 15 days and rate 0.1 give 600.
                If Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    mValor = gPARAMS02.ValesDespensaSp
                Else
                    mValor = gPARAMS02.ValesDespensaCp
                End If

                mTotalValesDespensa = TRABAJADOR.SueldoDiario * mDiasPagar45 * mValor
            End If

            CONCEPTOS.Item("45").Total = mTotalValesDespensa

            ' A zero total, or a non-zero Cap2, skips the exempt split and the PGR1 posting
            ' altogether.
            If mTotalValesDespensa <> 0 And CONCEPTOS.Item("45").Cap2 = 0 Then
                If mExentoUMA45 > 0 Then
                    If (mTotalValesDespensa + ANUALES.Item("45").AcumuladoMensual) > mExentoUMA45 Then
                        mTotalValesDespensa = mExentoUMA45
                    End If
                End If

                ' Rounds up only when the fraction is strictly above one half. Example: 10.5
                ' becomes 10, and 10.51 becomes 11.
                If (mTotalValesDespensa - Convert.ToDouble(Decimal.Truncate(mTotalValesDespensa))) > 0.5 Then
                    mTotalValesDespensa = Convert.ToDouble(Decimal.Truncate(mTotalValesDespensa) + 1)
                Else
                    mTotalValesDespensa = Convert.ToDouble(Decimal.Truncate(mTotalValesDespensa))
                End If

                ' The full total is exempt while the total plus this month's accumulated amount
                ' stays within the cap; otherwise only the cap left after it is exempt. Example: cap 1,500,
                ' accumulated 200 and total 600 give 800 ≤ 1,500, so all 600 is exempt.
                Dim mExentoValesDespensa As Double = IIf((CONCEPTOS.Item("45").Total + ANUALES.Item("45").AcumuladoMensual) <= mExentoUMA45, CONCEPTOS.Item("45").Total, Math.Max(mExentoUMA45 - ANUALES.Item("45").AcumuladoMensual, 0))
                ' The taxable rest goes to PGR1. Example: cap 1,500, accumulated 1,200 and total
                ' 600 give 1,800 > 1,500, so 300 is exempt and 300 is added to PGR1.
                CONCEPTOS.Item("EX49").Total = mExentoValesDespensa

                CONCEPTOS.Item("EXEN").Total = CONCEPTOS.Item("EXEN").Total + CONCEPTOS.Item("EX49").Total
                CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Total + (CONCEPTOS.Item("45").Total - CONCEPTOS.Item("EX49").Total)
                CONCEPTOS.Item("49").Exento = mExentoValesDespensa
                CONCEPTOS.Item("49").Gravado = CONCEPTOS.Item("49").Total - CONCEPTOS.Item("49").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN " & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

#Region " VALES_DESPENSA "

    ''' <summary>
    ''' Computes the voucher complement (concept 45A), fully taxable and added to PGR1, only from
    ''' captured values. Cap2 is taken as is. Cap1 is a monthly amount prorated over the days worked
    ''' and capped at 30 days of UMA or minimum wage, rounded to a whole number. Without a capture
    ''' the total stays 0.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS
                Dim PERIODO As CLS_PERIODO

                TRABAJADOR = mTRABAJADOR
                ANUALES = mANUALES
                PERIODO = mPERIODO

                .Item("45A").Total = 0
                TRABAJADOR.LoadKardexBasico()

                ' Days are DVIG + DVAC + SEPD + DPEND − DAUS + DIASO. DVAC comes from
                ' p_20A_VacacionesProporcion, so that step must run first.
                Dim mDias As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                mDias = mDias - .Item("DAUS").Total
                mDias = mDias + .Item("DIASO").Total

                Dim mDiasAnteriores As Double = ANUALES.Item("DVIG").AcumuladoMensual + ANUALES.Item("DVAC").AcumuladoMensual + ANUALES.Item("SEPD").AcumuladoMensual + ANUALES.Item("DPEND").AcumuladoMensual
                mDiasAnteriores = mDiasAnteriores - ANUALES.Item("DAUS").AcumuladoMensual
                mDiasAnteriores = mDiasAnteriores + ANUALES.Item("DIASO").AcumuladoMensual

                Dim mExentoUMA45 As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                mExentoUMA45 = Math.Round(mExentoUMA45, 0)

                If .Item("45A").Capturado = True Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Example: Cap1 900 and 20 days give 600. With a cap of 3,000 that stays
                        ' 600; 150 days would give 4,500, cut to 3,000.
                        .Item("45A").Total = (.Item("45A").Cap1 / 30) * mDias
                        If .Item("45A").Total > mExentoUMA45 Then
                            .Item("45A").Total = mExentoUMA45
                        End If
                    End If
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("45A").Total

                .Item("45A").Exento = 0 'Es imposible exentar 
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

#End Region

#Region "49Z CAJA DE AHORRO - INTERES"

    ''' <summary>
    ''' Sets the savings-box payout (concept 49Y) from the first non-zero captured Cap. Otherwise it
    ''' uses the saldo keyed 64 when one exists. It leaves Total untouched when neither applies, and
    ''' sets no split.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                    If mSALDOS.Item("64") Is Nothing = False Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the savings-box interest (concept 49Z) only from a captured value, first non-zero of
    ''' Cap1 to Cap3. Neither this nor p_49Y_LiquidacionCajaAhorro reads the other, so their call
    ''' order does not matter.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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

#End Region


#Region " d_51_ISPT_ProyectaSUBSMen_FIN"

    ''' <summary>
    ''' Hands the income-tax calculation to CalculaISRFiniquitoIncisoC with the same arguments.
    ''' Being Overridable, a subclass can replace the whole tax step. ProcesarCalculoFiniquito
    ''' passes the settlement's AplicaPagoSubs as the last argument.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal AplicaPagoSubs As Boolean)
        Try

            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

#End Region

#Region " d_53  VALES_DESPENSA_FIN_"

    ''' <summary>
    ''' Sets the voucher deduction (concept 53) to a captured Cap1 or to concept 45's total, with a
    ''' negative total floored at 0. It must therefore run after p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado = True Then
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

#End Region

#Region "54 DevFondoAhorroTrabajador"

    ''' <summary>
    ''' Sets the savings-fund return (concept 54B). A captured value wins, first non-zero of Cap1 to
    ''' Cap3. Otherwise it takes saldo 54, plus twice concept 42's total, minus this year's
    ''' accumulated 54B, plus saldo 54A when present. Example: 5,000 + 500 − 1,000 + 5,000 gives
    ''' 9,500. With no saldo 54, saldo 54A alone computes nothing.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mAcumuladoTrabajadorPatronal As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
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
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo + (CONCEPTOS.Item("42").Total * 2) - mAcumuladoTrabajadorPatronal
                        If mSALDOS.Item("54A") IsNot Nothing Then .Total += mSALDOS.Item("54A").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

#End Region

#Region "58 CUOTA_SINDICAL"

    ''' <summary>
    ''' Sets the union dues (concept 58), reset to 0 first. A captured Cap1 wins. Otherwise, with
    ''' non-zero DVIG, it charges the fixed CuotaSindicalMonto or 3% of the daily wage per day. The
    ''' fixed amount is chosen by worker category, company and branch.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                .Item("58").Total = 0
                If .Item("58").Capturado = True Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    If .Item("DVIG").Total <> 0 Then
                        ' The fixed amount applies to category S with a non-zero parameter amount
                        ' at a company outside the listed keys. It also applies, whatever the
                        ' category, to company 005 with a branch other than 005.
                        If ((TRABAJADOR.CategoriaFactor.Trim = "S") And (gPARAMS02.CuotaSindicalMonto <> 0)) And ((TRABAJADOR.ClaveCompania.Trim <> "001") And _
                            (TRABAJADOR.ClaveCompania.Trim <> "002") And _
                            (TRABAJADOR.ClaveCompania.Trim <> "003") And _
                            (TRABAJADOR.ClaveCompania.Trim <> "004") And _
                            (TRABAJADOR.ClaveCompania.Trim <> "006") And _
                            (TRABAJADOR.ClaveCompania.Trim <> "012") And _
                            (TRABAJADOR.ClaveCompania.Trim <> "009")) Or (TRABAJADOR.ClaveCompania.Trim = "005" And _
                                              TRABAJADOR.ClaveSucursal.Trim <> "005") Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        ElseIf (TRABAJADOR.CategoriaFactor.Trim = "S") Then
                            ' Days are DVIG + DPEND − DAUS. Example: daily wage 400 and 15 days
                            ' give 12 × 15 = 180.
                            Dim mDiasDescontarCuotaSindical As Double = .Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total
                            .Item("58").Total = (TRABAJADOR.SueldoDiario * 0.03) * mDiasDescontarCuotaSindical
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "58A SEGURO VIDA CROC"

    ''' <summary>
    ''' For companies 009 and 012, category S and at least one DNOM day, a captured Cap1 is charged
    ''' for concept 58A. Otherwise the charge tops this month's accumulated amount up to 69.
    ''' Example: 40 accumulated gives 29. At 69 or more, Total is left unchanged.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If (TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012") AndAlso (TRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1) Then
                    If .Item("58A").Capturado = True Then
                        .Item("58A").Total = .Item("58A").Cap1
                    ElseIf ANUALES.Item("58A").AcumuladoMensual < 69 Then
                        .Item("58A").Total = 69 - ANUALES.Item("58A").AcumuladoMensual
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "58B OTROS DESCUENTOS SINDICAL"

    ''' <summary>
    ''' Same rule as d_58A_SEGURO_VIDA_CROC_FIN_ with a monthly ceiling of 5. Example: 2 already
    ''' accumulated gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If (TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012") AndAlso (TRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1) Then
                    If .Item("58B").Capturado = True Then
                        .Item("58B").Total = .Item("58B").Cap1
                    ElseIf ANUALES.Item("58B").AcumuladoMensual < 5 Then
                        .Item("58B").Total = 5 - ANUALES.Item("58B").AcumuladoMensual
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "66 SEGURO VIVIENDA FIN"
    ''' <summary>
    ''' Charges housing insurance (concept 66) only when concept 56 has a non-zero total. A capture
    ''' wins, and if all three caps are zero the Cap1 zero is used. Otherwise it tops the bimonthly
    ''' accumulated amount up to PolizaSeguroInfonavit. Example: policy 15 with 10 accumulated gives
    ''' 5. ProcesarCalculoFiniquito also requires DVIG above 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    ElseIf ANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - ANUALES.Item("66").AcumuladoBimestral
                    Else
                        .Item("66").Total = 0
                    End If
                Else
                    .Item("66").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "99 SOBRE GIROS FIN"
    ''' <summary>
    ''' Only a captured Cap1 sets the overdraft deduction (concept 99). Otherwise its Total is left
    ''' as it was.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("99").Capturado = True Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function
#End Region

#End Region


#Region "CONTROL"

#Region "c_DINCAP_DiasIncapacidad FIN"
    Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim mDiasIncapacidad As Integer = 0

            If CONCEPTOS.Item("DINCAP").Capturado = True Then
                CONCEPTOS.Item("DINCAP").Total = CONCEPTOS.Item("DINCAP").Cap1
            Else
                Dim mFechaInicialCortes As DateTime
                Dim mFechaFinalCortes As DateTime
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    mFechaInicialCortes = PERIODO.FechaCorteInicial
                    mFechaFinalCortes = PERIODO.FechaCorteFinal
                Else
                    mFechaInicialCortes = PERIODO.FechaInicial
                    mFechaFinalCortes = PERIODO.FechaFinal
                End If

                ' A last movement inside the window moves the start to that date, so earlier days
                ' do not count. The test includes both ends.
                If (TRABAJADOR.FechaUltimoMov >= mFechaInicialCortes) And (TRABAJADOR.FechaUltimoMov <= mFechaFinalCortes) Then
                    mFechaInicialCortes = TRABAJADOR.FechaUltimoMov
                End If

                Dim kardexAusentismosGrupo As DataTable = TRABAJADOR.GetAusentismos
                If kardexAusentismosGrupo IsNot Nothing Then
                    Dim mQuery06 As String = "(fecha_ausentismo>=#" & Format(mFechaInicialCortes, "MM/dd/yyyy") & "#) AND " & _
                                            "(fecha_ausentismo<=#" & Format(mFechaFinalCortes, "MM/dd/yyyy") & "#) AND " & _
                                            "(tipo_ausentismo IN ('I'))"

                    ' Each matching row counts as one day. A missing absence table leaves the
                    ' count at 0.
                    mDiasIncapacidad = kardexAusentismosGrupo.Select(mQuery06).Length
                End If
                CONCEPTOS.Item("DINCAP").Total = mDiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function
#End Region

#Region "c_DIASF_DiasFaltaInjustificada FIN"

    ''' <summary>
    ''' Counts unjustified absence days (DIASF) as rows of gdtFALTAS whose cve146 matches the worker
    ''' key. This happens only when PagoVigencia is NO and nothing is captured; otherwise DIASF's
    ''' Total is left as it was unless captured. Payroll type 1 is limited to 6. Example: 8 rows
    ''' give 6.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim mDiasF As Integer = 0

            If CONCEPTOS.Item("DIASF").Capturado = True Then
                CONCEPTOS.Item("DIASF").Total = CONCEPTOS.Item("DIASF").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim mFechaInicialCortes As DateTime
                Dim mFechaFinalCortes As DateTime
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFechaInicialCortes = PERIODO.FechaCorteInicial
                    mFechaFinalCortes = PERIODO.FechaCorteFinal
                Else
                    mFechaInicialCortes = PERIODO.FechaInicial
                    mFechaFinalCortes = PERIODO.FechaFinal
                End If

                If (TRABAJADOR.FechaUltimoMov >= mFechaInicialCortes) And (TRABAJADOR.FechaUltimoMov <= mFechaFinalCortes) Then
                    mFechaInicialCortes = TRABAJADOR.FechaUltimoMov
                End If

                Dim mQuery As String = "(cve146='" & TRABAJADOR.Clave.Trim & "')"
                mDiasF = gdtFALTAS.Select(mQuery).Length

                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And mDiasF > 6 Then
                    mDiasF = 6
                End If

                CONCEPTOS.Item("DIASF").Cap1 = mDiasF
                CONCEPTOS.Item("DIASF").Total = mDiasF

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

#End Region

#Region "c_DVIG_DiasTrabajados FIN"
    ''' <summary>
    ''' Sets the days worked (DVIG) net of vacation days DVAC, floored at zero. A non-zero Cap1 or a
    ''' capture wins. With PagoConfianza on, a worker type other than SA in a month-end period of 15
    ''' or more days with over 15 days worked is limited to 15. Example: 20 days worked and DVAC 3
    ''' give 12.
    ''' </summary>
    Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Declared before the Try so the Catch can name the worker in its message.
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If (mCONCEPTO.Item("DVIG").Cap1 <> 0) Or (mCONCEPTO.Item("DVIG").Capturado = True) Then
                mCONCEPTO.Item("DVIG").Total = mCONCEPTO.Item("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then
                    If TRABAJADOR.TipoTrabajador.Trim <> "SA" And PERIODO.IsMesFin = True Then
                        If PERIODO.Dias >= 15 And TRABAJADOR.DiasTrabajados > 15 Then
                            mCONCEPTO.Item("DVIG").Total = 15 - mCONCEPTO.Item("DVAC").Total
                        Else
                            mCONCEPTO.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - mCONCEPTO.Item("DVAC").Total
                        End If
                    Else 'Si es salario minimo se le pagara lo que alcanza dentro de la quincena
                        mCONCEPTO.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - mCONCEPTO.Item("DVAC").Total
                    End If
                Else
                    mCONCEPTO.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - mCONCEPTO.Item("DVAC").Total
                End If

            End If

            ' The floor matters when DVAC exceeds the days worked. Example: 5 days worked and DVAC
            ' 7 give 0, not −2.
            If mCONCEPTO.Item("DVIG").Total < 0 Then
                mCONCEPTO.Item("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

#End Region

#Region "c_DAUS_DiasAusentismos FIN"
    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut-off dates into
    ''' DAUS. It then subtracts them from DVIG, floored at zero, so DVIG must already be set.
    ''' Example: DVIG 15 with 3 absences gives 12.
    ''' </summary>
    Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mQuery10 As String
        Dim kardexAusentismosGrupo As DataTable
        Dim mDiatotal As Integer
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim mMES As Integer = CInt(PERIODO.FechaCorteFinal.Month.ToString) - 1
            Dim mAŇO As Integer = CInt(PERIODO.FechaCorteFinal.Year.ToString)
            If mMES <= 0 Then
                mMES = 12 : mAŇO = mAŇO - 1
            End If

            Dim fechaInicialMes As DateTime = CDate("23/" & mMES & "/" & mAŇO)
            Dim fechaFinalMes As DateTime = CDate("22/" & PERIODO.FechaCorteFinal.Month.ToString & "/" & PERIODO.FechaCorteFinal.Year.ToString)

            kardexAusentismosGrupo = TRABAJADOR.GetAusentismos

            If kardexAusentismosGrupo IsNot Nothing Then
                ' Each matching row is one day. A missing absence table leaves the count at 0, and
                ' DVIG is then unchanged.
                mQuery10 = "(fecha_ausentismo>=#" & Format(PERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                             "(fecha_ausentismo<=#" & Format(PERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                             "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                mDiatotal = kardexAusentismosGrupo.Select(mQuery10).Length
            End If

            CONCEPTOS.Item("DAUS").Total = 0
            CONCEPTOS.Item("DAUS").Total = mDiatotal
            CONCEPTOS.Item("DVIG").Total -= CONCEPTOS.Item("DAUS").Total

            If CONCEPTOS.Item("DVIG").Total < 0 Then
                CONCEPTOS.Item("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

#End Region

#Region "c_TOTA_NOMINA_EN_EFECTIVO_FIN"

    ''' <summary>
    ''' Computes the net pay as PERC − DEDU rounded to whole units. The removed cents are stored in
    ''' REDO and added to DEDU, so PERC − DEDU still equals the rounded TOTA. Example: 8,500.40
    ''' gives TOTA 8,500, REDO 0.40 and DEDU up by 0.40. Likewise 8,500.60 gives 8,501 and REDO
    ''' −0.40.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            CONCEPTOS.Item("TOTA").Total = CONCEPTOS.Item("PERC").Total - CONCEPTOS.Item("DEDU").Total
            ' Math.Round without a mode rounds halves to even. Example: 8,500.50 becomes 8,500,
            ' while 8,501.50 becomes 8,502.
            Dim mTotal As Double = Math.Round(CONCEPTOS.Item("TOTA").Total, 0)
            Dim mRedondeo As Double = CONCEPTOS.Item("TOTA").Total - mTotal
            mRedondeo = Math.Round(mRedondeo, 2)
            CONCEPTOS.Item("REDO").Total = mRedondeo
            CONCEPTOS.Item("TOTA").Total = mTotal
            CONCEPTOS.Item("DEDU").Total += CONCEPTOS.Item("REDO").Total
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

#End Region

#Region "c_EXENTOS_INDEMNIZACION_"
    ''' <summary>
    ''' Wraps EXENTOS_INDEMNIZACION_G_ with its own error message. ProcesarCalculoFiniquito calls it
    ''' after concepts 32, 32A, 32B and 33 are set.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "ProcesarCalculoFiniquito()"

    ''' <summary>
    ''' Runs the whole settlement for one worker in a fixed order. Day-count control items come
    ''' first, then percepciones and the fund, voucher and savings items. Totals and taxable sums
    ''' follow, then balances and deductions, tax and social security, the remaining deductions and
    ''' provisions, and the final totals. Moving a call changes what later calls read.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As CLS_FINIQUITO, _
                                        ByVal LiqPrestamos As Boolean)

        ' Each shown step catches its own errors and shows a message, so a failing step does not
        ' stop the rest. This catch sees errors raised outside them, and the one that
        ' fnAplicaSaldoSyDeducciones passes on, and passes them to the caller.
        Try
            'CONTROLA

            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The control steps fill the day items (DINCAP, DAUS, DVAC, DVIG, DNOM and the rest).
            ' The percepciones and deductions below read them.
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

            ' The seventh-day item SEPD is computed only when the period's trimmed Categoria is
            ' SEMANAL, so other periods keep whatever SEPD held.
            If mPERIODO.Categoria.Trim = "SEMANAL" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            'PERCEPCIONES
            '----------------------------------------------------------------------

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
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Overtime runs after the base pay steps, and like them it adds its taxable part to
            ' PGR1.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 20A must come before 20B and 21. It writes DVAC and may fill concept 21's Cap1 and
            ' capture flag, which decides the path p_21_PRIMA_VACACIONAL_FIN_ takes.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            ' The indemnity concepts are all set before c_EXENTOS_INDEMNIZACION_ runs on them.
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'Premio Asistencia PorNomina
            'DEDUCCIONES
            '---------------------------------------------------------------------
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ' Both fund payouts add concept 42, so they follow p_42_FondoAhorro. The worker's
            ' payout assigns EX44 and the company's adds to it, so this order is needed.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' The voucher step reads DVIG, DNOM, SEPD and DPEND from the control steps. It writes
            ' concept 45, which d_53_VALES_DESPENSA_FIN copies later.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Percepciones, exempt and taxable totals are summed here, before balances and tax.
            ' PERC is summed again after the deductions.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Balances and deductions are applied before the income tax and social-security steps
            ' that follow.
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' The settlement decides whether the subsidy payment applies to the tax calculation.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Runs after p_45_ValesDespensa_FIN, since it copies concept 45's total.
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The credit and housing-insurance deductions run only while DVIG is above zero.
            ' d_66_SEGURO_VIVIENDA_FIN_ also needs concept 56 set by the credit step.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'CALCULO FINAL
            '--------------------------------------------------------------------
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC and DEDU are summed after every deduction is in place. They are the inputs to
            ' the net-pay step that follows.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            ' Throw rethrows the same exception after the message, so the caller still sees the
            ' failure.
            Throw
        End Try

    End Sub

#End Region


#End Region

End Class
