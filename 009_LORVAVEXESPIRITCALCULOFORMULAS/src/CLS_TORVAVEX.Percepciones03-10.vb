Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_TORVAVEX
    Implements I_FORMULARIO


#Region "PERCEPCIONES"
#Region "GRAVADO"

    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try


            With mCONCEPTOS

                ' The first nonzero of Cap1, Cap2, Cap3 wins and the others are ignored; if all
                ' are zero, Total keeps its current value.
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                ' Every perception here adds its Total into PGR1 and is fully taxable: Exento is
                ' 0, so Gravado equals Total.
                .Item("PGR1").Total += .Item("03").Total()
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With


        Catch EX As Exception
            ' The error is shown and swallowed; the function never sets a return value, so it
            ' returns Nothing whether or not it failed, and PGR1 may already include this concept.
            MessageBox.Show("p_03_COMISIONES_() : " & EX.Message)
        End Try


    End Function


    'Cuartos extras
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS

                If .Item("04").Capturado = True Then

                    If .Item("04").Cap1 <> 0 Then
                        ' Cap1 is a count priced at gPARAMS02.CuartosExtras, and Cap2 is added as
                        ' a plain amount; e.g. 2 × 150 + 50 = 350.
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                    .Item("04").Total += .Item("04").Cap2

                End If

                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento

            End With

        Catch EX As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & EX.Message)
        End Try

    End Function

    'DESPENSA.
    Public Function p_04A_DESPENSA_CONTRATO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS


                If .Item("04A").Capturado = True Then

                    .Item("04A").Total = .Item("04A").Cap1

                End If

                .Item("PGR1").Total += .Item("04A").Total
                .Item("04A").Exento = 0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento

            End With

        Catch EX As Exception
            MessageBox.Show("p_04A_DESPENSA_CONTRATO : " & EX.Message)
        End Try

    End Function

    'días pendientes
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                Dim DiasPendtxEmb As Double

                ' Both totals are cleared first so a rerun never keeps old days.
                ' P_05B_DEVOLUCION_DIAS later adds to DPEND, so this method must run before it or
                ' those returned days are wiped.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                ' Captured days take priority over the date-based count below.
                If .Item("DPEND").Capturado = True Then
                    DiasPendtxEmb = .Item("DPEND").Cap1
                    .Item("DPEND").Total = DiasPendtxEmb
                    .Item("05").Cap1 = DiasPendtxEmb
                    ' Days times daily wage; e.g. 3 days at 250 gives 750.
                    .Item("05").Total = DiasPendtxEmb * mTRABAJADOR.SueldoDiario
                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") AndAlso (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                    ' With no captured days, a worker who had no pay in the previous period and
                    ' whose last movement (A or R) fell inside it gets the days from that movement
                    ' to the start of this period; e.g. a movement on the 10th and a period
                    ' starting on the 17th gives 7 days.
                    DiasPendtxEmb = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                    .Item("DPEND").Total = DiasPendtxEmb
                    .Item("05").Cap1 = DiasPendtxEmb
                    .Item("05").Total = DiasPendtxEmb * mTRABAJADOR.SueldoDiario
                End If

                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento()


            End With

        Catch EX As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & EX.Message)
        End Try

    End Function

    Public Function P_05A_DESC_FESTIVO_VAC(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("05A").Capturado = True Then

                    .Item("05A").Total = .Item("05A").Cap1
                End If

                .Item("PGR1").Total += .Item("05A").Total()
                .Item("05A").Exento = 0
                .Item("05A").Gravado = .Item("05A").Total - .Item("05A").Exento

            End With
        Catch EX As Exception
            MessageBox.Show("P_05A_DESC_FESTIVO_VAC : " & EX.Message)
        End Try


    End Function

    Public Function P_05B_DEVOLUCION_DIAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("05B").Capturado = True Then
                    '180113 No multiplicar el concepto Devolución de días la primera vez que se trabaja en la misma semana
                    If .Item("05B").Cap1 <> 0 Then
                        ' e.g. 2 days at a daily wage of 300 gives 600.
                        .Item("05B").Total = mTRABAJADOR.SueldoDiario * .Item("05B").Cap1
                        ' Returned days are also counted in DPEND, which p_05_DiasPendientes
                        ' resets to zero, so that method has to run first.
                        .Item("DPEND").Total += .Item("05B").Cap1
                    Else
                        .Item("05B").Total = 0
                    End If
                End If

                .Item("PGR1").Total += .Item("05B").Total()
                .Item("05B").Exento = 0
                .Item("05B").Gravado = .Item("05B").Total - .Item("05B").Exento

            End With
        Catch EX As Exception
            MessageBox.Show("P_05B_DEVOLUCION_DIAS : " & EX.Message)
        End Try


    End Function
    'DESTAJOS.
    Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS

                ' Same precedence as commissions: the first nonzero of Cap1, Cap2, Cap3 becomes
                ' Total.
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

        Catch EX As Exception
            MessageBox.Show("p_06_DESTAJOS_() : " & EX.Message)
        End Try

    End Function

    'NIVELACION DE PUESTO.
    Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS

                If .Item("07").Capturado = True Then
                    ' Cap1 days at the daily wage plus Cap2 as an amount; e.g. 2 × 300 + 100 =
                    ' 700.
                    .Item("07").Total = .Item("07").Cap1 * mTRABAJADOR.SueldoDiario + .Item("07").Cap2
                End If

                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento

            End With

        Catch EX As Exception
            MessageBox.Show("p_07_NivelacionPuesto_() : " & EX.Message)
        End Try


    End Function

    'DESCUENTO DE DESPENSA
    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS

                If .Item("08").Capturado = True Then
                    ' Cap1 is priced at twice the daily wage; e.g. 1 × (300 × 2) + 0 = 600.
                    .Item("08").Total = .Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2) + .Item("08").Cap2
                End If

                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento

            End With

        Catch EX As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & EX.Message)
        End Try


    End Function

    'HORAS NO TRABAJADAS 
    Public Function p_09_HorasNoTrabajadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS

                If .Item("09").Capturado Then
                    If .Item("09").Cap1 <> 0 Then
                        ' The result is negative, so it lowers PGR1; the hourly rate is the daily
                        ' wage over 8, e.g. 3 hours at a daily wage of 400 gives -150.
                        .Item("09").Total = mTRABAJADOR.SueldoDiario / 8 * .Item("09").Cap1 * -1
                    Else
                        ' A captured zero clears the total instead of keeping an earlier value.
                        .Item("09").Total = 0
                    End If
                End If


                .Item("PGR1").Total += .Item("09").Total()
                .Item("09").Exento = 0
                .Item("09").Gravado = .Item("09").Total - .Item("09").Exento()

            End With

        Catch EX As Exception
            MessageBox.Show("p_09_HorasNoTrabajadas : " & EX.Message)
        End Try


    End Function

    'Conceptos 10, 10E, 11 Y 12:  Horas Extras
    '*****CAMBIO 14Octubre2015     Conceptos 10, 10E, 11 y se engloban en uno solo
    '*****CAMBIO 14Octubre2015     Quitar Conceptos 12 (horas extraordinarias), Criterio Fiscal
    '*****CAMBIO 30MAY2022     Implementar Conceptos 10C (horas extras fijas)
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object

        ' With no time records nothing runs, and concepts 10, EX10 and 11 keep whatever totals
        ' they had.
        If Not mCONCEPTOSHrs Is Nothing Then

            Try

                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                With CONCEPTOS


                    Dim x As CLS_TIEMPoEXTRA

                    '*****CAMBIO 30MAY2022  Inicializar conceptos
                    CONCEPTOS.Item("10").Total = 0
                    ' Together with concept 10 above, EX10 and 11 start at zero because the week
                    ' loop only adds to them.
                    CONCEPTOS.Item("EX10").Total = 0
                    CONCEPTOS.Item("11").Total = 0

                    Dim Semanaanterior As Integer
                    '*****CAMBIO 30MAY2022  Acumular las horas extras por semana para mandarlas al método correspondiente
                    Dim Semana_Ant_10 As Double
                    Dim Extra As Double
                    Dim Limite_Dobles As Integer
                    Dim Horas_Extras_Totales As Double
                    Dim Resultado_Horas_Extras() As Double
                    Dim Resultado_Horas_Dobles() As Double
                    Dim Resultado_Horas_Descanso() As Double
                    Dim Resultado_Horas_Festivo() As Double
                    Dim Resultado_Horas_Fijas() As Double
                    Dim contador As Integer

                    'Consolidar conceptos en collection principal
                    '*****CAMBIO 30MAY2022  Cambiar nombre a la variable principal
                    Dim UMA_DIARIO_P As Double
                    Semana_Ant_10 = 0

                    '*****CAMBIO 30MAY2022  Nuevo objeto que venia desde el filtro en caso de que viniera y la semana traerá todos los registros
                    Dim mCONCEPTOSHrs_Consolidados As New CLS_TIEMPoEXTRA_COLLECTION
                    Dim x_Consolidado As CLS_TIEMPoEXTRA
                    contador = 0

                    '*****CAMBIO 30MAY2022  Ciclo que parte de mCONCEPTOSHrs del parametro de entrada
                    'y los consolida en un nuevo objeto mCONCEPTOSHrs_Consolidados antes de iniciar evaluación
                    For Each x In mCONCEPTOSHrs

                        contador += 1

                        ' A record only merges into the previous one when its week equals the last
                        ' record's week, so records of one week must arrive next to each other.
                        If x.Semana <> Semanaanterior Then
                            x_Consolidado = New CLS_TIEMPoEXTRA
                            x_Consolidado.ClaveConcepto = x.Semana.ToString
                        Else
                            x_Consolidado = mCONCEPTOSHrs_Consolidados.Item(x.Semana.ToString)
                        End If

                        x_Consolidado.DescansoActuales += x.DescansoActuales
                        x_Consolidado.DescansoAnteriores += x.DescansoAnteriores
                        x_Consolidado.DescansoTotal += x.DescansoTotal
                        x_Consolidado.FestivoActual += x.FestivoActual
                        x_Consolidado.FestivoAnteriores += x.FestivoAnteriores
                        x_Consolidado.FestivoTotal += x.FestivoTotal
                        x_Consolidado.HorasExtraActuales += x.HorasExtraActuales
                        x_Consolidado.HorasExtraAnteriores += x.HorasExtraAnteriores
                        x_Consolidado.HorasExtraTotales += x.HorasExtraTotales
                        x_Consolidado.HorasExtra_fijas += x.HorasExtra_fijas
                        x_Consolidado.ClavePeriodo = x.ClavePeriodo
                        x_Consolidado.Semana = x.Semana
                        x_Consolidado.IsSemanaTrunca = x_Consolidado.IsSemanaTrunca Or x.IsSemanaTrunca

                        '*****CAMBIO 30MAY2022  Insertar los registros consolidados 
                        'Los conceptos se trabajan dentro de la colección 'mCONCEPTOS' 
                        'Los ACUMULA LUEGO DEL CICLO POR SEMANA Y DEFINE QUE RUTINA LLAMAR Y LOS EXCLUYE EN Exento o Gravado
                        If x.Semana <> Semanaanterior Then mCONCEPTOSHrs_Consolidados.Add(x_Consolidado)
                        Semanaanterior = x.Semana
                    Next

                    Semanaanterior = 0

                    '*****CAMBIO 30MAY2022  Calcular el valor minimo dependiendo si está exento
                    UMA_DIARIO_P = IIf(CONCEPTOS.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Each consolidated week is priced on its own: the exempt cap, the
                    ' double/triple split and Semana_Ant_10 start over when the week number
                    ' changes.
                    For Each x In mCONCEPTOSHrs_Consolidados

                        '*****CAMBIO 30MAY2022  Calcular las horas dobles y triples que se van acumulando
                        Horas_Extras_Totales = UMA_DIARIO_P * 5

                        If x.Semana <> Semanaanterior Then Semana_Ant_10 = 0

                        Extra = contador
                        Limite_Dobles = 9

                        ' The first 9 hours of the week are paid double and the rest triple; e.g.
                        ' 12 hours gives 9 double and 3 triple, 6 hours gives 6 double and 0
                        ' triple.
                        x.HorasExtraDobles += IIf(x.HorasExtraActuales >= Limite_Dobles, Limite_Dobles, x.HorasExtraActuales)
                        x.HorasExtraTriples += IIf(x.HorasExtraActuales >= Limite_Dobles, x.HorasExtraActuales - Limite_Dobles, 0)

                        If Not (x.IsSemanaTrunca) Then

                            'Calcular las horas extras dobles
                            'Sub Calcular horas extras, criterios mismo metodo pero ya no quieren que se tome en cuenta la propiedad
                            'de Exento o Gravado, antes era 1 por 1
                            Resultado_Horas_Extras = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, x.HorasExtraDobles, 0, Extra, Semana_Ant_10, CONCEPTOS.Item("10").Exento_UMA)
                            CONCEPTOS.Item("10").Cap1 += x.HorasExtraDobles
                            '*****CAMBIO 30MAY2022  Reemplazar variable de TOTAL_10 por concepto 10
                            CONCEPTOS.Item("10").Total += Resultado_Horas_Extras(0)
                            Semana_Ant_10 += Resultado_Horas_Extras(3)
                            Dim Aux_Horas_Extras As Double = Resultado_Horas_Extras(1)

                            ' When the exempt part of this week's double hours reaches the
                            ' remaining cap, only the cap is exempt and nothing is left for
                            ' festivo, descanso or fixed hours that week.
                            If Aux_Horas_Extras >= Horas_Extras_Totales Then
                                '*****CAMBIO 30MAY2022  Reemplazar variable de TOTAL_10 por concepto 10
                                '                       y reemplazar variable de TOTAL_EX_10 por concepto EX10
                                CONCEPTOS.Item("EX10").Total += Horas_Extras_Totales
                                CONCEPTOS.Item("10").Exento += Horas_Extras_Totales
                                CONCEPTOS.Item("10").Gravado = CONCEPTOS.Item("10").Total - CONCEPTOS.Item("10").Exento
                                Horas_Extras_Totales = 0
                            ElseIf CONCEPTOS.Item("10").Total > 0 Then
                                '-     10Marzo2016 En el txt agregue el Concepto 10E
                                '                  y lo envio a gravado
                                '*****CAMBIO 30MAY2022  Reemplazar variable de TOTAL_10 por concepto 10
                                '                       y reemplazar variable de TOTAL_EX_10 por concepto EX10
                                CONCEPTOS.Item("EX10").Total += Resultado_Horas_Extras(1)
                                ' Below the cap the whole exempt part is taken and the cap shrinks
                                ' by it, never below zero.
                                CONCEPTOS.Item("10").Exento += Resultado_Horas_Extras(1)
                                CONCEPTOS.Item("10").Gravado = CONCEPTOS.Item("10").Total - CONCEPTOS.Item("10").Exento
                                Horas_Extras_Totales -= Resultado_Horas_Extras(1)
                                Horas_Extras_Totales = IIf(Horas_Extras_Totales <= 0, 0, Horas_Extras_Totales)
                            End If
                            '************** HORAS EXTRA DOBLES Excluidas

                            'Calcular las horas extras triples
                            'Sub Calcular horas extras, criterios no afectan en este metodo
                            '*****CAMBIO 30MAY2022  Reemplazar variable de TOTAL_11 por concepto 11
                            Resultado_Horas_Dobles = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, x.HorasExtraTriples)
                            ' Triple hours are wholly taxable: Exento is forced to 0 and the
                            ' amount goes straight into gross pay through index 2.
                            CONCEPTOS.Item("11").Cap1 += x.HorasExtraTriples
                            CONCEPTOS.Item("11").Total += Resultado_Horas_Dobles(0)
                            CONCEPTOS.Item("PGR1").Total += Resultado_Horas_Dobles(2)
                            CONCEPTOS.Item("11").Exento = 0
                            CONCEPTOS.Item("11").Gravado = CONCEPTOS.Item("11").Total - CONCEPTOS.Item("11").Exento
                            '************** HORAS EXTRA TRIPLES Excluidas

                            'Optimizada la formula para que las aplique en el mismo metodo p_10
                            'Sub Calcular Festivo, se manda llamar la funcion con el minimo exento
                            '*****CAMBIO 30MAY2022  Agregar Variable Extra que tuvo horas extras triples
                            Resultado_Horas_Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, x.FestivoActual, 0, Extra, Semana_Ant_10, CONCEPTOS.Item("17").Exento_UMA)
                            CONCEPTOS.Item("17").Cap1 += x.FestivoActual
                            CONCEPTOS.Item("17").Total += Resultado_Horas_Festivo(0)
                            Semana_Ant_10 += Resultado_Horas_Festivo(3)
                            Aux_Horas_Extras = Resultado_Horas_Festivo(1)

                            ' Festivo uses concept 17's own Exento_UMA flag but the same weekly
                            ' cap left after double hours; its exempt share goes to EX17.
                            If Aux_Horas_Extras >= Horas_Extras_Totales And Horas_Extras_Totales > 0 Then
                                '*****CAMBIO 30MAY2022  Reemplazar variable de TOTAL_17 por concepto 17
                                CONCEPTOS.Item("EX17").Total += Horas_Extras_Totales
                                CONCEPTOS.Item("17").Exento += Horas_Extras_Totales
                                CONCEPTOS.Item("17").Gravado = CONCEPTOS.Item("17").Total - CONCEPTOS.Item("17").Exento
                                Horas_Extras_Totales = 0
                            ElseIf Aux_Horas_Extras > 0 And Horas_Extras_Totales > 0 And Aux_Horas_Extras < Horas_Extras_Totales Then
                                '*****CAMBIO 30MAY2022  Reemplazar variable de TOTAL_17 por concepto 17
                                CONCEPTOS.Item("EX17").Total += Resultado_Horas_Festivo(1)
                                CONCEPTOS.Item("17").Exento += Resultado_Horas_Festivo(1)
                                CONCEPTOS.Item("17").Gravado = CONCEPTOS.Item("17").Total - CONCEPTOS.Item("17").Exento
                                Horas_Extras_Totales -= Resultado_Horas_Festivo(1)
                                Horas_Extras_Totales = IIf(Horas_Extras_Totales <= 0, 0, Horas_Extras_Totales)
                            ElseIf Not (CONCEPTOS.Item("17").Total = 0) And Aux_Horas_Extras > 0 Then
                                CONCEPTOS.Item("EX17").Total += 0
                                CONCEPTOS.Item("17").Exento += 0
                                ' Adding 0 only recalculates Gravado and closes the cap, so
                                ' festivo pay beyond the cap stays taxable.
                                CONCEPTOS.Item("17").Gravado = CONCEPTOS.Item("17").Total - CONCEPTOS.Item("17").Exento
                                Horas_Extras_Totales = 0
                            End If

                            'Calcular las horas extras descanso
                            'Sub Calcular Descanso, se manda llamar la funcion con el minimo exento
                            '*****CAMBIO 30MAY2022  Agregar Variable Extra que tuvo horas extras triples
                            Resultado_Horas_Descanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, x.DescansoActuales, 0, Extra, Semana_Ant_10, CONCEPTOS.Item("18").Exento_UMA)
                            CONCEPTOS.Item("18").Cap1 += x.DescansoActuales
                            CONCEPTOS.Item("18").Total += Resultado_Horas_Descanso(0)
                            Semana_Ant_10 += Resultado_Horas_Descanso(3)
                            Aux_Horas_Extras = Resultado_Horas_Descanso(1)

                            ' Descanso follows the festivo rules with concepts 18 and EX18,
                            ' drawing on whatever cap festivo left.
                            If Aux_Horas_Extras >= Horas_Extras_Totales And Horas_Extras_Totales > 0 Then
                                '*****CAMBIO 30MAY2022  Reemplazar variable de TOTAL_17 por concepto 18
                                CONCEPTOS.Item("EX18").Total += Horas_Extras_Totales
                                CONCEPTOS.Item("18").Exento += Horas_Extras_Totales
                                CONCEPTOS.Item("18").Gravado = CONCEPTOS.Item("18").Total - CONCEPTOS.Item("18").Exento
                                Horas_Extras_Totales = 0
                            ElseIf Aux_Horas_Extras > 0 And Horas_Extras_Totales > 0 And Aux_Horas_Extras < Horas_Extras_Totales Then
                                '*****CAMBIO 30MAY2022  Reemplazar variable de TOTAL_17 por concepto 18
                                CONCEPTOS.Item("EX18").Total += Resultado_Horas_Descanso(1)
                                CONCEPTOS.Item("18").Exento += Resultado_Horas_Descanso(1)
                                CONCEPTOS.Item("18").Gravado = CONCEPTOS.Item("18").Total - CONCEPTOS.Item("18").Exento
                                Horas_Extras_Totales -= Resultado_Horas_Descanso(1)
                                Horas_Extras_Totales = IIf(Horas_Extras_Totales <= 0, 0, Horas_Extras_Totales)
                            ElseIf Not (CONCEPTOS.Item("18").Total = 0) And Aux_Horas_Extras >= 0 Then
                                '*****CAMBIO 30MAY2022  Agregar mismo comportamiento que los otros cálculos
                                CONCEPTOS.Item("EX18").Total += 0
                                CONCEPTOS.Item("18").Exento += 0
                                CONCEPTOS.Item("18").Gravado = CONCEPTOS.Item("18").Total - CONCEPTOS.Item("18").Exento
                                Horas_Extras_Totales = 0
                            End If
                            'Calcular las horas extras fijas
                            'Sub Calcular horas extras, criterios mismo metodo pero ya no quieren que se tome en cuenta la propiedad
                            'de Exento o Gravado, antes era 1 por 1
                            '*****CAMBIO 30MAY2022  Agregar un nuevo bloque para horas extras fijas
                            'no se acumulan con las otras porque ya llevan su tabulador individual
                            '                       y reemplazar variable de TOTAL_10 por concepto 10
                            Resultado_Horas_Fijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, x.HorasExtra_fijas, 0, Extra, Semana_Ant_10, CONCEPTOS.Item("10C").Exento_UMA)
                            ' Fixed overtime has its own rate table, so its hours are not split
                            ' into double and triple; its exempt share is still booked under EX10.
                            CONCEPTOS.Item("10C").Cap1 += x.HorasExtra_fijas
                            CONCEPTOS.Item("10C").Total += Resultado_Horas_Fijas(0)
                            Semana_Ant_10 += Resultado_Horas_Fijas(1)
                            Aux_Horas_Extras = Resultado_Horas_Fijas(1)

                            If Aux_Horas_Extras >= Horas_Extras_Totales And Horas_Extras_Totales > 0 Then
                                '*****CAMBIO 30MAY2022  Reemplazar variable de TOTAL_10 por concepto 10
                                '                       y reemplazar variable de TOTAL_EX_10 por concepto EX10
                                CONCEPTOS.Item("EX10").Total += Horas_Extras_Totales
                                CONCEPTOS.Item("10C").Exento += Horas_Extras_Totales
                                CONCEPTOS.Item("10C").Gravado = CONCEPTOS.Item("10C").Total - CONCEPTOS.Item("10C").Exento
                                Horas_Extras_Totales = 0
                            ElseIf Aux_Horas_Extras > 0 And Horas_Extras_Totales > 0 And Aux_Horas_Extras < Horas_Extras_Totales Then
                                '*****CAMBIO 30MAY2022  Reemplazar variable de TOTAL_10 por concepto 10
                                '                       y reemplazar variable de TOTAL_EX_10 por concepto EX10
                                '-     10Marzo2016 En el txt agregue el Concepto 10E
                                '                  y lo envio a gravado
                                CONCEPTOS.Item("EX10").Total += Resultado_Horas_Fijas(1)
                                CONCEPTOS.Item("10C").Exento += Resultado_Horas_Fijas(1)
                                CONCEPTOS.Item("10C").Gravado = CONCEPTOS.Item("10C").Total - CONCEPTOS.Item("10C").Exento
                                Horas_Extras_Totales -= Resultado_Horas_Fijas(1)
                                Horas_Extras_Totales = IIf(Horas_Extras_Totales <= 0, 0, Horas_Extras_Totales)
                            ElseIf Not (CONCEPTOS.Item("10C").Total = 0) And Aux_Horas_Extras > 0 Then
                                CONCEPTOS.Item("EX10").Total += 0
                                CONCEPTOS.Item("10C").Exento += 0
                                CONCEPTOS.Item("10C").Gravado = CONCEPTOS.Item("10C").Total - CONCEPTOS.Item("10C").Exento
                                Horas_Extras_Totales = 0
                            End If
                            Semanaanterior = x.Semana

                        End If
                    Next

                    '*****CAMBIO 30MAY2022  Asignar concepto para efecto de reporte
                    CONCEPTOS.Item("EXEN").Total += CONCEPTOS.Item("EX10").Total
                    CONCEPTOS.Item("EXEN").Total += CONCEPTOS.Item("EX17").Total
                    CONCEPTOS.Item("EXEN").Total += CONCEPTOS.Item("EX18").Total

                End With

            Catch EX As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & EX.Message)
                Throw
            End Try

        End If

    End Function
#Region "HORAS EXTRA"

    ''' <summary>
    ''' Triple overtime: the hourly rate is the daily wage over 8, times 3; e.g. a daily wage of 400
    ''' and 2 hours gives 50 × 3 × 2 = 300. Index 2 repeats the amount for gross pay; indices 1 and
    ''' 3 stay 0, so there is no exempt part. After an exception it returns Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim X As CLS_TRABAJADORc
        Dim Resultado_Horas_Extras(3) As Double

        Try
            X = mTRABAJADOR

            ' Zero or negative hours return all zeros.
            If Horas > 0 Then
                Resultado_Horas_Extras(0) = X.SueldoDiario / 8 * 3 * Horas
                Resultado_Horas_Extras(2) = Resultado_Horas_Extras(0)
            End If

            Return Resultado_Horas_Extras

        Catch EX As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & EX.Message)
        End Try

    End Function

#End Region

#End Region
#End Region


End Class
