' Calculates one worker's settlement pay by writing Total, Cap, Exento and Gravado values into a
' single concept collection keyed by code. ProcesarCalculoFiniquito drives the order. It counts
' days first, then computes the perceptions, then the gross, exempt and taxable totals, then the
' deductions and provisions, and finally the net amounts. Later steps read values that earlier
' ones left behind. DVIG, DVAC, DNOM, SEPD and DPEND feed the voucher and deduction formulas, 20A
' seeds 21, 45 feeds 53, and concept 42 feeds 44, 44A and 54B. Exemption caps are built from
' gPARAMS02, which gives either the daily UMA or the minimum wage. Settlement dates, the
' settlement key and seniority inputs come from a CLS_FINIQUITO object.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports System.Math

''' <summary>
''' Settlement (finiquito) version of the CLS_CRYSTAL_DRANORO_027 formulas. Each method fills Total,
''' Exento and Gravado on concepts keyed by code in the shared collection. Many methods also add
''' their taxable part to PGR1, which is only ever added to here, so running a method twice counts
''' that amount twice. Each method catches its own errors and shows them in a message box. When that
''' happens, the concepts keep whatever values had been written before the error.
''' </summary>
Public Class CLS_CRYSTAL_DRANORO_027_fin
    Inherits LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CRYSTAL_DRANORO_027

    Private OPERACION As String
#Region "METODOS DE CALCULO DE NOMINA"
    ''' <summary>
    ''' Splits overtime and holiday pay into exempt and taxable parts. Concepts 10 (double hours),
    ''' 17 (holiday) and 18 (other movements) share one exemption cap, so 17 may use only what 10
    ''' left free, and 18 only what 10 and 17 left free. Concept 11 (triple hours) is wholly
    ''' taxable. Each concept is processed only when its Capturado flag is set. Cap1 holds hours or
    ''' days and Cap2 holds a direct amount. When both or neither are non-zero, no amount is
    ''' computed.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                     , ByVal mPERIODO As CLS_PERIODO _
                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Holds the exemption cap. It is recomputed before each concept because each concept picks
        ' UMA or minimum wage through its own Exento_UMA flag.
        Dim mTOPE_EXENTO As Double

        ' Set from concept 10's Cap1 only: fewer than 9 hours gives 1, otherwise 2. It doubles the
        ' cap, and it is reused unchanged for 17 and 18 even when 10 was not captured.
        Dim TIPO_DIA As Integer
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                End With

                ' Only 10, 11 and EX10 are cleared before recalculation. When 17 or 18 is not
                ' captured, it keeps its earlier Total, and the 18 branch still reads EX17 as it
                ' stands.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                'DOBLES
                TIPO_DIA = IIf(.Item("10").Cap1 < 9, 1, 2)
                If .Item("10").Capturado Then
                    ' Hourly rate is a day's salary over 8, paid at double. For example, a daily
                    ' salary of 400 and Cap1 of 3 hours gives 400 / 8 × 2 × 3 = 300.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If
                    ' A Cap2 amount is taken as the total as is, with no hour arithmetic.
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' The cap is five daily base amounts times TIPO_DIA. For example, a base of
                    ' 100 with Cap1 of 5 hours gives TIPO_DIA 1 and a cap of 500. With 9 or more
                    ' hours the cap would be 1000.
                    mTOPE_EXENTO = (IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * TIPO_DIA

                    ' A worker earning at or below the minimum wage has the whole amount exempt,
                    ' and nothing is added to PGR1.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Half the amount is exempt when that half fits under the cap. For
                        ' example, a total of 300 has a half of 150, which is under 500, so 150 is
                        ' exempt and 150 goes to PGR1 as taxable.
                        If .Item("10").Total / 2 <= mTOPE_EXENTO Then

                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else

                            ' When half the amount exceeds the cap, only the cap is exempt and the
                            ' rest is taxable. For example, a total of 1200 has a half of 600,
                            ' which is over 500, so 500 is exempt and 700 is added to PGR1.
                            .Item("EX10").Total = mTOPE_EXENTO
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total - mTOPE_EXENTO)
                            .Item("10").Exento = mTOPE_EXENTO
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If


                'TRIPLES
                If .Item("11").Capturado Then


                    ' Triple hours pay a day's salary over 8 times 3 per hour and are never
                    ' exempt. For example, a salary of 400 and 2 hours gives 300, which goes
                    ' entirely to PGR1.
                    .Item("11").Total = mTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                'FESTIVO OBRERO
                If .Item("17").Capturado Then
                    ' Holiday days are paid at double the full daily salary. For example, 1 day at
                    ' 400 gives 800.
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    ' Uses 17's own UMA flag, but keeps TIPO_DIA as derived from concept 10's
                    ' hours.
                    mTOPE_EXENTO = (IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * TIPO_DIA

                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The exemption already given to concept 10 counts against the same cap.
                        ' For example, with a cap of 500, EX10 of 150 and a total of 400, half is
                        ' 200, and 200 + 150 = 350 fits, so 200 is exempt.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= mTOPE_EXENTO Then

                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else

                            ' Only the part of the cap that EX10 left free is exempt. For example,
                            ' a total of 800 has a half of 400, and 400 + 150 exceeds 500, so 350
                            ' is exempt and 450 is taxable.
                            .Item("EX17").Total = mTOPE_EXENTO - .Item("EX10").Total
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = mTOPE_EXENTO - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                        End If
                    End If
                End If
                'OTROS MOVIMIENTOS
                If .Item("18").Capturado Then
                    ' Other movements follow the holiday formula: Cap1 days at double the daily
                    ' salary, or Cap2 as a direct amount.
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    mTOPE_EXENTO = (IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * TIPO_DIA


                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Concept 18 shares the cap with both earlier exemptions, so EX10 and EX17
                        ' must already hold this run's values.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= mTOPE_EXENTO Then

                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else

                            ' The exemption is whatever remains of the cap after EX10 and EX17,
                            ' and the rest of 18 is added to PGR1.
                            .Item("EX18").Total = mTOPE_EXENTO - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = mTOPE_EXENTO - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                        End If

                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    '19 PRIMA_DOMINICAL PPD 
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                    , ByVal mPERIODO As CLS_PERIODO _
                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Computes the Sunday premium (concept 19) as Sundays × daily salary ×
        ' gPARAMS02.PrimaDominical. Each Sunday may be exempt up to one daily base amount.
        Dim mTOPE_EXENTO As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' With no counts and no capture flag, nothing is written, and 19 and EX19 keep
                    ' their earlier values.
                    If .Item("19").Cap1 = 0 And _
                       .Item("19").Cap2 = 0 And _
                       .Item("19").Capturado = False Then
                    Else
                        ' Option Strict Off turns a non-zero Cap2 into True. A Cap2 count takes
                        ' priority and skips the exclusion checks that apply to Cap1. For example,
                        ' 2 Sundays, a salary of 400 and a factor of 0.25 give 200.
                        If .Item("19").Cap2 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            'EXENTA EXCEDENTE

                            mTOPE_EXENTO = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' The cap scales with the number of Sundays. For example, a base of
                            ' 100 over 2 Sundays gives 200. A total of 200 is not above that, so
                            ' it is fully exempt and PGR1 is unchanged.
                            If .Item("19").Total > (mTOPE_EXENTO * .Item("19").Cap2) Then
                                .Item("EX19").Total = (mTOPE_EXENTO * .Item("19").Cap2)
                                .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - mTOPE_EXENTO * .Item("19").Cap2)
                                .Item("19").Exento = mTOPE_EXENTO * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        Else
                            ' Only the Cap1 count passes through the worker-type, department,
                            ' position and rest-day exclusions.
                            If .Item("19").Cap1 Then
                                'Revisar si paga prima dominical TT
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim, CompareMethod.Binary) Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If

                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim, CompareMethod.Binary) Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If

                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim, CompareMethod.Binary) Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If

                                ' Workers whose rest day is Sunday get no premium. The text must
                                ' be exactly "DOMINGO" after trimming.
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If

                                ' Uses the same formula and exempt split as the Cap2 path, with
                                ' the Cap1 count in place of Cap2.
                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                                'EXENTA EXCEDENTE

                                mTOPE_EXENTO = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                If .Item("19").Total > (mTOPE_EXENTO * .Item("19").Cap1) Then
                                    .Item("EX19").Total = (mTOPE_EXENTO * .Item("19").Cap1)
                                    .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - mTOPE_EXENTO * .Item("19").Cap1)
                                    .Item("19").Exento = mTOPE_EXENTO * .Item("19").Cap1
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

#End Region


    '20A
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                        , ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        ' Computes proportional vacation pay (20A) in one of three ways. A captured value wins.
        ' Otherwise a non-F09 settlement prorates the yearly entitlement from the last
        ' anniversary, and an F09 settlement uses a factor table. The method then copies the day
        ' count to DVAC and may seed prima vacacional (21) with the same days.
        With mTRABAJADOR
            With mCONCEPTOS
                Try

                    ' For a captured value, Cap1 is days at the daily salary, otherwise Cap2 is an
                    ' amount. The whole total is taxable and is added to PGR1. Concept 21 is not
                    ' reset on this path.
                    If .Item("20A").Capturado Then
                        If .Item("20A").Cap1 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("20A").Total = .Item("20A").Cap2
                        End If

                        .Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        ' Concept 21 is cleared so that the block at the end of the method
                        ' re-seeds it with the days computed here.
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False

                        Dim mANTIGUEDAD_MESES As Double = 0
                        Dim mANTIGUEDAD_DIAS As Double = 0
                        Dim mVACACIONES_UN_DIA As Double = 0
                        Dim mVACACIONES_TOTAL_DIAS As Double = 0
                        Dim mVACACIONES_TOTAL As Double = 0
                        Dim mVACACIONES_ANTERIOR As Double = 0
                        Dim mDIAS_PROPORCIONAL_PV_TOT As Double = 0
                        Dim mAcumulador As Double = 0
                        Dim mFECHA_DESDE As Date

                        Dim nACUMULADO As Integer
                        ' Counting starts at the anniversary given by fnUltimoAniversario. If the
                        ' separation date falls before that date, the start moves back one year so
                        ' the range is never negative.
                        mFECHA_DESDE = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        If mFINIQUITO.FechaBaja < mFECHA_DESDE Then
                            mFECHA_DESDE = DateAdd(DateInterval.Year, -1, mFECHA_DESDE)
                        End If

                        ' The day count includes both ends. For example, 1 March to 30 April gives
                        ' a DateDiff of 60 plus 1, so 61 days.
                        nACUMULADO = DateDiff(DateInterval.Day, mFECHA_DESDE, mFINIQUITO.FechaBaja) + 1

                        ' Spreads the yearly vacation entitlement evenly over 365 days. For
                        ' example, 12 days a year over 61 days gives about 2.005 days.
                        mVACACIONES_UN_DIA = mTRABAJADOR.PrestacionVacaciones / 365

                        mANTIGUEDAD_DIAS = nACUMULADO
                        mVACACIONES_TOTAL_DIAS = mVACACIONES_UN_DIA * mANTIGUEDAD_DIAS

                        mAcumulador = mAcumulador + (mVACACIONES_TOTAL_DIAS)
                        ' Converts days to money. For example, 2.005 days × 400 is about 802.
                        mVACACIONES_TOTAL = mAcumulador * mTRABAJADOR.SueldoDiario

                        mVACACIONES_ANTERIOR = .Item("20A").Total
                        mDIAS_PROPORCIONAL_PV_TOT = (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                        ' Cap1 is overwritten with the fractional day count so that DVAC and
                        ' concept 21 can read it below.
                        mCONCEPTOS.Item("20A").Cap1 = mAcumulador
                        mCONCEPTOS.Item("20A").Total = mVACACIONES_TOTAL

                        ' The proportional vacation amount is entirely taxable and is added to
                        ' PGR1.
                        .Item("PGR1").Total = .Item("PGR1").Total + mVACACIONES_TOTAL
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        '2016-05-25
                        'F09 LIQ DEL TRABAJADOR SI ENTRO DE BAJA AL 16 DE MAYO FINIQUITO NOVIEMBRE 15
                        'SI LE CORRESPONDE VACACIONES YA SEA POR AÑOS O PROPORCIONALES DEBEN PAGARSELAS 16 AL 16
                        'O BIEN 1 AL 31 
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        ' Concept 21 is cleared here too, for the same re-seeding at the end.
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False

                        Dim nAntiguedadAños As Integer

                        ' Whole years of service come from inclusive days divided by 365 with
                        ' integer division, with a minimum of 1. For example, 800 days gives 2,
                        ' and 200 days gives 0, raised to 1.
                        nAntiguedadAños = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        nAntiguedadAños = nAntiguedadAños \ 365
                        nAntiguedadAños = Convert.ToInt32(Decimal.Truncate(nAntiguedadAños))
                        nAntiguedadAños = CInt(IIf(nAntiguedadAños <= 0, 1, nAntiguedadAños))

                        Dim fFactorDiasVac As Double
                        fFactorDiasVac = 0

                        ' Looks up the differing factors for this company and year count and reads
                        ' VACACIONES_DIF from the first row. A Nothing table or a DBNull value
                        ' leaves 0. A table with no rows makes Rows(0) throw, which the Catch
                        ' reports.
                        Dim dtFactoresDif As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", nAntiguedadAños)
                        If Not dtFactoresDif Is Nothing Then
                            Dim drFactoresDif As DataRow = dtFactoresDif.Rows(0)
                            fFactorDiasVac = IIf(Not IsDBNull(drFactoresDif!VACACIONES_DIF), drFactoresDif!VACACIONES_DIF, 0)
                        End If

                        ' Under F09 the factor is the number of days, paid at the daily salary and
                        ' wholly taxable. This branch does not add to PGR1.
                        mCONCEPTOS.Item("20A").Cap1 = fFactorDiasVac
                        mCONCEPTOS.Item("20A").Total = fFactorDiasVac * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("20A").Exento = 0
                        mCONCEPTOS.Item("20A").Gravado = mCONCEPTOS.Item("20A").Total - mCONCEPTOS.Item("20A").Exento

                    End If

                    ' DVAC mirrors 20A's Cap1 on every path. A captured 20A entered only through
                    ' Cap2 leaves Cap1 at its captured value, which may be 0.
                    mCONCEPTOS.Item("DVAC").Total = mCONCEPTOS.Item("20A").Cap1

                    ' Seeds 21 with the vacation days only when 21 has no Cap3, is not captured
                    ' and has no Cap1. Setting Capturado to True makes p_21_PRIMA_VACACIONAL_FIN_
                    ' take its captured path using these days.
                    If mCONCEPTOS.Item("21").Cap3 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                        If mCONCEPTOS.Item("21").Cap1 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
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

    '20B
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                         , ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        ' Pays the remaining vacation balance (20B) as balance days × daily salary, wholly
        ' taxable. It does not add to PGR1.
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    Dim mSALDO As Integer = 0
                    Dim mPRESTACION As Integer = 0
                    Dim mDRC As Integer = 0

                    ' A captured balance comes from Cap1. Otherwise a balance is looked up only
                    ' when the settlement says PagaVac is "SI".
                    Dim AutorizadoCapturado As Boolean = .Item("20B").Capturado
                    If AutorizadoCapturado Then
                        mSALDO = .Item("20B").Cap1
                    ElseIf mFINIQUITO.PagaVac = "SI" Then
                        ' Single quotes in the worker key are doubled so the key stays a valid
                        ' string literal in the DataTable.Select filter. Only the first matching
                        ' row is used.
                        Dim rows() As DataRow = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                        If rows.Length > 0 Then
                            mSALDO = rows(0)("SALDO")
                            mPRESTACION = rows(0)("PRESTACION")
                            mDRC = rows(0)("DURACION")
                            .Item("20B").Cap1 = mSALDO
                            .Item("20B").Cap2 = mPRESTACION
                            .Item("20B").Cap3 = mDRC
                        End If
                    End If
                    ' Rewrites all three Cap fields from the locals. On the captured path, Cap2
                    ' and Cap3 become 0. When no row is found or PagaVac is not "SI", all three
                    ' fields and the Total become 0.
                    .Item("20B").Cap1 = mSALDO
                    .Item("20B").Cap2 = mPRESTACION
                    .Item("20B").Cap3 = mDRC
                    .Item("20B").Total = mSALDO * mTRABAJADOR.SueldoDiario
                    .Item("20B").Exento = 0
                    .Item("20B").Gravado = .Item("20B").Total
                Catch ex As Exception
                    MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
                End Try
            End With
        End With
    End Function

    '21'PRIMA_VACACIONAL
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                , ByVal mPERIODO As CLS_PERIODO _
                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS _
                                             )
        ' Chooses how prima vacacional (21) is computed. If 21 is captured or has a Cap3, the
        ' captured routine runs; otherwise the proportional routine runs. ProcesarCalculoFiniquito
        ' runs p_20A_VacacionesProporcion first, and that method usually marks 21 as captured with
        ' the vacation days, so the proportional routine runs only when 21 ends up neither
        ' captured nor holding a Cap3.
        Try
            With mCONCEPTOS


                If .Item("21").Capturado = True Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                ElseIf .Item("21").Cap3 <> 0 Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    '30 'AGUINALDO_PROP_DIASINASIST
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                         , ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)


        ' Computes the Christmas bonus (30), either from a captured amount or proportionally to
        ' days worked in the separation year. It then splits the bonus against a yearly exemption
        ' of 30 daily base amounts, reduced by what has already been exempted this year.
        Dim mDIAS_PROPORCIONAL_AGUINALDO As Double
        Dim mDIAS_PROPORCIONAL_AGUINALDO_TOT As Double
        Dim mAGUINALDO_DIAS_TOTAL As Double
        Dim mTOPE_AGUINALDO As Double
        Dim mDIAS_PROPORCIONAL_AGUINALDO_TOTTT As Double
        Dim mDIAS_PROPORCIONAL_AGUINALDO_TOTT As Double
        Dim mANTIGUEDAD_DIAS As Integer

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' On the captured path Cap1 is an amount, not days, and Cap2 is used only when
                    ' Cap1 is 0.
                    If .Item("30").Capturado = True Then
                        If .Item("30").Cap1 <> 0 Then
                            .Item("30").Total = .Item("30").Cap1
                        Else : If .Item("30").Cap2 <> 0 Then
                                .Item("30").Total = .Item("30").Cap2
                            Else
                                .Item("30").Total = 0
                            End If
                        End If
                    Else
                        'LOGICA PARA EL CALCULO DEL AGUINALDO PROPORCIONAL 2011-08-02
                        'FECHA DE BAJA
                        'DIAS DESDE EL INICIO DEL AÑO O LA FECHA DE INGRESO HASTA LA FECHA DE BAJA
                        'DESCONTAR LOS DIAS DE AUSENTISMOS QUE NO SE PAGAN AGUINALDO


                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                            ' Counting starts on January 1 of the separation year, or on the hire
                            ' date when that is later.
                            Dim dFechaInicial As Date = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                            If mFINIQUITO.FechaIngreso >= dFechaInicial Then dFechaInicial = mFINIQUITO.FechaIngreso

                            ' Absences of types F, P, X and S between the start date and the
                            ' separation date reduce the bonus days. Each matching row counts as
                            ' one day. The dates use # literals in month-first order because
                            ' DataTable filter expressions need that format regardless of culture.
                            Dim dtAusentismos As DataTable = mTRABAJADOR.GetAusentismos
                            Dim sFiltroAusent As String
                            Dim nDiasExceptuadosAgui As Integer = 0
                            If Not dtAusentismos Is Nothing Then
                                sFiltroAusent = "(fecha_ausentismo>=#" & Format(dFechaInicial, "MM/dd/yyyy") & "#) AND " & _
                                "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) " & _
                                "AND (tipo_ausentismo IN ('F','P','X','S'))"
                                nDiasExceptuadosAgui = dtAusentismos.Select(sFiltroAusent).Length
                            End If

                            ' Counts inclusive days minus excluded absences. For example, 1
                            ' January to 31 March in a non-leap year gives 90 days, and 5 absences
                            ' leave 85.
                            mANTIGUEDAD_DIAS = DateDiff(DateInterval.Day, dFechaInicial, mFINIQUITO.FechaBaja) + 1
                            mANTIGUEDAD_DIAS = mANTIGUEDAD_DIAS - nDiasExceptuadosAgui

                            ' The daily accrual is the yearly bonus days over 365. For example, 15
                            ' days a year over 85 days gives about 3.49 days, which at 400 a day
                            ' is about 1397.
                            mDIAS_PROPORCIONAL_AGUINALDO = mTRABAJADOR.PrestacionAguinaldo / 365
                            mDIAS_PROPORCIONAL_AGUINALDO_TOT = mANTIGUEDAD_DIAS

                            mDIAS_PROPORCIONAL_AGUINALDO_TOTTT = mDIAS_PROPORCIONAL_AGUINALDO * mDIAS_PROPORCIONAL_AGUINALDO_TOT

                            mAGUINALDO_DIAS_TOTAL = mDIAS_PROPORCIONAL_AGUINALDO_TOTTT * mTRABAJADOR.SueldoDiario

                            ' Cap1 holds the fractional bonus days, which replace any earlier
                            ' value.
                            .Item("30").Cap1 = mDIAS_PROPORCIONAL_AGUINALDO_TOTTT
                            .Item("30").Total = mAGUINALDO_DIAS_TOTAL
                        ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                            Dim nAntiguedadAños As Integer

                            ' Whole years are derived as in the vacation method, with a minimum of
                            ' 1.
                            nAntiguedadAños = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                            nAntiguedadAños = nAntiguedadAños \ 365
                            nAntiguedadAños = Convert.ToInt32(Decimal.Truncate(nAntiguedadAños))
                            nAntiguedadAños = CInt(IIf(nAntiguedadAños <= 0, 1, nAntiguedadAños))

                            ' fFactorDiasAgui is an Integer, so under Option Strict Off a
                            ' fractional AGUINALDO_DIF is rounded to a whole number of days when
                            ' assigned.
                            Dim fFactorDiasAgui As Integer
                            fFactorDiasAgui = 0

                            Dim dtFactoresDif As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", nAntiguedadAños)
                            If Not dtFactoresDif Is Nothing Then
                                Dim drFactoresDif As DataRow = dtFactoresDif.Rows(0)
                                fFactorDiasAgui = IIf(Not IsDBNull(drFactoresDif!AGUINALDO_DIF), drFactoresDif!AGUINALDO_DIF, 0)
                            End If

                            .Item("30").Cap1 = fFactorDiasAgui
                            .Item("30").Total = fFactorDiasAgui * mTRABAJADOR.SueldoDiario

                        End If
                    End If

                    'EXENTOS
                    mTOPE_AGUINALDO = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                    ' Subtracts the bonus already exempted this year and floors the result at 0.
                    ' For example, a base of 100 gives 3000, and with 1000 already exempt the cap
                    ' left is 2000.
                    mTOPE_AGUINALDO = mTOPE_AGUINALDO - mANUALES.Item("EX30").AcumuladoAnual
                    mTOPE_AGUINALDO = IIf(mTOPE_AGUINALDO < 0, 0, mTOPE_AGUINALDO)

                    ' When the total exceeds what is left of the cap, only the cap is exempt. For
                    ' example, 2500 against 2000 gives 2000 exempt and 500 taxable. This method
                    ' does not add to PGR1.
                    If .Item("30").Total > mTOPE_AGUINALDO And mTOPE_AGUINALDO > 0 Then
                        .Item("EX30").Total = mTOPE_AGUINALDO
                        .Item("30").Exento = mTOPE_AGUINALDO
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                    ' When the total fits under the remaining cap, the whole bonus is exempt.
                    ElseIf .Item("30").Total <= mTOPE_AGUINALDO And mTOPE_AGUINALDO > 0 Then
                        .Item("EX30").Total = .Item("30").Total
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                    ElseIf mTOPE_AGUINALDO = 0 Then

                        ' When the yearly cap is used up, the whole bonus is taxable.
                        .Item("EX30").Total = 0
                        .Item("30").Exento = 0
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    '32 'INDEMNIZACION
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                         , ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        ' Computes indemnity (32) as Cap1 days and a Total. Only these two fields are written; no
        ' exempt or taxable split happens here.
        Dim mIndemnizacion As CLS_CONCEPTO
        Dim mDIAS_SUELDO_INDEMNIZACION As Double

        Try

            mIndemnizacion = mCONCEPTOS.Item("32")
            With mTRABAJADOR
                With mIndemnizacion
                    ' A captured value applies only outside F05. Cap1 days are paid at the daily
                    ' salary, otherwise Cap2 or Cap3 is taken as an amount. A captured F05 falls
                    ' through to the F05 formulas below.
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
                            ' Inputs are checked in order: a fixed amount, months counted as 30
                            ' days, indemnity days, then seniority days. For example, 3 months
                            ' gives 90 days, which at 400 is 36000. When all four are 0, Cap1 and
                            ' Total keep their earlier values.
                            If mFINIQUITO.AntiguedadMonto <> 0 Then
                                .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                                .Total = mFINIQUITO.AntiguedadMonto
                            ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                                .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                                .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                            ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                                .Cap1 = mFINIQUITO.IndeminizacionDias
                                .Total = (mFINIQUITO.IndeminizacionDias) * mTRABAJADOR.SueldoDiario
                            ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                                .Cap1 = mFINIQUITO.AntiguedadDias
                                .Total = (mFINIQUITO.AntiguedadDias) * mTRABAJADOR.SueldoDiario
                            End If
                        Else
                            ' Under F05 the concept's own Cap3 serves as the daily rate instead of
                            ' the worker's salary. For example, a Cap3 of 500 and 20 indemnity
                            ' days give 10000.
                            If mFINIQUITO.AntiguedadMonto <> 0 Then
                                .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                                .Total = mFINIQUITO.AntiguedadMonto
                            ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                                .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                                .Total = (mFINIQUITO.IndemnizacionMeses * 30) * .Cap3
                            ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                                .Cap1 = mFINIQUITO.IndeminizacionDias
                                .Total = (mFINIQUITO.IndeminizacionDias) * .Cap3
                            ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                                .Cap1 = mFINIQUITO.AntiguedadDias
                                .Total = (mFINIQUITO.AntiguedadDias) * .Cap3
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    '32A'INDEMNIZACION_GRAVADA 2014-08-22
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        ' Computes the indemnity of concept 32A as Cap1 days and a Total. The result is wholly
        ' taxable and is not added to PGR1.
        Dim mAÑOS As Double
        Dim mTOPE_EXENTO As Double
        Try

            mTOPE_EXENTO = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' A captured value gives the years in Cap1 and the amount in Cap2.
            If mCONCEPTOS.Item("32A").Capturado Then
                mAÑOS = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                ' Years are seniority days over 365. A fraction of 0.49 or more rounds up to the
                ' next year; otherwise the fractional value is kept. For example, 910 days is
                ' about 2.49, which becomes 3, and 800 days stays about 2.19.
                mAÑOS = mFINIQUITO.AntiguedadDias
                mAÑOS = mAÑOS / 365

                If (mAÑOS - Convert.ToDouble(Decimal.Truncate(mAÑOS))) >= 0.49 Then
                    mAÑOS = CDbl(Decimal.Add(Decimal.Truncate(mAÑOS), Decimal.One))
                Else
                    mAÑOS = mFINIQUITO.AntiguedadDias / 365
                End If
            End If

            ' When the settlement is F03 or mTRABAJADOR.Antiguedad is 15 or more, Cap1 becomes
            ' years × Antiguedad × 365 and the Total is that times the daily salary. This also
            ' replaces a captured Total. The two blocks compute the same thing.
            If mAÑOS > 0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS.Item("32A").Cap1 = mAÑOS * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If

                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = mAÑOS * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                End If
            End If

            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    '32B
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                    , ByVal mPERIODO As CLS_PERIODO _
                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Retirement gratuity (32B) is copied from Cap1 only when captured. Otherwise the Total is
        ' left as it was. No exempt or taxable values are set.
        With mCONCEPTOS
            Try
                If .Item("32B").Capturado = True Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            Catch ex As Exception
                MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
            End Try
        End With

    End Function

    '33 'PRIMA_ANTIGUEDAD
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO _
                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        ' Computes seniority premium (33), paying with the daily salary capped at twice the daily
        ' base amount. Only Cap1 and Total are written here.
        Dim mTOPE_EXENTO As Double
        Dim mAÑOS As Double

        Try
            mTOPE_EXENTO = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


            ' For example, with a base of 100 the salary cap is 200. A salary of 400 exceeds it,
            ' so 12 captured days pay 12 × 200 = 2400. Cap2 is used as an amount only when Cap1 is
            ' 0.
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    If mTRABAJADOR.SueldoDiario > mTOPE_EXENTO * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (mTOPE_EXENTO * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If

            Else
                ' For an F03 settlement, years from the settlement are rounded up at a fraction of
                ' 0.49 and truncated otherwise. For example, 7.5 becomes 8 and 7.3 becomes 7. The
                ' Total is the capped salary × PrimaAntiguedad days per year × years, for example
                ' 200 × 12 × 8 = 19200.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mAÑOS = mFINIQUITO.Antiguedad

                    If (mAÑOS - Convert.ToDouble(Decimal.Truncate(mAÑOS))) >= 0.49 Then
                        mAÑOS = CDbl(Decimal.Add(Decimal.Truncate(mAÑOS), Decimal.One))
                    Else
                        mAÑOS = Decimal.Truncate(mAÑOS)
                    End If

                    If mTRABAJADOR.SueldoDiario > mTOPE_EXENTO * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTOPE_EXENTO * 2) * (mFINIQUITO.PrimaAntiguedad) * (mAÑOS)
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.PrimaAntiguedad) * (mAÑOS)
                    End If
                End If

                ' Workers with an Antiguedad of 15 or more get the same formula whatever the
                ' settlement key. When neither condition holds and nothing is captured, 33 keeps
                ' its earlier values.
                If mTRABAJADOR.Antiguedad >= 15 Then

                    mAÑOS = mFINIQUITO.Antiguedad

                    If (mAÑOS - Convert.ToDouble(Decimal.Truncate(mAÑOS))) >= 0.49 Then
                        mAÑOS = CDbl(Decimal.Add(Decimal.Truncate(mAÑOS), Decimal.One))
                    Else
                        mAÑOS = Decimal.Truncate(mAÑOS)
                    End If

                    If mTRABAJADOR.SueldoDiario > mTOPE_EXENTO * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTOPE_EXENTO * 2) * (mFINIQUITO.PrimaAntiguedad) * (mAÑOS)
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.PrimaAntiguedad) * (mAÑOS)
                    End If

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ' PUNTUALIDAD PPU (40B)
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                    , ByVal mPERIODO As CLS_PERIODO _
                                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                    , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                    , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' A captured punctuality award takes Cap1. The current Total is then added to PGR1 and
        ' marked wholly taxable whether or not it was captured.
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado = True Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)

        End Try
    End Function

    ' PREMIO ASISTENCIA (41A)
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                    , ByVal mPERIODO As CLS_PERIODO _
                                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                    , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                    , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' A captured attendance award takes Cap2 when that is non-zero, else Cap1, and copies the
        ' amount to 53E. Like 40B, it then adds its Total to PGR1 and marks it taxable.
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
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)

        End Try
    End Function

    ' BONO ASISTENCIA POR CENTRO DE COSTO PPA (41C)
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                  , ByVal mPERIODO As CLS_PERIODO _
                                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                  , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                  , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                  , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("41C").Capturado = True Then
                        ' Cap1 is days at the daily salary. The amount is also added to 40B as
                        ' wholly taxable.
                        .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("40B").Total = .Item("40B").Total + .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If

                    ' ProcesarCalculoFiniquito runs p_40B_PREMIO_PUNTUALIDAD_A_FIN_ before this
                    ' method. The amount just added to 40B therefore reaches PGR1 only through
                    ' this line, once.
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("41C").Total
                    .Item("41C").Exento = 0
                    .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)

        End Try
    End Function

    '44 'FONDO_DE_AHORRO_TRABAJADOR
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                    , ByVal mPERIODO As CLS_PERIODO _
                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                    , ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        'FONDO_AHORRO(IMPORTE_NOMINA = IMPORTE_COMENTARIO)
        'CAJA_AHORRO(IMPORTE_NOMINA = IMPORTE_COMENTARIO)

        Try
            ' For a captured value, the first non-zero of Cap1, Cap2 and Cap3 becomes the worker
            ' savings-fund payout (44), which is fully exempt. EX44 is overwritten here, and
            ' p_44A_LiquidacionFondoAhorroEmpresa then adds to it, so this method must run first.
            With mCONCEPTOS.Item("44")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                    .Exento = .Total
                    mCONCEPTOS("EX44").Total = .Exento

                Else
                    'TOMAR SALDO DE FONDO_AHORRO_TRAB -- acumulado en tablas
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    ' The payout is the stored balance "54" plus this period's contribution from
                    ' concept 42, which p_42_FondoAhorro must already have set. With no balance
                    ' row, the earlier Total is kept and 42 is added on top.
                    .Total = .Total + mCONCEPTOS("42").Total
                    .Exento = .Exento + mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total = .Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    '44A 'FONDO_DE_AHORRO_EMPRESA
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                    , ByVal mPERIODO As CLS_PERIODO _
                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                    , ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        'FONDO_AHORRO(IMPORTE_NOMINA = IMPORTE_COMENTARIO)
        'CAJA_AHORRO(IMPORTE_NOMINA = IMPORTE_COMENTARIO)

        Try
            ' Employer savings-fund payout (44A) follows the same rules as 44, using the balance
            ' "54A". Its exemption is added to EX44 rather than replacing it.
            With mCONCEPTOS.Item("44A")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If

                    .Exento = .Total
                    mCONCEPTOS("EX44").Total = mCONCEPTOS("EX44").Total + .Exento

                Else
                    'TOMAR SALDO DE FONDO_AHORRO_EMPRESA -- acumulado en tablas
                    If Not mSALDOS("54A") Is Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If
                    .Total = .Total + mCONCEPTOS("42").Total
                    .Exento = .Exento + mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total = mCONCEPTOS("EX44").Total + .Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    '45 'VALES_DESPENSA
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                         , ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                         , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Computes grocery vouchers (45) and mirrors them to 49 with an exemption capped at one
        ' daily base amount per voucher day. 53 later reads 45's Total.
        Dim mVALES As Double
        Dim mDIAS_DESPENSA As Integer
        Dim MONTO_DIARIO As Double
        Dim mDESPENSA As Double
        Dim mSUELDO_DIARIO As Double
        Dim mTOPE_EXENTO As Double
        Try

            'DIAS VIGENTE A FIN DE MES DEL MES ANTERIOR
            'DIAS VIGENTE A FIN DE MES DEL MES ACTUAL
            'SI SON DIFERENTES... TOMO EL MENOS DE LOS DIAS QUE VIENEN EN NOMINA
            'SI SON IUGUALES EN ALGUNO DE LOS DOS ES 0 ENTONCES TOMO EL MAS
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS


                        CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)


                        ' Chooses the voucher days. DVIG alone gives DVIG. DNOM alone, or both
                        ' non-zero, gives DNOM. When both are 0 the count stays 0. Seventh-day and
                        ' pending days are then added.
                        If Not .Item("DVIG").Total = 0 And .Item("DNOM").Total = 0 Then
                            mDIAS_DESPENSA = .Item("DVIG").Total
                        ElseIf .Item("DVIG").Total = 0 And Not .Item("DNOM").Total = 0 Then
                            mDIAS_DESPENSA = .Item("DNOM").Total
                        ElseIf Not .Item("DVIG").Total = 0 And Not .Item("DNOM").Total = 0 Then
                            mDIAS_DESPENSA = .Item("DNOM").Total
                        End If

                        mDIAS_DESPENSA = mDIAS_DESPENSA + .Item("SEPD").Total + .Item("DPEND").Total

                        ' The cap is effectively the daily base times the voucher days, since
                        ' multiplying by 30 and dividing by 30 cancel out. For example, a base of
                        ' 100 over 10 days gives 1000.
                        mTOPE_EXENTO = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                        mTOPE_EXENTO = mTOPE_EXENTO / 30
                        mTOPE_EXENTO = mTOPE_EXENTO * mDIAS_DESPENSA

                        'calculo manual y automatico
                        Dim nVALES As Double = 0
                        ' 45 is reset before either path, so a failure below leaves it at 0.
                        .Item("45").Total = nVALES

                        'Captura manual de despensa
                        If .Item("45").Capturado = True Then
                            ' A captured Cap1 amount is taken as fully exempt, with no cap
                            ' applied.
                            nVALES = .Item("45").Cap1
                            .Item("45").Total = nVALES
                            .Item("49").Total = .Item("45").Total
                            .Item("EX49").Total = nVALES
                            .Item("49").Exento = nVALES
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                        Else
                            Dim fMontoDia As Double
                            ' Worker types starting with "S" use the Sp factor, all others the Cp
                            ' factor. The amount is salary × days × factor. For example, 400 × 10
                            ' × 0.1 = 400, which is exempt up to the cap and taxable above it.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                'SINDICALIZADOS
                                fMontoDia = gPARAMS02.ValesDespensaSp
                            Else
                                'CONFIANZA
                                fMontoDia = gPARAMS02.ValesDespensaCp
                            End If
                            nVALES = (mTRABAJADOR.SueldoDiario * mDIAS_DESPENSA) * fMontoDia
                            .Item("45").Total = nVALES
                            Dim nVALES_EXENTO As Double
                            nVALES_EXENTO = IIf(.Item("45").Total <= mTOPE_EXENTO, .Item("45").Total, mTOPE_EXENTO)
                            .Item("49").Total = .Item("45").Total
                            .Item("EX49").Total = nVALES_EXENTO
                            .Item("49").Exento = nVALES_EXENTO
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '45A 'COMPLEMENTO_VALES_DESPENSA
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                , ByVal mPERIODO As CLS_PERIODO _
                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Computes the voucher complement (45A) and caps it at 30 daily base amounts. The whole
        ' amount is taxable and is added to PGR1.
        Try
            With mCONCEPTOS


                .Item("45A").Total = 0
                Dim mTOPE_EXENTO As Double
                Dim mAcumulado As Double
                Dim mVACIONES As Double

                Dim mSABADO As Double
                Dim mSABADO_TOT As Double


                mTRABAJADOR.LoadKardexBasico()

                Dim nDiasPeriodo As Double
                Dim nDiasPeriodoAcumulados As Double
                Dim nDiasMes As Double

                ' Days in the month of the period's start date, used as the divisor for non-"C"
                ' categories.
                nDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                With mCONCEPTOS
                    ' Paid days are vigentes plus vacation, seventh-day and pending days, minus
                    ' absences, plus DIASO. This relies on those counters having run earlier.
                    nDiasPeriodo = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                    nDiasPeriodo = nDiasPeriodo - .Item("DAUS").Total
                    nDiasPeriodo = nDiasPeriodo + .Item("DIASO").Total
                End With

                With mANUALES
                    nDiasPeriodoAcumulados = .Item("DVIG").AcumuladoMensual + .Item("DVAC").AcumuladoMensual + .Item("SEPD").AcumuladoMensual + .Item("DPEND").AcumuladoMensual
                    nDiasPeriodoAcumulados = nDiasPeriodoAcumulados - .Item("DAUS").AcumuladoMensual
                    nDiasPeriodoAcumulados = nDiasPeriodoAcumulados + .Item("DIASO").AcumuladoMensual
                End With

                ' Rounded to whole units. For example, a base of 100.35 gives 3010.5, which rounds
                ' to 3010 because Math.Round rounds halves to even.
                mTOPE_EXENTO = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                mTOPE_EXENTO = mTOPE_EXENTO * 30

                mTOPE_EXENTO = Math.Round(mTOPE_EXENTO, 0)


                ' A captured value with Cap2 = 0 is prorated only for company "005" at month end
                ' in branch "005" or "012". Other workers keep the 0 set above. Category "C"
                ' divides by 30, the rest by the days in the month. For example, 3000 / 31 × 15 ≈
                ' 1451.61.
                If .Item("45A").Capturado = True Then
                    If .Item("45A").Cap2 = 0 Then

                        'calculo manual y automatico

                        If mTRABAJADOR.ClaveCompania.Trim = "005" And mPERIODO.IsMesFin = True And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                .Item("45A").Total = .Item("45A").Cap1 / 30 * nDiasPeriodo
                            Else
                                .Item("45A").Total = .Item("45A").Cap1 / nDiasMes * nDiasPeriodo
                            End If
                        End If

                        If mTRABAJADOR.ClaveCompania.Trim = "005" And mPERIODO.IsMesFin = True And mTRABAJADOR.ClaveSucursal.Trim = "012" Then
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                .Item("45A").Total = .Item("45A").Cap1 / 30 * nDiasPeriodo
                            Else
                                .Item("45A").Total = .Item("45A").Cap1 / nDiasMes * nDiasPeriodo
                            End If
                        End If


                        ' The capped value applies only to the prorated path. A Cap2 amount is
                        ' taken uncapped.
                        If .Item("45A").Total > mTOPE_EXENTO Then
                            .Item("45A").Total = mTOPE_EXENTO
                        End If

                    Else
                        .Item("45A").Total = .Item("45A").Cap2
                    End If
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    '49Y 'LIQUIDACION_CAJA_DE_AHORRO
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                    , ByVal mPERIODO As CLS_PERIODO _
                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                    , ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        'FONDO_AHORRO(IMPORTE_NOMINA = IMPORTE_COMENTARIO)
        'CAJA_AHORRO(IMPORTE_NOMINA = IMPORTE_COMENTARIO)

        Try
            ' Savings-box payout (49Y) uses the first non-zero Cap when captured, otherwise the
            ' balance "64". With no balance row, the earlier Total is kept. No exempt or taxable
            ' values are set.
            With mCONCEPTOS.Item("49Y")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    'SALDO
                    If Not mSALDOS("64") Is Nothing Then
                        .Total = mSALDOS("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    '49Z 'LIQUIDACION_INTERES_DE_CAJA
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                    , ByVal mPERIODO As CLS_PERIODO _
                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                    , ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        'FONDO_AHORRO(IMPORTE_NOMINA = IMPORTE_COMENTARIO)
        'CAJA_AHORRO(IMPORTE_NOMINA = IMPORTE_COMENTARIO)

        Try
            ' Savings-box interest (49Z) is set only when captured, from the first non-zero Cap.
            ' Otherwise it is left unchanged.
            With mCONCEPTOS.Item("49Z")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    '51 'I.S.P.T._CAUSADO
    'CALCULA ISR FINIQUITOS
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                            , ByVal mPERIODO As CLS_PERIODO _
                                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                            , ByVal AplicaPagoSubs As Boolean)

        ' The tax work is done by CalculaISRFiniquitoIncisoC; this method passes its arguments
        ' through, including whether the subsidy is paid, and reports errors under its own name.
        Try

            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try


    End Function

    'VALES_DESPENSA
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                           , ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' A captured value takes Cap1. Otherwise the voucher deduction equals voucher concept 45,
        ' with a negative amount replaced by 0. p_45_ValesDespensa_FIN must run first.
        Dim mDESPENSA As Double
        Try

            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    If .Item("45").Total < 0 Then
                        .Item("53").Total = 0
                        'DEDUCCION DE VALES
                    Else
                        .Item("53").Total = .Item("45").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    '54B 'DEVOLUCION_FONDO_AHORRO_TRABAJADOR
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                   , ByVal mPERIODO As CLS_PERIODO _
                                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                   , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                   , ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        Dim mANUALES_FONDO_AHORRO_ADEUDADO As Double

        'FONDO_AHORRO_TRABAJADOR


        Try
            ' Already deducted this year, and subtracted from the payout below.
            mANUALES_FONDO_AHORRO_ADEUDADO = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")

                ' A captured value takes the first non-zero Cap. Otherwise the amount is worked
                ' out only when the balance "54" exists; with no such row, the Total is left
                ' unchanged.
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If

                Else
                    'SALDO
                    If Not mSALDOS("54") Is Nothing Then
                        'Total del 54B -- Se quita el ACUMULADO ANUAL de 54B
                        .Total = mSALDOS("54").Saldo + If(mSALDOS("54A") Is Nothing, 0, mSALDOS("54A").Saldo) + (mCONCEPTOS("42").Total * 2) - mANUALES_FONDO_AHORRO_ADEUDADO
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    '58 'CUOTA_SINDICAL
    Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mTOPE_EXENTO As Double
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mTOPE_EXENTO = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Reset first, so workers matching no rule below pay no union fee.
                    mCONCEPTOS.Item("58").Total = 0
                    If mCONCEPTOS.Item("58").Capturado = True Then
                        mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                    ElseIf Not mCONCEPTOS.Item("DVIG").Total = 0 Then
                        ' The flat parameter amount applies in two cases. Either the category is
                        ' "S", the amount is non-zero and the company is outside the listed codes,
                        ' or the company is "005" with a branch other than "005", whatever the
                        ' category.
                        If (.CategoriaFactor.Trim() = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (.ClaveCompania.Trim() <> "001" And .ClaveCompania.Trim() <> "002" And .ClaveCompania.Trim() <> "003" And .ClaveCompania.Trim() <> "004" And .ClaveCompania.Trim() <> "006" And .ClaveCompania.Trim() <> "012" And .ClaveCompania.Trim() <> "009")) Or (.ClaveCompania.Trim() = "005" And .ClaveSucursal.Trim() <> "005") Then
                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        ' Other category "S" workers pay by company. For "003" the fee is 3% of
                        ' the daily salary per payroll day, for example 400 × 0.03 × 15 = 180. For
                        ' "009" it is twice the flat amount minus this month's accumulated 58A.
                        ElseIf .CategoriaFactor.Trim() = "S" Then
                            If .ClaveCompania.Trim() = "003" Then
                                mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.03 * mCONCEPTOS.Item("DNOM").Total
                            End If
                            If .ClaveCompania.Trim() = "009" And mCONCEPTOS.Item("DNOM").Total > 0 Then
                                mCONCEPTOS.Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - mANUALES("58A").AcumuladoMensual
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    '58A 'SEGURO DE VIDA
    Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    ' Only companies "009" and "012", category "S", with at least one payroll day.
                    ' Otherwise 58A is not touched.
                    If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                        If .CategoriaFactor.Trim() = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then
                            If mCONCEPTOS.Item("58A").Capturado = True Then
                                mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                            Else
                                ' Without captured input, the deduction tops the month's
                                ' accumulated 58A up to 69. For example, 40 already deducted gives
                                ' 29. At 69 or more, the Total is left unchanged.
                                If mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                    mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                End If
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    '58B 'OTROS DESCUENTOS SINDICAL TODOS
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                             , ByVal mPERIODO As CLS_PERIODO _
                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                             , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Try

            With mCONCEPTOS
                With mTRABAJADOR

                    ''SINDICALIZADOS
                    If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                        If .CategoriaFactor.Trim() = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then
                            If mCONCEPTOS.Item("58B").Capturado = True Then
                                mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                            Else
                                If mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                    mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                                End If
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    '66 'SEGURO VIVIENDA INFONAVIT
    Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' The housing insurance deduction applies only when concept 56 has a non-zero
                ' Total. Otherwise it is set to 0.
                If Not .Item("56").Total = 0 Then
                    ' Uses the first non-zero Cap. When all three are 0, it falls back to Cap1,
                    ' which is then 0.
                    If .Item("66").Capturado = True Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        Else
                            If .Item("66").Cap2 <> 0 Then
                                .Item("66").Total = .Item("66").Cap2
                            Else
                                If .Item("66").Cap3 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap3
                                Else
                                    .Item("66").Total = .Item("66").Cap1
                                End If
                            End If
                        End If

                    Else
                        ' Tops the bimonthly accumulated amount up to the policy amount. For
                        ' example, a policy of 15 with 10 already deducted gives 5. At or above
                        ' the policy amount, the deduction is 0.
                        If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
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

    '99'SOBREGIROS
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                    , ByVal mPERIODO As CLS_PERIODO _
                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' The overdraft deduction is set only from a captured Cap1. Otherwise it keeps its
                ' earlier value.
                If .Item("99").Capturado = True Then
                    .Item("99").Total = .Item("99").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

#Region "Dias"

    'DIAS_INCAP_EN_ESPECIE
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                            , ByVal mPERIODO As CLS_PERIODO _
                                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        ' Counts sickness-incapacity days (type 'I' absences) in the cut or pay window, unless a
        ' captured Cap1 is given. It stays 0 when the absence table is Nothing.
        Dim mDIAS_INCAPACIDAD_EG As Integer
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DINCAP").Capturado Then
                        .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    Else
                        Dim dFechaInicial As Date
                        Dim dFechaFinal As Date

                        ' Parameter "A" uses the cut dates; any other value uses the period dates.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            dFechaInicial = mPERIODO.FechaCorteInicial
                            dFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            dFechaInicial = mPERIODO.FechaInicial
                            dFechaFinal = mPERIODO.FechaFinal
                        End If

                        ' A last movement inside the window moves the start to that date, so
                        ' earlier absences are not counted.
                        If mTRABAJADOR.FechaUltimoMov >= dFechaInicial And mTRABAJADOR.FechaUltimoMov <= dFechaFinal Then
                            dFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If

                        Dim dtAusentismos As DataTable = mTRABAJADOR.GetAusentismos
                        Dim sFiltroAusent As String

                        If Not dtAusentismos Is Nothing Then
                            sFiltroAusent = "(fecha_ausentismo>=#" & Format(dFechaInicial, "MM/dd/yyyy") & "#) AND " & _
                                                                                                    "(fecha_ausentismo<=#" & Format(dFechaFinal, "MM/dd/yyyy") & "#) " & _
                                                                                                    "AND (tipo_ausentismo IN ('I'))"
                            mDIAS_INCAPACIDAD_EG = dtAusentismos.Select(sFiltroAusent).Length
                        End If

                        .Item("DINCAP").Total = mDIAS_INCAPACIDAD_EG
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    'DIASF
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                                , ByVal mPERIODO As CLS_PERIODO _
                                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mDIAS_FALTA_INJUSTIFICADA As Integer
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    mDIAS_FALTA_INJUSTIFICADA = 0
                    If .Item("DIASF").Capturado Then
                        .Item("DIASF").Total = .Item("DIASF").Cap1

                    ElseIf gPARAMS02.PagoVigencia = "NO" Then
                        Dim dFechaInicial As Date
                        Dim dFechaFinal As Date

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            dFechaInicial = mPERIODO.FechaCorteInicial
                            dFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            dFechaInicial = mPERIODO.FechaInicial
                            dFechaFinal = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= dFechaInicial And mTRABAJADOR.FechaUltimoMov <= dFechaFinal Then
                            dFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If

                        Dim sFiltrofaltas As String

                        ' Counts the rows in gdtFALTAS whose cve146 equals the trimmed worker key.
                        ' Single quotes are doubled for the Select filter.
                        sFiltrofaltas = "(cve146='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "')"

                        mDIAS_FALTA_INJUSTIFICADA = gdtFALTAS.Select(sFiltrofaltas).Length

                        'LIMITE DE F 6 AL FINIQUITAR DESDE 2016-05-23
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDIAS_FALTA_INJUSTIFICADA > 6 Then
                            ' The limit applies only to payroll type "1"; other types keep the
                            ' full count.
                            mDIAS_FALTA_INJUSTIFICADA = 6
                        End If

                        .Item("DIASF").Cap1 = mDIAS_FALTA_INJUSTIFICADA
                        .Item("DIASF").Total = mDIAS_FALTA_INJUSTIFICADA

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    'DVIG
    ' Dias vigentes
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                             , ByVal mPERIODO As CLS_PERIODO _
                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                             , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                             , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                             , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        ' Sets the vigentes (DVIG): a non-zero or captured Cap1 wins, otherwise it is days worked
        ' minus vacation days, floored at 0.
        Try
            With mTRABAJADOR

                With mPERIODO
                    With mCONCEPTOS

                        If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado = True Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        Else
                            If gPARAMS02.PagoConfianza Then

                                ' For month-end periods under PagoConfianza, workers other than
                                ' type "SA" are limited to 15 days when the period has 15 or more
                                ' days and they worked more than 15. For example, 20 days worked
                                ' with DVAC 3 gives 12.
                                If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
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
                    End With
                End With

                If mCONCEPTOS.Item("DVIG").Total < 0 Then
                    mCONCEPTOS.Item("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception

            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    'DAUS
    'DIAS AUSENTISMOS
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                           , ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                           , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim fecha1, fecha2 As Date
        Dim mesInicial, mesFinal, anoInicial, anoFinal As Integer
        Dim mDIAS_AUSENTISMOS As Integer
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        mesInicial = .FechaCorteFinal.Month.ToString - 1
                        anoInicial = .FechaCorteFinal.Year.ToString
                        If mesInicial <= 0 Then
                            mesInicial = 12
                            anoInicial = anoInicial - 1
                        End If
                        fecha1 = "23/" & mesInicial & "/" & anoInicial

                        mesFinal = mPERIODO.FechaCorteFinal.Month.ToString
                        anoFinal = mPERIODO.FechaCorteFinal.Year.ToString
                        fecha2 = "22/" & mesFinal & "/" & anoFinal

                        Dim dtAusentismos As DataTable = mTRABAJADOR.GetAusentismos
                        Dim sFiltroAusent As String

                        If Not dtAusentismos Is Nothing Then
                            ' Counts absences of types F, I, O, P, R, S and PE between the
                            ' period's cut dates.
                            sFiltroAusent = "(fecha_ausentismo>=#" & Format(.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                                                                                                        "(fecha_ausentismo<=#" & Format(.FechaCorteFinal, "MM/dd/yyyy") & "#) " & _
                                                                                                        "AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                            mDIAS_AUSENTISMOS = dtAusentismos.Select(sFiltroAusent).Length
                        End If

                        mCONCEPTOS("DAUS").Total = 0
                        mCONCEPTOS("DAUS").Total = mDIAS_AUSENTISMOS

                        ' DVIG is reduced in place and floored at 0. It must already be set, and
                        ' running this twice subtracts the absences twice.
                        mCONCEPTOS.Item("DVIG").Total = mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total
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

#End Region

#Region "METODOS CLS_CRYSTAL_DRANORO_027"

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                , ByVal mPERIODO As CLS_PERIODO _
                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Rounds the net pay to whole units and books the rounding difference as a deduction.
        Dim mREDONDEO As Double
        Dim mTOTAL_EFECTIVO As Double


        Try
            With mCONCEPTOS
                ' Net is perceptions minus deductions. For example, 1234.56 rounds to 1235 and
                ' REDO is −0.44. Adding REDO to DEDU makes PERC − DEDU equal TOTA exactly. A net
                ' of exactly .5 rounds to even.
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                mTOTAL_EFECTIVO = Math.Round(.Item("TOTA").Total, 0)
                mREDONDEO = .Item("TOTA").Total - mTOTAL_EFECTIVO
                mREDONDEO = Math.Round(mREDONDEO, 2)
                .Item("REDO").Total = mREDONDEO
                .Item("TOTA").Total = mTOTAL_EFECTIVO
                .Item("DEDU").Total = .Item("DEDU").Total + .Item("REDO").Total
            End With


        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    'EXENTOS_INDEMNIZACION
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                        , ByVal mPERIODO As CLS_PERIODO _
                                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' The exemptions are computed in EXENTOS_INDEMNIZACION_G_; this method only reports errors
        ' under its own name.
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

#End Region
    ''' <summary>
    ''' Runs the whole settlement in a fixed order. It counts days, computes each perception, and
    ''' totals gross, exempt and taxable pay. It then applies balances and deductions including tax,
    ''' IMSS, savings, Infonavit and union, computes the provisions, and recomputes the totals and
    ''' net. Each step reads values left by earlier ones, so reordering calls changes the results.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                     , ByVal mPERIODO As CLS_PERIODO _
                                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                     , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                     , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
                                                     , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                     , ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO _
                                                     , ByVal LiqPrestamos As Boolean)
        Try

            'CALCULOS DE DIAS

            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Incapacity and the other day counters run before DVIG and DNOM, which are derived
            ' from them, and before any perception that multiplies by days.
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
            ' The seventh-day counter runs only for weekly periods whose payroll type is not "6".
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
            'FINIQUITOS 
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
            'FINIQUITOS HORASEXTRAS
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            ''FINIQUITOS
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
            '20A
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            '20B
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            'FINIQUITO prima vacaciones
            '21
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            ' Runs after 20A, 20B and 21, once the vacation concepts have been set.
            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'FIN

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


            'FINIQUITOS AGUINALDO PROPORCIONAL
            '30
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            'FIN


            '31A UTILIDADES ESPECIALES 2015-12-08
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'FINIQUITOS 32 INDEMNIZACION
            '32
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            '32A
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            'FIN 32

            '32B
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'FINIQUITOS 33PRIMA ANTIGUEDAD
            '33
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            'FIN


            'EXENTOS 34,35,36,37,38,39
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Base punctuality runs before 40B, and 40B runs before 41C. That order keeps 41C's
            ' later addition to 40B out of 40B's PGR1 contribution.
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'FINIQUITOS PUNTUALIDAD A
            '40B
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'FINIQUITOS ASISTENCIA "A"
            '41A
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'FIN
            ''FINIQUITO ASISTENCIA
            '41C
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ''FIN

            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Concept 42 must be set before the savings-fund payouts and the 54B refund, which add
            ' its Total.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ''FINIQUITO Despensa
            '45

            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '45A
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'FIN

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Savings-box interest and the payout are taken from captures or balances before the
            ' percentage totals are computed.
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            ' fnAplicaPercepciones runs in settlement mode ("F") after all individual perceptions
            ' and before the totals.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")


            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ''incisos"a" y "b" solamente
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Gross, exempt and taxable totals are computed here, before deductions, so the tax
            ' step after fnAplicaSaldoSyDeducciones sees final perceptions.
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            'Descuentos
            '51 ispt+sub
            '52 desctoIMSS
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")  ''aplica sueldo fin y saldos


            ' Whether the employment subsidy is paid comes from the settlement record, not from
            ' the period.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ''FINIQUITO INCISO C
            ' antes de 56 infonavit '53,54,54C,54B,54A,
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'APLICAR FONDO DE AHORRO
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            'INCISO C 2015-01-26 55 Pension Alimenticia
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The Infonavit credit deduction runs only when the worker has vigentes days.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            'INCISO C 2015-01-27 a 59
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The union deductions run after the payroll-day counters and read the month's
            ' accumulated values from mANUALES.
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            'INCISO C 2015-01-27
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'INCISO C 2015-01-27
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                ' Housing insurance also requires vigentes days and, inside the method, a non-zero
                ' concept 56.
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If


            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'INCISO C 2015-02-10
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' PERC and DEDU are recomputed after the deductions and provisions, so the final
            ' totals include everything calculated above.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            ' An exception that escapes any called step skips every step after it. Steps that
            ' catch their own errors let the sequence continue.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub
End Class
