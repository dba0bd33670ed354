' Computes fixed and variable payroll earnings for one worker by writing Total, Cap1, Exento and
' Gravado into entries of a concept collection keyed by code. Most concepts follow one pattern: a
' captured value (Capturado with Cap1) overrides the computed one, then the amount is split into
' exempt and taxable parts. Some amounts are also added to the running totals PGR1, PGR2 and EXEN,
' which other concept routines share. The overtime routine first groups time records by week, then
' spends a weekly exempt budget in a fixed order across double hours, holidays, rest days and
' fixed hours, using private helpers that return amount arrays. Errors are shown in a message box
' instead of being propagated, and the public routines return nothing and act only through the
' collections.
Imports System
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO


Imports ConsoftCore
Partial Public Class CLS_CRYSTAL_NORVALIX_032
    Implements I_FORMULARIO

#Region "CALCULO CONCEPTOS DE PERCEPCIONES FIJAS"

    ''' <summary>
    ''' Pending days (DPEND) are paid as concept 05. The order of priority is captured DPEND days,
    ''' then a captured 05 amount, then, for normal runs only, days derived from the worker's last
    ''' movement or hire date.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                            ByVal Operacion As String _
                            ) As Object
        Try
            With mCONCEPTOS

                'Modificacion ago 2020
                .Item("DPEND").Total = 0
                ' Both totals are cleared first, so a branch that computes nothing leaves zero
                ' instead of a value from an earlier run.
                .Item("05").Total = 0

                If .Item("DPEND").Capturado = True Then
                    ' A captured DPEND with Cap1 of zero leaves both totals at zero. Cap1 here is
                    ' a day count: 3 days at a SueldoDiario of 300 gives a 05 Total of 900, and 05
                    ' Cap1 mirrors the 3 days.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If .Item("05").Capturado = True Then
                        If .Item("05").Cap1 <> 0 Then
                            ' Unlike the DPEND path, a captured 05 Cap1 is taken as the money
                            ' amount itself, not multiplied by the daily wage, and 05 Cap1 is left
                            ' as captured.
                            .Item("05").Total = .Item("05").Cap1
                        End If
                    Else
                        ' Only Operacion "N" derives days automatically. Any other value, the
                        ' retroactive branch, leaves both totals at zero.
                        If Operacion.Trim = "N" Then
                            ' This case applies when nothing was paid last period and the last
                            ' movement was "A" or "R" dated inside the previous period, so the
                            ' days from that movement to the start of this period were never paid.
                            ' And/Or here evaluate both sides.
                            If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                                If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                    ' This is the day difference from the movement date to the
                                    ' current period start: a movement on the 10th with the period
                                    ' starting on the 16th gives 6. A movement after the period
                                    ' start gives a negative count, which is clamped to zero
                                    ' below.
                                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                    If .Item("DPEND").Total < 0 Then
                                        .Item("DPEND").Total = 0
                                    End If
                                    .Item("05").Cap1 = .Item("DPEND").Total
                                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                End If
                            ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                                ' The same rule applies when no movement is recorded, using the
                                ' hire date instead of the movement date.
                                If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                    If .Item("DPEND").Total < 0 Then
                                        .Item("DPEND").Total = 0
                                    End If
                                    .Item("05").Cap1 = .Item("DPEND").Total
                                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                End If
                            End If
                        Else 'RETROACTIVOS
                        End If
                    End If
                End If
                ' Concept 05 is fully taxable: exempt is forced to zero, so Gravado equals Total
                ' on every path, including the zero ones.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' INFONAVIT refund (06). A captured Cap1 replaces Total; otherwise the Total already in the
    ''' collection is kept. The whole amount is exempt and nothing is taxable.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                            ) As Object
        Try
            With mCONCEPTOS
                If .Item("06").Capturado = True Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

#End Region

#Region "COMPENSACIONES"
    ''' <summary>
    ''' Concept 07: a captured Cap1 overrides Total, the amount is added to the PGR1 running total,
    ''' and it is fully taxable. PGR1 is accumulated with += and not reset here, so calling this
    ''' twice in one run counts 07 twice.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                            ) As Object
        Try
            With mCONCEPTOS
                If .Item("07").Capturado = True Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 08 works the same way as 07: a captured value overrides Total, the amount is added
    ''' to PGR1, and it is fully taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                        ) As Object
        Try
            With mCONCEPTOS
                If .Item("08").Capturado = True Then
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
    ''' Concept 08A tops concept 31 up to a ceiling of 16 daily reference wages, unless a captured
    ''' amount is given. The result is added to PGR2 and is fully taxable. Concept 31 must already
    ''' hold its Total for the current run, so this must run after it.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                            ) As Object
        Try

            With mCONCEPTOS
                .Item("08A").Total = 0
                With mTRABAJADOR
                    .LoadKardexBasico()
                End With

                If .Item("08A").Capturado = True Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    ' AplicaUma "SI" selects the UMA daily value, and anything else selects the
                    ' minimum wage. Example: a daily value of 100 gives a ceiling of 1600.
                    Dim ImssTecho As Double = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16

                    ' With concept 31 at zero, 08A stays at zero. Otherwise 08A is the ceiling
                    ' minus 31, e.g. 1600 − 1200 = 400. The difference is not clamped, so a 31
                    ' above the ceiling yields a negative 08A.
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = ImssTecho - .Item("31").Total
                    End If
                End If

                ' PGR2 is accumulated, not assigned, so it carries whatever earlier concepts added
                ' to it.
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

#End Region

#Region " CALCULO CONCEPTOS DE PERCEPCIONES VARIABLES "

    ' - **************************************************************************************** - '
    ' - HORAS EXTRAS SE DEBEN CAPTURAR HOY POR HOY DE MANERA MANUAL,                             - '
    ' - LA LOGICA SOLO CONSIDERA LOS DIAS DE DESCANSO LABORADOS :
    ' -     - HORAS EXTRAS DOBLES     = 36 PRIMERAS HORAS                                        - '
    ' -     - HORAS EXTRAS TRIPLES    = EXCEDENTE                                                - '
    ' - @ P_10 http://www.stps.gob.mx/bp/secciones/inft/inft_convenios-pactados-1/inft_convenios/Tablas_Horas_Extras_NO_puede_ser_menor_al_salario_minimo_.pdf
    ' - https://abcpymes.com/calculo-horas-extra-trabajador/
    ' - @ P_38 http://www2.stps.gob.mx/vsgt/informacion_relevante/destacados/prima_dominical.html
    ' - @ P_17 http://www2.stps.gob.mx/vsgt/informacion_relevante/destacados/dia_festivo_descanso_obligatorio.html
    ' - @ P_18

    ' - **************************************************************************************** - '
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION _
                            ) As Object


        ' Computes overtime and worked rest and holiday days. Records are first summed per week,
        ' then each week gets an exempt budget (FACTOR_DIARIO) equal to the UMA or minimum daily
        ' value times 5 days, or times 10 when the period category starts with "Q". The budget is
        ' consumed in order by double hours (10), holidays (17), rest days (18) and fixed hours
        ' (10C); triple hours (11) are always taxable. With no time records nothing is touched.
        If (Not mCONCEPTOSHrs Is Nothing) Then

            Try
                With mPERIODO
                    With mCONCEPTOS
                        ' Only the totals of 10, EX10 and 11 are cleared. Cap1 and Exento of 10,
                        ' and all the fields of 17, 18, 10C, EX17 and EX18, are added to with +=,
                        ' so they keep any values written before this call.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0

                        Dim HORAS_EXTRAS As Double()
                        Dim HORAS_EXTRAS_TRIPLES As Double()
                        Dim DESCANSOS As Double()
                        Dim FESTIVOS As Double()
                        Dim HORAS_EXTRAS_FIJAS As Double()
                        Dim SEMANA_ As Integer
                        Dim HORAS_EXTRAS_DOBLES_ACUM_EXENTO As Double = 0

                        Dim CountHrs As Integer
                        Dim CountDias As Integer
                        Dim TopeHoras As Integer
                        Dim FACTOR_DIARIO As Double
                        Dim FACTOR_DIARIO_A As Double
                        Dim GRAVADO As Double
                        Dim EXEN As Double
                        Dim COL_HORAS_EXTRAS As CLS_TIEMPoEXTRA_COLLECTION = New CLS_TIEMPoEXTRA_COLLECTION
                        Dim TIEMPOEXTRA_SUM As CLS_TIEMPoEXTRA = Nothing

                        ' SUMA A LAS HORAS EXTRAS POR SEMANA 
                        CountHrs = 0
                        ' Groups records into one summary per week, keyed by the week number as
                        ' text. Only consecutive records with the same Semana are merged, because
                        ' SEMANA_ holds the previous record's week, so records of one week must
                        ' arrive together. CountHrs ends as the number of input records.
                        For Each rcHrs As CLS_TIEMPoEXTRA In mCONCEPTOSHrs

                            CountHrs += 1
                            ' A new week starts a fresh summary; a repeated week fetches the
                            ' summary already added for it, so the sums continue.
                            If rcHrs.Semana <> SEMANA_ Then
                                TIEMPOEXTRA_SUM = New CLS_TIEMPoEXTRA
                                TIEMPOEXTRA_SUM.ClaveConcepto = rcHrs.Semana.ToString
                            Else
                                TIEMPOEXTRA_SUM = COL_HORAS_EXTRAS.Item(rcHrs.Semana.ToString)
                            End If
                            TIEMPOEXTRA_SUM.DescansoActuales += rcHrs.DescansoActuales
                            TIEMPOEXTRA_SUM.DescansoAnteriores += rcHrs.DescansoAnteriores
                            TIEMPOEXTRA_SUM.DescansoTotal += rcHrs.DescansoTotal
                            TIEMPOEXTRA_SUM.FestivoActual += rcHrs.FestivoActual
                            TIEMPOEXTRA_SUM.FestivoAnteriores += rcHrs.FestivoAnteriores
                            TIEMPOEXTRA_SUM.FestivoTotal += rcHrs.FestivoTotal
                            TIEMPOEXTRA_SUM.HorasExtraActuales += rcHrs.HorasExtraActuales
                            TIEMPOEXTRA_SUM.HorasExtraAnteriores += rcHrs.HorasExtraAnteriores
                            TIEMPOEXTRA_SUM.HorasExtraTotales += rcHrs.HorasExtraTotales
                            TIEMPOEXTRA_SUM.HorasExtra_fijas += rcHrs.HorasExtra_fijas
                            ' A week counts as truncated if any one of its records is truncated.
                            TIEMPOEXTRA_SUM.IsSemanaTrunca = TIEMPOEXTRA_SUM.IsSemanaTrunca Or rcHrs.IsSemanaTrunca
                            TIEMPOEXTRA_SUM.ClavePeriodo = rcHrs.ClavePeriodo
                            TIEMPOEXTRA_SUM.Semana = rcHrs.Semana
                            ' Each summary is added once, when it is created; later records of the
                            ' same week change it in place.
                            If rcHrs.Semana <> SEMANA_ Then
                                COL_HORAS_EXTRAS.Add(TIEMPOEXTRA_SUM)
                            End If
                            SEMANA_ = rcHrs.Semana
                        Next

                        ' CALCULOS DE HORAS EXTRAS E INCAPACIDADES

                        SEMANA_ = 0
                        ' The daily reference for the exempt cap comes from the Exento_UMA flag of
                        ' concept 10 and sets the budget for every concept in the loop.
                        FACTOR_DIARIO_A = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' SEMANA_ was reset to 0, so a week summary is processed only if its week
                        ' differs from the one before it; a week numbered 0 as the first entry is
                        ' skipped.
                        For Each rcHrs As CLS_TIEMPoEXTRA In COL_HORAS_EXTRAS

                            ' The budget is rebuilt each week: with a reference of 100, a weekly
                            ' period gets 500 and a "Q" period gets 1000.
                            CountDias = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            FACTOR_DIARIO = FACTOR_DIARIO_A * CountDias

                            If rcHrs.Semana <> SEMANA_ Then
                                ' The accumulated exempt amount passed to the helpers restarts
                                ' with each new week.
                                HORAS_EXTRAS_DOBLES_ACUM_EXENTO = 0
                            End If

                            ' HORAS EXTRAS  
                            EXEN = CountHrs
                            ' DOBLE 
                            TopeHoras = 36
                            ' EXEN holds CountHrs, the count of input records, and is passed to
                            ' the helpers as their exempt count. The first 36 hours are doubles
                            ' and the rest are triples: 40 hours give 36 doubles and 4 triples,
                            ' and 20 hours give 20 and 0.
                            rcHrs.HorasExtraDobles += IIf(rcHrs.HorasExtraActuales >= TopeHoras, TopeHoras, rcHrs.HorasExtraActuales)
                            rcHrs.HorasExtraTriples += IIf(rcHrs.HorasExtraActuales >= TopeHoras, (rcHrs.HorasExtraActuales - TopeHoras), 0)
                            ' Truncated weeks are skipped and add nothing to any concept.
                            If Not rcHrs.IsSemanaTrunca Then
                                ' The returned slots are 0 amount, 1 exempt, 2 taxable and 3
                                ' accumulated exempt.
                                HORAS_EXTRAS = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, rcHrs.HorasExtraDobles, 0, CInt(EXEN), HORAS_EXTRAS_DOBLES_ACUM_EXENTO, .Item("10").Exento_UMA)
                                .Item("10").Cap1 += rcHrs.HorasExtraDobles
                                .Item("10").Total += HORAS_EXTRAS(0)
                                HORAS_EXTRAS_DOBLES_ACUM_EXENTO += HORAS_EXTRAS(3)
                                GRAVADO = HORAS_EXTRAS(1)
                                ' If the exempt part reaches the remaining budget, only the budget
                                ' is exempted, nothing is added to PGR1 and the budget is used up.
                                ' Otherwise the exempt part is recognised, the taxable part goes
                                ' to PGR1, and the budget shrinks but never below zero. Example: a
                                ' budget of 500 and an exempt part of 300 leave 200 for the later
                                ' concepts.
                                If GRAVADO >= FACTOR_DIARIO Then
                                    .Item("EX10").Total += FACTOR_DIARIO
                                    .Item("10").Exento += FACTOR_DIARIO
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    FACTOR_DIARIO = 0
                                Else
                                    .Item("EX10").Total += HORAS_EXTRAS(1)
                                    .Item("PGR1").Total += HORAS_EXTRAS(2)
                                    .Item("10").Exento += HORAS_EXTRAS(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    FACTOR_DIARIO = FACTOR_DIARIO - HORAS_EXTRAS(1)
                                    FACTOR_DIARIO = IIf(FACTOR_DIARIO <= 0, 0, FACTOR_DIARIO)
                                End If
                                ' TRIPLE 
                                HORAS_EXTRAS_TRIPLES = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, rcHrs.HorasExtraTriples)
                                ' Triple hours are fully taxable: their amount goes to 11 and to
                                ' PGR1, 11's exempt is forced to zero, and the weekly budget is
                                ' not touched.
                                .Item("11").Cap1 += rcHrs.HorasExtraTriples
                                .Item("11").Total += HORAS_EXTRAS_TRIPLES(0)
                                .Item("PGR1").Total += HORAS_EXTRAS_TRIPLES(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                                'DESCANSO TRABAJADO 
                                FESTIVOS = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, rcHrs.FestivoActual, 0, EXEN, HORAS_EXTRAS_DOBLES_ACUM_EXENTO, .Item("17").Exento_UMA)
                                ' Worked holidays (17) use the same four-slot layout from
                                ' SUB_FESTIVO_, with 17's own Exento_UMA flag and the accumulated
                                ' exempt carried over from the double hours.
                                .Item("17").Cap1 += rcHrs.FestivoActual
                                .Item("17").Total += FESTIVOS(0)
                                HORAS_EXTRAS_DOBLES_ACUM_EXENTO += FESTIVOS(3)
                                GRAVADO = FESTIVOS(1)

                                ' This branch is taken when the exempt part reaches the budget, or
                                ' when budget remains and a holiday was paid this week. With
                                ' budget left, the helper's slot 1 exempt is exempted in full and
                                ' the budget is closed; with no budget left, only Gravado is
                                ' recomputed.
                                If (GRAVADO >= FACTOR_DIARIO) Or (FACTOR_DIARIO > 0 And .Item("17").Total <> 0 And rcHrs.FestivoActual > 0) Then  '----- EN LA SEMANA ACTUAL SE EXCEDIO EN MONTO EXENTO 
                                    If FACTOR_DIARIO > 0 Then
                                        .Item("EX17").Total += FESTIVOS(1)
                                        .Item("17").Exento += FESTIVOS(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        FACTOR_DIARIO = 0
                                    Else
                                        If .Item("17").Total <> 0 And GRAVADO > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            FACTOR_DIARIO = 0
                                        End If
                                    End If
                                Else
                                    ' Otherwise a nonzero exempt part is recognised and deducted
                                    ' from the budget, which is clamped at zero.
                                    If GRAVADO <> 0 Then '----- EN LA SEMANA ACTUAL NO SE EXCEDIO EN MONTO EXENTO 
                                        .Item("EX17").Total += GRAVADO '----- EXENTO TOTAL (LO SUBIMOS COMO EXCENTE)
                                        .Item("17").Exento += GRAVADO
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        FACTOR_DIARIO = FACTOR_DIARIO - GRAVADO
                                        FACTOR_DIARIO = IIf(FACTOR_DIARIO <= 0, 0, FACTOR_DIARIO)
                                    Else
                                        If .Item("17").Total <> 0 And GRAVADO > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            FACTOR_DIARIO = 0
                                        End If
                                    End If
                                End If
                                'DESCANSO NO TRABAJADO
                                DESCANSOS = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, rcHrs.DescansoActuales, 0, EXEN, HORAS_EXTRAS_DOBLES_ACUM_EXENTO, .Item("18").Exento_UMA)
                                ' Worked rest days (18) come from SUB_DESCANSO_. Here the budget
                                ' test uses slot 3, the accumulated exempt, while the amount
                                ' exempted in the middle branch is slot 1.
                                .Item("18").Cap1 += rcHrs.DescansoActuales
                                .Item("18").Total += DESCANSOS(0)
                                HORAS_EXTRAS_DOBLES_ACUM_EXENTO += DESCANSOS(3)
                                GRAVADO = DESCANSOS(3)
                                ' If the accumulated exempt is at or above the remaining budget,
                                ' the remaining budget is exempted and then closed. Example: a
                                ' budget of 200 with 350 accumulated gives 200 exempt.
                                If GRAVADO >= FACTOR_DIARIO And FACTOR_DIARIO > 0 Then
                                    .Item("EX18").Total += FACTOR_DIARIO '----- EXENTO TOTAL (LO SUBIMOS COMO EXCENTE)
                                    .Item("18").Exento += FACTOR_DIARIO
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    FACTOR_DIARIO = 0
                                ElseIf GRAVADO > 0 And FACTOR_DIARIO > 0 And GRAVADO < FACTOR_DIARIO Then '----- EN LA SEMANA ACTUAL NO SE EXCEDIO EN MONTO EXENTO 
                                    .Item("EX18").Total += DESCANSOS(1)
                                    .Item("18").Exento += DESCANSOS(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    FACTOR_DIARIO = FACTOR_DIARIO - DESCANSOS(1)
                                    FACTOR_DIARIO = IIf(FACTOR_DIARIO <= 0, 0, FACTOR_DIARIO)
                                ' With no budget left but an amount paid, 18 gains no further
                                ' exempt, Gravado is recomputed from its total, and the budget is
                                ' closed.
                                ElseIf .Item("18").Total <> 0 And GRAVADO >= 0 Then
                                    .Item("EX18").Total += 0
                                    .Item("18").Exento += 0
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    FACTOR_DIARIO = 0
                                End If

                                'HORAS_EXTRAS_FIJAS
                                HORAS_EXTRAS_FIJAS = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, rcHrs.HorasExtra_fijas, 0, CInt(EXEN), HORAS_EXTRAS_DOBLES_ACUM_EXENTO, .Item("10C").Exento_UMA)
                                ' Fixed overtime (10C) comes from SUB_HORAS_EXTRAS_FIJAS_P_. Its
                                ' exempt share is also counted in EX10, and its slot 1 exempt is
                                ' added to the week's accumulated exempt.
                                .Item("10C").Cap1 += rcHrs.HorasExtra_fijas
                                .Item("10C").Total += HORAS_EXTRAS_FIJAS(0)
                                HORAS_EXTRAS_DOBLES_ACUM_EXENTO += HORAS_EXTRAS_FIJAS(1)
                                GRAVADO = HORAS_EXTRAS_FIJAS(1)
                                ' This uses the same three-way budget rule as rest days, but is
                                ' tested against slot 1.
                                If GRAVADO >= FACTOR_DIARIO And FACTOR_DIARIO > 0 Then
                                    .Item("EX10").Total += FACTOR_DIARIO '----- EXENTO TOTAL (LO SUBIMOS COMO EXCENTE)
                                    .Item("10C").Exento += FACTOR_DIARIO
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    FACTOR_DIARIO = 0
                                ElseIf GRAVADO > 0 And FACTOR_DIARIO > 0 And GRAVADO < FACTOR_DIARIO Then '----- EN LA SEMANA ACTUAL NO SE EXCEDIO EN MONTO EXENTO 
                                    .Item("EX10").Total += HORAS_EXTRAS_FIJAS(1)
                                    .Item("10C").Exento += HORAS_EXTRAS_FIJAS(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    FACTOR_DIARIO = FACTOR_DIARIO - DESCANSOS(1)
                                    FACTOR_DIARIO = IIf(FACTOR_DIARIO <= 0, 0, FACTOR_DIARIO)
                                ElseIf .Item("10C").Total <> 0 And GRAVADO >= 0 Then
                                    .Item("EX10").Total += 0
                                    .Item("10C").Exento += 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    FACTOR_DIARIO = 0
                                End If
                                ' Marks the processed week, so a following entry with the same
                                ' number is skipped.
                                SEMANA_ = rcHrs.Semana
                            End If
                        Next
                        ' The exempt counters for overtime, holidays and rest days are folded into
                        ' the EXEN grand total, on top of what it already holds.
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
    ''' Triple-hour pay is SueldoDiario/8 × 3 per hour, all of it taxable in slot 2, while slot 1
    ''' stays 0. Example: a daily wage of 400 with 4 hours gives 50 × 3 × 4 = 600. Zero or negative
    ''' hours return all zeros. On error the message is shown and the function returns Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal Horas As Double) As Double()
        Dim RESULTADO(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    RESULTADO(0) = (.SueldoDiario / 8) * 3 * Horas
                    RESULTADO(2) = RESULTADO(0)
                    RESULTADO(2) = RESULTADO(0)
                End If
            End With
            Return RESULTADO
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double-hour pay is SueldoDiario/8 × 2 per hour, in slot 0. A worker at or below the minimum
    ''' wage has all of it exempt. Otherwise half is exempt up to a cap of reference × 5 (× 10 for
    ''' "Q" categories) and the rest is taxable. Slot 3 returns AcumEx plus this exempt, limited to
    ''' the cap.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal Horas As Double, _
                                    ByVal MontoAnterior As Double, _
                                    ByVal nExentos As Integer, _
                                    ByVal AcumEx As Double, _
                                    ByVal ExentoUMA As Boolean) As Double()
        Dim RESULTADO(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then

                        Dim FactorDiarioIsr As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim CountDias As Double = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)

                        Dim HExtrasLimite As Double = FactorDiarioIsr * CountDias

                        ' Example: a daily wage of 400 with 10 hours gives 50 × 2 × 10 = 1000.
                        RESULTADO(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            RESULTADO(1) = RESULTADO(0)
                            RESULTADO(3) = RESULTADO(0)
                        Else
                            ' With a reference of 100 the weekly cap is 500. For 1000, half is
                            ' 500, which is within the cap, giving 500 exempt and 500 taxable. For
                            ' 1200, half is 600, above the cap, giving 500 exempt and 700 taxable.
                            If RESULTADO(0) / 2 <= HExtrasLimite Then
                                RESULTADO(1) = RESULTADO(0) / 2
                                RESULTADO(2) = RESULTADO(0) / 2
                                RESULTADO(3) = RESULTADO(0) / 2
                            Else
                                RESULTADO(1) = HExtrasLimite
                                RESULTADO(2) = RESULTADO(0) - HExtrasLimite
                                RESULTADO(3) = HExtrasLimite
                            End If
                        End If

                        ' Applies the cap across the week: with AcumEx 300 and a new exempt of
                        ' 500, the total of 800 exceeds 500, so slot 1 becomes 200 and slot 3
                        ' becomes the cap of 500. Slot 2 is not adjusted here.
                        If (AcumEx + RESULTADO(3)) > HExtrasLimite Then
                            RESULTADO(1) = HExtrasLimite - AcumEx
                            If RESULTADO(1) < 0 Then
                                RESULTADO(1) = 0
                            End If
                            RESULTADO(3) = HExtrasLimite
                        Else
                            RESULTADO(3) = AcumEx + RESULTADO(3)
                        End If

                    End If
                End With
            End With
            Return RESULTADO
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed-hour pay uses SueldoDiario/7 instead of /8, and a cap of reference × 5 whatever the
    ''' period category. It keeps the same half-exempt and minimum-wage rules as doubles, but
    ''' applies no AcumEx limit, and slot 3 holds only this call's exempt. Example: a daily wage of
    ''' 350 with 7 hours gives 50 × 2 × 7 = 700, of which 350 is exempt if within the cap.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal Horas As Double, _
                                    ByVal MontoAnterior As Double, _
                                    ByVal nExentos As Integer, _
                                    ByVal AcumEx As Double, _
                                    ByVal ExentoUMA As Boolean) As Double()
        Dim RESULTADO(4) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then

                    Dim FactorDiarioIsr As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim HExtrasLimite As Double = FactorDiarioIsr * 5

                    RESULTADO(0) = (.SueldoDiario / 7) * 2 * Horas
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        RESULTADO(1) = RESULTADO(0)
                        RESULTADO(3) = RESULTADO(0)
                    Else
                        If RESULTADO(0) / 2 <= HExtrasLimite Then
                            RESULTADO(1) = RESULTADO(0) / 2
                            RESULTADO(2) = RESULTADO(0) / 2
                            RESULTADO(3) = RESULTADO(0) / 2
                        Else
                            RESULTADO(1) = HExtrasLimite
                            RESULTADO(2) = RESULTADO(0) - HExtrasLimite
                            RESULTADO(3) = HExtrasLimite
                        End If
                    End If
                End If
            End With
            Return RESULTADO
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
