' Computes payroll concepts 10A through 21 for one worker. Each method reads its concept's inputs
' (Capturado, Cap1, Cap2) from the shared CLS_COLLECTION_CONCEPTOS and writes back Total, Exento
' and Gravado. Most methods also add their total into the PGR1 accumulator. The capped ones record
' their exempt part in a matching EX concept or in EXEN, with caps built from multiples of
' gPARAMS02.UMA_Diario or SalarioMinimoDf. Call order matters: 10C reads the Exento already set by
' 10, 17 and 18; 20 reads DVAC.Total; and 20A writes Cap1 of 21 and marks it captured, which
' decides the branch a later call to 21 takes.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports MINETRA.PRCS_ERROR_Log
Imports LORVAVEX.ESPIRIT.CALCULO.INCIDENCIAS
Imports LORVAVEX.NOMINA.CALCULOS.PROCESO.CALCULO

Partial Public Class CLS_BELRETRO
    Implements I_FORMULARIO


#Region "formula 10A horas dobles"
    ''' <summary>
    ''' When captured, Total becomes Cap1. Otherwise Total keeps whatever value it already held, and
    ''' that value still goes into PGR1 and is fully taxable, since Exento is forced to 0.
    ''' </summary>
    Public Function p_10A_HorasDobles(
                         mTRABAJADOR As CLS_TRABAJADORc,
                         mPERIODO As CLS_PERIODO,
                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                         mANUALES As CLS_COLLECTION_CONCEPTOS,
                         mSALDOS As CLS_SALDOS_COLLECTION,
                         mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                ' PGR1 is accumulated rather than assigned, so calling this method twice in one
                ' pass adds the 10A total twice.
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            ' The exception is shown and swallowed, so any fields written before the failure keep
            ' their new values and the calculation carries on.
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function
#End Region

#Region "formula 10C horas extras fijas"
    ''' <summary>
    ''' Prices Cap1 at twice a seventh of the daily wage, then splits the result into exempt and
    ''' taxable parts. It never adds to PGR1; its exempt part goes into EX10 and EXEN instead.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(
                                mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("10C").Capturado Then
                        ' For example, with SueldoDiario 700 and Cap1 3, Total is 3 × (700 / 7) ×
                        ' 2 = 600.
                        .Item("10C").Total = (.Item("10C").Cap1) * (mTRABAJADOR.SueldoDiario / 7) * 2
                        .Item("10C").Exento = 0
                        .Item("10C").Gravado = 0
                        ' AplicaUma must equal the text "SI" to use UMA_Diario; any other value
                        ' falls back to SalarioMinimoDf.
                        Dim mUmaDiario As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' With a daily unit of 100 the exempt cap is 500.
                        Dim mTopeExentoHorasDobles As Double = mUmaDiario * 5
                        ' A zero total leaves Exento and Gravado at 0 and adds nothing to EX10 or
                        ' EXEN.
                        If .Item("10C").Total <> 0 Then
                            'Hagase su juicio con este caso, para todos los demás igual  criterio, solo se separa el exento por cuestiones contables.
                            If mTRABAJADOR.SueldoDiario <= mUmaDiario Then
                                ' A worker paid at or below the daily unit gets the whole amount
                                ' exempt, and the later check against 10, 17 and 18 is skipped for
                                ' them.
                                .Item("10C").Exento = .Item("10C").Total
                                .Item("10C").Gravado = 0
                            Else
                                ' Half the total is exempt up to the cap. With cap 500, a Total of
                                ' 600 gives 300 exempt and 300 taxable, while a Total of 1200
                                ' gives 500 exempt and 700 taxable.
                                If .Item("10C").Total / 2 <= mTopeExentoHorasDobles Then
                                    .Item("10C").Exento = .Item("10C").Total / 2
                                    .Item("10C").Gravado = .Item("10C").Total / 2
                                Else
                                    .Item("10C").Exento = mTopeExentoHorasDobles
                                    .Item("10C").Gravado = .Item("10C").Total - mTopeExentoHorasDobles
                                End If
                                ' The 10C exempt part is capped again against exempt amounts
                                ' already set on 10, 17 and 18. Those concepts must therefore be
                                ' calculated before this one, or their Exento values are stale.
                                ' When their sum alone exceeds the cap, 10C's exempt part becomes
                                ' zero and the whole amount is taxable.
                                If .Item("10").Exento + .Item("17").Exento + .Item("18").Exento > mTopeExentoHorasDobles Then
                                    .Item("10C").Exento = Math.Max(0, mTopeExentoHorasDobles - (.Item("10").Exento + .Item("17").Exento + .Item("18").Exento))
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                End If
                            End If
                            ' EX10 and EXEN are running sums shared with other concepts. They are
                            ' reached only for a nonzero total, including the fully exempt case.
                            .Item("EX10").Total += .Item("10C").Exento
                            .Item("EXEN").Total += .Item("10C").Exento
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "formula 12 compensacion de salario"
    ''' <summary>
    ''' Same pattern as 10A. A captured concept takes Cap1 as its amount, an uncaptured one keeps
    ''' its prior Total, and the result is added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(mTRABAJADOR As CLS_TRABAJADORc,
                                                mPERIODO As CLS_PERIODO,
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("12").Capturado Then
                    .Item("12").Total = .Item("12").Cap1
                End If
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "formula13 compensacion ejecutiva"
    ''' <summary>
    ''' Total is replaced only when the concept is captured with a nonzero Cap1; a captured zero
    ''' keeps the previous Total. Unlike its neighbours, this method does not add to PGR1.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(
                                mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                mANUALES As CLS_COLLECTION_CONCEPTOS,
                                mSALDOS As CLS_SALDOS_COLLECTION,
                                mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("13").Capturado Then
                    If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                        mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                    End If
                End If
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "formula 13A compensacion ejecutiva"
    ''' <summary>
    ''' Same pattern as 10A and 12: Cap1 when captured, prior Total otherwise, added to PGR1 and
    ''' fully taxable.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(mTRABAJADOR As CLS_TRABAJADORc,
                                                  mPERIODO As CLS_PERIODO,
                                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13A").Capturado Then
                    .Item("13A").Total = .Item("13A").Cap1
                End If
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "formula14 compensacion de renta"
    ''' <summary>
    ''' The decision rests on Cap1 being nonzero rather than on Capturado. A zero Cap1 leaves the
    ''' previous Total in place, and that value is still added to PGR1.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then
                    .Item("14").Total = .Item("14").Cap1
                End If
                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "formula 15 turnos dobles"
    ''' <summary>
    ''' Prices Cap1 at twice the daily wage and adds Cap2 as a fixed amount. For example, Cap1 2,
    ''' SueldoDiario 500 and Cap2 150 give 2 × 1000 + 150 = 2150.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Every branch ends with Cap1 × SueldoDiario × 2, because a zero Cap1 gives 0 in
                ' the uncaptured branch too.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                ' Cap2 is added in every case, on top of the freshly computed product.
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "formula 16 devolucion fonacot"

    ''' <summary>
    ''' When captured, Cap1 is read as days at the daily wage, and Cap2 is used as an amount when
    ''' Cap1 is zero. When not captured, the prior Total stays. The whole amount is exempt, and
    ''' nothing is added to PGR1 or to an EX concept.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16").Capturado Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If
                .Item("16").Exento = .Item("16").Total
                .Item("16").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "formula 16A compensacion gratificacion"
    ''' <summary>
    ''' When captured, Cap1 is priced at twice an eighth of the daily wage. For example,
    ''' SueldoDiario 800 and Cap1 4 give 4 × 100 × 2 = 800.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR As CLS_TRABAJADORc,
                                                      mPERIODO As CLS_PERIODO,
                                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16A").Capturado Then
                        .Item("16A").Total = .Item("16A").Cap1 * (mTRABAJADOR.SueldoDiario / 8) * 2
                    End If
                    ' Cap2 is added even when the concept is not captured. In that case it stacks
                    ' onto whatever Total already held, so a repeated call adds Cap2 again.
                    .Item("16A").Total += .Item("16A").Cap2
                    .Item("PGR1").Total += .Item("16A").Total
                    .Item("16A").Exento = 0
                    .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "formula 16B compensacion temporal"
    ''' <summary>
    ''' Cap1 is taken as the amount when captured, and Cap2 is always added on top. The sum goes to
    ''' PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                                 mPERIODO As CLS_PERIODO,
                                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16B").Capturado Then
                    .Item("16B").Total = .Item("16B").Cap1
                End If
                .Item("16B").Total += .Item("16B").Cap2
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "formula 17B festivo sindical"
    ''' <summary>
    ''' Same shape as 16B: Cap1 when captured plus Cap2, added to PGR1 with no exempt part.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If
                .Item("17B").Total += .Item("17B").Cap2
                .Item("PGR1").Total += .Item("17B").Total
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "formula 17 descanso trabajado"
    ''' <summary>
    ''' Total is always recomputed as Cap1 days at double the daily wage plus Cap2, whatever
    ''' Capturado says. Half of it is exempt, up to 5 daily units when Cap1 is below 2 and up to 10
    ''' daily units otherwise.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(
                                mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mUmaDiario As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0

                    ' Fractional counts such as 1.5 fall under the lower cap. For example,
                    ' SueldoDiario 400, Cap1 1 and a unit of 100 give Total 800 with half 400
                    ' under the 500 cap, so 400 is exempt. Cap1 3 gives Total 2400 with half 1200
                    ' over the 1000 cap, so 1000 is exempt.
                    If .Item("17").Cap1 < 2 Then        'hasta dos descansos
                        If .Item("17").Total / 2 > mUmaDiario * 5 Then
                            .Item("17").Exento = mUmaDiario * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > mUmaDiario * 10 Then
                            .Item("17").Exento = mUmaDiario * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    ' EX17 is assigned rather than accumulated. 17.Exento must be set before 10C
                    ' runs, because 10C reads it.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "formula 18 descanso trabajado"
    ''' <summary>
    ''' Mirrors concept 17 exactly: the same price, the same 5 or 10 unit caps and the same half
    ''' split. The exempt part is written to EX18, which 10C later reads through 18.Exento.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(
                                mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mUmaDiario As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total
                    .Item("18").Exento = 0
                    If .Item("18").Cap1 < 2 Then        'hasta dos descansos
                        If .Item("18").Total / 2 > mUmaDiario * 5 Then
                            .Item("18").Exento = mUmaDiario * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > mUmaDiario * 10 Then
                            .Item("18").Exento = mUmaDiario * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "formula 19 prima dominical"
    ''' <summary>
    ''' The work runs when Cap1 or Cap2 is nonzero or the concept is captured. Cap2 wins over Cap1.
    ''' Each day is priced at SueldoDiario × PrimaDominical, and the exempt part is capped at one
    ''' daily unit per day counted.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(
                                mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A captured concept with both Cap1 and Cap2 at zero passes this test but
                    ' matches neither branch below, so nothing is written.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        If .Item("19").Cap2 <> 0 Then
                            ' For example, SueldoDiario 500, PrimaDominical 0.25 and Cap2 2 give
                            ' Total 250. Against a unit of 100 the cap is 200, so 200 is exempt
                            ' and 50 taxable.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ' Exento_UMA is used directly as the IIf condition here, unlike the
                            ' "SI" text test used for AplicaUma.
                            Dim mPrimaDominical_Exento As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (mPrimaDominical_Exento * .Item("19").Cap2) Then
                                .Item("EX19").Total = (mPrimaDominical_Exento * .Item("19").Cap2)
                                .Item("19").Exento = (mPrimaDominical_Exento * .Item("19").Cap2)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' The worker key is wrapped in commas so only whole list entries
                            ' match, which means the parameter string must itself start and end
                            ' with a comma for its first and last entries to match. These
                            ' exclusions apply only on the Cap1 path, not when Cap2 is given.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                                ' Leaving here only clears Capturado. Total, Exento, Gravado and
                                ' EX19 keep whatever values they held before this call.
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' A worker whose first or second rest day is exactly "DOMINGO" after
                            ' trimming receives nothing on the Cap1 path.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' Same pricing and cap as the Cap2 branch, with Cap1 as the day count.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim mPrimaDominical_Exento As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (mPrimaDominical_Exento * .Item("19").Cap1) Then
                                .Item("EX19").Total = (mPrimaDominical_Exento * .Item("19").Cap1)
                                .Item("19").Exento = (mPrimaDominical_Exento * .Item("19").Cap1)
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
#End Region

#Region "formula 20 vacaciones "
    ''' <summary>
    ''' When captured, Cap1 is read as vacation days at the daily wage and copied into DVAC.Cap1,
    ''' and Cap2 is taken as an amount when Cap1 is zero. When not captured, the days come from
    ''' DVAC.Total, which must already be filled.
    ''' </summary>
    Public Function p_20_VACACIONES_(
                                mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' A zero or negative DVAC.Total leaves the prior Total, which is still
                        ' added to PGR1.
                        If .Item("DVAC").Total > 0 Then
                            ' For example, SueldoDiario 300 and DVAC.Total 6 give 1800, and Cap1
                            ' is set to 6 so the days stay visible on this concept.
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If
                    .Item("PGR1").Total += .Item("20").Total
                    ' The whole vacation amount is taxable, because Exento is fixed at 0.
                    .Item("20").Exento = 0    'se aplica carta firmada, de manera permanente. 02/02/2022
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
#End Region

#Region "formula 20A Vacaciones Proporcional sobre Nomina"
    ''' <summary>
    ''' Pays the vacation days accrued on the days covered by this payroll, using a daily factor
    ''' looked up by worker type and years of service. It also primes concept 21 with that factor.
    ''' The result is fully taxable and is not added to PGR1.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(
                                    mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mPeriodoActual As CLS_PERIODO = mPERIODO
                    Dim mDentroMesConfianza As Integer = 0
                    Dim mDiasDelMes As Integer = System.DateTime.DaysInMonth(Year(mPeriodoActual.FechaInicial), Month(mPeriodoActual.FechaInicial))
                    ' One extra day is paid only when all of these hold together: the month of
                    ' FechaInicial has 31 days, the period category starts with "Q", the period
                    ' closes the month, the worker type starts with "C", and PagoConfianza is on.
                    If mDiasDelMes = 31 And Mid(mPeriodoActual.Categoria, 1, 1) = "Q" And mPeriodoActual.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                        mDentroMesConfianza = 1
                    End If
                    ' DateDiff by year counts calendar-year boundaries crossed, so one is taken
                    ' off when the anniversary has not yet been reached. The completed years
                    ' plus 1 must exist as an antiguedad key in the table.
                    Dim mAntiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' For example, a worker hired in June whose period ends in March five calendar
                    ' years later gets DateDiff 5, plus 1 gives 6, and the anniversary is still
                    ' ahead, so the result is 5.
                    If DateAdd(DateInterval.Year, mAntiguedad - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then
                        mAntiguedad -= 1
                    End If
                    ' The filter compares antiguedad as quoted text built from the integer. When
                    ' no row matches, the factor stays 0, so both 20A and the Cap1 of 21 become 0.
                    Dim mTipoIntegrad() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAntiguedad & "'")
                    Dim mDiasVacaciones As Integer, mPorcentajePrimaVacacional As Double
                    mPorcentajePrimaVacacional = 0
                    If mTipoIntegrad.Length > 0 Then
                        mDiasVacaciones = mTipoIntegrad(0).Item("dias_vacaciones")
                        mPorcentajePrimaVacacional = mTipoIntegrad(0).Item("porcentaje_prima")
                        ' The factor passed on is the table's vacation days divided by 365; for
                        ' example, 12 days give about 0.0329.
                        mPorcentajePrimaVacacional = (mDiasVacaciones / 365)

                    End If
                    ' Marking 21 as captured with this factor makes a later p_21 call take its
                    ' Cap1 path instead of dispatching on TipoPrimaVacacional.
                    .Item("21").Cap1 = mPorcentajePrimaVacacional
                    .Item("21").Capturado = True

                    .Item("20A").Cap1 = mPorcentajePrimaVacacional
                    ' For example, a factor of 12/365 with DNOM 15, DPEND 0, the extra day and
                    ' SueldoDiario 365 gives 12/365 × 16 × 365 = 192.
                    .Item("20A").Total = (mPorcentajePrimaVacacional * (.Item("DNOM").Total + .Item("DPEND").Total + mDentroMesConfianza) * mTRABAJADOR.SueldoDiario)
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function
#End Region

#Region "formula 21 prima vacacional"
    ''' <summary>
    ''' Computes the vacation premium with an exempt cap of 15 daily units. A captured concept is
    ''' priced directly from Cap1 or Cap2. An uncaptured one is handed to the proportional,
    ''' anniversary or captured routine chosen by the one-letter TipoPrimaVacacional setting.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                      mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mPeriodoActual As CLS_PERIODO = mPERIODO
                    ' Exento_UMA chooses between UMA_Diario and SalarioMinimoDf, so with a unit of
                    ' 100 the cap is 1500.
                    Dim mTopeExento As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                    If .Item("21").Capturado Then
                        If .Item("21").Cap1 <> 0 Then
                            ' Cap1 is a factor or day count applied to the daily wage and the
                            ' worker's premium percentage. For example, Cap1 of 12/365 from 20A,
                            ' SueldoDiario 365 and f_pvaca 25 give 12 × 0.25 = 3.
                            .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                        ElseIf .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap2
                        Else
                            .Item("21").Total = 0
                        End If
                        ' A zero total leaves Exento, Gravado and EX21 as they were before this
                        ' call.
                        If .Item("21").Total <> 0 Then
                            ' The exempt part is the smaller of Total and the cap. When they are
                            ' equal the else branch runs and still exempts the full amount.
                            If mTopeExento > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = mTopeExento
                                .Item("21").Exento = mTopeExento
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                    Else
                        ' Any setting other than "P", "A" or "C" computes nothing, leaving concept
                        ' 21 and EX21 untouched.
                        If gPARAMS02.TipoPrimaVacacional = "P" Then
                            Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPeriodoActual, mCONCEPTOS, mCONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                            Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPeriodoActual, mCONCEPTOS, mCONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                            Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPeriodoActual, mCONCEPTOS, mCONCEPTOSANUALES)
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
#End Region


End Class
