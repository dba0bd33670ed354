Option Explicit On
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT



Partial Public Class CLS_CRYSTAL_VTA_CV
    Implements I_FORMULARIO

#Region "Nomina Normal"

#Region "P e r c e p c i o n e s "

    ''' <summary>
    ''' Precedence is fixed: a captured day count (DPEND) wins, then a captured amount (05), and
    ''' the automatic calculation runs only for a normal run ("N"). All pending-days pay is
    ''' taxable.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String) As Object
        Try
            With mCONCEPTOS
                '02.-INICIALIZA LOS TOTALES DEL CONCEPTO
                .Item("DPEND").Total = 0
                ' Both totals start at zero, so any path that sets nothing leaves no pending
                ' pay for this run.
                .Item("05").Total = 0

                '03.- PRIMERA SITUACION (SE CAPTURA EL NUMERO DE DIAS O EL DIA PENDIENTES)
                If .Item("DPEND").Capturado Then
                    ' A captured count of zero leaves both totals at zero. It does not fall
                    ' through to the captured-amount or automatic branches.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        ' Pay is days times the daily wage. For example, 3 days at 250.00
                        ' gives 750.00.
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If


                    '03.- TERCERA SITUACION (SE CAPTURA EL MONTO DIAS PENDIENTES)
                ElseIf .Item("05").Capturado Then
                    ' Here Cap1 of 05 is an amount, not days, so it is used as the total
                    ' without multiplying by the wage.
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If


                    '04.- NOMINA NORMAL (SE ANALIZA LA FECHA DEL ULTIMO MOVIMIENTO DEL TRABAJADOR)     
                ElseIf Operacion.Trim = "N" Then
                    ' Applies only when the worker had no perceptions in the previous period
                    ' and the last movement was "A" or "R". The movement date must also fall
                    ' inside the previous period's dates.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DayOfYear in DateDiff counts whole calendar days between the
                            ' dates. A movement on the 10th with the period starting on the
                            ' 15th gives 5 days.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            'SI LA FECHA DIA INICIAL ES IGUAL A LA FECHA INICIAL EL TOTAL DE DIAS PENDIENTES DEBE SER CERO
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                            ' Cap1 of 05 keeps the day count so the concept carries both the
                            ' days and the amount.
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                        '03.- AFINAR EL CALCULO PARA EL CASO DE SER UN TRABAJADOR DE NUEVO INGRESO SIN PERCEPCIONES EN EL PERIODO ANTERIOR
                        If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' Same count as the movement case, but from the hire date. It runs
                            ' only when no last movement is recorded.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                            'SI LA FECHA DIA INICIAL ES IGUAL A LA FECHA INICIAL EL TOTAL DE DIAS PENDIENTES DEBE SER CERO
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If


                '06.- MANEJO DEL EXENTO DEL CONCEPTO 
                .Item("05").Exento = 0
                ' Pending-days pay is never exempt, so the taxable part always equals the
                ' total.
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With
        Catch ex As Exception
            ' Errors are only shown and swallowed. The function then returns Nothing and any
            ' totals already set stay as they are.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The reimbursement is always fully exempt. Total is not reset here, so when nothing was
    ''' captured, whatever Total already holds is kept and made exempt.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                '01.- SI SE CAPTURO EL MONTO DEL CONCEPTO
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If

                ' 02.- MANEJO DEL EXENTO DEL CONCEPTO 
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds the total to the PGR1 running taxable sum. Neither this total nor PGR1 is reset
    ''' here, so running it twice in one calculation counts it twice.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                '01.- SI SE CAPTURO EL MONTO DEL CONCEPTO
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                '02.- CONCEPTOS TOTAL GRAVADO
                .Item("PGR1").Total += .Item("07").Total
                ' 03.- MANEJO DEL EXENTO DEL CONCEPTO 
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as concept 07: a captured amount, fully taxable, and added to PGR1.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                '01.- SI SE CAPTURO EL MONTO DEL CONCEPTO
                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                '02.- CONCEPTOS TOTAL GRAVADO
                .Item("PGR1").Total += .Item("08").Total
                ' 03.- MANEJO DEL EXENTO DEL CONCEPTO 
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays the gap between 16 days of minimum wage (or UMA) and the salary in concept 31. It
    ''' applies to active workers with CategoriaFactor "S" when no amount was captured.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                '01.- INICIALIZA EL TOTAL DEL CONCEPTO
                .Item("08A").Total = 0
                ' Called on every run, including when the amount was captured.
                mTRABAJADOR.LoadKardexBasico()

                '02.- SI SE CAPTURO EL MONTO DEL CONCEPTO
                If .Item("08A").Capturado Then
                    ' A captured amount replaces the automatic calculation, including a
                    ' captured zero.
                    .Item("08A").Total = .Item("08A").Cap1
                ElseIf mTRABAJADOR.Activo And mTRABAJADOR.CategoriaFactor = "S" Then
                    ' The floor is 16 days of the daily base, e.g. 200.00 × 16 = 3,200.00.
                    ' Concept 31 must already be totalled for this run. With 31 at 2,800.00
                    ' the result is 400.00. If 31 is at or above the floor no compensation
                    ' is paid.
                    Dim SalarioMinimoDF As Double = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16

                    ' NO EXISTE SUELDO
                    If .Item("31").Total <> 0 And .Item("31").Total < SalarioMinimoDF Then
                        'SI TIENE SUELDO, AL SALARIO MINIMO RESTAR EL SUELDO PERCIBIDO PARA OBTENER EL SUBSIDIO.
                        .Item("08A").Total = SalarioMinimoDF - .Item("31").Total
                    End If
                End If

                '02.- CONCEPTOS TOTAL GRAVADO
                .Item("PGR2").Total += .Item("08A").Total
                ' 03.- MANEJO DEL EXENTO DEL CONCEPTO 
                .Item("08A").Exento = 0
                ' Fully taxable, and summed into PGR2 rather than PGR1.
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overtime rows are grouped by Semana. Each week's hours are split into double and triple
    ''' hours, and holiday (17), rest-day (18) and fixed-hour (10C) pay are priced. Each week
    ''' shares one exempt cap. Only 10, EX10 and 11 totals are reset here; 17, 18, 10C, EX17,
    ''' EX18, EXEN and all Cap1 values keep adding to what they hold. When mCONCEPTOSHrs is
    ''' Nothing, nothing changes.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        'mCONCEPTOSHrs = NOMINA DE HORAS EXTRAS
        'mCONCEPTOS = DE LOS CONCEPTOS DE CATCALOGOS (NOMINA NORMAL, #NO ORDINARIAS...)
        If Not (mCONCEPTOSHrs Is Nothing) Then
            Try
                With mPERIODO
                    With mCONCEPTOS
                        Dim sCategoria As CLS_TIEMPoEXTRA
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0

                        '02.- LIMPIA EL MONTO EXENTO ACUMULADO
                        Dim AcumEx As Double = 0

                        Dim CatalogoHrs As New CLS_TIEMPoEXTRA_COLLECTION
                        Dim CategoriaIni As Integer = 0
                        Dim nExentos As Integer = 0
                        ' Rows are merged only while consecutive rows share a Semana, so input
                        ' must arrive ordered by week. CategoriaIni starts at 0, so a first
                        ' row with Semana 0 takes the lookup branch instead of creating a new
                        ' entry.
                        For Each categoria As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                            ' nExentos counts every input row, not every week. It is passed as
                            ' nDomingo, which the shown helpers do not use.
                            nExentos += 1
                            'SE VAN ACUMULANDO TODAS LAS CATEGORIAS(np PRECIO CONSTANTE, N HORAS CON PRECIO CONSTANTE)
                            If categoria.Semana <> CategoriaIni Then
                                sCategoria = New CLS_TIEMPoEXTRA
                                sCategoria.ClaveConcepto = categoria.Semana.ToString
                            Else
                                sCategoria = CatalogoHrs(categoria.Semana.ToString)
                            End If
                            'SE VAN ACUMULANDO POR CONCEPTO CADA UNO DE LOS RENGLONES DE ACUERDO A LAS HORAS EXTRAS
                            With sCategoria
                                .DescansoActuales += categoria.DescansoActuales
                                .DescansoAnteriores += categoria.DescansoAnteriores
                                .DescansoTotal += categoria.DescansoTotal
                                .FestivoActual += categoria.FestivoActual
                                .FestivoAnteriores += categoria.FestivoAnteriores
                                .FestivoTotal += categoria.FestivoTotal
                                .HorasExtraActuales += categoria.HorasExtraActuales
                                .HorasExtraAnteriores += categoria.HorasExtraAnteriores
                                .HorasExtraTotales += categoria.HorasExtraTotales
                                .HorasExtra_fijas += categoria.HorasExtra_fijas
                                .IsSemanaTrunca = .IsSemanaTrunca Or categoria.IsSemanaTrunca

                                .ClavePeriodo = categoria.ClavePeriodo
                                .Semana = categoria.Semana
                            End With
                            'COLLECTION DEL CONCEPTO.
                            If categoria.Semana <> CategoriaIni Then CatalogoHrs.Add(sCategoria)
                            CategoriaIni = categoria.Semana
                        Next

                        '01.- INICILIZA DOMINGO Y DESCANSO(ON/OFF)
                        CategoriaIni = 0
                        '03.- CONSULTA SI VIENE EXENTO POR UMA
                        Dim SalarioMInimoDF As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        'CONSULTAS DE DENTRO DEL COLLECTION.
                        For Each categoria As CLS_TIEMPoEXTRA In CatalogoHrs
                            ' The week cap is 10 daily bases for periods whose Categoria
                            ' starts with "Q", otherwise 5. ExentoPuro is declared inside the
                            ' loop, so each grouped week starts with a full cap. For example,
                            ' 200.00 × 5 = 1,000.00.
                            Dim UMA As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            Dim ExentoPuro As Double = SalarioMInimoDF * UMA 'SE NECESITA PARA IMPRIMIR EN LA PLANTILLA.
                            Dim DobleTriple01 As Double
                            'POR CADA PERCEPCION DE HORAS EXTRAS GAURDA LA SEMANA
                            If categoria.Semana <> CategoriaIni Then
                                ' The running exempt amount restarts only when the week
                                ' changes. CategoriaIni is updated only for weeks that are not
                                ' truncated.
                                AcumEx = 0
                            End If

                            '03.- RECUPERAR DOMINGO Y DESCANSO
                            Dim nDomingo As Double = nExentos
                            ' The first 9 hours (18 for "Q" periods) are double and the rest
                            ' triple. With 12 weekly hours, 9 are double and 3 triple; below
                            ' the limit, all hours are double.
                            Dim nDescanso As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9) '9 SEMANAL CADA 15 dias -> 1 semestral -> 18 CADA 15 DIAS -> 2 SEMESTRAES

                            '04.-LIMITAR LAS HORAS EXCENTAS DENTRO DEL COLLECTION A CADA REGISTRO
                            categoria.HorasExtraDobles += IIf(categoria.HorasExtraActuales >= nDescanso, nDescanso, categoria.HorasExtraActuales)
                            categoria.HorasExtraTriples += IIf(categoria.HorasExtraActuales >= nDescanso, categoria.HorasExtraActuales - nDescanso, 0)

                            '05.- INICIO CALCULO HORAS EXTRAS SEPARADOS POR PROGRAMA TRABAJADO
                            If Not (categoria.IsSemanaTrunca) Then
                                '01.- INCIO CALCULO HORAS EXTRAS DOBLES
                                ' ENVVIO LOS DATOS AL FORMULARIO PARA OBTENER LOS DATOS FACTOR EXENTO, MONTOS TOTALES.())
                                Dim ArregloDobles() As Double = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, categoria.HorasExtraDobles, 0, nDomingo, AcumEx, .Item("10").Exento_UMA)

                                ' Cap1 holds hours summed across weeks and is never reset in
                                ' this method.
                                .Item("10").Cap1 += categoria.HorasExtraDobles
                                .Item("10").Total += ArregloDobles(0)
                                '03.- ACUMULADO PARA HORAS EXTRAS DOBLES (USADO PARA HORAS EXTRAS TRIPLES)
                                AcumEx += ArregloDobles(3)

                                '04.- GENERAR EL EXENTO DE DOBLE PERMITA EL EXENTO NEGATIVO
                                DobleTriple01 = ArregloDobles(1)
                                ' Once the exempt part reaches the remaining cap, only the cap
                                ' is exempted and the week's cap is closed. Only the Else
                                ' branch adds the taxable part to PGR1.
                                If DobleTriple01 >= ExentoPuro Then
                                    .Item("EX10").Total += ExentoPuro
                                    .Item("10").Exento += ExentoPuro
                                    ' Gravado is recomputed from the running totals, so it
                                    ' stays total minus exempt across all weeks.
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    ExentoPuro = 0
                                Else
                                    .Item("EX10").Total += ArregloDobles(1)    '---EX10
                                    .Item("PGR1").Total += ArregloDobles(2)
                                    .Item("10").Exento += ArregloDobles(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    ExentoPuro -= ArregloDobles(1)
                                    ExentoPuro = IIf(ExentoPuro <= 0, 0, ExentoPuro)   'SI EL CALCULO FINAL ES NEGATIVO, IGUAL A CERO.
                                End If

                                '02.- INICIO CALCULOS HORAS EXRAS TRIPLES
                                Dim ArregloTriples() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, categoria.HorasExtraTriples)

                                ' Triple hours are never exempt; their full amount goes to
                                ' PGR1.
                                .Item("11").Cap1 += categoria.HorasExtraTriples
                                .Item("11").Total += ArregloTriples(0)
                                .Item("PGR1").Total += ArregloTriples(2)

                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                                '03.- FIN CALCULOS HORAS EXRAS TRIPLES

                                '03.- INCIO CALCULO FESTIVOS
                                Dim Arreglo() As Double = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, categoria.FestivoActual, 0, nDomingo, AcumEx, .Item("17").Exento_UMA)

                                ' SUB_FESTIVO_ reads the running AcumEx, so holidays are
                                ' priced after the double hours have consumed part of the cap.
                                .Item("17").Cap1 += categoria.FestivoActual
                                .Item("17").Total += Arreglo(0)

                                '--------- A C U M U L A D O S ---------
                                AcumEx += Arreglo(3)

                                '--------------------------------------
                                DobleTriple01 = Arreglo(1)
                                ' With cap left and holiday hours present, Arreglo(1) is
                                ' exempted whole and the cap then closes for the week. The
                                ' branches that add 0 only refresh Gravado and close the cap,
                                ' which leaves the holiday pay fully taxable.
                                If DobleTriple01 >= ExentoPuro Or (ExentoPuro > 0 And .Item("17").Total <> 0 And categoria.FestivoActual > 0) Then
                                    If ExentoPuro > 0 Then
                                        .Item("EX17").Total += Arreglo(1)   '---EX17
                                        .Item("17").Exento += Arreglo(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        ExentoPuro = 0                  '------------------------
                                    ElseIf .Item("17").Total <> 0 And DobleTriple01 > 0 Then
                                        .Item("EX17").Total += 0 '---EX17
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        ExentoPuro = 0   '------------------------
                                    End If
                                Else
                                    If DobleTriple01 = 0 Then
                                        If .Item("17").Total <> 0 And DobleTriple01 > 0 Then
                                            .Item("EX17").Total += 0 '---EX17
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            ExentoPuro = 0   '------------------------
                                        End If
                                    Else
                                        ' A partial exemption is subtracted from the cap, and
                                        ' the cap never goes below zero.
                                        .Item("EX17").Total += DobleTriple01 '---EX17
                                        .Item("17").Exento += DobleTriple01
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        ExentoPuro -= DobleTriple01    '------------------------
                                        ExentoPuro = IIf(ExentoPuro <= 0, 0, ExentoPuro)   'SI EL CALCULO FINAL ES NEGATIVO, IGUAL A CERO.
                                    End If
                                End If
                                '03.- FIN CALCULO FESTIVOS

                                '04.- INCIO CALCULO DESCANSO
                                Dim ArremgloDescanso() As Double = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, categoria.DescansoActuales, 0, nDomingo, AcumEx, .Item("18").Exento_UMA)

                                ' Rest-day pay is priced after holidays, so it only gets
                                ' whatever cap they left.
                                .Item("18").Cap1 += categoria.DescansoActuales
                                .Item("18").Total += ArremgloDescanso(0)

                                '--------- A C U M U L A D O S ---------
                                AcumEx += ArremgloDescanso(3)
                                '--------------------------------------
                                DobleTriple01 = ArremgloDescanso(3)
                                ' When no cap is left, rest-day pay stays fully taxable.
                                If DobleTriple01 >= ExentoPuro And ExentoPuro > 0 Then
                                    .Item("EX18").Total += ExentoPuro   '---EX18
                                    .Item("18").Exento += ExentoPuro
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    ExentoPuro = 0    '------------------------
                                ElseIf DobleTriple01 > 0 And ExentoPuro > 0 And DobleTriple01 < ExentoPuro Then '---EX18
                                    .Item("EX18").Total += ArremgloDescanso(1)
                                    .Item("18").Exento += ArremgloDescanso(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    ExentoPuro -= ArremgloDescanso(1)                           '------------------------
                                    ExentoPuro = IIf(ExentoPuro <= 0, 0, ExentoPuro)   'SI EL CALCULO FINAL ES NEGATIVO, IGUAL A CERO.
                                Else
                                    If .Item("18").Total <> 0 And DobleTriple01 >= 0 Then
                                        .Item("EX18").Total += 0   '---EX18
                                        .Item("18").Exento += 0
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                        ExentoPuro = 0    '------------------------
                                    End If
                                End If
                                '04.- FIN CACLULO DESCANSO

                                '05.- INCIO CALCULO HORAS EXTRAS FIJAS
                                ' ENVVIO LOS DATOS AL FORMULARIO PARA OBTENER LOS DATOS FACTOR EXENTO, MONTOS TOTALES.())
                                Dim ArregloHE_Fijas() As Double = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, categoria.HorasExtra_fijas, 0, nDomingo, AcumEx, .Item("10C").Exento_UMA)

                                .Item("10C").Cap1 += categoria.HorasExtra_fijas
                                .Item("10C").Total += ArregloHE_Fijas(0)

                                '--------- A C U M U L A D O S ---------
                                AcumEx += ArregloHE_Fijas(1)
                                '--------------------------------------

                                DobleTriple01 = ArregloHE_Fijas(1)
                                If DobleTriple01 >= ExentoPuro And ExentoPuro > 0 Then
                                    ' The fixed-hour exemption is reported under EX10 together
                                    ' with double hours, so it reaches EXEN through EX10.
                                    .Item("EX10").Total += ExentoPuro
                                    .Item("10C").Exento += ExentoPuro
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    ExentoPuro = 0
                                ElseIf DobleTriple01 > 0 And ExentoPuro > 0 And DobleTriple01 < ExentoPuro Then '---EX10C
                                    .Item("EX10").Total += ArregloHE_Fijas(1)
                                    .Item("10C").Exento += ArregloHE_Fijas(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    ExentoPuro -= ArregloHE_Fijas(1)
                                    ExentoPuro = IIf(ExentoPuro <= 0, 0, ExentoPuro)   'SI EL CALCULO FINAL ES NEGATIVO, IGUAL A CERO.
                                    '--------------------------
                                ElseIf .Item("10C").Total <> 0 And DobleTriple01 >= 0 Then
                                    .Item("EX10").Total += 0
                                    .Item("10C").Exento += 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    ExentoPuro = 0
                                End If
                                '05.- FIN CACLULO HORAS EXTRAS FIJAS

                                '06.- ACTUALIZACION DE CONTROL DE CICLOS
                                CategoriaIni = categoria.Semana
                            End If
                        Next

                        '---- TOTALIZAR CONCEPTO DE EXENTOS
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If
    End Function
    ''' <summary>
    ''' Triple hours are daily wage / 8 × 3 × hours, e.g. 400.00 / 8 × 3 × 2 = 300.00. Element 2
    ''' is taxable; elements 1 and 3 stay zero, so nothing is exempt. Zero or negative hours
    ''' return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim Calculos(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    'SALARIO DIARIO / 8 HORAS * 3 (TRIPLE) * NUMERO DE HORAS TRABAJADAS
                    Calculos(0) = .SueldoDiario / 8 * 3 * Horas
                    Calculos(2) = Calculos(0)
                    Calculos(2) = Calculos(0)
                End If
            End With

            ' On an error this returns Nothing, and the caller's indexing then fails inside
            ' the caller's Try.
            Return Calculos
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns total (0), exempt (1), taxable (2) and running exempt (3). Double hours are
    ''' daily wage / 8 × 2 × hours. MontoAnterior and nExentos are not used.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Calculos(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then

                        ' CALCULOS PARA DETERMINAR EN EXENTO 
                        Dim nExentoPuro As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The period cap uses the same rule as the caller: 10 daily bases for
                        ' "Q" periods, otherwise 5.
                        Dim UMA As Double = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)
                        Dim ExentoPuro As Double = nExentoPuro * UMA 'SE NECESITA PARA IMPRIMIR EN LA PLANTILLA.

                        ' For example, with a daily wage of 400.00 and 4 hours: 400 / 8 × 2 ×
                        ' 4 = 400.00.
                        Calculos(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas

                        'SI EL MONTO ES MENOR IGUAL AL SALARIO MINIMO EL EXENTO ES IGUAL AL TOTAL DEL MONTO
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            ' The full-exemption test always compares against SalarioMinimoDf,
                            ' whatever ExentoUMA says.
                            Calculos(1) = Calculos(0)
                            Calculos(3) = Calculos(0)
                        Else
                            'SI EL TOTAL ES MENOR QUE EL EXENTO, EL TOTAL SE DIVIDE EN DOS PARA OBTENER DOS MONTOS GRAVADOS Y EXENTOS.
                            '----------- CORECCION HORAS EXTRAS CARRUSEL --------

                            If Calculos(0) / 2 <= ExentoPuro Then
                                'INICCIAL EN DOS PARTES
                                Calculos(1) = Calculos(0) / 2
                                ' Half the amount is exempt up to the cap. With 400.00, 200.00
                                ' is exempt and 200.00 taxable.
                                Calculos(2) = Calculos(0) / 2
                                Calculos(3) = Calculos(0) / 2
                            Else
                                ' Above the cap, only the cap is exempt. With a cap of
                                ' 1,000.00 and a total of 3,000.00, 2,000.00 is taxable.
                                Calculos(1) = ExentoPuro
                                Calculos(2) = Calculos(0) - ExentoPuro
                                Calculos(3) = ExentoPuro
                            End If
                        End If

                        'PELIGRO!!!!!!CALCULOS DE EXENTO POR CADA TRABAJADOR
                        'MONTO ACUMULADO EXENTO MENOR O IGUAL AL SALARIO MINIMO CON RELACION DEL FACTOR EXENTO
                        If AcumEx + Calculos(3) > ExentoPuro Then
                            'EN SEGUNDA INTANCIA YA SE ACUMULO MAS DEL LIMITE EXENTO
                            Calculos(1) = ExentoPuro - AcumEx

                            'MONTO NEGATIVO = CERO
                            If Calculos(1) < 0 Then Calculos(1) = 0
                            'MONTO MAYOR QUE EL SALARIO MINIMO DEL PERIODO
                            Calculos(3) = ExentoPuro
                        Else
                            'CALCULO AUN MENOR AL SALARIO MINIMO
                            Calculos(3) = AcumEx + Calculos(3)
                        End If

                    End If
                End With
            End With
            ' Past the cap, the exempt part is limited to what is left. With AcumEx 900.00 and
            ' 200.00 new, exempt becomes 100.00 and element 3 becomes 1,000.00. Element 2 is
            ' not changed by this limit.
            Return Calculos
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fixed hours are daily wage / 7 × 2 × hours, e.g. 350.00 / 7 × 2 × 3 = 300.00. The cap is
    ''' always 5 daily bases, whatever the period type. AcumEx is not applied here, so element 3
    ''' is only this call's exempt part.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Calculos(4) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    ' CALCULOS PARA DETERMINAR EN EXENTO 
                    Dim ExentoPuro As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5

                    'CALCULOS DEL NUEVO CONCEPTO (SOLO UNA PARTE SERA EXCENTA)
                    Calculos(0) = .SueldoDiario / 7 * 2 * Horas

                    'SI EL MONTO ES MENOR IGUAL AL SALARIO MINIMO EL EXENTO ES IGUAL AL TOTAL DEL MONTO
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Calculos(1) = Calculos(0)
                        Calculos(3) = Calculos(0)
                    Else
                        'SI EL TOTAL ES MENOR QUE EL EXENTO, EL TOTAL SE DIVIDE EN DOS PARA OBTENER DOS MONTOS GRAVADOS Y EXENTOS.
                        '----------- CORECCION HORAS EXTRAS CARRUSEL --------
                        'INICCIAL EN DOS PARTES
                        If Calculos(0) / 2 <= ExentoPuro Then
                            Calculos(1) = Calculos(0) / 2
                            Calculos(2) = Calculos(0) / 2
                            Calculos(3) = Calculos(0) / 2
                        Else
                            Calculos(1) = ExentoPuro
                            Calculos(2) = Calculos(0) - ExentoPuro
                            Calculos(3) = ExentoPuro
                        End If
                    End If
                End If
            End With
            Return Calculos

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

End Class
