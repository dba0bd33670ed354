' Computes one group of payroll perception concepts for one worker and one period. Each method
' reads the concept's captured values (Capturado, Cap1 to Cap3) or worker and period data and
' writes the concept's Total. Each method then adds that Total to the running PGR1 total, sets
' Exento to zero and sets Gravado equal to Total. The methods share state through the concept
' collection: p_05 resets and sets DPEND, P_05B adds to it, and p_06, p_07 and p_07B read it along
' with other day counters, so those counters must be filled before the bonuses run. Exceptions are
' caught per method and shown in a message box.
Imports System
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports LORVAVEX.LOGICA
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.HERRAMIENTAS
Imports LORVAVEX.MINETRA.ASISTENCIA.ASISTENCIA_TRABAJADOR_FUNC

Partial Public Class CLS_VALRERO
    Implements I_FORMULARIO

    ' COMISIONES
    Public Function p_03_Comisiones(mTRABAJADOR As CLS_TRABAJADORc, _
    mPERIODO As CLS_PERIODO, _
    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    mANUALES As CLS_COLLECTION_CONCEPTOS, _
    mSALDOS As CLS_SALDOS_COLLECTION, _
    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Tipo del Concepto--------------->    1 DIFERENCIA NORMAL
        ' Importe Gravado ---------------->   Si
        Try
            With mCONCEPTOS
                ' Only the first non-zero of Cap1, Cap2 and Cap3 becomes the total, so Cap1=0,
                ' Cap2=500 and Cap3=200 gives 500. If all three are zero, Total keeps whatever it
                ' already held.
                If .Item("03").Cap1 <> 0 Then 'Si tiene la Comision Fija
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' PGR1 is accumulated with += rather than assigned, so every call adds this
                ' concept's total to it again.
                .Item("PGR1").Total += .Item("03").Total
                ' With Exento forced to zero, the whole amount is taxable and Gravado ends up
                ' equal to Total.
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            ' An exception from the collection or the arithmetic is reported, and the rest of the
            ' method is skipped, so PGR1 may not include this concept.
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function
    ' FIN DC:455
    ' CUARTOS EXTRAS
    Public Function p_04_CuartosExtras(mTRABAJADOR As CLS_TRABAJADORc, _
    mPERIODO As CLS_PERIODO, _
    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    mANUALES As CLS_COLLECTION_CONCEPTOS, _
    mSALDOS As CLS_SALDOS_COLLECTION, _
    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'Verificamos Captura DC:11
                If .Item("04").Capturado = True Then
                    If .Item("04").Cap1 <> 0 Then
                        ' Cap1 is a count multiplied by the shared parameter
                        ' gPARAMS02.CuartosExtras. For example, Cap1=2 with a parameter of 150
                        ' gives 300, and Cap2=50 on the next line brings it to 350.
                        .Item("04").Total = (.Item("04").Cap1 * gPARAMS02.CuartosExtras)
                    End If
                    ' Cap2 is added even when Cap1 is zero; in that case it is added to the Total
                    ' the concept already held.
                    .Item("04").Total += .Item("04").Cap2
                End If

                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    'FIN DC: 11
    'DC:86
    Public Function p_04A_DESPENSA_CONTRATO(mTRABAJADOR As CLS_TRABAJADORc, _
    mPERIODO As CLS_PERIODO, _
    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    mANUALES As CLS_COLLECTION_CONCEPTOS, _
    mSALDOS As CLS_SALDOS_COLLECTION, _
    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Only a captured value replaces Total. Otherwise the existing Total is still
                ' added to PGR1 below.
                If .Item("04A").Capturado = True Then

                    .Item("04A").Total = .Item("04A").Cap1
                End If
                .Item("PGR1").Total += .Item("04A").Total
                .Item("04A").Exento = 0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04A_DESPENSA_CONTRATO : " & ex.Message)
        End Try
    End Function
    'DC:83
    Public Function p_05_DiasPendientes(mTRABAJADOR As CLS_TRABAJADORc, _
    mPERIODO As CLS_PERIODO, _
    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    mANUALES As CLS_COLLECTION_CONCEPTOS, _
    mSALDOS As CLS_SALDOS_COLLECTION, _
    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim mDias As Double

                'DIAS PENDIENTES
                .Item("DPEND").Total = 0
                ' Together with the DPEND reset just above, this clears both counters on every
                ' call, so days from an earlier call do not carry over. Any method that adds to
                ' DPEND therefore has to run after this one.
                .Item("05").Total = 0
                ' The days have three sources, in priority order: captured DPEND days paid at
                ' SueldoDiario, else a non-zero amount captured in 05 Cap2 taken as is, else days
                ' derived automatically.
                If .Item("DPEND").Capturado = True Then
                    mDias = .Item("DPEND").Cap1
                    .Item("DPEND").Total = mDias
                    .Item("05").Cap1 = mDias
                    .Item("05").Total = mDias * (mTRABAJADOR.SueldoDiario)
                Else
                    If .Item("05").Capturado = True Then
                        If .Item("05").Cap2 <> 0 Then
                            .Item("05").Total = .Item("05").Cap2
                        End If
                    Else
                        ' The automatic case needs nothing paid last period and a last movement of
                        ' A or R dated inside the previous period's start and end dates.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' DateDiff with DayOfYear counts calendar days between the two
                                ' dates. A movement three days before the current period starts
                                ' gives 3, and with SueldoDiario 200 the total becomes 600.
                                mDias = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                .Item("DPEND").Total = mDias
                                .Item("05").Cap1 = mDias
                                .Item("05").Total = mDias * (mTRABAJADOR.SueldoDiario)
                            End If
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function
    'DC:118
    Public Function P_05A_DESC_FESTIVO_VAC(mTRABAJADOR As CLS_TRABAJADORc, _
mPERIODO As CLS_PERIODO, _
mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
mANUALES As CLS_COLLECTION_CONCEPTOS, _
mSALDOS As CLS_SALDOS_COLLECTION, _
mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("05A").Capturado = True Then

                    .Item("05A").Total = .Item("05A").Cap1
                End If
                .Item("PGR1").Total += .Item("05A").Total
                .Item("05A").Exento = 0
                .Item("05A").Gravado = .Item("05A").Total - .Item("05A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_05A_DESC_FESTIVO_VAC : " & ex.Message)
        End Try

    End Function
    ' DC:471
    Public Function P_05B_DEVOLUCION_DIAS(mTRABAJADOR As CLS_TRABAJADORc, _
mPERIODO As CLS_PERIODO, _
mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
mANUALES As CLS_COLLECTION_CONCEPTOS, _
mSALDOS As CLS_SALDOS_COLLECTION, _
mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("05B").Capturado = True Then
                    If .Item("05B").Cap1 <> 0 Then
                        ' Example: SueldoDiario 200 and Cap1 of 2 days gives 400.
                        .Item("05B").Total = (mTRABAJADOR.SueldoDiario * .Item("05B").Cap1)

                        ' The returned days are added to DPEND so the bonus formulas that sum
                        ' DPEND count them. Because p_05 zeroes DPEND, this must run after p_05.
                        .Item("DPEND").Total += .Item("05B").Cap1

                    Else
                        .Item("05B").Total = 0
                    End If
                End If


                .Item("PGR1").Total += .Item("05B").Total
                .Item("05B").Exento = 0
                .Item("05B").Gravado = .Item("05B").Total - .Item("05B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("P_05B_DEVOLUCION_DIAS : " & ex.Message)
        End Try

    End Function
    ' INCENTIVO PRODUCTIVIDAD
    Public Function p_06_IncentivoProductividad(mTRABAJADOR As CLS_TRABAJADORc, _
        mPERIODO As CLS_PERIODO, _
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        mANUALES As CLS_COLLECTION_CONCEPTOS, _
        mSALDOS As CLS_SALDOS_COLLECTION, _
        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    Dim mTOTAL, mDIAS, mSUELDO As Double
                    ' This sums the days to pay this period from the DVIG, DVAC, DPEND and DIASC
                    ' counters, each of which must already be computed when this method runs.
                    mDIAS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total
                    ' A captured amount overrides the formula entirely, whatever the worker's
                    ' position or factor type.
                    If mCONCEPTOS.Item("06").Capturado = True Then
                        mCONCEPTOS.Item("06").Total = mCONCEPTOS.Item("06").Cap1
                    Else
                        ' The trimmed ClavePuesto must equal one whole entry of the list.
                        If .TipoFactor.Trim = "SA" AndAlso InStr("," & Replace("00203, 00204, 00205, 00402, 00403, 00404, 01306, 01307, 01308, 02812, 02813, 02814, 03101, 03102, 03103, 04510, 04511, 04512, 06002, 06003, 06004, 06301, 06302, 06303, 06602, 06614, 06905, 06906, 06907, 07607, 07608, 07609, 07706, 07707, 07708, 14201, 14202, 14203, 14801, 14802, 14803, 01865, 01864, 01863,01866,01867,01868,01869,018610,018611,06641,2010,2011,2012,20203,20206,20207,01306,01307,01308,01401,01402,01403", " ", "") & ",", "," & .ClavePuesto.Trim & ",") <> 0 Then
                            ' (((SUELDO DIARIO * 7) * DIAS) / 7) * 0.1 <-- division con * 7
                            'OSEA
                            ' SUELDO DIARIO * DIAS
                            mSUELDO = .SueldoDiario * mDIAS
                            ' Example: SueldoDiario 250 over 7 days gives 1750, and 10% of that is
                            ' 175.
                            mSUELDO = mSUELDO * 0.1
                            mCONCEPTOS.Item("06").Total = mSUELDO
                        End If
                    End If
                End With
                ' A worker whose factor type is not SA or whose position is not listed leaves
                ' Total as it was, and that value is still added to PGR1.
                .Item("PGR1").Total += .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_IncentivoProductividad : " & ex.Message)
        End Try
    End Function
    ' PREMIO EFICIENCIA
    Public Function p_07_PremioEficiencia(mTRABAJADOR As CLS_TRABAJADORc, _
        mPERIODO As CLS_PERIODO, _
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        mANUALES As CLS_COLLECTION_CONCEPTOS, _
        mSALDOS As CLS_SALDOS_COLLECTION, _
        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' The innermost With makes .Dias below refer to the period's day count.
                    With mPERIODO
                        Dim mTOTAL, mDIAS, mSUELDO As Double
                        ' This is the same day sum as in p_06, so DPEND must already include any
                        ' days added by P_05B.
                        mDIAS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total
                        If mCONCEPTOS.Item("07").Capturado = True Then
                            mCONCEPTOS.Item("07").Total = mCONCEPTOS.Item("07").Cap1
                        Else
                            ' Same match as in p_06: only a code equal to a listed entry
                            ' qualifies. This list differs slightly from the one in p_06, so the
                            ' two bonuses do not cover exactly the same positions.
                            If mTRABAJADOR.TipoFactor.Trim = "SA" AndAlso InStr("," & "00203,00204,00205,00402,00403,00404,00602,01306,01307,01308,02812,02813,02814,03101,03102,03103,04509,04510,04511,04512,06002,06003,06004,06301,06302,06303,06602,06614,06905,06906,06907,07607,07608,07609,07706,07707,07708,14201,14202,14203,14801,14802,14803,01865,01864,01863,01866,01867,01868,01869,018610,018611,06641,2010,2011,2012,20203,20206,20207,01306,01307,01308,01401,01402,01403" & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then

                                ' 133 / DIAS DEL PERIODO * NÚMERO DE DÍAS A PAGAR DEL COLABORADOR
                                mSUELDO = 133 / .Dias
                                ' Example: in a 7-day period, 7 paid days give 133 and 5 paid days
                                ' give 95.
                                mSUELDO = mSUELDO * mDIAS

                                mCONCEPTOS.Item("07").Total = mSUELDO
                            End If
                        End If
                    End With
                End With
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_PremioEficiencia : " & ex.Message)
        End Try
    End Function

    Public Function p_07B_PremioEficienciaSumSet(mTRABAJADOR As CLS_TRABAJADORc, _
        mPERIODO As CLS_PERIODO, _
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        mANUALES As CLS_COLLECTION_CONCEPTOS, _
        mSALDOS As CLS_SALDOS_COLLECTION, _
        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim mTOTAL, mDPERIODO, mDIAS, mSUELDO As Double


                        mDPERIODO = mPERIODO.Dias
                        ' Unlike p_07, this sum leaves out DPEND but includes DIASZ and SEPD, so
                        ' pending days are not limited by the cap that follows.
                        mDIAS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DIASZ").Total + mCONCEPTOS.Item("SEPD").Total
                        'SI LOS DIAS SON MAYORES QUE LOS DIAS DEL PERIODO ENTONCES PONER DIAS IGUALAR LOS DIAS AL DPERIODO

                        mDIAS = IIf(mDIAS > mDPERIODO, mDPERIODO, mDIAS)
                        ' Pending days are added after the cap, so they can push the count past
                        ' the period length. For example, a 7-day period with 9 summed days is
                        ' capped to 7, adding 2 pending days gives 9, and the pay is 133/7*9 =
                        ' 171.
                        mDIAS += mCONCEPTOS.Item("DPEND").Total

                        ' Negative day counts are raised to zero, so the formula never yields a
                        ' negative bonus.
                        mDIAS = IIf(mDIAS < 0, 0, mDIAS)
                        If mCONCEPTOS.Item("07B").Capturado = True Then
                            mCONCEPTOS.Item("07B").Total = mCONCEPTOS.Item("07B").Cap1
                        Else
                            ' Eligibility here is department 045 plus one of two position codes,
                            ' matched as whole list entries the same way as the other bonuses. The
                            ' factor type is not checked.
                            If mTRABAJADOR.ClaveDepartamento.Trim = "045" AndAlso InStr("," & "04509,04521" & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then

                                ' 133 / DIAS DEL PERIODO * NÚMERO DE DÍAS A PAGAR DEL COLABORADOR
                                mSUELDO = 133 / .Dias
                                mSUELDO = mSUELDO * mDIAS

                                mCONCEPTOS.Item("07B").Total = mSUELDO
                            End If
                        End If
                    End With
                End With
                .Item("PGR1").Total += .Item("07B").Total
                .Item("07B").Exento = 0
                .Item("07B").Gravado = .Item("07B").Total - .Item("07B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07B_PremioEficienciaSumSet : " & ex.Message)
        End Try
    End Function
    ' DC:005
    Public Function p_08_DescDespensa(mTRABAJADOR As CLS_TRABAJADORc, _
    mPERIODO As CLS_PERIODO, _
    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    mANUALES As CLS_COLLECTION_CONCEPTOS, _
    mSALDOS As CLS_SALDOS_COLLECTION, _
    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("08").Capturado = True Then

                    ' Cap1 is paid at twice the daily wage, plus a fixed Cap2. For example,
                    ' Cap1=1, SueldoDiario 200 and Cap2 50 give 450.
                    .Item("08").Total = .Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2) + .Item("08").Cap2
                End If
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception

            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try

    End Function
    'DC:05

    Public Function p_09_HorasNoTrabajadas(mTRABAJADOR As CLS_TRABAJADORc, _
mPERIODO As CLS_PERIODO, _
mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
mANUALES As CLS_COLLECTION_CONCEPTOS, _
mSALDOS As CLS_SALDOS_COLLECTION, _
mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("09").Capturado = True Then
                    ' A captured zero hours clears the total, while an uncaptured concept keeps
                    ' its existing Total.
                    If .Item("09").Cap1 <> 0 Then
                        ' The result is negative, so it lowers PGR1 and leaves Gravado negative.
                        ' For example, 4 hours at SueldoDiario 240 gives -120.
                        .Item("09").Total = (mTRABAJADOR.SueldoDiario / 8) * .Item("09").Cap1 * -1 'como son horas, el sueldo diario partido entre 8 para sacar el de la hora
                    Else
                        .Item("09").Total = 0
                    End If
                End If
                .Item("PGR1").Total += .Item("09").Total
                .Item("09").Exento = 0
                .Item("09").Gravado = .Item("09").Total - .Item("09").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_09_HorasNoTrabajadas : " & ex.Message)
        End Try
    End Function

End Class
