' Computes a worker's payroll perception concepts 03 through 09 in the shared mCONCEPTOS
' collection, where each entry is keyed by its code and carries captured inputs (Capturado, Cap1,
' Cap2, Cap3) and results (Total, Exento, Gravado). Each method sets its concept's Total from
' captured values or from a formula, adds that Total into the running "PGR1" sum, and marks the
' whole amount as taxable. The methods share day counters in the collection: p_05 resets and sets
' DPEND, P_05B adds returned days to it, and p_06, p_07 and p_07B read DPEND with DVIG, DVAC,
' DIASC and other counters, so they see those days only if they run after the methods that fill
' them. Any exception inside a method is shown in a message box and not rethrown.
Imports System.Windows.Forms
Partial Public Class CLS_BRISATIX
    Implements I_FORMULARIO


#Region "PERCEPCIONES"

    ''' <summary>
    ''' Total takes the first nonzero of Cap1, Cap2 and Cap3, in that order: Cap1=0, Cap2=500,
    ''' Cap3=300 gives 500. If all three are zero, Total is not reset and keeps whatever it held
    ''' before.
    ''' </summary>
    Public Function p_03_Comisiones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1

                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2

                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' PGR1 is a running sum shared by every perception method, so running this method
                ' twice in one pass adds its Total twice.
                .Item("PGR1").Total += .Item("03").Total
                ' With Exento fixed at 0, Gravado always equals Total, so the whole amount is
                ' taxable.
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is a count priced at gPARAMS02.CuartosExtras and Cap2 is added as a flat amount: Cap1=2
    ''' at 150 plus Cap2=50 gives 350.
    ''' </summary>
    Public Function p_04_CuartosExtras(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' When the concept is not captured, Total is left unchanged and still added to
                ' PGR1.
                If .Item("04").Capturado = True Then
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                    .Item("04").Total += .Item("04").Cap2
                End If
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' The captured Cap1 amount is used directly as the total, with no formula.
    ''' </summary>
    Public Function p_04A_DESPENSA_CONTRATO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("04A").Capturado = True Then
                    .Item("04A").Total = .Item("04A").Cap1
                End If
                .Item("PGR1").Total += .Item("04A").Total
                .Item("04A").Exento = 0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04A_DESPENSA_CONTRATO : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Pending days come from one of three sources, tried in order: days captured in DPEND, an
    ''' amount captured in 05, or days worked in the previous period by a worker who was hired or
    ''' rehired then.
    ''' </summary>
    Public Function p_05_DiasPendientes(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'Inicializar valores
                .Item("DPEND").Total = 0
                ' Together with the DPEND reset above, this makes both totals zero when no branch
                ' applies, so later concepts that read DPEND never see an old value.
                .Item("05").Total = 0
                If .Item("DPEND").Capturado Then
                    ' Captured days become the DPEND total and are copied to 05.Cap1, then paid at
                    ' the daily wage: 3 days at 250 gives 750.
                    Dim lValor As Double = .Item("DPEND").Cap1
                    .Item("DPEND").Total = lValor
                    .Item("05").Cap1 = lValor
                    .Item("05").Total = lValor * mTRABAJADOR.SueldoDiario
                ' Used only when DPEND is not captured; Cap2 is taken as a ready amount, and a
                ' zero Cap2 leaves the total at the 0 set above.
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap2 <> 0 Then
                        .Item("05").Total = .Item("05").Cap2
                    End If
                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") _
                AndAlso (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                    ' Reached when nothing was paid in the previous period and the last movement
                    ' (A or R) fell inside that period; the days counted run from that movement to
                    ' the current period's start, so a movement on the 10th and a start on the
                    ' 16th give 6 days.
                    Dim diasPendientesParaLiquidar As Double = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                    .Item("DPEND").Total = diasPendientesParaLiquidar
                    .Item("05").Cap1 = diasPendientesParaLiquidar
                    .Item("05").Total = diasPendientesParaLiquidar * mTRABAJADOR.SueldoDiario
                End If
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        Finally
        End Try
    End Function

    Public Function P_05A_DESC_FESTIVO_VAC(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returned days in Cap1 are paid at the daily wage (2 days at 250 gives 500) and also added to
    ''' DPEND, so incentives computed afterwards count them. This must run after p_05, which resets
    ''' DPEND.
    ''' </summary>
    Public Function P_05B_DEVOLUCION_DIAS(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("05B").Capturado = True Then
                    If .Item("05B").Cap1 <> 0 Then
                        .Item("05B").Total = mTRABAJADOR.SueldoDiario * .Item("05B").Cap1
                        .Item("DPEND").Total += .Item("05B").Cap1
                    Else
                        ' A captured zero clears the total; an uncaptured concept keeps its
                        ' previous Total.
                        .Item("05B").Total = 0
                    End If
                End If
                .Item("PGR1").Total += .Item("05B").Total
                .Item("05B").Exento = 0
                .Item("05B").Gravado = .Item("05B").Total - .Item("05B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_05B_DEVOLUCION_DIAS : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Days used for the incentive are the sum of the vigente, vacation, pending and DIASC day
    ''' totals, read from concepts computed earlier.
    ''' </summary>
    Public Function p_06_IncentivoProductividad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim pTotal As Double
                Dim diTrabajados As Double = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total

                ' A captured Cap1 amount overrides the automatic calculation.
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1

                    'Permitir que asi se quede capturado
                ElseIf pTRABAJADOR.TipoFactor.Trim = "SA" AndAlso InStr("," & Replace("00203, 00204, 00205, 00402, 00403, 00404, 01306, 01307, 01308, 02812, 02813, 02814, 03101, 03102, 03103, 04510, 04511, 04512, 06002, 06003, 06004, 06301, 06302, 06303, 06602, 06614, 06905, 06906, 06907, 07607, 07608, 07609, 07706, 07707, 07708, 14201, 14202, 14203, 14801, 14802, 14803, 01865, 01864, 01863,01866,01867,01868,01869,018610,018611,06641,2010,2011,2012,20203,20206,20207,01306,01307,01308,01401,01402,01403", " ", "") & ",", "," & pTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                    ' The automatic branch applies only when TipoFactor is "SA" and ClavePuesto
                    ' appears in the list. Spaces are stripped from the list and both sides are
                    ' wrapped in commas, so only whole codes match and "0020" does not match
                    ' inside "00203". The result is 10% of the daily wage times days: 250 × 15 ×
                    ' 0.1 = 375. If neither branch applies, Total keeps its prior value.
                    pTotal = pTRABAJADOR.SueldoDiario * diTrabajados
                    pTotal = pTotal * 0.1
                    .Item("06").Total = pTotal
                End If

                .Item("PGR1").Total += .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_IncentivoProductividad : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Uses the same day sum as p_06, but pays a fixed 133 per full period, prorated by days.
    ''' </summary>
    Public Function p_07_PremioEficiencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim pPERIODO As CLS_PERIODO = mPERIODO
                Dim pTotal As Double
                Dim diTrabajados As Double = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total

                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                ElseIf pTRABAJADOR.TipoFactor.Trim = "SA" AndAlso InStr("," & "00203,00204,00205,00402,00403,00404,00602,01306,01307,01308,02812,02813,02814,03101,03102,03103,04509,04510,04511,04512,06002,06003,06004,06301,06302,06303,06602,06614,06905,06906,06907,07607,07608,07609,07706,07707,07708,14201,14202,14203,14801,14802,14803,01865,01864,01863,01866,01867,01868,01869,018610,018611,06641,2010,2011,2012,20203,20206,20207,01306,01307,01308,01401,01402,01403" & ",", "," & pTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                    ' 133 is split over the period's days and multiplied by days worked: with Dias
                    ' 15, 15 days give 133 and 10 days give about 88.67. This list has no spaces,
                    ' so it is used without Replace.
                    pTotal = 133 / pPERIODO.Dias
                    pTotal = pTotal * diTrabajados
                    .Item("07").Total = pTotal
                End If
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_PremioEficiencia : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Counts days differently from p_07: DIASZ and SEPD are included, and DPEND is added only
    ''' after the cap.
    ''' </summary>
    Public Function p_07B_PremioEficienciaSumSet(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim pPERIODO As CLS_PERIODO = mPERIODO
                Dim pTotal As Double
                Dim diPeriodo As Double = mPERIODO.Dias
                Dim diTrabajados As Double = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DIASZ").Total + mCONCEPTOS.Item("SEPD").Total
                ' Worked days are capped at the period length before pending days are added, so
                ' DPEND can push the count past the period: a sum of 17 in a 15-day period becomes
                ' 15, and DPEND of 3 then gives 18.
                diTrabajados = IIf(diTrabajados > diPeriodo, diPeriodo, diTrabajados)
                diTrabajados += mCONCEPTOS.Item("DPEND").Total


                ' The count is floored at zero so a negative counter cannot produce a negative
                ' premium.
                diTrabajados = IIf(diTrabajados < 0, 0, diTrabajados)
                If .Item("07B").Capturado Then
                    .Item("07B").Total = .Item("07B").Cap1
                ElseIf pTRABAJADOR.ClaveDepartamento.Trim = "045" AndAlso InStr("," & "04509,04521" & ",", "," & pTRABAJADOR.ClavePuesto.Trim & ",") Then
                    ' Applies only in department "045" for puestos 04509 and 04521; the InStr
                    ' position is used as a Boolean, so any match is true. Using the example
                    ' above, 133 / 15 × 18 gives 159.6.
                    pTotal = 133 / pPERIODO.Dias
                    pTotal = pTotal * diTrabajados
                    .Item("07B").Total = pTotal
                End If
                .Item("PGR1").Total += .Item("07B").Total
                .Item("07B").Exento = 0
                .Item("07B").Gravado = .Item("07B").Total - .Item("07B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07B_PremioEficienciaSumSet : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Each Cap1 unit is valued at two daily wages, and Cap2 is added as a flat amount: Cap1=1 with
    ''' a wage of 250 and Cap2=0 gives 500. An uncaptured concept keeps its previous Total.
    ''' </summary>
    Public Function p_08_DescDespensa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then
                    .Item("08").Total = (.Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2)) + .Item("08").Cap2
                End If
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Hours not worked are charged at an hourly rate of SueldoDiario / 8 and negated, so this
    ''' concept lowers PGR1: 4 hours at a daily wage of 250 give -125.
    ''' </summary>
    Public Function p_09_HorasNoTrabajadas(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("09").Capturado Then
                    If .Item("09").Cap1 <> 0 Then
                        .Item("09").Total = (mTRABAJADOR.SueldoDiario / 8) * .Item("09").Cap1 * -1
                    Else
                        .Item("09").Total = 0
                    End If
                End If
                ' Because Exento is 0, Gravado carries the same negative amount and reduces the
                ' taxable base as well.
                .Item("PGR1").Total += .Item("09").Total
                .Item("09").Exento = 0
                .Item("09").Gravado = .Item("09").Total - .Item("09").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_09_HorasNoTrabajadas : " & ex.Message)
        Finally
        End Try
    End Function

#End Region

End Class
