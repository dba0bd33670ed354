' Computes the income concepts of one worker's payroll for one period. Each public method reads
' captured values (Capturado, Cap1, Cap2, Cap3) from the concept collection, writes Total, Exento
' and Gravado back to the same concept, and adds its Total into the running concept "PGR1".
' p_10_HORAS_EXTRAS_ first sums the worker's overtime records. It then splits the hours into
' double-paid and triple-paid parts and posts holiday and rest-day pay through private helpers.
' Each helper returns an array holding amount, exempt part and taxed part, and the exempt parts
' collect in EX10, EX17 and EX18 and then in EXEN. Failures are shown in a message box, and only
' p_01_SUELDO_ passes them on to the caller.
Imports System.Windows.Forms
Imports MinetraLogic
Imports Minetra.Reportes

Partial Public Class CLS_BRISAVAN
    Implements I_FORMULARIO

#Region "INGRESOS"

    ''' <summary>
    ''' Works out the salary concept "01" from captured days or a captured amount, or else from the
    ''' day count already held in "DVIG". Because it reads "DVIG".Total, that concept must be filled
    ''' before this runs whenever "01" was not captured.
    ''' </summary>
    Public Overridable Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Unlike the other income methods, this one shows the error and rethrows it, so a failure
        ' here stops the caller.
        Try
            With mTRABAJADOR
                With mPERIODO
                    ' The innermost With is the concept collection, so every bare .Item below
                    ' looks up a concept, while worker and period values are named in full.
                    With mCONCEPTOS
                        '*************************************************************************
                        '01= SUELDO
                        '*************************************************************************
                        Dim PorAntes, PorActual As Double
                        ' A capture on "01" has priority: Cap1 is a day count, and Cap2 is used
                        ' only when Cap1 is zero, as a ready amount.
                        If .Item("01").Capturado Then
                            If .Item("01").Cap1 <> 0 Then
                                ' The captured days replace the "DVIG" total, so any later reader
                                ' of "DVIG" sees the captured day count.
                                .Item("DVIG").Total = .Item("01").Cap1
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1 'indica que hay que sumar la cantidad de dias trabajados que esta en dias capturados
                            Else
                                ' With Cap1 zero, a nonzero Cap2 is taken as the finished amount.
                                ' If both are zero the salary is 0.
                                If Not .Item("01").Cap2 = 0 Then
                                    .Item("01").Total = .Item("01").Cap2
                                Else
                                    .Item("01").Total = 0
                                End If
                            End If
                        Else
                            ' Without a capture, Cap1 is filled from "DVIG" so the concept shows
                            ' the days it was paid for.
                            .Item("01").Cap1 = .Item("DVIG").Total

                            ' When the worker had a movement in this period, the days are split
                            ' between the new and the old daily salary. For example, SueldoDiario
                            ' 100, DiasMovimiento 5, SalarioAnterior 90 and "DVIG" 15 give 500 +
                            ' 90*10 = 1400.
                            If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                                PorActual = mTRABAJADOR.SueldoDiario * mTRABAJADOR.DiasMovimiento
                                PorAntes = (mTRABAJADOR.SalarioAnterior * (.Item("DVIG").Total - mTRABAJADOR.DiasMovimiento))

                                .Item("01").Total = PorActual + PorAntes
                            Else
                                ' With no movement, all "DVIG" days are paid at the current
                                ' SueldoDiario.
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("DVIG").Total

                            End If
                        End If

                        ' The salary is never exempt, so Gravado equals Total.
                        .Item("01").Exento = 0
                        .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                        ' Accumulates into "PGR1", so running this twice for one worker would add
                        ' the salary twice.
                        .Item("PGR1").Total += .Item("01").Total

                    End With
                End With
            End With

        Catch ex As Exception
            ' Errors are shown and then passed on to the caller.
            MessageBox.Show("p_01_SUELDO_ : " + ex.Message)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the commission amount. If all three are
    ''' zero, Total keeps whatever value it already had. It is fully taxed and added to "PGR1".
    ''' </summary>
    Public Function p_03_COMISIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Errors are shown but not rethrown. The function then returns Nothing, and the caller
        ' cannot tell from the return value that it failed.
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Posts concept "04" with the same first-nonzero-capture rule as the commissions: Cap1, then
    ''' Cap2, then Cap3, fully taxed and added to "PGR1".
    ''' </summary>
    Public Function p_04_BONO_COEJ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("04").Cap1 <> 0 Then
                    .Item("04").Total = .Item("04").Cap1
                ElseIf .Item("04").Cap2 <> 0 Then
                    .Item("04").Total = .Item("04").Cap2
                ElseIf .Item("04").Cap3 <> 0 Then
                    .Item("04").Total = .Item("04").Cap3
                End If
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_BONIFICACION_ANUAL_() : " + ex.Message)
        End Try
    End Function

    '05
    Public Function p_05_DIAS_PENDIENTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Pays days left over from the previous period, either as a captured day count in "DPEND"
        ' or as a derived one. The result is stored as both the "DPEND" total and the "05" Cap1,
        ' then multiplied by SueldoDiario.
        Try
            With mCONCEPTOS
                ' A capture on "DPEND" with Cap1 zero posts nothing new, and "05" keeps its prior
                ' Total.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf (mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") AndAlso
                   (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt)) Then
                    ' The days are derived only when nothing was paid last period, the last
                    ' movement is "A" or "R", and it falls inside the previous period. DateDiff
                    ' counts calendar days from that movement to this period's start; for example,
                    ' movement on the 10th and start on the 16th gives 6 days, which is 600 at
                    ' SueldoDiario 100.
                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                    .Item("05").Cap1 = .Item("DPEND").Total
                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                End If
                ' When neither branch applies, "05".Total is added to "PGR1" as it stands.
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " + ex.Message)
        End Try
    End Function

    '10
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' With no overtime records, the function returns Nothing and leaves every concept
        ' untouched.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try

            ' Only "10", "EX10" and "11" are reset. Setting a Double to Nothing makes it 0. The
            ' other concepts posted below, and every Cap1, accumulate onto whatever they already
            ' hold.
            With mCONCEPTOS
                'se inicializan los conceptos que se trabajaran
                .Item("10").Total = Nothing
                .Item("EX10").Total = Nothing
                .Item("11").Total = Nothing
                Dim mTIEMPOEXTRATOTAL As New CLS_TIEMPoEXTRA()
                Dim mTiempoExtra As CLS_TIEMPoEXTRA
                Dim mPrimeraSemana As Boolean = True
                ' Folds all overtime records into one total record. Its Total field is reused here
                ' as a counter of week changes, and ClavePeriodo and Semana end up holding the
                ' last record's values.
                For Each mTiempoExtra In mCONCEPTOSHrs
                    mTIEMPOEXTRATOTAL.DescansoActuales += mTiempoExtra.DescansoActuales
                    mTIEMPOEXTRATOTAL.DescansoAnteriores += mTiempoExtra.DescansoAnteriores
                    mTIEMPOEXTRATOTAL.DescansoTotal += mTiempoExtra.DescansoTotal
                    mTIEMPOEXTRATOTAL.FestivoActual += mTiempoExtra.FestivoActual
                    mTIEMPOEXTRATOTAL.FestivoAnteriores += mTiempoExtra.FestivoAnteriores
                    mTIEMPOEXTRATOTAL.FestivoTotal += mTiempoExtra.FestivoTotal
                    mTIEMPOEXTRATOTAL.HorasExtraActuales += mTiempoExtra.HorasExtraActuales
                    mTIEMPOEXTRATOTAL.HorasExtraAnteriores += mTiempoExtra.HorasExtraAnteriores
                    mTIEMPOEXTRATOTAL.HorasExtraTotales += mTiempoExtra.HorasExtraTotales
                    mTIEMPOEXTRATOTAL.ClavePeriodo = mTiempoExtra.ClavePeriodo
                    ' Counts one for each record whose Semana differs from the record before it,
                    ' skipping the first record. For example, weeks 1, 1, 2 give a count of 1.
                    mTIEMPOEXTRATOTAL.Total += IIf(Not mPrimeraSemana AndAlso Not mTIEMPOEXTRATOTAL.Semana = mTiempoExtra.Semana, 1, 0)
                    mTIEMPOEXTRATOTAL.Semana = mTiempoExtra.Semana
                    mPrimeraSemana = False
                Next

                'se calculan las horas extras del 1 al 3 y (dominical en todo el dia)
                Dim mHorasExtras_01_03, mHorasExtras_04_325 As Double
                Dim mHorasExtras_01_A0 As Double() = Nothing
                Dim mHorasExtras_04_325A0 As Double() = Nothing
                Dim mFestivoA0 As Double() = Nothing
                Dim mDescansoA0 As Double() = Nothing
                Dim mVerano_MontoExento As Double
                Dim mVerano_Monto As Double = 0

                ' At most 18 hours per period go to the double-paid concept "10", and anything
                ' above that goes to the triple-paid concept "11".
                Dim mHorasExtrasLimite As Integer = 18
                ' Records spanning more than one week double the exempt cap in the helpers
                ' (nExentos 2 instead of 1). The counter is then cleared so the total record's
                ' Total holds no leftover value.
                Dim nExentos As Double = IIf(mTIEMPOEXTRATOTAL.Total > 0, 2, 1)
                mTIEMPOEXTRATOTAL.Total = 0
                ' Which set of counts is used depends on the total record's IsSemanaTrunca:
                ' Actuales when it is False, Anteriores when it is True.
                If Not mTIEMPOEXTRATOTAL.IsSemanaTrunca Then
                    ' For example, 22 hours gives 18 hours at double pay and 4 at triple pay. With
                    ' SueldoDiario 200 that is 900 and 300.
                    If mTIEMPOEXTRATOTAL.HorasExtraActuales > mHorasExtrasLimite Then
                        'Horas extras de 1 al 3
                        mHorasExtras_01_03 = mHorasExtrasLimite
                        ' The helper returns index 0 as the amount, 1 as the exempt part and 2 as
                        ' the taxed part. Only the taxed part goes to "PGR1", and the exempt part
                        ' goes to "EX10".
                        mHorasExtras_01_A0 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHorasExtras_01_03, 0, nExentos)
                        .Item("10").Cap1 += mHorasExtras_01_03
                        .Item("10").Total += mHorasExtras_01_A0(0)
                        .Item("EX10").Total += mHorasExtras_01_A0(1)
                        .Item("PGR1").Total += mHorasExtras_01_A0(2)
                        .Item("10").Exento += mHorasExtras_01_A0(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        'se determina el total de horas de n al 3
                        mHorasExtras_01_03 = mTIEMPOEXTRATOTAL.HorasExtraActuales - mHorasExtrasLimite
                        ' A captured "11".Cap1 overrides the computed excess hours for the
                        ' triple-paid part.
                        If .Item("11").Cap1 <> 0 Then
                            mHorasExtras_01_03 = .Item("11").Cap1
                        End If
                        ' Triple pay is fully taxed: "11".Exento is forced to 0, and its amount
                        ' goes to "PGR1" through index 2.
                        mHorasExtras_04_325A0 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHorasExtras_01_03)
                        .Item("11").Cap1 = mHorasExtras_01_03
                        .Item("11").Total += mHorasExtras_04_325A0(0)
                        .Item("PGR1").Total += mHorasExtras_04_325A0(2)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                    Else
                        ' At or under the limit, all hours are paid double. Triple pay is posted
                        ' only if "11".Cap1 was captured.
                        mHorasExtras_01_03 = mTIEMPOEXTRATOTAL.HorasExtraActuales
                        mHorasExtras_01_A0 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHorasExtras_01_03, 0, nExentos)
                        .Item("10").Cap1 += mHorasExtras_01_03
                        .Item("10").Total += mHorasExtras_01_A0(0)
                        .Item("EX10").Total += mHorasExtras_01_A0(1)
                        .Item("PGR1").Total += mHorasExtras_01_A0(2)
                        .Item("10").Exento += mHorasExtras_01_A0(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        If .Item("11").Cap1 <> 0 Then
                            mHorasExtras_01_03 = .Item("11").Cap1
                            mHorasExtras_04_325A0 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHorasExtras_01_03)
                            .Item("11").Cap1 = mHorasExtras_01_03
                            .Item("11").Total += mHorasExtras_04_325A0(0)
                            .Item("PGR1").Total += mHorasExtras_04_325A0(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                        End If
                    End If
                    'festivo
                    mHorasExtras_01_03 = mTIEMPOEXTRATOTAL.FestivoActual
                    ' Holiday pay uses the FestivoActual count. SUB_FESTIVO_ sets its own exempt
                    ' multiplier from that day count, whatever nExentos is passed in.
                    mFestivoA0 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mHorasExtras_01_03, mHorasExtras_01_A0(1), nExentos)
                    .Item("17").Cap1 += mHorasExtras_01_03
                    .Item("17").Total += mFestivoA0(0)
                    .Item("EX17").Total += mFestivoA0(1)
                    .Item("PGR1").Total += mFestivoA0(2)
                    .Item("17").Exento += mFestivoA0(1)
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    'Dias de descanso
                    mHorasExtras_01_03 = mTIEMPOEXTRATOTAL.DescansoActuales
                    ' Rest-day pay follows the same pattern as holiday pay, posting to "18",
                    ' "EX18" and "PGR1".
                    mDescansoA0 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mHorasExtras_01_03, (mHorasExtras_01_A0(1) + mFestivoA0(1)), nExentos)
                    .Item("18").Cap1 += mHorasExtras_01_03
                    .Item("18").Total += mDescansoA0(0)
                    .Item("EX18").Total += mDescansoA0(1)
                    .Item("PGR1").Total += mDescansoA0(2)
                    .Item("18").Exento += mDescansoA0(1)
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                Else
                    ' In a truncated week the Anteriores counts are used instead of the
                    ' Actuales ones. This branch posts Cap1, Total, the EX concept, PGR1,
                    ' Exento and Gravado.
                    If mTIEMPOEXTRATOTAL.HorasExtraAnteriores > mHorasExtrasLimite Then
                        mHorasExtras_01_03 = mHorasExtrasLimite 'Horas extras de 1 al 3

                        ' The first call's results are kept in local variables. The concepts below
                        ' are posted from the array of the second call.
                        mHorasExtras_01_A0 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHorasExtras_01_03, 0, nExentos)
                        mHorasExtras_04_325 = mHorasExtras_01_A0(0)
                        mVerano_MontoExento = mHorasExtras_01_A0(1)
                        mVerano_Monto = mHorasExtras_01_A0(2)

                        mHorasExtras_01_A0 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHorasExtras_01_03, mVerano_MontoExento, nExentos)

                        .Item("10").Cap1 += mHorasExtras_01_03
                        .Item("10").Total += mHorasExtras_01_A0(0)
                        .Item("EX10").Total += mHorasExtras_01_A0(1)
                        .Item("PGR1").Total += mHorasExtras_01_A0(2)
                        .Item("10").Exento += mHorasExtras_01_A0(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        'Horas extras de 4 al 8.33
                        'se determina el total de horas de n al 3
                        mHorasExtras_01_03 = mTIEMPOEXTRATOTAL.HorasExtraAnteriores - mHorasExtrasLimite
                        ' The excess hours here come only from HorasExtraAnteriores. Unlike the
                        ' other branch, a captured "11".Cap1 is not checked, and Cap1 is added to,
                        ' not replaced.
                        mHorasExtras_04_325A0 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHorasExtras_01_03)
                        mVerano_Monto = mHorasExtras_04_325A0(0)
                        mVerano_MontoExento = mHorasExtras_04_325A0(1)
                        mHorasExtras_04_325 = mHorasExtras_04_325A0(2)
                        .Item("11").Cap1 += mHorasExtras_01_03
                        .Item("11").Total += mHorasExtras_04_325A0(0)
                        .Item("PGR1").Total += mHorasExtras_04_325A0(2)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                    Else
                        ' At or under the limit in a truncated week, no triple-paid hours are
                        ' posted, even when "11".Cap1 holds a value.
                        mHorasExtras_01_03 = mTIEMPOEXTRATOTAL.HorasExtraAnteriores
                        mHorasExtras_01_A0 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHorasExtras_01_03, 0, nExentos)
                        mHorasExtras_04_325 = mHorasExtras_01_A0(0)
                        mVerano_MontoExento = mHorasExtras_01_A0(1)
                        mVerano_Monto = mHorasExtras_01_A0(2)

                        mHorasExtras_01_A0 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHorasExtras_01_03, mVerano_MontoExento, nExentos)

                        .Item("10").Cap1 += mHorasExtras_01_03
                        .Item("10").Total += mHorasExtras_01_A0(0)
                        .Item("EX10").Total += mHorasExtras_01_A0(1)
                        .Item("PGR1").Total += mHorasExtras_01_A0(2)
                        .Item("10").Exento += mHorasExtras_01_A0(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If
                    'festivo
                    mHorasExtras_01_03 = mTIEMPOEXTRATOTAL.FestivoAnteriores
                    ' As with overtime, SUB_FESTIVO_ is called twice, and only the second array is
                    ' posted to "17", "EX17" and "PGR1".
                    mFestivoA0 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mHorasExtras_01_03, mHorasExtras_01_A0(1), nExentos)
                    mVerano_Monto = mFestivoA0(0)
                    mVerano_MontoExento = mFestivoA0(1)
                    mVerano_Monto = mVerano_Monto

                    mFestivoA0 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mHorasExtras_01_03, mVerano_Monto, nExentos)

                    .Item("17").Cap1 += mHorasExtras_01_03
                    .Item("17").Total += mFestivoA0(0)
                    .Item("EX17").Total += mFestivoA0(1)
                    .Item("PGR1").Total += mFestivoA0(2)
                    .Item("17").Exento += mFestivoA0(1)
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    'Dias de descanso
                    mHorasExtras_01_03 = mTIEMPOEXTRATOTAL.DescansoAnteriores
                    ' Rest days are computed twice the same way, and the second array is posted to
                    ' "18", "EX18" and "PGR1".
                    mDescansoA0 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mHorasExtras_01_03, (mHorasExtras_01_A0(1) + mFestivoA0(1)), nExentos)
                    mVerano_Monto = mDescansoA0(0)
                    mVerano_MontoExento = mDescansoA0(1)
                    mVerano_Monto = mVerano_Monto
                    mDescansoA0 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mHorasExtras_01_03, mVerano_Monto, nExentos)

                    .Item("18").Cap1 += mHorasExtras_01_03
                    .Item("18").Total += mDescansoA0(0)
                    .Item("EX18").Total += mDescansoA0(1)
                    .Item("PGR1").Total += mDescansoA0(2)
                    .Item("18").Exento += mDescansoA0(1)
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                End If
                'Se suman los conceptos que estan exentos que pueden ser mas de uno
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With
        Catch ex As Exception
            ' Errors are shown and not rethrown, so a partial posting can remain in the concepts.
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Returns a four-element array (indices 0 to 3) for triple-paid hours: index 0 is SueldoDiario
    ''' / 8 * 3 * Horas, and index 2 repeats it as taxed. Index 1, the exempt part, stays 0. With
    ''' zero or negative hours, every element is 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim mCalculo(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    'cantidad
                    'Monto
                    mCalculo(0) = ((.SueldoDiario / 8) * 3 * Horas)
                    'gravado
                    mCalculo(2) = mCalculo(0)
                    ' With SueldoDiario 200 and 4 hours, indices 0 and 2 both hold 25 * 3 * 4 =
                    ' 300.
                    mCalculo(2) = mCalculo(0)
                End If
            End With
            SUB_HORAS_EXTRAS_TRIPLES_01_ = mCalculo
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns amount, exempt part and taxed part for double-paid hours, using the hourly rate
    ''' SueldoDiario / 8. nExentos is declared Integer, so the Double passed by the caller is
    ''' converted on entry.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal Horas As Double,
                                                ByVal MontoAnterior As Double,
                                                ByVal nExentos As Integer) As Double()
        Dim mCalculo(3) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    Dim mSalarioMinimoMensual As Double
                    Dim mSalarioMinimoQuincenal As Double

                    If Horas > 0 Then
                        ' The minimum salary is looked up only when there are hours to pay. The
                        ' exempt cap is that value times 5 times nExentos; for example, 100 * 5 *
                        ' 1 = 500.
                        mSalarioMinimoMensual = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        mSalarioMinimoQuincenal = (mSalarioMinimoMensual * 5) * nExentos

                        'cantidad
                        'Monto
                        mCalculo(0) = ((mTRABAJADOR.SueldoDiario / 8) * 2 * Horas)
                        'calculo exentos
                        If mTRABAJADOR.SueldoDiario <= mSalarioMinimoMensual Then
                            mCalculo(1) = mCalculo(0)
                        Else
                            ' Otherwise half the amount is exempt, up to the cap. With a cap of
                            ' 500, an amount of 900 gives 450 exempt and 450 taxed. An amount of
                            ' 1200 gives 500 exempt and 700 taxed.
                            If (mCalculo(0) / 2) <= mSalarioMinimoQuincenal Then
                                mCalculo(1) = mCalculo(0) / 2
                                mCalculo(2) = mCalculo(0) / 2
                            Else
                                'Exento
                                mCalculo(1) = mSalarioMinimoQuincenal
                                'gravado
                                mCalculo(2) = mCalculo(0) - mSalarioMinimoQuincenal

                            End If
                        End If
                    End If
                End With
            End With
            ' If an error is caught, the function returns Nothing. The callers index into the
            ' result and would then fail in their own handler.
            SUB_HORAS_EXTRAS_DOBLES_P_ = mCalculo
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns amount, exempt part and taxed part for rest days, paying each day at twice
    ''' SueldoDiario. The exempt rule is the same as for double-paid hours.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double,
                                   ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim mCalculo(3) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    Dim mSalarioMinimoMensual As Double
                    Dim mSalarioMinimoQuincenal As Double

                    If Dias > 0 Then
                        mSalarioMinimoMensual = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        mSalarioMinimoQuincenal = (mSalarioMinimoMensual * 5) * nExentos
                        'cantidad
                        'Monto
                        mCalculo(0) = (mTRABAJADOR.SueldoDiario * 2 * Dias)
                        'calculo exentos
                        If mTRABAJADOR.SueldoDiario <= mSalarioMinimoMensual Then
                            mCalculo(1) = mCalculo(0)
                        Else
                            ' With a cap of 500, 600 gives 300 exempt and 300 taxed, because half
                            ' the amount is within the cap.
                            If (mCalculo(0) / 2) <= mSalarioMinimoQuincenal Then
                                mCalculo(1) = mCalculo(0) / 2
                                mCalculo(2) = mCalculo(0) / 2
                            Else
                                'Exento
                                mCalculo(1) = mSalarioMinimoQuincenal
                                'gravado
                                mCalculo(2) = mCalculo(0) - mSalarioMinimoQuincenal

                            End If
                        End If
                    End If
                End With
            End With
            SUB_DESCANSO_ = mCalculo
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_( : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns amount, exempt part and taxed part for holidays, paying each day at twice the daily
    ''' salary. When the worker moved in this period and a holiday in the cut dates is on or before
    ''' FechaModificacion, SalarioAnterior is used instead of SueldoDiario.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double,
                                  ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim mCalculo(3) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    Dim mSalarioMinimoMensual As Double
                    Dim mSalarioMinimoQuincenal As Double

                    If Dias > 0 Then
                        mSalarioMinimoMensual = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Replaces the passed nExentos with the day count rounded up. For example,
                        ' 1.5 days gives 2 and 2 days gives 2, so the cap becomes minimum * 5 *
                        ' that number.
                        nExentos = IIf((Dias - CDbl(Decimal.Truncate(CDec(Dias))) > 0), Decimal.Truncate(CDec(Dias)) + 1D, Decimal.Truncate(CDec(Dias)))
                        mSalarioMinimoQuincenal = (mSalarioMinimoMensual * 5) * nExentos
                        'cantidad
                        'Monto
                        Dim mRow As DataRow()
                        Dim mWhere As String
                        Dim cSueldoDiario As Double = mTRABAJADOR.SueldoDiario
                        'Se compara la fecha del festivo con la fecha de modificacion del trabajador
                        'para saber que salario se utilizara para pago de festivos dominicales,
                        'si el anterior o el actual.
                        If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, .FechaInicial, .FechaFinal) AndAlso gdtFESTIVOS IsNot Nothing AndAlso gdtFESTIVOS.Rows.Count > 0 Then
                            ' The filter is built on the table's "mes" and "dia" columns. A cut
                            ' from the 28th of month 12 to the 10th of month 1 gives "(mes = 12
                            ' AND dia >= 28) OR (mes = 1 AND dia <= 10)".
                            If mPERIODO.FechaCorteInicial.Month = mPERIODO.FechaCorteFinal.Month Then
                                mWhere = "mes = " + CStr(mPERIODO.FechaCorteInicial.Month) + " AND dia >= " + CStr(mPERIODO.FechaCorteInicial.Day) + " AND dia <= " + CStr(mPERIODO.FechaCorteFinal.Day)
                            Else
                                mWhere = "(mes = " + CStr(mPERIODO.FechaCorteInicial.Month) + " AND dia >= " + CStr(mPERIODO.FechaCorteInicial.Day) + ") OR (mes = " + CStr(mPERIODO.FechaCorteFinal.Month) + " AND dia <= " + CStr(mPERIODO.FechaCorteFinal.Day) + ")"
                            End If
                            mRow = gdtFESTIVOS.Select(mWhere)
                            If (mRow.Length > 0) Then
                                ' Only the first matching holiday row is checked. The date
                                ' is built from its day and month, in the year of the period
                                ' cut that holds that month. If that holiday falls on or before
                                ' FechaModificacion, it is paid at SalarioAnterior.
                                If New Date(If(CInt(mRow(0)("mes")) < mPERIODO.FechaCorteInicial.Month, mPERIODO.FechaCorteFinal.Year, mPERIODO.FechaCorteInicial.Year), CInt(mRow(0)("mes")), CInt(mRow(0)("dia"))) <= mTRABAJADOR.FechaModificacion Then
                                    cSueldoDiario = mTRABAJADOR.SalarioAnterior
                                End If
                            End If
                        End If

                        ' Only this amount uses cSueldoDiario. The exempt test below still
                        ' compares the current SueldoDiario with the minimum salary.
                        mCalculo(0) = (cSueldoDiario * 2 * Dias)
                        'calculo exentos
                        If mTRABAJADOR.SueldoDiario <= mSalarioMinimoMensual Then
                            mCalculo(1) = mCalculo(0)
                        Else
                            ' With a minimum of 100 and 1.5 days, the cap is 100*5*2 = 1000. An
                            ' amount of 2400 gives 1000 exempt and 1400 taxed, because half of it
                            ' (1200) is over the cap.
                            If (mCalculo(0) / 2) <= mSalarioMinimoQuincenal Then
                                mCalculo(1) = mCalculo(0) / 2
                                mCalculo(2) = mCalculo(0) / 2
                            Else
                                'Exento
                                mCalculo(1) = mSalarioMinimoQuincenal
                                'gravado
                                mCalculo(2) = mCalculo(0) - mSalarioMinimoQuincenal

                            End If
                        End If
                    End If
                End With
            End With
            SUB_FESTIVO_ = mCalculo
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays captured units at the global rate gPARAMS02.CuartosExtras; for example, a Cap1 of 3 at
    ''' a rate of 50 gives 150. Without a capture, or with Cap1 zero, "12" keeps its prior Total,
    ''' and that value is still added to "PGR1".
    ''' </summary>
    Public Function p_12_CUARTOS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("12").Capturado Then
                    If .Item("12").Cap1 <> 0 Then
                        .Item("12").Total = .Item("12").Cap1 * gPARAMS02.CuartosExtras
                    End If
                End If
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_CUARTOS_EXTRAS_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first nonzero of Cap1, Cap2 and Cap3 for concept "12", the same key
    ''' p_12_CUARTOS_EXTRAS_ writes. Its Total is fully taxed and added to "PGR1".
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf .Item("12").Cap2 <> 0 Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf .Item("12").Cap3 <> 0 Then
                    .Item("12").Total = .Item("12").Cap3
                End If
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Incentives follow the first-nonzero-capture rule. With no capture, Total keeps its prior
    ''' value and is still added to "PGR1" in full.
    ''' </summary>
    Public Function p_13_INCENTIVOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13").Cap1 <> 0 Then
                    .Item("13").Total = .Item("13").Cap1
                ElseIf .Item("13").Cap2 <> 0 Then
                    .Item("13").Total = .Item("13").Cap2
                ElseIf .Item("13").Cap3 <> 0 Then
                    .Item("13").Total = .Item("13").Cap3
                End If
                .Item("PGR1").Total += .Item("13").Total
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_INCENTIVOS_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The retroactive amount is taken from the first nonzero capture, marked fully taxed with
    ''' Exento 0, and added to "PGR1".
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then
                    .Item("14").Total = .Item("14").Cap1
                ElseIf .Item("14").Cap2 <> 0 Then
                    .Item("14").Total = .Item("14").Cap2
                ElseIf .Item("14").Cap3 <> 0 Then
                    .Item("14").Total = .Item("14").Cap3
                End If
                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " + ex.Message)
        End Try
    End Function

#End Region

End Class
