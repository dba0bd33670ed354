' Computes payroll concept amounts for one worker in one period, each method reading and writing
' entries of the shared mCONCEPTOS collection keyed by codes such as "01", "DVIG" and "PGR1". Most
' methods let captured values (Cap1, Cap2, Cap3) take precedence over computed ones, then set
' Exento and derive Gravado as Total minus Exento. The entries act as shared accumulators: p_01
' sets the DVIG day count and p_02 reads and enlarges it, so p_01 must run first; PGR1 is summed
' from p_03 onward and EXEN from p_10. p_10 groups extra-time records by week and hands each group
' to private helpers that return an amount, an exempt part and a taxable part. Every method
' catches its own exceptions and shows a message box instead of rethrowing, so a failure leaves
' the collection partly updated.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Math
Imports Procnasa.My
Partial Public Class CLS_REEF28 : Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept "01" and, when it is captured, fixes the DVIG day count that
    ''' p_02_SeptimoDia later reads and adds to. This concept is not added into PGR1.
    ''' </summary>
    Public Function p_01_Sueldo _
    (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
     ByVal modo As String)

        Try
            With mCONCEPTOS

                ' A captured Cap1 is read as a number of days, a captured Cap2 as a fixed amount.
                ' Cap1 wins when both are nonzero.
                If .Item("01").Capturado Then
                    If .Item("01").Cap1 <> 0 Then
                        ' Recording the captured days in DVIG lets p_02 derive its own days from
                        ' them.
                        .Item("DVIG").Total = .Item("01").Cap1
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    ElseIf .Item("01").Cap2 <> 0 Then
                        .Item("01").Total = .Item("01").Cap2
                    Else
                        .Item("01").Total = 0
                    End If
                Else
                    '+++++++++************************Si no esta capturado*****************************
                    If .Item("DVIG").Capturado Then
                        ' DVIG was captured separately, so its days drive the amount here.
                        ' Example: DVIG 6 and SueldoDiario 400 give a Total of 2400.
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    Else
                        ' Cap1 still takes the DVIG value so the fallback at the end of this
                        ' branch has a day count to multiply.
                        .Item("01").Cap1 = .Item("DVIG").Total
                        'Traemos los vig sueldos del Kardex Basico
                        'revision de los cambios de sueldo
                        'comprobar si el periodo es menor al periodo actual y que exista vigencia de sueldo basico dentro del periodo
                        ' caso contrario traer el sueldo diario actual

                        'Setea las vigencias de sueldo
                        mTRABAJADOR.LoadKardexBasico()
                        ' Because the condition uses And rather than AndAlso,
                        ' GetValidaSueldosVigenciaMovimiento runs even when modo is not "N".
                        ' LoadKardexBasico is called just before so that this check has data to
                        ' work on.
                        If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) And modo = "N" Then
                            mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                            ' In this path the Total is vig_sueldo_diario as the previous call
                            ' left it, and it is not multiplied by Cap1.
                            .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                        Else
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        End If
                    End If
                End If
                ' Concept "01" is treated as fully taxable.
                .Item("01").Exento = 0
                .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept "02" from the DVIG days left by p_01, then adds its own days back into
    ''' DVIG.
    ''' </summary>
    Public Function p_02_SeptimoDia _
    (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' Captured days are also counted in DVIG, but a captured Cap2 or Cap3
                        ' amount adds no days.
                        mCONCEPTOS.Item("DVIG").Total += .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    With mCONCEPTOS
                        ' Because dias is declared Object, the multiplication below is late-bound.
                        Dim dias As Object = .Item("DVIG").Total
                        ' Takes about one sixth of the DVIG days. Example: 6 days give a Cap1 near
                        ' 1.0, and with SueldoDiario 400 the Total comes out near 400.
                        .Item("02").Cap1 = (dias * 0.16666666666666674)
                        .Item("02").Total = (.Item("02").Cap1 * mTRABAJADOR.SueldoDiario)
                        ' After this, DVIG includes these days as well, so any later reader of
                        ' DVIG sees 7 in the example above.
                        .Item("DVIG").Total += .Item("02").Cap1
                    End With
                End If
                With mCONCEPTOS
                    .Item("02").Exento = 0
                    .Item("02").Gravado = .Item("02").Total - .Item("02").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept "02P": a captured Cap1 is taken as the amount, otherwise the DPXP days are
    ''' multiplied by SueldoDiario. It is not added into PGR1.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad _
    (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 mirrors the DPXP days so that the amount can be traced back to a day
                    ' count.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = (mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 or Cap3 as the Total, without checking Capturado. If
    ''' all three are zero, Total keeps whatever it already held.
    ''' </summary>
    Public Function p_03_Comisiones _
    (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' PGR1 is a running sum, so each call adds this Total again. Calling the method
                ' twice in one run would count it twice.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices captured quantities: Cap1 units at the gPARAMS02.CuartosExtras rate, plus the amount
    ''' in Cap2. Example: Cap1 2, rate 100 and Cap2 50 give 250.
    ''' </summary>
    Public Function p_04_CuartosExtras _
    (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then
                    .Item("04").Total = ((.Item("04").Cap1 * gPARAMS02.CuartosExtras) + .Item("04").Cap2)
                End If
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept "05" from DPEND days, which are either captured or derived from a recent
    ''' hire or move date.
    ''' </summary>
    Public Function p_05_DiasPendientes _
    (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' DPEND is reset first so that a stale value is not reused when neither branch
                ' below applies.
                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado Then
                    ' A captured DPEND with a Cap1 of zero leaves concept "05" as it was.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = (.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf (mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R")) AndAlso (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                    ' Counts the calendar days from the movement date to the start of this period.
                    ' Example: a move on the 10th and a period starting on the 16th give 6 days.
                    .Item("DPEND").Total = DateDiff(Microsoft.VisualBasic.DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                    .Item("05").Cap1 = .Item("DPEND").Total
                    .Item("05").Total = (.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                ' The "05" Total is added to PGR1 even when neither branch set it this call.
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as p_03: the first nonzero of Cap1, Cap2 or Cap3 becomes the Total, and then it is
    ''' added into PGR1.
    ''' </summary>
    Public Function p_06_Destajos _
    (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If
                .Item("PGR1").Total += .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured Cap1 becomes the amount. Otherwise the existing Total is kept, and it is added
    ''' into PGR1 either way.
    ''' </summary>
    Public Function p_07_NivelacionPuesto _
     (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
      ByVal mPERIODO As CLS_PERIODO, _
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as p_07: a captured Cap1 sets the Total, which is then accumulated into PGR1 as
    ''' fully taxable.
    ''' </summary>
    Public Function p_08_DescDespensa _
     (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
      ByVal mPERIODO As CLS_PERIODO, _
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds concepts "10", "11", "17" and "18" and their exempt entries from extra-time records.
    ''' This method has a shorter parameter list than the other concept methods.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_ _
     (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
      ByVal mPERIODO As CLS_PERIODO, _
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
      ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Dim TExtra As CLS_TIEMPoEXTRA
        Dim TiemposExtras As CLS_TIEMPoEXTRA_COLLECTION

        ' With no records the method does nothing, and every total keeps its previous value.
        If mCONCEPTOSHrs IsNot Nothing Then
            Try


                With mCONCEPTOS
                    Dim nextra As Integer
                    ' Only "10", "EX10" and "11" are reset here. "17", "18", "EX17", "EX18" and
                    ' every Cap1 add onto whatever they already held.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    TiemposExtras = New CLS_TIEMPoEXTRA_COLLECTION
                    ' Merges only consecutive records that share a Semana into one CLS_TIEMPoEXTRA
                    ' keyed by the week number, so the input is expected to be ordered by week.
                    For Each te As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                        ' nextra starts at 0 and tracks the week of the previous record.
                        If te.Semana <> nextra Then
                            TExtra = New CLS_TIEMPoEXTRA
                            TExtra.ClaveConcepto = te.Semana.ToString
                        Else
                            TExtra = TiemposExtras.Item(te.Semana.ToString)
                        End If
                        TExtra.DescansoActuales += te.DescansoActuales
                        TExtra.DescansoAnteriores += te.DescansoAnteriores
                        TExtra.DescansoTotal += te.DescansoTotal
                        TExtra.FestivoActual += te.FestivoActual
                        TExtra.FestivoAnteriores += te.FestivoAnteriores
                        TExtra.FestivoTotal += te.FestivoTotal
                        TExtra.HorasExtraActuales += te.HorasExtraActuales
                        TExtra.HorasExtraAnteriores += te.HorasExtraAnteriores
                        TExtra.HorasExtraTotales += te.HorasExtraTotales
                        ' A week counts as truncated if any of its merged records was truncated.
                        TExtra.IsSemanaTrunca = TExtra.IsSemanaTrunca Or te.IsSemanaTrunca
                        TExtra.ClavePeriodo = te.ClavePeriodo
                        TExtra.Semana = te.Semana
                        ' Adds the group only when it was created in this pass; a reused group is
                        ' already in the collection.
                        If te.Semana <> nextra Then TiemposExtras.Add(TExtra)
                        nextra = te.Semana
                    Next
                    Dim nExentos As Double
                    For Each te As CLS_TIEMPoEXTRA In TiemposExtras

                        ' nExentos is 1 for each week, so each week receives one exempt allowance
                        ' in the double-hours and rest-day helpers.
                        nExentos = 1
                        ' Splits the current hours: up to 9 are doubles and the rest are triples.
                        ' Example: 12 hours give 9 doubles and 3 triples.
                        te.HorasExtraDobles += IIf(te.HorasExtraActuales >= 9, 9, te.HorasExtraActuales)
                        te.HorasExtraTriples += IIf(te.HorasExtraActuales >= 9, te.HorasExtraActuales - 9, 0)

                        ' Truncated weeks produce no amounts at all.
                        If Not te.IsSemanaTrunca Then
                            Dim ARR_Rst() As Double

                            ' Each helper returns an array where index 0 is the amount, index 1
                            ' the exempt part and index 2 the taxable part.
                            ARR_Rst = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, te.HorasExtraDobles, 0, nExentos, mCONCEPTOS("10").Exento_UMA)
                            With mCONCEPTOS("10")
                                .Cap1 += te.HorasExtraDobles
                                .Total += ARR_Rst(0)
                            End With
                            ' The exempt part is recorded both in EX10 and in the "10" Exento,
                            ' while the taxable part goes into PGR1.
                            mCONCEPTOS("EX10").Total += ARR_Rst(1)
                            mCONCEPTOS("PGR1").Total += ARR_Rst(2)

                            With mCONCEPTOS("10")
                                .Exento += ARR_Rst(1)
                                .Gravado = .Total - .Exento
                            End With

                            ' Triple hours have no exempt part: only indexes 0 and 2 are filled.
                            ARR_Rst = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, te.HorasExtraTriples)
                            With mCONCEPTOS("11")
                                .Cap1 += te.HorasExtraTriples
                                .Total += ARR_Rst(0)
                            End With
                            mCONCEPTOS("PGR1").Total += ARR_Rst(2)
                            With mCONCEPTOS("11")
                                .Exento = 0
                                .Gravado = .Total - .Exento
                            End With

                            ' SUB_FESTIVO_ replaces the nExentos passed here with the rounded-up
                            ' number of days.
                            ARR_Rst = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, te.FestivoActual, 0, nExentos, mCONCEPTOS("17").Exento_UMA)
                            With mCONCEPTOS("17")
                                .Cap1 += te.FestivoActual
                                .Total += ARR_Rst(0)
                            End With
                            mCONCEPTOS("EX17").Total += ARR_Rst(1)
                            mCONCEPTOS("PGR1").Total += ARR_Rst(2)
                            With mCONCEPTOS("17")
                                .Exento += ARR_Rst(1)
                                .Gravado = .Total - .Exento
                            End With

                            ARR_Rst = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, te.DescansoActuales, 0, nExentos, mCONCEPTOS("18").Exento_UMA)
                            With mCONCEPTOS("18")
                                .Cap1 += te.DescansoActuales
                                .Total += ARR_Rst(0)
                            End With
                            mCONCEPTOS("EX18").Total += ARR_Rst(1)
                            mCONCEPTOS("PGR1").Total += ARR_Rst(2)
                            With mCONCEPTOS("18")
                                .Exento += ARR_Rst(1)
                                .Gravado = .Total - .Exento
                            End With
                        End If
                    Next
                    ' EXEN receives the exempt totals once, after all weeks are processed. Since
                    ' EX17 and EX18 are not reset in this method, their earlier values are
                    ' included too.
                    mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX10").Total
                    mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX17").Total
                    mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX18").Total
                End With
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
            End Try
        End If

    End Function


    ''' <summary>
    ''' Pays triple hours at three times an hourly rate of SueldoDiario over 8. Example:
    ''' SueldoDiario 400 and 3 hours give 50 × 3 × 3 = 450, all taxable. Zero or negative hours
    ''' return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Try
            Dim RSTDX(3) As Double

            With mTRABAJADOR

                If Horas > 0 Then
                    RSTDX(0) = .SueldoDiario / 8 * 3 * Horas
                    RSTDX(2) = RSTDX(0)
                    RSTDX(2) = RSTDX(0)
                End If
                Return RSTDX
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices double hours at twice the hourly rate and splits the amount into exempt and taxable
    ''' parts. The exemption cap is UMA_Diario (when ExentoUMA is set) or SalarioMinimoDf, times 5,
    ''' times nExentos.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim RSTDX(3) As Double

            With mTRABAJADOR
                If Horas > 0 Then
                    'Double con 5 dias de la UMA
                    Dim ManualExento As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
                    ' Example: SueldoDiario 400 and 9 hours give 50 × 2 × 9 = 900.
                    RSTDX(0) = .SueldoDiario / 8 * 2 * Horas
                    ' A worker at or below SalarioMinimoDf gets the whole amount exempt, and the
                    ' taxable part stays 0.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        RSTDX(1) = RSTDX(0)
                    Else

                        ' Otherwise half the amount is exempt, up to the cap. Example: for 900
                        ' with a cap of 500, 450 is exempt and 450 taxable; with a cap of 300, 300
                        ' is exempt and 600 taxable.
                        If RSTDX(0) / 2 <= ManualExento Then
                            RSTDX(1) = (RSTDX(0) / 2)
                            RSTDX(2) = (RSTDX(0) / 2)
                        Else
                            RSTDX(1) = ManualExento
                            RSTDX(2) = RSTDX(0) - (ManualExento)
                        End If
                    End If
                End If
                Return RSTDX
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Applies the same exempt split as the double-hours helper, but pays whole days at twice
    ''' SueldoDiario instead of hours.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim RSTDX(3) As Double

            With mTRABAJADOR
                If Dias > 0 Then ' descanso
                    'Double con 5 dias de la UMA
                    Dim ManualExento As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
                    ' Example: SueldoDiario 400 and 1.5 days give 1200. Above SalarioMinimoDf, 600
                    ' is exempt when the cap is at least 600.
                    RSTDX(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        RSTDX(1) = RSTDX(0)
                    Else


                        If RSTDX(0) / 2 <= ManualExento Then
                            RSTDX(1) = (RSTDX(0) / 2)
                            RSTDX(2) = (RSTDX(0) / 2)
                        Else
                            RSTDX(1) = ManualExento
                            RSTDX(2) = RSTDX(0) - (ManualExento)
                        End If
                    End If
                End If
                Return RSTDX
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Like SUB_DESCANSO_, except that the exemption cap scales with the number of days rather than
    ''' with the nExentos that was passed in.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()
        'Double con 5 dias de la UMA y dias festivo
        Dim ManualExento As Double
        Try
            Dim RSTDX(3) As Double
            With mTRABAJADOR
                If Dias > 0 Then ' festivo
                    Dim Susel As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    ' Rounds the days up to a whole count and overwrites the parameter. Example:
                    ' 1.5 days give 2, and 2 days stay 2, so the cap is the base times 5 times 2.
                    nExentos = IIf((Dias - Fix(CDec(Dias))) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))
                    ManualExento = (Susel * 5 * nExentos)
                    ' With SueldoDiario 400 and 1.5 days the amount is 1200, and half of it is
                    ' compared against the cap.
                    RSTDX(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        RSTDX(1) = RSTDX(0)
                    Else


                        If RSTDX(0) / 2 <= ManualExento Then
                            RSTDX(1) = (RSTDX(0) / 2)
                            RSTDX(2) = (RSTDX(0) / 2)
                        Else
                            RSTDX(1) = ManualExento
                            RSTDX(2) = RSTDX(0) - (ManualExento)
                        End If
                    End If
                End If
                Return RSTDX
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept "12" from Cap1 days at SueldoDiario plus the amount in Cap2. If Cap1 is
    ''' zero, the existing Total is kept and Cap2 is added to it.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_ _
      (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = (.Item("12").Cap1 * (mTRABAJADOR.SueldoDiario))
                End If
                ' Example: Cap1 3, SueldoDiario 400 and Cap2 100 give 1300, which is then added
                ' into PGR1 as fully taxable.
                .Item("12").Total += .Item("12").Cap2
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

End Class
