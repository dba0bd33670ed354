' Payroll formulas for individual perception concepts. Each method looks up its concept code in
' mCONCEPTOS, sets that concept's Total from manual capture fields (Cap1–Cap3) or from worker,
' period and day-count data, and adds the Total to the shared "PGR1" accumulator. It then sets
' Exento to zero, so Gravado equals Total. Results are written only into the collection and no
' value is returned. Order matters through shared items: p_05 resets "DPEND", P_05B adds days to
' it, and p_06, p_07 and p_07B read it as part of the worked days.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms

Partial Public Class CLS_SOLTANEX : Implements I_FORMULARIO

#Region "FORMULAS CONCEPTOS PERCEPCIONES"

    ''' <summary>
    ''' Total takes the first nonzero of Cap1, Cap2 and Cap3, without checking Capturado; for
    ''' example Cap1=0 and Cap2=500 gives 500. If all three are zero, Total keeps whatever it
    ''' already held.
    ''' </summary>
    Public Function p_03_Comisiones(
         ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' If a lookup or calculation throws, the message names the formula and the remaining steps
        ' are skipped, so PGR1 may lack this concept's amount while the caller carries on.
        Try

            With mCONCEPTOS
                'IMPORTE
                If .Item("03").Cap1 <> 0.0 Then
                    .Item("03").Total = .Item("03").Cap1
                    'PORCENTAJE
                ElseIf .Item("03").Cap2 <> 0.0 Then
                    .Item("03").Total = .Item("03").Cap2
                    'DIAS
                ElseIf .Item("03").Cap3 <> 0.0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' PGR1 is accumulated with +=, so running a formula twice in one calculation
                ' counts its Total twice.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0.0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured and Cap1 is nonzero, Total is Cap1 × gPARAMS02.CuartosExtras plus Cap2; for
    ''' example 2 × 50 + 10 = 110. If the concept is not captured, Total is left untouched.
    ''' </summary>
    Public Function p_04_CuartosExtras(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0.0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                    ' Cap2 is added even when Cap1 is zero, and in that case it is added onto
                    ' whatever Total already held.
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

    ''' <summary>
    ''' When captured, Total is a straight copy of the amount in Cap1; otherwise its prior value is
    ''' kept.
    ''' </summary>
    Public Function p_04A_DESPENSA_CONTRATO(
          ByVal mTRABAJADOR As CLS_TRABAJADORc,
          ByVal mPERIODO As CLS_PERIODO,
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("04A").Capturado Then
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

    ''' <summary>
    ''' Applies a three-way priority. Captured DPEND days are multiplied by the daily salary.
    ''' Otherwise a captured 05 takes its amount from Cap2. Otherwise days are computed
    ''' automatically for a worker with no perception last period whose last movement ("A" or "R")
    ''' fell inside the previous period.
    ''' </summary>
    Public Function p_05_DiasPendientes( _
                                    ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim DIASP As Double
                ' Both totals are zeroed so that a branch that does not match leaves them at zero.
                ' This also discards any days added to DPEND before this formula runs.
                .Item("DPEND").Total = 0.0
                .Item("05").Total = 0.0

                'AQUI SE ASIGNA EN BASE A LA CAPUTRA DEL USUARIO
                If .Item("DPEND").Capturado Then
                    DIASP = .Item("DPEND").Cap1
                    .Item("DPEND").Total = DIASP
                    .Item("05").Cap1 = DIASP
                    .Item("05").Total = DIASP * mTRABAJADOR.SueldoDiario

                ElseIf .Item("05").Capturado Then
                    ' When Cap2 is zero, Total stays at the zero set above.
                    If .Item("05").Cap2 <> 0.0 Then
                        .Item("05").Total = .Item("05").Cap2
                    End If

                ElseIf (mTRABAJADOR.PercPeriodoAnt = 0.0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R")) Then
                    If ((mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt) And (mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt)) Then
                        ' DayOfYear makes DateDiff count plain days, and the week arguments do not
                        ' change the result. For example, a movement on the 10th with the period
                        ' starting on the 16th gives 6 days, which at a daily salary of 300 is
                        ' 1800.
                        DIASP = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                        .Item("DPEND").Total = DIASP
                        .Item("05").Cap1 = DIASP
                        .Item("05").Total = DIASP * mTRABAJADOR.SueldoDiario
                    End If
                End If

                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0.0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, Total is copied from Cap1 as an amount, not as a count of days.
    ''' </summary>
    Public Function P_05A_DESC_FESTIVO_VAC(
          ByVal mTRABAJADOR As CLS_TRABAJADORc,
          ByVal mPERIODO As CLS_PERIODO,
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("05A").Capturado Then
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

    ''' <summary>
    ''' When captured with nonzero Cap1, the days are paid at the daily salary and also added to
    ''' DPEND. Because p_05 zeroes DPEND, these days reach the worked-day sums in p_06, p_07 and
    ''' p_07B only if this runs after p_05 and before them.
    ''' </summary>
    Public Function P_05B_DEVOLUCION_DIAS(
           ByVal mTRABAJADOR As CLS_TRABAJADORc,
           ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("05B").Capturado Then
                    If .Item("05B").Cap1 <> 0.0 Then
                        .Item("05B").Total = mTRABAJADOR.SueldoDiario * .Item("05B").Cap1
                        .Item("DPEND").Total += .Item("05B").Cap1
                    Else
                        ' A captured entry with zero days clears any previous Total but leaves
                        ' DPEND alone.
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

    ''' <summary>
    ''' A manual Cap1 always wins. Otherwise only "SA" workers whose position key is in the list get
    ''' 10% of daily salary × worked days (DVIG+DVAC+DPEND+DIASC). For example, 200 × 15 = 3000
    ''' gives 300. Non-matching workers keep their prior Total.
    ''' </summary>
    Public Function p_06_IncentivoProductividad(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                Dim DIAS_LABORADOS = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASC").Total

                If .Item("06").Capturado Then 'Si tiene captura manual
                    .Item("06").Total = .Item("06").Cap1
                Else
                    If mTRABAJADOR.TipoFactor.Trim = "SA" Then
                        ' The trimmed code must equal one whole entry of the list.
                        If InStr("," & Replace("00203, 00204, 00205, 00402, 00403, 00404, 01306, 01307, 01308, 02812, 02813, 02814, 03101, 03102, 03103, 04510, 04511, 04512, 06002, 06003, 06004, 06301, 06302, 06303, 06602, 06614, 06905, 06906, 06907, 07607, 07608, 07609, 07706, 07707, 07708, 14201, 14202, 14203, 14801, 14802, 14803, 01865, 01864, 01863,01866,01867,01868,01869,018610,018611,06641,2010,2011,2012,20203,20206,20207,01306,01307,01308,01401,01402,01403", " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                            Dim DevengadoDiario As Double = 0

                            DevengadoDiario = mTRABAJADOR.SueldoDiario * DIAS_LABORADOS
                            DevengadoDiario = DevengadoDiario * 0.1
                            .Item("06").Total = DevengadoDiario
                        End If

                    End If

                End If

                .Item("PGR1").Total += .Item("06").Total
                .Item("06").Exento = 0.0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_06_IncentivoProductividad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays a fixed 133 prorated by worked days over period days. With a 15-day period, 15 days
    ''' gives 133 and 10 days gives about 88.67.
    ''' </summary>
    Public Function p_07_PremioEficiencia(
           ByVal mTRABAJADOR As CLS_TRABAJADORc,
           ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                Dim DIAS_LABORADOS = (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASC").Total)

                If .Item("07").Capturado Then 'Si tiene captura manual
                    .Item("07").Total = .Item("07").Cap1


                Else
                    If mTRABAJADOR.TipoFactor.Trim = "SA" Then
                        ' This list is searched as written, with no space removal, so every entry
                        ' must be comma-separated without blanks. Its entries differ from those in
                        ' p_06.
                        If InStr("," & "00203,00204,00205,00402,00403,00404,00602,01306,01307,01308,02812,02813,02814,03101,03102,03103,04509,04510,04511,04512,06002,06003,06004,06301,06302,06303,06602,06614,06905,06906,06907,07607,07608,07609,07706,07707,07708,14201,14202,14203,14801,14802,14803,01865,01864,01863,01866,01867,01868,01869,018610,018611,06641,2010,2011,2012,20203,20206,20207,01306,01307,01308,01401,01402,01403" & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                            Dim DevengadoDiario As Double = 0

                            DevengadoDiario = 133 / mPERIODO.Dias
                            DevengadoDiario = DevengadoDiario * DIAS_LABORADOS
                            .Item("07").Total = DevengadoDiario

                        End If

                    End If

                End If

                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0.0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_07_PremioEficiencia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies the same 133 proration, but only to department "045" with position 04509 or 04521.
    ''' Its day count differs from p_07: it adds DIASZ and SEPD and drops DPEND before capping.
    ''' </summary>
    Public Function p_07B_PremioEficienciaSumSet(
          ByVal mTRABAJADOR As CLS_TRABAJADORc,
          ByVal mPERIODO As CLS_PERIODO,
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                Dim UnidDiaria As Double = mPERIODO.Dias

                Dim DIAS_LABORADOS = (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DIASZ").Total + mCONCEPTOS("SEPD").Total)
                ' The days are capped at the period length before DPEND is added, so pending days
                ' can push the total past the period. For example, 17 days capped to 15, plus
                ' DPEND 2, gives 17, and 133/15 × 17 ≈ 150.73.
                DIAS_LABORADOS = IIf(DIAS_LABORADOS > UnidDiaria, UnidDiaria, DIAS_LABORADOS)
                DIAS_LABORADOS += mCONCEPTOS("DPEND").Total
                ' Negative day sums, which can come from negative concept totals, are floored at
                ' zero so the premium never goes negative.
                DIAS_LABORADOS = IIf(DIAS_LABORADOS < 0.0, 0, DIAS_LABORADOS)


                If .Item("07B").Capturado Then 'Si tiene captura manual
                    .Item("07B").Total = .Item("07B").Cap1


                Else
                    If mTRABAJADOR.ClaveDepartamento.Trim = "045" Then
                        If InStr("," & "04509,04521" & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                            Dim DevengadoDiario As Double = 0

                            DevengadoDiario = 133 / mPERIODO.Dias

                            DevengadoDiario = DevengadoDiario * DIAS_LABORADOS
                            .Item("07B").Total = DevengadoDiario
                        End If

                    End If

                End If

                .Item("PGR1").Total += .Item("07B").Total
                .Item("07B").Exento = 0.0
                .Item("07B").Gravado = .Item("07B").Total - .Item("07B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_07B_PremioEficienciaSumSet : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Cap1 is paid at twice the daily salary, plus a flat Cap2; for example 1 × (250 × 2) + 0 =
    ''' 500. The result is positive and raises PGR1.
    ''' </summary>
    Public Function p_08_DescDespensa(
         ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("08").Capturado Then
                    .Item("08").Total = (.Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2.0)) + .Item("08").Cap2
                End If
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0.0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Hours are valued at one eighth of the daily salary and negated; for example 4 hours at 240
    ''' per day gives -120. Captured zero hours clear the Total, and an uncaptured concept keeps its
    ''' prior Total.
    ''' </summary>
    Public Function p_09_HorasNoTrabajadas(
          ByVal mTRABAJADOR As CLS_TRABAJADORc,
          ByVal mPERIODO As CLS_PERIODO,
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("09").Capturado Then
                    If .Item("09").Cap1 <> 0.0 Then
                        .Item("09").Total = (mTRABAJADOR.SueldoDiario / 8.0 * .Item("09").Cap1) * -1
                    Else
                        .Item("09").Total = 0.0
                    End If

                End If
                ' The negative Total lowers PGR1, and Gravado is negative as well.
                .Item("PGR1").Total += .Item("09").Total
                .Item("09").Exento = 0.0
                .Item("09").Gravado = .Item("09").Total - .Item("09").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_09_HorasNoTrabajadas : " & ex.Message)
        End Try

    End Function

#End Region

End Class
