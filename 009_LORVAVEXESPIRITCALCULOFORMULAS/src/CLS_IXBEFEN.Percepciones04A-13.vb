' Computes one worker's payroll perception concepts for a period by reading and writing entries of
' the shared concept collection, keyed by codes such as "04A", "05", "10" and "13". Most methods
' set a concept's Total from captured values (Cap1, Cap2) or from the worker's daily wage, add
' that Total into the "PGR1" accumulator and then set Exento and Gravado so that Gravado equals
' Total minus Exento. p_10_HORAS_EXTRAS_ groups overtime records by week and passes each week to
' private helpers that return amount arrays. It threads a running exempt amount from the
' double-hours helper through the holiday and rest-day helpers. Because "PGR1" and "EXEN" are
' added to and never assigned, running a method twice adds its amount twice. Every method catches
' its own exceptions and shows them in a MessageBox, so anything written before the failure stays
' in the collection.
Imports LORVAVEX.ESPIRIT.FORMULAS
Imports ESStandarLib.Formulas
Imports ESStandarLib.Objetos
Imports CTR_ESPIRIT
Imports ESStandarLib
Imports System.Windows.Forms
Imports System.Math

Partial Public Class CLS_IXBEFEN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Builds concept "04A". A captured amount wins. Otherwise it is computed only for workers
    ''' whose CategoriaFactor starts with "S", whose TipoContratacion is "EVENTUAL" and whose
    ''' ClavePuesto is in the listed set. If none of these apply, Total is not reset and keeps
    ''' whatever it held on entry.
    ''' </summary>
    Public Function p_04A_DESPENSA_CONTRATO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                , mANUALES As CLS_COLLECTION_CONCEPTOS _
                                , mSALDOS As CLS_SALDOS_COLLECTION _
                                , mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("04A").Capturado Then
                    .Item("04A").Total = .Item("04A").Cap1
                Else
                    ' Only the first character of CategoriaFactor is tested, so any category
                    ' starting with "S" qualifies.
                    If Mid(mTRABAJADOR.CategoriaFactor, 1, 1) = "S" Then
                        ' Runs before TipoContratacion and ClavePuesto are read, so those checks
                        ' see the worker's state after this call.
                        mTRABAJADOR.GetTrabajadorDatosInfonavit()
                        If mTRABAJADOR.TipoContratacion.Trim = "EVENTUAL" Then
                            ' InStr returns the position of ClavePuesto, framed by commas, inside the
                            ' comma-framed list, so only a whole entry gives a non-zero position.
                            If InStr("," & "0627,0627A,0627B,0627C,0627D,0627E,0627F,0636,0636A,0636B,0636C,0636D,0636E,0636F,0636G,0617,0617A,0617B,0617C,0617D,0617E,0617F,0617G,0617H" & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                ' The fixed factor multiplies the sum of the "DVIG" and "SEPD"
                                ' totals. For example, DVIG 5 and SEPD 2 give 7 × 9.8630137 ≈
                                ' 69.04. Both concepts must already hold their totals when this
                                ' method runs.
                                .Item("04A").Total = 9.863013698630137 * (.Item("DVIG").Total + .Item("SEPD").Total)
                            End If
                        End If
                    End If
                End If
                ' PGR1 receives whatever Total holds at this point, including a value left from
                ' before the call when neither branch assigned it.
                .Item("PGR1").Total += .Item("04A").Total


                ' The whole "04A" amount is treated as taxable.
                .Item("04A").Exento = 0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento
               
            End With


        Catch ex As Exception
            MessageBox.Show("p_04A_DESPENSA_CONTRATO : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Builds "DPEND", the pending days, and "05", their pay. Captured days take priority.
    ''' Otherwise the days are derived from a hire or re-entry movement that fell inside the
    ''' previous period and had no perception there. In both cases "05".Cap1 is overwritten with the
    ''' day count, and the pay is that count times SueldoDiario.
    ''' </summary>
    Public Function p_05_DiasPendientes(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                          , mANUALES As CLS_COLLECTION_CONCEPTOS _
                          , mSALDOS As CLS_SALDOS_COLLECTION _
                          , mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim vDIASPENDIENTES# = 0
            With mCONCEPTOS
                ' Both totals are zeroed first, so when neither branch applies they end at 0 and
                ' add nothing to PGR1.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                If .Item("DPEND").Capturado Then
                    If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                        ' For period categories starting with "S", the captured days are scaled by
                        ' 1.1666. For example, Cap1 of 3 becomes 3.4998 days.
                        vDIASPENDIENTES = .Item("DPEND").Cap1 * 1.1666 ' 29/05/08 ya son (1.16) dias de salario integrado
                    Else
                        vDIASPENDIENTES = .Item("DPEND").Cap1 ' 29/05/08 ya son (1.16) dias de salario integrado
                    End If
                    .Item("DPEND").Total = vDIASPENDIENTES
                    .Item("05").Cap1 = vDIASPENDIENTES
                    .Item("05").Total = vDIASPENDIENTES * mTRABAJADOR.SueldoDiario
                Else
                    ' Requires no perception in the previous period and a last movement of "A" or
                    ' "R". Because And does not short-circuit, every operand is evaluated.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        ' The movement date must fall within the previous period's start and end
                        ' dates, both inclusive.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff counts the calendar days from the movement to the current
                            ' period start. A movement on the 10th with a period starting on the
                            ' 16th gives 6 days, which a category "S" period turns into 6.9996.
                            vDIASPENDIENTES = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            ' A movement dated after the period start would give a negative count,
                            ' so it is floored to 0.
                            vDIASPENDIENTES = IIf(vDIASPENDIENTES < 0, 0, vDIASPENDIENTES)
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" Then vDIASPENDIENTES = vDIASPENDIENTES * 1.1666
                            .Item("DPEND").Total = vDIASPENDIENTES
                            .Item("05").Cap1 = vDIASPENDIENTES
                            .Item("05").Total = vDIASPENDIENTES * mTRABAJADOR.SueldoDiario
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
    ''' <summary>
    ''' Uses the captured amount as "05A".Total. Without a capture, Total keeps its prior value,
    ''' which is still added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function P_05A_DESC_FESTIVO_VAC(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                             , mANUALES As CLS_COLLECTION_CONCEPTOS _
                             , mSALDOS As CLS_SALDOS_COLLECTION _
                             , mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("05A").Capturado Then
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
    ''' <summary>
    ''' Sets "06".Total from the first nonzero captured field, checked in the order Cap1, Cap2,
    ''' Cap3. If all three are zero, Total keeps its prior value.
    ''' </summary>
    Public Function p_06_Destajos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , mSALDOS As CLS_SALDOS_COLLECTION _
                        , mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If
                ' The whole amount is exempt and is mirrored into "EX06". Unlike most concepts
                ' here, it is not added to PGR1 and Gravado is not assigned.
                .Item("06").Exento = .Item("06").Total
                .Item("EX06").Total = .Item("06").Total


            End With


        Catch ex As Exception
            MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays captured days at the daily wage plus a captured fixed amount. For example, Cap1 2,
    ''' SueldoDiario 300 and Cap2 50 give 650. Without a capture, Total keeps its prior value.
    ''' </summary>
    Public Function p_07_NivelacionPuesto(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , mSALDOS As CLS_SALDOS_COLLECTION _
                        , mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1 * mTRABAJADOR.SueldoDiario + .Item("07").Cap2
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
    ''' Pays captured days at twice the daily wage plus a captured amount. For example, Cap1 1,
    ''' SueldoDiario 300 and Cap2 0 give 600.
    ''' </summary>
    Public Function p_08_DescDespensa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                       , mANUALES As CLS_COLLECTION_CONCEPTOS _
                       , mSALDOS As CLS_SALDOS_COLLECTION _
                       , mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
        End Try
    End Function


    ''' <summary>
    ''' Turns overtime, holiday and rest-day records into concepts "10" (double hours), "11" (triple
    ''' hours), "17" (holiday) and "18" (rest day), plus their exempt mirrors "EX10", "EX17" and
    ''' "EX18". Records are first summed per week. Then, for each week not flagged as truncated, the
    ''' helpers split amounts into taxable and exempt parts under a running exempt cap.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                   , mPERIODO As CLS_PERIODO _
                                   , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                   , mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' With no overtime collection the method does nothing, and every concept keeps its current
        ' values.
        If Not (mCONCEPTOSHrs Is Nothing) Then

            Try

                ' Para Regresar El arreglo del total de D1-A-E1-A
                '(0)-Gravado
                '(1)-Exento
                '(2)-Total
                Dim mHORAS As CLS_TIEMPoEXTRA
                Dim mHORAS01 As CLS_TIEMPoEXTRA

                'Hacemos esto para acumular las horas extras por semana
                Dim mHORASCOL As CLS_TIEMPoEXTRA_COLLECTION
                Dim DOBLES() As Double
                Dim TRIPLES() As Double
                Dim vDOBLES%

                With mCONCEPTOS

                    ' Only the "10", "EX10" and "11" totals are reset. The Cap1, Exento and Total
                    ' fields of "17", "18", "EX17" and "EX18", and the Cap1 and Exento of "10" and
                    ' "11", are added to and so build on their prior values.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    'SUMA AUXILIAR PARA LAS SIGUIENTES SUB-FUNCIONES CON exentos de EXT-DESC-FEST
                    Dim vExentoAcum As Double = 0

                    mHORASCOL = New CLS_TIEMPoEXTRA_COLLECTION
                    Dim mSemanaAnterior As Integer
                    'Obtener Las horas extras sumarizadas por Semana
                    For Each mHORAS In mCONCEPTOSHrs
                        ' A new weekly aggregate, keyed by the week number as text, starts
                        ' whenever the week differs from the previous record's. Records of the
                        ' same week must therefore be adjacent to merge into one entry.
                        If mHORAS.Semana <> mSemanaAnterior Then
                            mHORAS01 = New CLS_TIEMPoEXTRA
                            mHORAS01.ClaveConcepto = mHORAS.Semana.ToString
                        Else
                            mHORAS01 = mHORASCOL.Item(mHORAS.Semana.ToString)
                        End If
                        mHORAS01.DescansoActuales += mHORAS.DescansoActuales
                        mHORAS01.DescansoAnteriores += mHORAS.DescansoAnteriores
                        mHORAS01.DescansoTotal += mHORAS.DescansoTotal
                        mHORAS01.FestivoActual += mHORAS.FestivoActual
                        mHORAS01.FestivoAnteriores += mHORAS.FestivoAnteriores
                        mHORAS01.FestivoTotal += mHORAS.FestivoTotal
                        mHORAS01.HorasExtraActuales += mHORAS.HorasExtraActuales
                        mHORAS01.HorasExtraAnteriores += mHORAS.HorasExtraAnteriores
                        mHORAS01.HorasExtraTotales += mHORAS.HorasExtraTotales
                        ' The weekly aggregate counts as truncated if any of its records is.
                        mHORAS01.IsSemanaTrunca = mHORAS01.IsSemanaTrunca Or mHORAS.IsSemanaTrunca

                        mHORAS01.ClavePeriodo = mHORAS.ClavePeriodo
                        mHORAS01.Semana = mHORAS.Semana
                        ' Only a newly created aggregate is added. Later records of the same week
                        ' update the object already in the collection.
                        If mHORAS.Semana <> mSemanaAnterior Then mHORASCOL.Add(mHORAS01)
                        mSemanaAnterior = mHORAS.Semana
                    Next

                    'Calcular los Montos de Horas Extras
                    For Each mHORAS In mHORASCOL

                        'Siempre debe corresponder el Folio con el del concepto "NumeroExentosHorasEXtra"
                        Dim FolioExentos# = 1
                        ' The first 9 hours of a week are paid double and the rest triple. For
                        ' example, 12 actual hours give 9 doubles and 3 triples, while 5 hours
                        ' give 5 doubles and 0 triples.
                        vDOBLES = 9 * FolioExentos

                        'Es Necesaria Otra Variable en lugar de Modificar la Propiedad del "For Each" (mHRS)
                        mHORAS.HorasExtraDobles += IIf(mHORAS.HorasExtraActuales >= vDOBLES, vDOBLES, mHORAS.HorasExtraActuales)
                        ' The split is stored on every week, but truncated weeks skip all the
                        ' amount steps below, so they add nothing to any concept.
                        mHORAS.HorasExtraTriples += IIf(mHORAS.HorasExtraActuales >= vDOBLES, mHORAS.HorasExtraActuales - vDOBLES, 0)
                        'EN PAGOS NO SE DEBEN CALCULAR PARA NO REAPLICAR
                        If Not mHORAS.IsSemanaTrunca Then
                            'AL TOP SOLO ENVIAMOS LAS HRS EXT ACTUALES
                            DOBLES = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHORAS.HorasExtraDobles, 0, FolioExentos, vExentoAcum, .Item("10").Exento_UMA)
                            ' "10".Total takes the full double-hour pay, "EX10" and Exento take
                            ' the exempt part, and PGR1 takes only the taxable part. Element 3,
                            ' the running exempt amount returned by the helper, is then added to
                            ' vExentoAcum.
                            .Item("10").Cap1 += mHORAS.HorasExtraDobles
                            .Item("10").Total += DOBLES(0)
                            .Item("EX10").Total += DOBLES(1)
                            .Item("PGR1").Total += DOBLES(2)   'ITEM=> "GUARDAR", Agregamos directamente total
                            .Item("10").Exento += DOBLES(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            vExentoAcum += DOBLES(3)

                            ' Triple hours are fully taxable, so Exento is forced to 0 and PGR1
                            ' receives the whole triple amount.
                            TRIPLES = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHORAS.HorasExtraTriples)
                            .Item("11").Cap1 += mHORAS.HorasExtraTriples
                            .Item("11").Total += TRIPLES(0)
                            .Item("PGR1").Total += TRIPLES(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            Dim FESTIVOS() As Double
                            ' The holiday helper recomputes its own exempt count from the days, so
                            ' the FolioExentos passed here does not set its cap.
                            FESTIVOS = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mHORAS.FestivoActual, 0, FolioExentos, vExentoAcum, .Item("17").Exento_UMA)
                            .Item("17").Cap1 += mHORAS.FestivoActual
                            .Item("17").Total += FESTIVOS(0)
                            .Item("EX17").Total += FESTIVOS(1)
                            .Item("PGR1").Total += FESTIVOS(2)
                            .Item("17").Exento += FESTIVOS(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            vExentoAcum += FESTIVOS(3)

                            Dim DESCANSO() As Double
                            ' Rest days use the same split as double hours, but priced per day
                            ' instead of per hour.
                            DESCANSO = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mHORAS.DescansoActuales, 0, FolioExentos, vExentoAcum, .Item("18").Exento_UMA)
                            .Item("18").Cap1 += mHORAS.DescansoActuales
                            .Item("18").Total += DESCANSO(0)
                            .Item("EX18").Total += DESCANSO(1)
                            .Item("PGR1").Total += DESCANSO(2)
                            .Item("18").Exento += DESCANSO(1)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            vExentoAcum += DESCANSO(3)

                        End If
                    Next
                    ' The exempt mirrors are added to "EXEN" once after the loop, with their full
                    ' totals, including any value "EX17" and "EX18" held before the call.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If
    End Function
    ''' <summary>
    ''' Prices triple hours at three times the hourly rate, which is SueldoDiario divided by 8. For
    ''' example, a wage of 400 and 2 hours give 50 × 3 × 2 = 300. Element 2 repeats element 0 as the
    ''' taxable amount, and elements 1 and 3 stay 0. With zero or negative hours all elements are 0.
    ''' If an exception is caught, the function yields Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                   , ByVal Horas#) As Double()

        ' Para Regresar El arreglo del total de POR REGLA TRI-Actu-TRI2-Antes-TRI3-Total
        '(0)-Total Actual
        '(1)-Total Anteriores
        '(2)-Total Gravado
        Try

            Dim mRTN(3) As Double
            With mTRABAJADOR
                If Horas > 0 Then
                    mRTN(0) = (.SueldoDiario / 8) * 3 * Horas
                    ' '*****************************
                    ' ' SE CAMBIA EL CONCEPTO FISCAL
                    ' '*******************************
                    mRTN(2) = mRTN(0)   'AHORA NOSE SUMA LO DE LOAS CAPTURAS

                    mRTN(2) = mRTN(0)
                End If
            End With

            Return mRTN

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns a five-element array: 0 is the double-hour pay, 1 the exempt part, 2 the taxable
    ''' part, and 3 the running exempt amount, which is AcumEx plus this exempt part, capped at
    ''' Monto. Element 4 is never set, and MontoAnterior is not read. With zero or negative hours
    ''' all elements are 0. If an exception is caught, the function yields Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , mPERIODO As CLS_PERIODO _
                            , ByVal Horas# _
                            , ByVal MontoAnterior# _
                            , nExentos As Integer _
                            , AcumEx As Double _
                            , ExentoUMA As Boolean) As Double()

        ' Para Regresar El arreglo del total de D1-A-E1-A
        '(0)-Total Actual
        '(1)-Total Anteriores
        '(2)-Total Gravado
        Try

            Dim mRTN(4) As Double
            Dim Monto# = 0

            With mTRABAJADOR
                If Horas > 0 Then
                    ' The exempt cap is 5 times the daily UMA, or the daily minimum wage when
                    ' ExentoUMA is false, times nExentos. With a minimum wage of 200 and nExentos
                    ' 1, the cap is 1000.
                    Monto = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos
                    mRTN(0) = (.SueldoDiario / 8) * 2 * Horas

                    ' Workers earning at most the minimum wage get the whole amount exempt, and
                    ' element 2 stays 0.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mRTN(1) = mRTN(0)
                        mRTN(3) = mRTN(0)
                    Else
                        ' Otherwise half the pay is exempt up to the cap. For example, a wage of
                        ' 400 and 9 hours give 900, so 450 is exempt and 450 taxable. A wage of
                        ' 1000 and 9 hours give 2250, so with a cap of 1000 the exempt part is
                        ' 1000 and the taxable part 1250.
                        If mRTN(0) / 2 <= Monto Then
                            mRTN(1) = mRTN(0) / 2
                            mRTN(2) = mRTN(0) / 2
                            mRTN(3) = mRTN(0) / 2
                        Else
                            mRTN(1) = Monto
                            mRTN(2) = mRTN(0) - Monto
                            mRTN(3) = Monto
                        End If
                    End If
                    ' When the exempt amount already accumulated plus this one would exceed the
                    ' cap, the exempt part is cut to the remaining room (never below 0) and the
                    ' running amount is set to the cap. Element 2 is not adjusted in this case.
                    If (AcumEx + mRTN(3)) > Monto Then
                        mRTN(1) = Monto - AcumEx
                        If mRTN(1) < 0 Then
                            mRTN(1) = 0
                        End If
                        mRTN(3) = Monto
                    Else
                        mRTN(3) = AcumEx + mRTN(3)
                    End If

                End If
            End With

            Return mRTN

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same split and cap as the double-hour helper, but the pay is SueldoDiario × 2 × Dias rather
    ''' than per hour. For example, a wage of 300 and 1 day give 600, of which 300 is exempt when
    ''' the cap allows. MontoAnterior is not read. If an exception is caught, the function yields
    ''' Nothing.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                   , ByVal mPERIODO As CLS_PERIODO _
                                   , ByVal Dias# _
                                   , ByVal MontoAnterior# _
                                   , nExentos As Double _
                                   , AcumEx As Double _
                                   , ExentoUMA As Boolean) As Double()

        ' Para Regresar El arreglo del total de D1-A-E1-A
        '(0)-Total Actual
        '(1)-Total Anteriores
        '(2)-Total Gravado
        Try


            Dim mRTN(4) As Double
            Dim Monto# = 0

            With mTRABAJADOR
                If Dias > 0 Then
                    Monto = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos
                    mRTN(0) = (.SueldoDiario) * 2 * Dias

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mRTN(1) = mRTN(0)
                        mRTN(3) = mRTN(0)
                    Else
                        If mRTN(0) / 2 <= Monto Then
                            mRTN(1) = mRTN(0) / 2
                            mRTN(2) = mRTN(0) / 2
                            mRTN(3) = mRTN(0) / 2
                        Else
                            mRTN(1) = Monto
                            mRTN(2) = mRTN(0) - Monto
                            mRTN(3) = Monto
                        End If
                    End If
                    If (AcumEx + mRTN(3)) > Monto Then
                        mRTN(1) = Monto - AcumEx
                        If mRTN(1) < 0 Then
                            mRTN(1) = 0
                        End If
                        mRTN(3) = Monto
                    Else
                        mRTN(3) = AcumEx + mRTN(3)
                    End If

                End If
            End With

            Return mRTN

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same split and cap as the rest-day helper, except that the exempt count comes from the days
    ''' themselves rather than from the caller. nExentos is passed by value, so overwriting it does
    ''' not change the caller's variable. If an exception is caught, the function yields Nothing.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                   , ByVal mPERIODO As CLS_PERIODO _
                                   , ByVal Dias# _
                                   , ByVal MontoAnterior# _
                                   , nExentos As Double _
                                   , AcumEx As Double _
                                   , ExentoUMA As Boolean) As Double()

        ' Para Regresar El arreglo del total de D1-A-E1-A
        '(0)-Total Actual
        '(1)-Total Anteriores
        '(2)-Total Gravado
        Try


            Dim mRTN(4) As Double
            Dim Monto# = 0

            With mTRABAJADOR
                If Dias > 0 Then
                    'ENTERO
                    Dim itmd As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Rounds the days up to a whole number: 2.5 days gives 3 and 2.0 gives 2. With
                    ' a minimum wage of 200, 2.5 days set the cap at 200 × 5 × 3 = 3000.
                    nExentos = IIf((Dias - Convert.ToDouble(Decimal.Truncate(Dias))) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    Monto = itmd * 5 * nExentos

                    mRTN(0) = (.SueldoDiario) * 2 * Dias

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mRTN(1) = mRTN(0)
                        mRTN(3) = mRTN(0)
                    Else
                        If mRTN(0) / 2 <= Monto Then
                            mRTN(1) = mRTN(0) / 2
                            mRTN(2) = mRTN(0) / 2
                            mRTN(3) = mRTN(0) / 2
                        Else
                            mRTN(1) = Monto
                            mRTN(2) = mRTN(0) - Monto
                            mRTN(3) = Monto
                        End If
                    End If
                    If (AcumEx + mRTN(3)) > Monto Then
                        mRTN(1) = Monto - AcumEx
                        If mRTN(1) < 0 Then
                            mRTN(1) = 0
                        End If
                        mRTN(3) = Monto
                    Else
                        mRTN(3) = AcumEx + mRTN(3)
                    End If

                End If
            End With

            Return mRTN

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the captured amount as "10A".Total. Unlike most concepts here, it is not added to PGR1,
    ''' and it is fully taxable.
    ''' </summary>
    Public Function p_10A_HorasDobles(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                         , mANUALES As CLS_COLLECTION_CONCEPTOS _
                         , mSALDOS As CLS_SALDOS_COLLECTION _
                         , mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If


                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
               
            End With


        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes "12" from captured days at the daily wage (Cap1) plus a captured amount (Cap2). A
    ''' Cap1 of 0 leaves only Cap2.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , mPERIODO As CLS_PERIODO _
                            , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                .Item("12").Total = 0
                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                ' Total is reset first so that the Cap2 amount does not pile onto an earlier
                ' Total. For example, Cap1 of 2, a daily wage of 300 and Cap2 of 100
                ' give 700.
                .Item("12").Total += .Item("12").Cap2
                .Item("PGR1").Total += .Item("12").Total


                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

            End With
           

        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the captured amount as "12A".Total. Without a capture, Total keeps its prior value,
    ''' which is still added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function P_12A_BONOS_EJECT_2006(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , mSALDOS As CLS_SALDOS_COLLECTION _
                        , mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("12A").Capturado Then
                    .Item("12A").Total = .Item("12A").Cap1
                End If
                .Item("PGR1").Total += .Item("12A").Total


                .Item("12A").Exento = 0
                .Item("12A").Gravado = .Item("12A").Total - .Item("12A").Exento

               
            End With


        Catch ex As Exception
            MessageBox.Show("P_12A_BONOS_EJECT_2006 : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works like p_12_ANTICIPO_SUELDO_ on concept "13": Total is reset, then set to Cap1 days at
    ''' the daily wage plus the Cap2 amount. For example, Cap1 1.5, SueldoDiario 200 and Cap2 0 give
    ''' 300, all of it taxable and added to PGR1.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , mPERIODO As CLS_PERIODO _
                            , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("13").Total = 0
                If .Item("13").Cap1 <> 0 Then
                    .Item("13").Total = .Item("13").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                .Item("13").Total += .Item("13").Cap2
                .Item("PGR1").Total += .Item("13").Total


                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
               
            End With

        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function

End Class
