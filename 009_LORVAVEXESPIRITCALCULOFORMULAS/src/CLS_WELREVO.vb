' Computes payroll amounts for a worker by reading and writing keyed entries of a shared concepts
' collection. Each p_ procedure takes its concept's captured values (Capturado, Cap1 to Cap3) or
' derives an amount from the worker's SueldoDiario and other concepts. It then sets Total, Exento
' and Gravado on that entry, and most procedures add the taxable amount to the PGR1 accumulator.
' p_10_HORAS_EXTRAS_ first sums the overtime records, then uses three private helpers that each
' return a total, exempt and taxable triple capped by gPARAMS02 values. Results travel only
' through the mutated collection entries, and p_01 and p_02P read DVIG and DPXP, so those entries
' must already be filled when they run.
Imports System.Windows.Forms

Partial Public Class CLS_WELREVO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept 01 in one of three ways. A captured entry gives either a day count in Cap1
    ''' (multiplied by SueldoDiario) or a ready amount in Cap2. A captured DVIG gives the days.
    ''' Otherwise the days come from DVIG.Total, or a validity-movement amount is used. Example:
    ''' SueldoDiario 300 and Cap1 7 give Total 2100, and DVIG.Total becomes 7.
    ''' </summary>
    Public Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal modo As String)
        Try
            With mCONCEPTOS
                ' A captured Cap1 is a day count and is also pushed back into DVIG.Total, so later
                ' readers of DVIG see the captured days. Cap2 is taken as a final amount with no
                ' multiplication.
                If .Item("01").Capturado = True Then
                    If .Item("01").Cap1 <> 0 Then
                        .Item("DVIG").Total = .Item("01").Cap1
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    ElseIf .Item("01").Cap2 <> 0 Then
                        .Item("01").Total = .Item("01").Cap2
                    Else
                        .Item("01").Total = 0
                    End If
                ' When only DVIG was captured, its Total is the day count and Cap1 is overwritten
                ' with it before multiplying.
                ElseIf .Item("DVIG").Capturado = True Then
                    .Item("01").Cap1 = .Item("DVIG").Total
                    .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                Else
                    ' This uncaptured path reads DVIG.Total as the day count, so it depends on
                    ' DVIG having been computed earlier in the run.
                    .Item("01").Cap1 = .Item("DVIG").Total
                    mTRABAJADOR.LoadKardexBasico()
                    ' The non-short-circuit And means GetValidaSueldosVigenciaMovimiento is called
                    ' even when modo is not "N". Its result still only matters together with modo
                    ' = "N".
                    If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) And modo = "N" Then
                        mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim())
                        ' In this case the Total is the worker's vig_sueldo_diario as filled by
                        ' the preceding call, not SueldoDiario times days.
                        .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                    Else
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    End If
                End If
                .Item("01").Exento = 0
                .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                ' With Exento fixed at 0, the amount added to PGR1 equals the Gravado just set.
                .Item("PGR1").Total += .Item("01").Total
            End With
        Catch ex As Exception
            ' Any exception is shown in a message box and swallowed, so the caller continues with
            ' whatever fields were already written.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 02P is not added to PGR1. A captured nonzero Cap1 is used as the amount itself,
    ''' while the uncaptured path stores the DPXP day count in Cap1 and multiplies by SueldoDiario.
    ''' Example: DPXP.Total 5 and SueldoDiario 300 give Total 1500.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' DPXP must already hold its day count when this runs, since it is read here
                    ' and not computed.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2, Cap3 as the Total without checking Capturado.
    ''' Example: Cap1 0 and Cap2 1500 give 1500. If all three are zero, Total keeps the value it had
    ''' on entry.
    ''' </summary>
    Public Function p_03_BONIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' PGR1 is updated before Exento is set, which is harmless because Exento is always
                ' 0 here and the whole Total is taxable.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured entry with nonzero Cap1 is recalculated, as Cap1 times the CuartosExtras
    ''' parameter. Example: 3 and a parameter of 50 give 150. Otherwise the existing Total is kept
    ''' and still added to PGR1.
    ''' </summary>
    Public Function p_04_CUARTOS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("04").Capturado = True AndAlso .Item("04").Cap1 <> 0 Then
                    .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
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
    ''' A captured 04A copies Cap1 into Total. An uncaptured one keeps its existing Total, which is
    ''' still added to PGR1 in full as taxable.
    ''' </summary>
    Public Function p_04A_BINIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("04A").Capturado Then
                    .Item("04A").Total = .Item("04A").Cap1
                End If
                .Item("PGR1").Total += .Item("04A").Total
                .Item("04A").Exento = 0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04A_BINIFICACION_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the pending-day count in DPEND and pays it at SueldoDiario as concept 05. The count
    ''' comes either from a captured DPEND.Cap1 or from the gap between the last movement date and
    ''' the start of the current period.
    ''' </summary>
    Public Function p_05_DIAS_PENDIENTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured DPEND with Cap1 of 0 changes nothing, so 05 keeps its entry value.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") AndAlso (Date.Compare(mTRABAJADOR.FechaUltimoMov, mTRABAJADOR.FechaInicialPeriodoAnt) >= 0 And Date.Compare(mTRABAJADOR.FechaUltimoMov, mTRABAJADOR.FechaFinalPeriodoAnt) <= 0) Then

                    ' This branch applies only when the previous-period perception is 0, the last
                    ' movement is "A" or "R", and its date lies inclusively within the previous
                    ' period. DateDiff by DayOfYear counts calendar days, so a movement on the
                    ' 10th with a period starting the 16th gives 6 days.
                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                    .Item("05").Cap1 = .Item("DPEND").Total
                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                End If

                ' Concept 05 is added to PGR1 even when neither branch ran, using whatever Total
                ' it held.
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule as concept 03, taken from Cap1, then Cap2, then Cap3. All zeros
    ''' leave Total unchanged, and the result is added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_06_COMISIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_06_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 07 takes Cap1 as its Total. Unlike most concepts here, 07 is not added to PGR1.
    ''' </summary>
    Public Function p_07_CompensacionEspecial_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If

                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionEspecial : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays overtime in two modes: a full-week mode using the current-period fields of the summed
    ''' records, and a truncated-week mode using the earlier-period fields. Up to 18 hours are paid
    ''' as doubles and the excess as triples. Festive and rest days are paid through their own
    ''' helpers, and the exempt parts are collected into EX10, EX17 and EX18 and finally EXEN.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Dif As Double
        Dim cT As CLS_TIEMPoEXTRA
        Dim mHrsTECALC As CLS_TIEMPoEXTRA
        Dim HorasPag As Double
        Dim NumExtras As Double, LimiteHoras As Integer
        Dim Horas#(), Triples#()
        Dim HorasDobles#, HorasDoblesAnteriores#, HorasTriples#, Festivos#(), Descansos#()

        ' The exit happens before the resets below, so with no overtime collection the 10, EX10,
        ' 11 and BIMS entries keep their prior values.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try
            With mCONCEPTOS
                ' Only these entries are cleared. Concepts 17, 18, EX17, EX18 and the Exento
                ' fields are added to below on top of what they hold on entry. A captured 11.Cap1
                ' is kept so it can override the computed triple hours.
                .Item("10").Cap1 = 0
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                If Not .Item("11").Capturado Then .Item("11").Cap1 = 0
                .Item("11").Total = 0
                .Item("BIMS").Total = 0
                'Agrego Generalizado por Bim 
                mHrsTECALC = New CLS_TIEMPoEXTRA

                ''''''''''''''''''''''''''''''''''''''''''''
                'AQUI SE RECORRE EL ANIO PARA EFECTOS DE CASO ESPECIAL QUE AQUI SE PUSO(13 PERIODOS DEL ANIO) PARA OBTENER  LAS HORAS EXTRAS DENTRO DE UN RANGO DE 
                'DE UNA VIGENC0IA MOVIIENTO
                For Each cT In mCONCEPTOSHrs
                    ' Sums every record's day and hour fields into one accumulator. ClavePeriodo
                    ' ends up as the last record's value.
                    With mHrsTECALC
                        .DescansoActuales += cT.DescansoActuales
                        .DescansoAnteriores += cT.DescansoAnteriores
                        .DescansoTotal += cT.DescansoTotal
                        .FestivoActual += cT.FestivoActual
                        .FestivoAnteriores += cT.FestivoAnteriores
                        .FestivoTotal += cT.FestivoTotal
                        .HorasExtraActuales += cT.HorasExtraActuales
                        .HorasExtraAnteriores += cT.HorasExtraAnteriores
                        .HorasExtraTotales += cT.HorasExtraTotales
                        .ClavePeriodo = cT.ClavePeriodo
                        ' Total is used as a week counter. It grows by one for each record whose
                        ' Semana differs from the stored one, with the first record compared
                        ' against the Semana a new CLS_TIEMPoEXTRA starts with.
                        .Total += IIf(.Semana <> cT.Semana, 1, 0)
                        .Semana = cT.Semana
                    End With
                Next
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                Dif = 0
                LimiteHoras = 18
                ' Any counted week change doubles the exemption multiplier passed to the helpers,
                ' giving 2 instead of 1.
                NumExtras = IIf(mHrsTECALC.Total > 0.0, 2, 1)
                mHrsTECALC.Total = 0 'importante para el  calculo en los conceptos 10,11,12,13,..
                If Not mHrsTECALC.IsSemanaTrunca Then
                    'ESTE *IF*   ES MUY IMPORTANTE ( UNO COMPLETO)==
                    If mHrsTECALC.HorasExtraActuales > LimiteHoras Then
                        'HORAS DOBLES PAGADAS ( Sub total)
                        HorasPag = LimiteHoras
                        ' The first 18 hours go through the double helper. Element 0 is the pay,
                        ' element 1 the exempt part (collected in EX10 and 10.Exento) and element
                        ' 2 the taxable part (added to PGR1).
                        Horas = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasPag, 0, NumExtras, .Item("10").Exento_UMA)
                        .Item("10").Cap1 += HorasPag
                        .Item("10").Total += Horas(0)
                        .Item("EX10").Total += Horas(1)
                        .Item("PGR1").Total += Horas(2)
                        .Item("10").Exento += Horas(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        'HORAS TRIPLES PAGADAS:
                        HorasPag = mHrsTECALC.HorasExtraActuales - LimiteHoras
                        ' A captured 11.Cap1 replaces the computed excess. Example: 22 actual
                        ' hours give 4 triple hours unless 11.Cap1 says otherwise.
                        If .Item("11").Cap1 <> 0 Then HorasPag = .Item("11").Cap1
                        Triples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HorasPag)
                        .Item("11").Cap1 = HorasPag

                        .Item("11").Total += Triples(0)
                        .Item("PGR1").Total += Triples(2)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                    Else
                        'HORAS DOBLES PAGADAS ( Sub total)
                        HorasPag = mHrsTECALC.HorasExtraActuales
                        Horas = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasPag, 0, NumExtras, .Item("10").Exento_UMA)
                        .Item("10").Cap1 += HorasPag
                        .Item("10").Total += Horas(0)
                        .Item("EX10").Total += Horas(1)
                        .Item("PGR1").Total += Horas(2)
                        .Item("10").Exento += Horas(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        'HORAS TRIPLES PAGADAS:
                        If .Item("11").Cap1 <> 0 Then
                            HorasPag = .Item("11").Cap1
                            Triples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HorasPag)
                            .Item("11").Cap1 = HorasPag
                            .Item("11").Total += Triples(0)
                            .Item("PGR1").Total += Triples(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                        End If
                    End If
                    HorasPag = mHrsTECALC.FestivoActual
                    ' The exempt part of the doubles is passed as the prior amount. Festivos(1) is
                    ' then added to Horas(1) for the rest-day call.
                    Festivos = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HorasPag, Horas(1), NumExtras, .Item("17").Exento_UMA)
                    .Item("17").Cap1 += HorasPag

                    .Item("17").Total += Festivos(0)
                    .Item("EX17").Total += Festivos(1)
                    .Item("PGR1").Total += Festivos(2)
                    .Item("17").Exento += Festivos(1)
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                    HorasPag = mHrsTECALC.DescansoActuales
                    ' Rest days receive the combined exempt amounts of doubles and festive days as
                    ' their prior amount.
                    Descansos = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, HorasPag, Horas(1) + Festivos(1), NumExtras, .Item("18").Exento_UMA)
                    .Item("18").Cap1 += HorasPag

                    .Item("18").Total += Descansos(0)
                    .Item("EX18").Total += Descansos(1)
                    .Item("PGR1").Total += Descansos(2)
                    .Item("18").Exento += Descansos(1)
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    'AQUI FINALIZA EL IF (UNO COMPLETO)==

                Else

                    'INICIA EL ELSE DEL IF( ENTERO)
                    'ESTO ES PARA CUANDO ES UNA SEMANA TRUNCA:
                    If mHrsTECALC.HorasExtraAnteriores > LimiteHoras Then


                        ' In a truncated week the earlier-period hours are used. The double helper
                        ' runs twice with identical hours, and only the second result, which
                        ' receives the first call's exempt part as its prior amount, is posted.
                        HorasPag = LimiteHoras
                        Horas = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasPag, 0, NumExtras, .Item("10").Exento_UMA)
                        HorasDobles = Horas(0)
                        HorasDoblesAnteriores = Horas(1)
                        HorasTriples = Horas(2)

                        Horas = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasPag, HorasDoblesAnteriores, NumExtras, .Item("10").Exento_UMA)

                        .Item("10").Cap1 += HorasPag
                        .Item("10").Total += Horas(0)
                        .Item("EX10").Total += Horas(1)
                        .Item("PGR1").Total += Horas(2)
                        .Item("10").Exento += Horas(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        ' Triple pay for a truncated week is computed here and posted to
                        ' concept 11 and PGR1.
                        HorasPag = mHrsTECALC.HorasExtraAnteriores - LimiteHoras

                        ' Unlike the full-week branch, a captured 11.Cap1 does not override the
                        ' triple hours here. Cap1 is overwritten with the computed excess.
                        Triples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HorasPag)
                        .Item("11").Cap1 = HorasPag
                        .Item("11").Total += Triples(0)
                        .Item("PGR1").Total += Triples(2)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                    Else

                        ' With 18 earlier hours or fewer, everything is paid as doubles through
                        ' the same two-call pattern, and no triples are posted.
                        HorasPag = mHrsTECALC.HorasExtraAnteriores
                        Horas = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasPag, 0, NumExtras, .Item("10").Exento_UMA)
                        HorasDobles = Horas(0)
                        HorasDoblesAnteriores = Horas(1)
                        HorasTriples = Horas(2)

                        Horas = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasPag, HorasDoblesAnteriores, NumExtras, .Item("10").Exento_UMA)

                        .Item("10").Cap1 += HorasPag
                        .Item("10").Total += Horas(0)
                        .Item("EX10").Total += Horas(1)
                        .Item("PGR1").Total += Horas(2)
                        .Item("10").Exento += Horas(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                    End If

                    HorasPag = mHrsTECALC.FestivoAnteriores
                    ' Festive days also use two calls. The second receives the first call's total
                    ' pay, element 0, as its prior amount, and only the second result is posted.
                    Festivos = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HorasPag, Horas(1), NumExtras, .Item("17").Exento_UMA)
                    HorasDobles = Festivos(0)
                    HorasDoblesAnteriores = Festivos(1)
                    HorasTriples = Festivos(2)

                    Festivos = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HorasPag, HorasDobles, NumExtras, .Item("17").Exento_UMA)
                    .Item("17").Cap1 += HorasPag
                    .Item("17").Total += Festivos(0)
                    .Item("EX17").Total += Festivos(1)
                    .Item("PGR1").Total += Festivos(2)
                    .Item("17").Exento += Festivos(1)
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                    HorasPag = mHrsTECALC.DescansoAnteriores
                    ' Rest days follow the same two-call pattern, with the first call's total pay
                    ' fed into the second.
                    Descansos = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, HorasPag, Horas(1) + Festivos(1), NumExtras, .Item("18").Exento_UMA)
                    HorasDobles = Descansos(0)
                    HorasDoblesAnteriores = Descansos(1)
                    HorasTriples = Descansos(2)

                    Descansos = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, HorasPag, HorasDobles, NumExtras, .Item("18").Exento_UMA)
                    .Item("18").Cap1 += HorasPag
                    .Item("18").Total += Descansos(0)
                    .Item("EX18").Total += Descansos(1)
                    .Item("PGR1").Total += Descansos(2)
                    .Item("18").Exento += Descansos(1)
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                End If
                ' EXEN collects all three exempt accumulators. EX17 and EX18 include anything they
                ' held on entry, since they are not cleared in this method.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Triple-time pay: an hourly rate of SueldoDiario/8 tripled, all of it taxable. Element 1
    ''' stays 0 and element 2 equals element 0, which is why the caller sets 11.Exento to 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim R(3) As Double
        Try
            With mTRABAJADOR
                If Horas > CType(0, Double) Then
                    ' Example: SueldoDiario 400 and 4 hours give 50 * 3 * 4 = 600. Zero or
                    ' negative hours return all zeros.
                    R(0) = (.SueldoDiario / 8) * 3 * Horas
                    R(2) = R(0)
                    R(2) = R(0)
                End If
            End With
            ' On an exception the message is shown and Nothing is returned, so the caller's
            ' indexing of the result then fails into its own handler.
            Return R
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Double-time pay split into exempt and taxable parts. The cap is five times a daily base,
    ''' using UMA_Diario when ExentoUMA is set and SalarioMinimoDf otherwise, multiplied by
    ''' nExentos. A fractional nExentos argument is converted to Integer on the call.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal ExentoUMA As Boolean) As Double()
        '** Return: Extras dobles | Exentos | Gravados

        '*                                                      Criterios
        '* Doble(Extras) = Horas * (Sueldo / 8) * 2  --------------|
        '* Doble(Exento) = UMA * 5 * NumExtras       --------------|
        '*      Si Doble(Extras) / 2 <= Doble(Exento) -------------|
        '*           Gravado = Doble(Extras) / 2     --------------|
        '*           Exento  = Doble(Extras) / 2     --------------|
        '*      De lo contrario                      --------------|
        '*           Exento = Doble(Exentos)         --------------|
        '*           Gravado = Doble(Extras) - Doble(Exento) ------|

        Dim R(3) As Double, UMA#
        Try

            With mTRABAJADOR
                If Horas > CType(0, Double) Then
                    ' Example: a base of 100 with nExentos 2 gives a cap of 1000.
                    UMA = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
                    R(0) = (.SueldoDiario / 8) * 2 * Horas
                    ' A worker at or below SalarioMinimoDf has the whole amount exempt and element
                    ' 2 left at 0. Example: SueldoDiario 400 and 9 hours give 900, and with a cap
                    ' of 500 half (450) is exempt and 450 is taxable. With a cap of 400, 400 is
                    ' exempt and 500 is taxable.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        R(1) = R(0)
                    ElseIf R(0) / 2 <= UMA Then
                        R(1) = R(0) / 2
                        R(2) = R(0) / 2
                    Else
                        R(1) = UMA
                        R(2) = R(0) - UMA
                    End If
                End If
            End With
            Return R
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same exempt and taxable split as the double-hours helper, but paid per day at twice
    ''' SueldoDiario rather than per hour. The cap uses the nExentos passed in.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()
        '** Return: Extras dobles | Exentos | Gravados

        Dim R(3) As Double, UMA#
        Try

            With mTRABAJADOR
                If Dias > CType(0, Double) Then
                    UMA = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
                    ' Example: SueldoDiario 400 and 1 day give 800. A cap of 500 then makes 400
                    ' exempt and 400 taxable.
                    R(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        R(1) = R(0)
                    ElseIf R(0) / 2 <= UMA Then
                        R(1) = R(0) / 2
                        R(2) = R(0) / 2
                    Else
                        R(1) = UMA
                        R(2) = R(0) - UMA
                    End If
                End If
            End With
            Return R
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays festive days at twice SueldoDiario per day. The nExentos argument is ignored and
    ''' replaced by the day count rounded up, so the cap grows with the number of days started.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()
        '** Return: Extras dobles | Exentos | Gravados

        Dim R(3) As Double, UMA#
        Try

            With mTRABAJADOR
                If Dias > CType(0, Double) Then


                    UMA = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Example: Dias 2.5 truncates to 2 with a remainder, giving 3. Dias 2 stays 2.
                    nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))

                    UMA = UMA * 5 * nExentos
                    ' Example: SueldoDiario 400 and 2.5 days give 2000. A base of 100 gives a cap
                    ' of 100 * 5 * 3 = 1500, so 1000 is exempt and 1000 is taxable.
                    R(0) = .SueldoDiario * 2 * Dias

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        R(1) = R(0)
                    ElseIf R(0) / 2 <= UMA Then
                        R(1) = R(0) / 2
                        R(2) = R(0) / 2
                    Else
                        R(1) = UMA
                        R(2) = R(0) - UMA
                    End If
                End If
            End With
            Return R
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

End Class
