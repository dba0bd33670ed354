' Computes the payroll perception concepts 03 through 09 for one worker, all within the shared
' concept collection mCONCEPTOS. Each method sets its concept's Total in one of two ways: from
' captured values (Capturado, Cap1 to Cap3), or from the worker's daily salary, the period's day
' count or day-count concepts. It then adds that Total into the running "PGR1" sum and sets Exento
' to zero, so Gravado equals Total. The methods share state through mCONCEPTOS: p_05 resets and
' sets DPEND, P_05B adds to it, and p_06, p_07 and p_07B read it, so the order of calls changes
' the results. Each method catches its own exceptions and shows them in a message box, keeping
' whatever it had already written.
Option Strict Off
Imports System.Data.SqlClient

Imports LORVAVEX.ESPIRIT.DATA
Imports LORVAVEX.ESPIRIT.LOGIC
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.VISUAL.CORE.CORE
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.MODULO.CCB
Imports LORVAVEX.ESPIRIT.CALCULO.MODULO.CDS


Partial Public Class CLS_PELBENEX
    Implements I_FORMULARIO

    'Comisiones 
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                '---------------------------------------------------------------
                'OBTENER LAS COMISIONES CAPTURADO

                If .Item("03").Cap1 <> 0 Then
                    ' Captures are checked in the order Cap1, Cap2, Cap3, and the first non-zero
                    ' one wins. For example, Cap1=0, Cap2=500, Cap3=700 gives Total 500. If all
                    ' three are zero, Total keeps the value it already held.
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                ' PGR1 is a running sum, so each concept method must run once per calculation or
                ' its amount is counted twice.
                .Item("PGR1").Total += .Item("03").Total

                .Item("03").Exento = 0.0
                ' Because Exento is forced to zero, the whole Total is taxable; every method below
                ' ends with this same pattern.
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            ' Exceptions, such as a concept key not found in the collection, are shown and
            ' swallowed, so PGR1 may already hold this method's partial work.
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function


    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                '---------------------------------------------------------------
                ' 04 - CUARTOS EXTRAS

                If .Item("04").Capturado Then
                    ' Cap1 is a quantity multiplied by the gPARAMS02.CuartosExtras rate, and Cap2
                    ' is then added as a direct amount. For example, Cap1=2, rate 150 and Cap2=50
                    ' give 350. When Cap1 is zero, Total is not reset first, so Cap2 is added to
                    ' whatever Total already holds.
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                    .Item("04").Total += .Item("04").Cap2
                End If

                .Item("PGR1").Total += .Item("04").Total

                .Item("04").Exento = 0.0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    Public Function p_04A_DESPENSA_CONTRATO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                '---------------------------------------------------------------
                '04A - DESPENSA

                If .Item("04A").Capturado Then
                    ' Only a captured concept takes its Total from Cap1; otherwise the existing
                    ' Total flows into PGR1 unchanged.
                    .Item("04A").Total = .Item("04A").Cap1
                End If

                .Item("PGR1").Total += .Item("04A").Total

                .Item("04A").Exento = 0.0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_04A_DESPENSA_CONTRATO : " & ex.Message)
        End Try
    End Function

    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                '---------------------------------------------------------------
                ' 05 - DIAS PENDIENTES
                Dim iDPEND As Double

                ' Both totals are reset so values from an earlier run do not carry over. DPEND
                ' holds a day count and 05 holds money. P_05B adds to DPEND, so it must run after
                ' this method for its days to survive.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                ' Precedence is: a captured DPEND day count first, then a captured 05 amount, then
                ' the automatic computation for an A or R movement in the previous period.
                If .Item("DPEND").Capturado Then

                    iDPEND = .Item("DPEND").Cap1
                    .Item("DPEND").Total = iDPEND
                    .Item("05").Cap1 = iDPEND
                    ' The day count is also copied into 05's Cap1, overwriting any capture there.
                    ' For example, 3 days at a daily salary of 400 gives DPEND 3 and a 05 Total of
                    ' 1200.
                    .Item("05").Total = iDPEND * mTRABAJADOR.SueldoDiario

                ElseIf .Item("05").Capturado Then

                    ' Cap2 is taken as an amount, not days. If it is zero, Total stays at the
                    ' reset value of 0, and DPEND stays 0 throughout this branch.
                    If .Item("05").Cap2 <> 0 Then
                        .Item("05").Total = .Item("05").Cap2
                    End If

                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And
                  (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") AndAlso
                  (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And
                  mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then

                    ' This branch applies only when the previous period had no perception and the
                    ' last movement (A or R) fell within the previous period's dates. DateDiff
                    ' counts day boundaries from the movement date to the current period start; a
                    ' movement on day 10 with the period starting on day 16 gives 6 days.
                    iDPEND = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)

                    .Item("DPEND").Total = iDPEND
                    .Item("05").Cap1 = iDPEND
                    .Item("05").Total = iDPEND * mTRABAJADOR.SueldoDiario

                End If

                .Item("PGR1").Total += .Item("05").Total

                .Item("05").Exento = 0.0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    Public Function P_05A_DESC_FESTIVO_VAC(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                '---------------------------------------------------------------
                ' 05A - Descanso Festivo Vacaciones
                If .Item("05A").Capturado Then
                    ' Total is taken straight from Cap1 when captured; there is no formula for
                    ' this concept.
                    .Item("05A").Total = .Item("05A").Cap1
                End If

                .Item("PGR1").Total += .Item("05A").Total

                .Item("05A").Exento = 0.0
                .Item("05A").Gravado = .Item("05A").Total - .Item("05A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("P_05A_DESC_FESTIVO_VAC : " & ex.Message)
        End Try
    End Function

    Public Function P_05B_DEVOLUCION_DIAS(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                '---------------------------------------------------------------
                ' 05B - DEVOLUCION DEL FINIQUITO POR DIAS
                If .Item("05B").Capturado Then

                    If .Item("05B").Cap1 <> 0 Then

                        ' Returned days are paid at the daily salary: Cap1=2 at a salary of 400
                        ' gives 800.
                        .Item("05B").Total = mTRABAJADOR.SueldoDiario * .Item("05B").Cap1
                        ' Adding Cap1 to DPEND lets p_06, p_07 and p_07B count these days, but
                        ' only if they run after this method.
                        .Item("DPEND").Total += .Item("05B").Cap1

                    Else
                        ' A capture with zero days clears the Total instead of leaving an earlier
                        ' value.
                        .Item("05B").Total = 0.0

                    End If

                End If

                .Item("PGR1").Total += .Item("05B").Total

                .Item("05B").Exento = 0.0
                .Item("05B").Gravado = .Item("05B").Total - .Item("05B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("P_05B_DEVOLUCION_DIAS : " & ex.Message)
        End Try
    End Function

    Public Function p_06_IncentivoProductividad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    '---------------------------------------------------------------
                    '06 - INCENTIVO DE PRODUCTIVIDAD
                    Dim iIncentivo As Double
                    Dim iDias As Double

                    ' The days base adds the day-count concepts DVIG, DVAC, DPEND and DIASC, with
                    ' no cap against the period length.
                    iDias = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASC").Total

                    ' A captured amount in Cap1 overrides the formula entirely.
                    If mCONCEPTOS.Item("06").Capturado Then

                        mCONCEPTOS.Item("06").Total = mCONCEPTOS.Item("06").Cap1

                    ' The formula applies only to TipoFactor "SA" and a position key found in the
                    ' list. Spaces are stripped from the list and both the list and the key are
                    ' wrapped in commas, so InStr matches whole entries only: "00203" matches,
                    ' while "0020" does not.
                    ElseIf .TipoFactor.Trim() = "SA" AndAlso
                           InStr("," & Replace("00203, 00204, 00205, 00402, 00403, 00404, 01306, 01307, 01308, " +
                                "02812, 02813, 02814, 03101, 03102, 03103, 04510, 04511, 04512, " +
                                "06002, 06003, 06004, 06301, 06302, 06303, 06602, 06614, 06905, " +
                                "06906, 06907, 07607, 07608, 07609, 07706, 07707, 07708, 14201, " +
                                "14202, 14203, 14801, 14802, 14803, 01865, 01864, 01863,01866,01867,01868,01869,018610,018611,06641,2010,2011,2012,20203,20206,20207,01306,01307,01308,01401,01402,01403", " ", "") & ",",
                                 "," & .ClavePuesto.Trim() & ",") <> 0 Then

                        iIncentivo = .SueldoDiario * iDias
                        ' The incentive is 10% of daily salary times days; a salary of 400 over 15
                        ' days gives 6000 × 0.1 = 600. If neither branch runs, Total keeps its
                        ' previous value.
                        iIncentivo = iIncentivo * 0.1

                        mCONCEPTOS.Item("06").Total = iIncentivo

                    End If

                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("06").Total

                    mCONCEPTOS.Item("06").Exento = 0.0
                    mCONCEPTOS.Item("06").Gravado = mCONCEPTOS.Item("06").Total - mCONCEPTOS.Item("06").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_IncentivoProductividad : " & ex.Message)
        End Try
    End Function

    Public Function p_07_PremioEficiencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    '---------------------------------------------------------------
                    '07 - PREMIO POR EFICIENCIA Y ASISTENCIA
                    Dim iPremio As Double
                    Dim iDIAS As Double

                    ' The same four day-count concepts as p_06 form the base, again with no cap.
                    iDIAS = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASC").Total

                    If mCONCEPTOS.Item("07").Capturado Then

                        mCONCEPTOS.Item("07").Total = mCONCEPTOS.Item("07").Cap1

                    ' The list is already comma-wrapped with no spaces, so the key wrapped in
                    ' commas matches whole entries only.
                    ElseIf .TipoFactor.Trim() = "SA" AndAlso
                           InStr(",00203,00204,00205,00402,00403,00404,00602,01306,01307,01308," +
                                 "02812,02813,02814,03101,03102,03103,04509,04510,04511,04512," +
                                 "06002,06003,06004,06301,06302,06303,06602,06614,06905,06906," +
                                 "06907,07607,07608,07609,07706,07707,07708,14201,14202,14203,14801," +
                                 "14802,14803,01865,01864,01863,01866,01867,01868,01869,018610,018611,06641,2010,2011,2012,20203,20206,20207,01306,01307,01308,01401,01402,01403,",
                                 "," & .ClavePuesto.Trim() & ",") <> 0 Then

                        ' A fixed 133 is prorated by counted days over the period's days. For a
                        ' 15-day period, 15 days give 133 and 10 days give 88.67. In Visual Basic,
                        ' / is floating-point division, so a Dias of zero yields Infinity instead
                        ' of throwing.
                        iPremio = 133 / mPERIODO.Dias
                        iPremio = iPremio * iDIAS

                        mCONCEPTOS.Item("07").Total = iPremio

                    End If

                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("07").Total

                    mCONCEPTOS.Item("07").Exento = 0.0
                    mCONCEPTOS.Item("07").Gravado = mCONCEPTOS.Item("07").Total - mCONCEPTOS.Item("07").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_PremioEficiencia : " & ex.Message)
        End Try
    End Function


    Public Function p_07B_PremioEficienciaSumSet(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    '---------------------------------------------------------------
                    '07B - PREMIO POR EFICIENCIA Y ASISTENCIA SUMINISTROS Y SEGURIDAD
                    Dim iPremio As Double
                    Dim iDias, iTotalDias As Double

                    ' The period length caps the worked-days portion of the base.
                    iTotalDias = mPERIODO.Dias

                    ' Unlike p_07, this base also adds DIASZ and SEPD, and leaves DPEND out until
                    ' after the cap.
                    iDias = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DIASZ").Total + mCONCEPTOS("SEPD").Total
                    iDias = IIf(iDias > iTotalDias, iTotalDias, iDias)
                    ' DPEND is added after the cap, so pending days can push the total past the
                    ' period length. For example, in a 15-day period a sum of 17 is capped to 15,
                    ' then 2 pending days give 17.
                    iDias += mCONCEPTOS("DPEND").Total
                    ' A negative sum is clamped to 0, so the premium cannot go below zero.
                    iDias = IIf(iDias < 0, 0, iDias)

                    If mCONCEPTOS.Item("07B").Capturado Then

                        mCONCEPTOS.Item("07B").Total = mCONCEPTOS.Item("07B").Cap1

                    ' Eligibility here depends on department "045" and one of two position keys,
                    ' using the same comma-wrapped whole-entry matching.
                    ElseIf .ClaveDepartamento.Trim() = "045" AndAlso
                           InStr(",04509,04521,",
                                 "," & .ClavePuesto.Trim() & ",") <> 0 Then

                        ' The same 133 proration as p_07, applied to the capped and clamped days.
                        iPremio = 133 / mPERIODO.Dias
                        iPremio = iPremio * iDias

                        mCONCEPTOS.Item("07B").Total = iPremio

                    End If

                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("07B").Total

                    mCONCEPTOS.Item("07B").Exento = 0.0
                    mCONCEPTOS.Item("07B").Gravado = mCONCEPTOS.Item("07B").Total - mCONCEPTOS.Item("07B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_07B_PremioEficienciaSumSet : " & ex.Message)
        End Try
    End Function

    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                '---------------------------------------------------------------
                '08 - DESPENSA

                If .Item("08").Capturado Then
                    ' Cap1 is multiplied by twice the daily salary and Cap2 is added as an amount.
                    ' For example, Cap1=1, a salary of 400 and Cap2=100 give 900.
                    .Item("08").Total = (.Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2)) + .Item("08").Cap2
                End If

                .Item("PGR1").Total += .Item("08").Total

                .Item("08").Exento = 0.0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try
    End Function

    Public Function p_09_HorasNoTrabajadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                '---------------------------------------------------------------
                ' 09 - HORAS NO TRABAJADA

                If .Item("09").Capturado Then

                    If .Item("09").Cap1 <> 0 Then

                        ' The hourly rate is the daily salary divided by 8, negated so the amount
                        ' reduces PGR1. A salary of 400 and Cap1=4 hours give -200, so Gravado is
                        ' negative too.
                        .Item("09").Total = (mTRABAJADOR.SueldoDiario / 8) * .Item("09").Cap1 * -1

                    Else
                        ' A capture with zero hours clears the Total; an uncaptured concept keeps
                        ' its existing Total.
                        .Item("09").Total = 0.0

                    End If

                End If

                .Item("PGR1").Total += .Item("09").Total

                .Item("09").Exento = 0.0
                .Item("09").Gravado = .Item("09").Total - .Item("09").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_09_HorasNoTrabajadas : " & ex.Message)
        End Try
    End Function

End Class
