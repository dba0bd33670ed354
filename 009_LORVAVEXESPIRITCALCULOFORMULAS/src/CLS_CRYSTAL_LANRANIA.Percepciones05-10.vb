' Computes several payroll perception concepts for this partial class by reading and writing items
' of the shared mCONCEPTOS collection, keyed by concept code. Each public method sets an item's
' Total, usually lets a captured value (Capturado with Cap1) override the computed one, and then
' sets Exento and Gravado so that Gravado equals Total minus Exento. Several methods add into
' accumulators such as "PGR1", "PGR2" and "EXEN" with +=, so their values depend on call order and
' on what earlier steps left in them. p_10_HORAS_EXTRAS_ first merges overtime records by week. It
' then calls private helpers that return Double arrays, where index 0 is the total, 1 the exempt
' part, 2 the taxed part and 3 the carry. A per-week exemption budget is used up in turn by
' dobles, festivos, descanso and fijas. Every method catches its own exceptions and shows them in
' a message box, keeping whatever values were already written.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CRYSTAL_LANRANIA
    Implements I_FORMULARIO
#Region " Percepciones LANRANIA "

    ''' <summary>
    ''' Writes its results into items "DPEND" and "05" and has no Return statement. Precedence:
    ''' first a captured DPEND day count, then a captured 05 amount, and only if neither is captured
    ''' are the days derived from the worker's dates when Operacion is "N". Example: 3 captured days
    ''' at a SueldoDiario of 250 give a 05 Total of 750.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                         ByVal Operacion As String)
        'DIAS PENDIENTES
        'SE DETERMINAN LOS DIAS PENDIENTES POR PAGAR AL MOMENTO DE LIQUIDAR UNA INCIDENCIA
        'SOLO SE CALCULAN PARA LAS INCIDENCIAS 1 O 8.
        Try
            With mCONCEPTOS
                'CARGA VALORES LOS VALORES DE DEFAULT
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                ' A captured DPEND wins even when its Cap1 is 0; in that case nothing else is
                ' evaluated and both totals stay at the zero set above.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        ' Copies the day count into 05.Cap1 so the quantity stored with concept 05
                        ' matches the days paid.
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' A captured 05 holds an amount, not days, so Cap1 becomes the Total directly
                    ' without multiplying by SueldoDiario.
                    If .Item("05").Capturado Then
                        If .Item("05").Cap1 <> 0 Then
                            .Item("05").Total = .Item("05").Cap1
                        End If
                    Else 'SI NO HAY CONCEPTO CAPTURADO SE BUSCA EN LA INFORMACION DEL TRABAJADOR
                        'SI LAS OPERACIONES SON PARA EL CALCULO DE LAS INCIDENCIAS 1 0 8
                        If Operacion.Trim = "N" Then
                            'SI EN EL PERIODo ANTERIOR, EL TRABAJADOR NO TUVO PERCEPCIONES
                            If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                                ' Both ends of the previous-period window are inclusive. If the
                                ' last movement falls outside it, 05 stays at 0.
                                If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                    'PRIMER NO DE DIAS EN EL PERIODO ANTERIOR
                                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                    ' DateDiff with DayOfYear counts calendar days from the
                                    ' movement to the current period start. For example, a
                                    ' movement on the 10th and a period starting on the 16th give
                                    ' 6 days. Any negative result is clamped to 0.
                                    If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                    .Item("05").Cap1 = .Item("DPEND").Total
                                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                End If
                                'SI NO TIENE FECHA DE ULTIMO MOVIMIENTO E INGRESO PARA LA PRIMERA NOMINA
                                'CALCULA SU TIEMPO PENDIENTE DE PAGO
                            ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                                ' Same rule as the branch above, but it uses the hire date when
                                ' there is no last-movement code and the previous period had no
                                ' perceptions.
                                If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                    'PRIMER NO DE DIAS EN EL PERIODO ANTERIOR
                                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                    If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                    .Item("05").Cap1 = .Item("DPEND").Total
                                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                End If
                            End If
                        End If

                    End If
                End If
                ' Runs after every branch, so 05 is always fully taxed, including when its Total
                ' stayed at 0.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            ' The message is shown and the method ends normally; items already changed before the
            ' failure, such as a missing key, keep their new values.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keeps the incoming Total of 06 unless a capture replaces it with Cap1, then marks the whole
    ''' amount exempt. Unlike 07 and 08, it adds nothing to PGR1.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Rembolso de Infonavit
        Try
            With mCONCEPTOS
                If .Item("06").Capturado = True Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                .Item("06").Exento = .Item("06").Total   'INFONAVIT ESTA EXENTO TOTALMENTE  PAG289 4.5
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'COMPENSACION POR RET POR NO RECIBIR PTU
        Try
            With mCONCEPTOS
                ' Without a capture, the Total already stored in 07 is used unchanged.
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                ' PGR1 is only added to here and never reset, so it sums 07 with whatever else has
                ' been posted to it in the run.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_07_CompensacionRET applied to concept 08: a captured Cap1 replaces Total,
    ''' the amount is added into PGR1, and it is fully taxed.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                               ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'compensacion del 40%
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
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets 08A, then takes a captured Cap1 if there is one. Otherwise, for an active worker
    ''' whose CategoriaFactor is not "C", it computes 50 daily units minus the Total of concept 31.
    ''' Because it reads 31's Total, 31 must already be computed in the same run for the result to
    ''' reflect it.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Compensacion_CCT
        Try
            With mCONCEPTOS
                .Item("08A").Total = 0
                .Item("08A").Exento = 0
                .Item("08A").Gravado = 0
                'N95.10 09/08/2020
                mTRABAJADOR.LoadKardexBasico()
                Dim importeAux As Double
                ' A capture bypasses the Activo, CategoriaFactor and concept 31 checks entirely.
                If .Item("08A").Capturado Then


                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    If mTRABAJADOR.Activo And mTRABAJADOR.CategoriaFactor <> "C" Then
                        ' The daily unit is UMA_Diario when AplicaUma is the text "SI", otherwise
                        ' SalarioMinimoDf. Example: a unit of 100 gives 5000.
                        importeAux = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 50
                        ' When 31's Total is 0, 08A stays at the 0 set above. No floor is applied,
                        ' so with a unit of 100 and 31 at 3200 the result is 1800, while 31 at
                        ' 6000 would give -1000.
                        If .Item("31").Total <> 0 Then
                            .Item("08A").Total = importeAux - .Item("31").Total
                        End If
                    End If
                End If
                ' 08A accumulates into PGR2, not PGR1 like 07 and 08.
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Two phases. First, consecutive records of the same week are merged into tiempoExtraTmp.
    ''' Then, for each merged week, hours are split into dobles and triples and the amounts for
    ''' concepts 10, 11, 17, 18 and 10C are posted against a shared per-week exemption budget
    ''' (MontoExento) and a running carry (AcumEx).
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' Calculo de las horas extras 
        ' examina la semana
        ' calcula doble y triple siempre y cuando no espere algun periodo
        'Cuando se calcula triple se va siempre al 01
        'cuando se calcula doble se evaluan los parametros del trabajador


        ' Las DOBLES se pasan al 10 CALCULO DE SUBPROGRAMAS DE HORAS EXTRAS DOBLES
        'Aqui se tiene que tomar en cuenta el tipo de recupero
        Dim Semana As Integer
        ' With no overtime collection, the method leaves before any concept is touched, so 10,
        ' EX10 and 11 keep their previous totals.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Dim MontoHorasTDIS As Double()
        Dim MontoHorasTRIPLES As Double()
        Dim MontoFestivos As Double()
        Dim MontoDescanso As Double()
        Dim MontoFijas As Double()
        Try
            With mPERIODO
                With mCONCEPTOS
                    ' Only these three totals are reset. Cap1 and Exento of 10, and the totals of
                    ' 17, 18, 10C, EX17 and EX18, are added to with += below without being reset
                    ' here.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0

                    Dim AcumEx As Double = 0
                    Dim hrsTmp As CLS_TIEMPoEXTRA
                    Dim tiempoExtraTmp As CLS_TIEMPoEXTRA_COLLECTION

                    ' Holds one merged record per week, keyed by the week number as text.
                    tiempoExtraTmp = New CLS_TIEMPoEXTRA_COLLECTION
                    Dim nExentos As Integer

                    'AGRUPA LAS SEMANAS, POR SI DOS INCIDENCIAS QUEDARON EN SEMANAS DISTINTAS
                    ' LA CLASE CLS_TIEMPOEXTRA_COLLACTIos CAPTURA ESTA SITUACION
                    For Each a As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                        ' Increments once per input record, not per distinct week. The count
                        ' reaches the helpers as Exentos.
                        nExentos = nExentos + 1 ' CUENTA SEMANAS
                        ' Each record is compared only with the week of the previous record
                        ' (Semana starts at 0), so merging relies on records of the same week
                        ' being adjacent.
                        If a.Semana <> Semana Then
                            hrsTmp = New CLS_TIEMPoEXTRA
                            hrsTmp.ClaveConcepto = a.Semana.ToString
                        Else
                            hrsTmp = tiempoExtraTmp.Item(a.Semana.ToString)
                        End If
                        hrsTmp.DescansoActuales += a.DescansoActuales
                        hrsTmp.DescansoAnteriores += a.DescansoAnteriores
                        hrsTmp.DescansoTotal += a.DescansoTotal

                        hrsTmp.FestivoActual += a.FestivoActual
                        hrsTmp.FestivoAnteriores += a.FestivoAnteriores
                        hrsTmp.FestivoTotal += a.FestivoTotal

                        hrsTmp.HorasExtraActuales += a.HorasExtraActuales
                        hrsTmp.HorasExtraAnteriores += a.HorasExtraAnteriores
                        hrsTmp.HorasExtraTotales += a.HorasExtraTotales

                        hrsTmp.HorasExtra_fijas += a.HorasExtra_fijas
                        ' A merged week counts as truncated if any of its records is truncated.
                        hrsTmp.IsSemanaTrunca = hrsTmp.IsSemanaTrunca Or a.IsSemanaTrunca

                        hrsTmp.ClavePeriodo = a.ClavePeriodo
                        hrsTmp.Semana = a.Semana

                        ' Only a newly created entry is added. Later records of the same week
                        ' update that same object in place.
                        If a.Semana <> Semana Then tiempoExtraTmp.Add(hrsTmp)
                        Semana = a.Semana
                    Next
                    ' Reset so the second loop's week comparison starts fresh.
                    Semana = 0
                    Dim Monto01 As Double
                    ' Daily base for the weekly exemption cap: UMA when concept 10 is flagged
                    ' Exento_UMA, otherwise the minimum wage.
                    Monto01 = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim MultExento As Integer
                    Dim MontoExento As Double
                    Dim Exentos As Double
                    For Each a As CLS_TIEMPoEXTRA In tiempoExtraTmp
                        ' The budget is recomputed for every week: 10 base days for a period
                        ' category starting with "Q", otherwise 5. Example: a base of 100 gives
                        ' 1000 or 500.
                        MultExento = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        MontoExento = Monto01 * MultExento 'paramentro dependiendo la semana

                        ' AcumEx restarts at 0 whenever this week differs from the last one
                        ' processed.
                        If a.Semana <> Semana Then
                            AcumEx = 0
                        End If
                        Exentos = nExentos
                        Dim nExentosAux As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                        ' Hours up to the threshold are dobles and the rest are triples. Example:
                        ' 12 actual hours with a threshold of 9 give 9 dobles and 3 triples; with
                        ' a threshold of 18, all 12 are dobles.
                        a.HorasExtraDobles += IIf(a.HorasExtraActuales >= nExentosAux, nExentosAux, a.HorasExtraActuales)
                        ' The split is stored for every week, but the amount posting below runs
                        ' only when the week is not truncated.
                        a.HorasExtraTriples += IIf(a.HorasExtraActuales >= nExentosAux, a.HorasExtraActuales - nExentosAux, 0)
                        ' primer quincena maximo 9, excepto en semanas truncas el limite de las 9 se hace acumulativo

                        If Not a.IsSemanaTrunca Then 'sin semanas truncas se calcula de inmediato
                            'SE LE AGREGO EL PARAMETRO EX-UMA
                            MontoHorasTDIS = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, a.HorasExtraDobles, 0, Exentos, AcumEx, .Item("10").Exento_UMA)
                            ' Cap1 accumulates hours across all weeks, while Total accumulates the
                            ' gross money from index 0.
                            .Item("10").Cap1 += a.HorasExtraDobles
                            .Item("10").Total += MontoHorasTDIS(0)
                            ' MontoHorasTDIS(1) doble excenta
                            ' MontoHorasTDIS(2) doble gravada
                            ' MontoHorasTDIS(3) doble para arrastrar

                            AcumEx += MontoHorasTDIS(3)
                            Dim tDobleExenta As Double
                            tDobleExenta = MontoHorasTDIS(1)

                            ' When the helper's exempt amount reaches the remaining budget,
                            ' exactly the budget is posted as exempt and the budget drops to 0.
                            ' Example: a budget of 500 and an exempt amount of 700 post 500.
                            ' Gravado absorbs the rest through the subtraction.
                            If tDobleExenta >= MontoExento Then 'si la exenta es mayor o igual al monto en UMA se calcula todo se manda directo al exento
                                .Item("EX10").Total += MontoExento
                                .Item("10").Exento += MontoExento
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                MontoExento = 0
                            Else 'si la exenta es menor al monto de UMA se manda parte exenta y parte gravada y se resta el monto para seguir calculando
                                ' Otherwise the full exempt part is posted, the taxed part goes to
                                ' PGR1, and the budget shrinks. Example: 500 minus 300 leaves 200
                                ' for festivos, descanso and fijas.
                                .Item("EX10").Total += MontoHorasTDIS(1)
                                .Item("PGR1").Total += MontoHorasTDIS(2)
                                .Item("10").Exento += MontoHorasTDIS(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                MontoExento -= MontoHorasTDIS(1)
                                MontoExento = IIf(MontoExento <= 0, 0, MontoExento)
                            End If
                            ' Triples are never exempt. Their whole amount is added to PGR1, and
                            ' Gravado equals the Total of 11.
                            MontoHorasTRIPLES = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, a.HorasExtraTriples)
                            .Item("11").Cap1 += a.HorasExtraTriples
                            .Item("11").Total += MontoHorasTRIPLES(0)
                            .Item("PGR1").Total += MontoHorasTRIPLES(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            ' Festivos share the same carry and remaining budget, which the dobles
                            ' have already reduced.
                            MontoFestivos = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, a.FestivoActual, 0, Exentos, AcumEx, .Item("17").Exento_UMA)
                            .Item("17").Cap1 += a.FestivoActual
                            .Item("17").Total += MontoFestivos(0) 'este es el total sin exento y el total de lo gravado
                            ' MontoFestivos(1) doble excenta  acumulado de la festiva
                            ' MontoFestivos(2) doble gravada
                            ' MontoFestivos(3) doble para arrastrar
                            AcumEx += MontoFestivos(3)
                            Dim FestivoExen As Double
                            FestivoExen = MontoFestivos(1)
                            ' Taken when the exempt amount covers the budget, or when budget
                            ' remains and the week has holiday hours with a non-zero 17 Total.
                            ' With budget left, the helper's full exempt amount is posted and the
                            ' budget is used up. With no budget, nothing becomes exempt and
                            ' Gravado is only recomputed.
                            If FestivoExen >= MontoExento Or (MontoExento > 0 And Not .Item("17").Total = 0 And a.FestivoActual > 0) Then 'si la exenta es mayor o igual al monto en UMA se calcula todo se manda directo al exento
                                If MontoExento > 0 Then
                                    .Item("EX17").Total += MontoFestivos(1)
                                    .Item("17").Exento += MontoFestivos(1)
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    MontoExento = 0
                                Else
                                    If Not .Item("17").Total = 0 And FestivoExen > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        MontoExento = 0
                                    End If
                                End If
                            ElseIf FestivoExen <> 0 Then 'si la exenta es menor al monto de UMA se manda parte exenta y parte gravada y se resta el monto para seguir calculando
                                ' Reached when budget remains but the first condition failed: the
                                ' exempt holiday amount is posted and subtracted from the budget,
                                ' which is floored at 0.
                                .Item("EX17").Total += FestivoExen
                                .Item("17").Exento += FestivoExen
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                MontoExento -= FestivoExen
                                MontoExento = IIf(MontoExento <= 0, 0, MontoExento)
                            ElseIf Not .Item("17").Total = 0 And FestivoExen > 0 Then
                                .Item("EX17").Total += 0
                                .Item("17").Exento += 0
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                MontoExento = 0

                            End If


                            ' Rest-day pay follows the same budget pattern.
                            MontoDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, a.DescansoActuales, 0, Exentos, AcumEx, .Item("18").Exento_UMA)
                            .Item("18").Cap1 += a.DescansoActuales
                            .Item("18").Total += MontoDescanso(0) 'este es el total sin exento y el total de lo gravado
                            AcumEx += MontoDescanso(3)
                            Dim DescansoEx As Double
                            DescansoEx = MontoDescanso(3)
                            ' This comparison uses the carry at index 3, while the partial branch
                            ' below posts index 1.
                            If DescansoEx >= MontoExento And MontoExento > 0 Then 'si la exenta es mayor o igual al monto en UMA se calcula todo se manda directo al exento
                                .Item("EX18").Total += MontoExento
                                .Item("18").Exento += MontoExento
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                MontoExento = 0
                            ElseIf DescansoEx > 0 And MontoExento > 0 And DescansoEx < MontoExento Then 'si la exenta es menor al monto de UMA se manda parte exenta y parte gravada y se resta el monto para seguir calculando
                                .Item("EX18").Total += MontoDescanso(1)
                                .Item("18").Exento += MontoDescanso(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                MontoExento -= MontoDescanso(1)
                                MontoExento = IIf(MontoExento <= 0, 0, MontoExento)
                            ElseIf Not .Item("18").Total = 0 And DescansoEx >= 0 Then
                                ' Any remaining case with a non-zero 18 Total adds nothing exempt,
                                ' refreshes Gravado and closes the week's budget.
                                .Item("EX18").Total += 0
                                .Item("18").Exento += 0
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                MontoExento = 0

                            End If

                            'calculo de horas fijas extras
                            MontoFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, a.HorasExtra_fijas, 0, Exentos, AcumEx, .Item("10C").Exento_UMA)
                            ' Fixed overtime is posted under 10C, but its exempt part accumulates
                            ' into EX10 together with the dobles. AcumEx grows by index 1 here,
                            ' not index 3.
                            .Item("10C").Cap1 += a.HorasExtra_fijas
                            .Item("10C").Total += MontoFijas(0)
                            AcumEx += MontoFijas(1)
                            Dim HrsFijasEx As Double
                            HrsFijasEx = MontoFijas(1)
                            If HrsFijasEx >= MontoExento And MontoExento > 0 Then 'si la exenta es mayor o igual al monto en UMA se calcula todo se manda directo al exento
                                .Item("EX10").Total += MontoExento
                                .Item("10C").Exento += MontoExento
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                MontoExento = 0
                            ElseIf HrsFijasEx > 0 And MontoExento > 0 And HrsFijasEx < MontoExento Then 'si la exenta es menor al monto de UMA se manda parte exenta y parte gravada y se resta el monto para seguir calculando
                                .Item("EX10").Total += MontoFijas(1)
                                .Item("10C").Exento += MontoFijas(1)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                MontoExento -= MontoDescanso(1)
                                MontoExento = IIf(MontoExento <= 0, 0, MontoExento)
                            ElseIf Not .Item("10C").Total = 0 And HrsFijasEx >= 0 Then
                                .Item("EX10").Total += 0
                                .Item("10C").Exento += 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                MontoExento = 0

                            End If

                            ' Semana advances only after a non-truncated week has been posted.
                            Semana = a.Semana
                        End If
                    Next
                    ' EXEN receives the full current totals of EX10, EX17 and EX18, including any
                    ' amounts these items held before this call.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Triple pay is three times the hourly rate (SueldoDiario / 8) per hour. Example: 400 / 8 =
    ''' 50, and 50 × 3 × 3 h = 450. The amount is placed in both index 0 and index 2 (fully taxed);
    ''' indexes 1 and 3 stay 0, and Horas of 0 or less return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        'calcula las horas extras triples
        Dim mTmp(3) As Double
        Try
            With mTRABAJADOR

                If Horas > 0 Then
                    mTmp(0) = (.SueldoDiario / 8) * 3 * Horas
                    mTmp(2) = mTmp(0)

                    mTmp(2) = mTmp(0)

                End If
            End With

            ' After an exception, the message is shown and the function falls through, returning
            ' Nothing.
            Return mTmp
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns total, exempt, taxed and carry at indexes 0 to 3 for double overtime, capped per
    ''' week at factorUMA × factorEx. Horas of 0 or less return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        'calcula las horas extras dobles
        'primeras nueve horas dobles como exentas 
        Dim mTmp(4) As Double
        Dim mExento As Double
        Try
            With mTRABAJADOR
                With mPERIODO

                    If Horas > 0 Then
                        '2.2.4.19 22022021
                        Dim factorUMA As Double
                        factorUMA = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The cap uses 10 base days for "Q" categories, otherwise 5. Example: a
                        ' base of 100 with a non-Q category gives 500.
                        Dim factorEx As Double = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)
                        mExento = factorUMA * factorEx
                        ' Double pay is hourly rate × 2 × hours. Example: SueldoDiario 400 for 9 h
                        ' gives 50 × 2 × 9 = 900.
                        mTmp(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas
                        ' At or below the minimum wage, the whole amount is exempt and the carry
                        ' equals it, while index 2 stays 0.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            'DOBLES
                            mTmp(1) = mTmp(0)
                            'para gravar
                            mTmp(3) = mTmp(0)
                        Else
                            'dobles 
                            If mTmp(0) / 2 <= mExento Then
                                ' Above the minimum wage, half of the gross is exempt while that
                                ' half fits the cap. Example: 900 / 2 = 450 ≤ 500, so exempt,
                                ' taxed and carry are each 450.
                                mTmp(1) = mTmp(0) / 2
                                mTmp(2) = mTmp(0) / 2
                                mTmp(3) = mTmp(0) / 2
                            Else
                                ' When half exceeds the cap, the exemption stops at the cap.
                                ' Example: gross 1200, half 600 > 500, so exempt 500, taxed 700,
                                ' carry 500.
                                mTmp(1) = mExento
                                mTmp(2) = mTmp(0) - mExento
                                mTmp(3) = mExento 'horas por gravar

                            End If

                        End If
                        'arrastra horas
                        If AcumEx + mTmp(3) > mExento Then 'siempre arroja gravado
                            ' Carry-over across the week: when earlier exempt amounts plus this
                            ' one exceed the cap, only the remainder is exempt, floored at 0.
                            ' Example: AcumEx 200 plus 450 against 500 leaves 300 exempt, and the
                            ' carry becomes 500.
                            mTmp(1) = mExento - AcumEx
                            If mTmp(1) < 0 Then mTmp(1) = 0
                            mTmp(3) = mExento


                        Else
                            ' Under the cap, the carry returned includes AcumEx. Example: 0 + 450
                            ' = 450.
                            mTmp(3) = AcumEx + mTmp(3)

                        End If


                    End If
                End With
            End With

            Return mTmp
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    'N95.10 09/08/2020
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        'calcula las horas extras fijas
        'primeras horas dobles como exentas 
        Dim mTmp(4) As Double
        ' Fixed overtime uses SueldoDiario / 7 as the hourly rate and a cap of 5 base days for
        ' every category. Unlike the dobles helper, it does no AcumEx carry-over step.
        Dim mExento As Double
        Try
            With mTRABAJADOR

                If Horas > 0 Then
                    '2.2.4.19 22022021
                    mExento = CDbl(IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5
                    ' Example: SueldoDiario 350 for 2 h gives 50 × 2 × 2 = 200. Half of that is
                    ' 100, which is within the cap, so 100 is exempt and 100 is taxed.
                    mTmp(0) = (.SueldoDiario / 7) * 2 * Horas
                    ' At or below the minimum wage, the whole amount is exempt and index 3 equals
                    ' the gross.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        'DOBLES
                        mTmp(1) = mTmp(0)
                        'para gravar
                        mTmp(3) = mTmp(0)
                    Else
                        'dobles 
                        If mTmp(0) / 2 <= mExento Then
                            mTmp(1) = mTmp(0) / 2
                            mTmp(2) = mTmp(0) / 2
                            mTmp(3) = mTmp(0) / 2
                        Else
                            ' Over the cap, exactly the cap is exempt and the rest is taxed.
                            mTmp(1) = mExento
                            mTmp(2) = mTmp(0) - mExento
                            mTmp(3) = mExento 'horas por gravar

                        End If

                    End If


                End If
            End With

            Return mTmp
        Catch ex As Exception
            ' On failure the function returns Nothing after the message.
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

#End Region


End Class
