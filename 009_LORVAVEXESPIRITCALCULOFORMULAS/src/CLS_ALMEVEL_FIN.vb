' Computes a worker's termination settlement by running concept steps over one shared concept
' collection, in the fixed order set by ProcesarCalculoFiniquito: day counts, fiscal perceptions,
' other payments, totals, loan and balance handling, income tax, deductions, provisions and final
' totals. Each step reads or writes items by code, and several depend on what an earlier step left
' there. p_20A_VacacionesProporcion can prefill and mark concept 21 before
' p_21_PRIMA_VACACIONAL_FIN_ reads it, p_44 and p_44A add this run's concept 42, and
' d_53_VALES_DESPENSA_FIN copies concept 45. The perception steps defined here only add to PGR1,
' PGR2 and PGR3, so their starting value is whatever the collection held before the run. Income
' tax is then worked out by one of three methods picked by gPARAMS02.ISPTProyectaPeriodo.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MinetraCore.v5._2._5._2
Imports Procnasa.v5._2._5._2

''' <summary>
''' Settlement steps built on top of CLS_ALMEVEL. Every step reads and writes concept items by
''' code through the collections passed in. Taxable shares are gathered in PGR1, PGR2 and PGR3,
''' and exempt shares in the EX items. The step functions declare no return type and return
''' Nothing. Each one catches its own errors and shows them in a MessageBox, so a failing step
''' never stops the chain.
''' </summary>
Public Class CLS_ALMEVEL_fin
    Inherits CLS_ALMEVEL

    Dim OPERACION As String

    ''' <summary>
    ''' Prices concepts 10, 11, 17 and 18, and splits 10, 17 and 18 into exempt and taxable parts.
    ''' The exempt cap is five daily units (UMA or minimum wage) times vFactorHoras, and it is
    ''' shared in order: 17 may use only what 10 left after EX10, and 18 only what 10 and 17 left.
    ''' Taxable parts are added to PGR1, which is not reset here, so calling this twice in one run
    ''' adds them twice, while 10's own totals are zeroed first.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' Only 10, 11 and EX10 are zeroed. EX17 is not, so when 17 is not captured the 18
                ' branch reads whatever EX17 already held.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' Taken from 10's Cap1 and reused for 17 and 18. Fewer than 9 keeps the cap at one
                ' times five units, and 9 or more doubles it. With a unit of 100 the cap is 500
                ' for Cap1 = 8 and 1000 for Cap1 = 9. When 10 is not captured, its Cap1 still
                ' decides.
                Dim vFactorHoras As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)


                If .Item("10").Capturado Then

                    ' Cap1 is a count of hours priced at double the hourly rate (daily wage over
                    ' 8, times 2), and Cap2 is a ready amount. Only one may be nonzero: with both
                    ' set or both zero, Total stays at the 0 written above. For example, a daily
                    ' wage of 400 gives 100 per hour, so Cap1 = 6 gives 600.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8 * 2) * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    Dim vUMAxHorasTope As Double
                    Dim vUMA As Double
                    ' Exento_UMA on the concept picks either the daily UMA or the minimum wage as
                    ' the unit, and the cap is five units times vFactorHoras. The same rule is
                    ' repeated for 17 and 18, each with its own flag but with the factor from 10.
                    vUMA = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    vUMAxHorasTope = (vUMA * 5) * vFactorHoras


                    ' A worker earning no more than the unit gets the whole amount exempt, without
                    ' regard to the cap, and nothing is added to PGR1.
                    If mTRABAJADOR.SueldoDiario <= vUMA Then
                        '_____________________________________________________
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        '_____________________________________________________
                    Else
                        ' Otherwise half the amount is exempt up to the cap, and the rest goes to
                        ' PGR1. With a cap of 500, a Total of 600 gives EX10 300 and PGR1 +300. A
                        ' Total of 1200 has a half of 600, which is over the cap, so EX10 is 500
                        ' and PGR1 gets +700.
                        If .Item("10").Total / 2 <= vUMAxHorasTope Then
                            '_____________________________________________________
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            '_____________________________________________________
                        Else
                            '_____________________________________________________
                            .Item("EX10").Total = vUMAxHorasTope
                            .Item("PGR1").Total += (.Item("10").Total - vUMAxHorasTope)
                            .Item("10").Exento = vUMAxHorasTope
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            '_____________________________________________________
                        End If
                    End If
                End If

                If .Item("11").Capturado Then
                    ' 11 is always priced from Cap1 hours at three times the hourly rate, is
                    ' wholly taxable, and ignores Cap2. A daily wage of 400 and 4 hours give 50 ×
                    ' 3 × 4 = 600, all of it added to PGR1.
                    .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8 * 3) * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If


                'DOBLES
                'HORAS EXTRAS DOBLES DOMINGO
                If .Item("17").Capturado Then

                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Here Cap1 is multiplied by the whole daily wage doubled, not by the
                        ' hourly rate used for 10, so a daily wage of 400 and Cap1 = 1 give 800.
                        ' Unlike 10, the Total of 17 is not zeroed first, so when both or neither
                        ' of Cap1 and Cap2 are set it keeps its earlier value.
                        .Item("17").Total = (mTRABAJADOR.SueldoDiario) * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    Dim vUMAxHorasTope As Double
                    Dim vUMA As Double
                    vUMA = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    vUMAxHorasTope = (vUMA * 5) * vFactorHoras

                    If mTRABAJADOR.SueldoDiario <= vUMA Then
                        '_____________________________________________________
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        '_____________________________________________________
                    Else
                        ' Half of 17 plus what 10 already took must fit under the shared cap. With
                        ' a cap of 500, EX10 300 and a 17 Total of 800, 400 + 300 = 700 exceeds
                        ' it. So EX17 = 500 − 300 = 200, and PGR1 gets 800 − 200 = 600.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= vUMAxHorasTope Then
                            '_____________________________________________________
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            '_____________________________________________________
                        Else
                            '_____________________________________________________
                            .Item("EX17").Total = vUMAxHorasTope - .Item("EX10").Total
                            ' PGR1 takes whatever EX17 did not, so in this branch the Total of 17
                            ' equals its exempt part plus its taxable part.
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = vUMAxHorasTope - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            '_____________________________________________________
                        End If
                    End If
                End If


                'HORAS EXTRAS TRIPLES
                If .Item("18").Capturado Then

                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        ' 18 is priced the same way as 17, either Cap1 times the doubled daily
                        ' wage or a ready Cap2 amount, and its Total is not zeroed first either.
                        .Item("18").Total = (mTRABAJADOR.SueldoDiario) * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    'Percepcion de la Horas 

                    Dim vUMAxHorasTope As Double
                    Dim vUMA As Double
                    vUMA = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    vUMAxHorasTope = (vUMA * 5) * vFactorHoras

                    ' The full exemption for a daily wage at or under 18's own unit applies here
                    ' as well. Otherwise 18 may only use the cap left after EX10 and EX17.
                    If mTRABAJADOR.SueldoDiario <= vUMA Then
                        '_____________________________________________________
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        '_____________________________________________________
                    Else
                        'Y si el sueldo es MAYOR DE UN DIA de salario minimo

                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= vUMAxHorasTope Then
                            '_____________________________________________________
                            .Item("EX18").Total = .Item("18").Total / 2
                            ' Half of 18 is exempt when it fits under the cap together with EX10
                            ' and EX17. With a cap of 1000, EX10 300, EX17 200 and an 18 Total of
                            ' 800, the check is 400 + 500 = 900, which fits, so EX18 is 400 and
                            ' PGR1 gets +400.
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            '_____________________________________________________
                        Else
                            '_____________________________________________________
                            .Item("EX18").Total = Math.Max(0, vUMAxHorasTope - .Item("EX10").Total - .Item("EX17").Total)
                            ' Math.Max keeps the remainder from going below 0. A cap of 500 with
                            ' EX10 300 and EX17 200 leaves 0, so EX18 and 18's Exento are 0. All
                            ' of 18's Total then goes to PGR1 before EX18 is raised to 0.01 below.
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = Math.Max(0, vUMAxHorasTope - .Item("EX10").Total - .Item("EX17").Total)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            '_____________________________________________________
                        End If
                        ' Only EX18 is lifted to 0.01 when the remaining cap is used up.
                        ' 18.Exento and 18.Gravado keep the figure floored at 0.
                        If .Item("EX18").Total <= 0 Then
                            .Item("EX18").Total = 0.01
                        End If
                    End If

                End If
            End With


        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices proportional vacation pay as concept 20A, always with no exempt part, along one of
    ''' three routes. Captured values are used as given. For keys other than F09 it uses the unused
    ''' day balance plus the days accrued since the last anniversary. For F09 it uses extra days
    ''' read from the FactoresDiferentes table. It ends by handing its day count to concept 21 for
    ''' the vacation premium step.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        With mCONCEPTOS
            Try

                If .Item("20A").Capturado Then

                    ' Cap1 is a day count priced at the daily wage and wins over Cap2, which is a
                    ' ready amount. With both at zero, Total is 0. The captured total is added to
                    ' PGR1 in full.
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = (.Item("20A").Cap1 * mTRABAJADOR.SueldoDiario)

                    ElseIf .Item("20A").Cap2 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap2

                    Else
                        .Item("20A").Total = 0
                    End If

                    .Item("PGR1").Total += .Item("20A").Total

                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                Else

                    ' ClaveFiniquito is trimmed before the comparison, so a key padded with spaces
                    ' still matches F09.
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                        Dim VACACIONES As Double
                        ' This is the balance of vacation days already owed, looked up by the
                        ' trimmed worker key. The proportional days are added on top of it.
                        VACACIONES = CLS_TRABAJADORc.GetSaldoDiasVacaciones(mTRABAJADOR.Clave.Trim)

                        '____________________________________________________________________________________________________________
                        'PROPORCIONALES SE INICIA LA PROPORCION DE LA 20 
                        'Se tiene sus saldos totales en vacaciones.
                        'Se procede de la misma manera como se obtienen las retroactivas.
                        'Dias que ha trabajado de extras desde su ULTIMO ANIVERSARIO hasta su FECHA DE BAJA
                        'calcula numero de días

                        Dim vFechaUltimoAniv As Date = fnUltimoAniversario(mTRABAJADOR.FechaIngreso)

                        'If esta desgarzgado con el ultimo aniversario entonces lo deja con el aniversario anterior
                        If mTRABAJADOR.FechaBaja < vFechaUltimoAniv Then
                            ' If the leave date falls before the anniversary returned, the
                            ' anniversary one year earlier is used, so the counted span starts on
                            ' or before the leave date.
                            vFechaUltimoAniv = DateAdd(DateInterval.Year, -1, vFechaUltimoAniv)
                        End If

                        ' Both ends are counted: a leave date on the anniversary itself gives 1
                        ' day, and one ten days later gives 11.
                        Dim DIAS_TRABAJ As Integer = DateDiff(DateInterval.Day, vFechaUltimoAniv, mTRABAJADOR.FechaBaja) + 1

                        'calcula los dias de vacaciones proporcionales que ha trabajado de extras desde su ULTIMO ANIVERSARIO
                        '- LOS DIAS PROPORCIONALES SE CALCULAN EN TANTO LAS VACACIONES CUI%
                        '   % CUI correspondiente a las vacaciones
                        '   365 dias en un año
                        '   DIAS QUE HA TRABAJADO DE EXTRAS * LOS DIAS QUE LE CORRESPONDEN POR AÑO
                        'Da el total de los dias de vacaciones proporcionales que le corresponden
                        'calcula el % de vacaciones proporcionales

                        'CUI DIAS QUE LE CORRESPONDEN EN TODO UN AÑO
                        Dim vVacac_Cui_DiasXanio As Double = mTRABAJADOR.PrestacionVacaciones / 365
                        'Saldo total de dias de vac PROPORCIONALES
                        Dim TOTAL_VACACIONES_PROP As Double = VACACIONES
                        'Se suman dias PROPORCIONALES
                        TOTAL_VACACIONES_PROP += (vVacac_Cui_DiasXanio * DIAS_TRABAJ)
                        'Monto total de dias de VACACIONES 
                        Dim PAGO_VACACIONES As Double = TOTAL_VACACIONES_PROP * mTRABAJADOR.SueldoDiario

                        Dim vTotal_Vacac_calculo As Double = .Item("20A").Total
                        Dim vPVacac_Calculo As Double = mTRABAJADOR.PrestacionPrimaVacacional / 100
                        'Este el monto del PAGO DE DIAS de VACACIONES PROPORCIONALES 
                        'En CAP1 guardar numero de dias de vacaciones Proporcionales
                        .Item("20A").Cap1 = TOTAL_VACACIONES_PROP
                        'guarda el MONTO TOTAL DE VACACIONES PROPORCIONALES
                        .Item("20A").Total = PAGO_VACACIONES

                        ' A worked example: PrestacionVacaciones 12 and 73 days give 12 / 365 × 73
                        ' = 2.4 days. With a balance of 6, that makes 8.4 days, which are stored
                        ' in Cap1. At a daily wage of 400 the pay is 3360, added in full to PGR1.
                        .Item("PGR1").Total += PAGO_VACACIONES

                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        'Se calcula en tanto las vacaciones donde sigue 
                        '   365 dias en un año
                        '   -Saldo total de vacaciones PROPORCIONALES que hay mas los dias que ha trabajado de extras 
                        'los dias de vacaciones que le corresponden.

                        '   -Los dias de vacaciones proporcionales se calculan en tanto las vacaciones 
                        '   -Proporcionales en donde sigue 365 dias en un año vacaciones proporcionales * dias de salario


                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        '____________________________________________________________________________________________________________
                        '____________________________________________________________________________________________________________
                        'POR DEFINIR X CLIENTE
                        'Se calculan de la siguente forma(Dimensión) dias de salario diario (Sueldo Diario), multiplicado 
                        'por los dias que corresponde por dias de vacaciones por año, los dias de vacaciones proporcionales
                        'que le corresponden

                        Dim vAniosTrabajados As Integer
                        ' Integer division "\" drops the fraction, so only whole years are
                        ' counted. For example, 548 days and 547 days both store 1.
                        vAniosTrabajados = CInt(DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1) \ 365
                        vAniosTrabajados = System.Decimal.ToInt32(System.Decimal.Truncate(vAniosTrabajados))
                        ' A service of less than one whole year is still looked up as year 1.
                        vAniosTrabajados = IIf(vAniosTrabajados <= 0, 1, vAniosTrabajados)

                        Dim vVacacionesExtras As Double = 0

                        ' Looks up the company's factors with the fixed arguments "SAE" and "SA"
                        ' and the year count. Only the first row is read, and a null
                        ' VACACIONES_DIF counts as 0 days.
                        Dim vDataFiniquitos As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", vAniosTrabajados)
                        If vDataFiniquitos IsNot Nothing AndAlso vDataFiniquitos.Rows.Count > 0 Then

                            Dim vRowFil As DataRow

                            ' An empty table leaves the extra days at 0.
                            vRowFil = vDataFiniquitos.Rows(0)
                            vVacacionesExtras = IIf(Not IsDBNull(vRowFil("VACACIONES_DIF")), vRowFil("VACACIONES_DIF"), 0)

                        End If

                        ' On this route Cap1 holds the extra days and Total prices them at the
                        ' daily wage, for example 14 × 400 = 5600. Unlike the other two routes,
                        ' nothing is added to PGR1 here.
                        .Item("20A").Cap1 = vVacacionesExtras
                        .Item("20A").Total = (vVacacionesExtras * mTRABAJADOR.SueldoDiario)
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                        '____________________________________________________________________________________________________________
                        '____________________________________________________________________________________________________________

                    End If

                End If

                'PAGO DE VACACIONES PROPORCIONAL  
                If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    ' Hands the day count to 21 only when 21 is neither captured nor already
                    ' filled in. Marking it captured makes p_21_PRIMA_VACACIONAL_FIN_ take its
                    ' captured path. When 20A was captured with Cap2 only, Cap1 is 0, so 21 is
                    ' still marked captured but with 0 days.
                    mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            Catch ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Chooses how the vacation premium 21 is worked out. When 21 is captured, including when
    ''' p_20A_VacacionesProporcion marked it, Cap2 is first overwritten with the worker's f_pvaca
    ''' and the captured routine runs. Otherwise the proportional routine runs. Both routines are
    ''' inherited and receive the same arguments.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21").Capturado Then
                    ' A Cap2 typed in for 21 does not survive this step; the captured routine
                    ' always sees f_pvaca there.
                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices the year-end bonus 30 and splits it into exempt and taxable parts. The amount comes
    ''' from captured values, from days worked since 1 January of the leave year (or since hire,
    ''' when that is later), or, for key F09, from the AGUINALDO_DIF factor. On every route the
    ''' exempt part is limited by thirty minimum-wage days less the exemption already taken this
    ''' year. The taxable rest goes to PGR2, not PGR1.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        With mCONCEPTOS
            Try
                'Si esta capturado usa la informacion capturada
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        ' Unlike 20A, a captured Cap1 here is taken as an amount, not as a number
                        ' of days.
                        .Item("30").Total = .Item("30").Cap1

                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                    'Sino calcula los dias que le corresponden
                Else

                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                        ' The year comes from FechaBaja, so counting starts on 1 January of
                        ' the leave year.
                        Dim vInicio As Date = CDate("01/01/" & mTRABAJADOR.FechaBaja.Year.ToString)
                        ' A hire date after 1 January moves the start to the hire date, so the
                        ' bonus covers only the time employed in the leave year.
                        If mTRABAJADOR.FechaIngreso >= vInicio Then
                            vInicio = mTRABAJADOR.FechaIngreso
                        End If

                        Dim TablaInaciste As DataTable
                        TablaInaciste = mTRABAJADOR.GetAusentismos
                        Dim DiasInsidencias As Integer
                        If TablaInaciste IsNot Nothing Then
                            ' DataTable.Select needs dates between # signs in month/day/year
                            ' order. Both ends of the range are included, only types F, P, X and S
                            ' are counted, and each matching row counts as one absence day. With
                            ' no table, the count stays at 0.
                            Dim vCriterio As String = "(fecha_ausentismo>=#" & Format(vInicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            DiasInsidencias = TablaInaciste.Select(vCriterio).Length
                        End If

                        Dim DIAS_TRABAJ As Integer = CInt(DateDiff(DateInterval.Day, vInicio, mTRABAJADOR.FechaBaja))
                        DIAS_TRABAJ = DIAS_TRABAJ - DiasInsidencias
                        ' The span excludes the start day, then absences are taken off and 1 is
                        ' added back for the start day. Starting on the 1st and leaving on the
                        ' 31st with 2 absences gives 30 − 2 + 1 = 29. A leave date before the
                        ' start gives 0.
                        DIAS_TRABAJ = If(mTRABAJADOR.FechaBaja >= vInicio, DIAS_TRABAJ + 1, 0) 'su fecha de baja posterio a la fechaInicio

                        Dim vAguinaldo_Cui_Diaxanio As Double = mTRABAJADOR.PrestacionAguinaldo / 365
                        Dim Dias As Integer = DIAS_TRABAJ
                        ' Bonus days accrue at PrestacionAguinaldo / 365 per day worked. Fifteen
                        ' bonus days a year and 29 days worked give about 1.19 days, which are
                        ' stored in Cap1, or 476.71 at a daily wage of 400.
                        Dim vTotal_Aguinaldo_Calculo As Double = vAguinaldo_Cui_Diaxanio * (Dias) * mTRABAJADOR.SueldoDiario

                        .Item("30").Cap1 = vAguinaldo_Cui_Diaxanio * (Dias)
                        .Item("30").Total = vTotal_Aguinaldo_Calculo

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        Dim vAniosTrabajados As Integer
                        ' Same year count as in p_20A_VacacionesProporcion: it is truncated to
                        ' whole years, then raised to at least 1, so the factor lookup never
                        ' asks for year 0.
                        vAniosTrabajados = CInt(DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1) \ 365
                        vAniosTrabajados = System.Decimal.ToInt32(System.Decimal.Truncate(vAniosTrabajados))
                        vAniosTrabajados = IIf(vAniosTrabajados <= 0, 1, vAniosTrabajados)

                        Dim Dias As Integer = 0

                        Dim vDataFiniquitos As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", vAniosTrabajados)
                        If vDataFiniquitos IsNot Nothing Then

                            Dim vRowFil As DataRow

                            vRowFil = vDataFiniquitos.Rows(0)
                            ' A null AGUINALDO_DIF counts as 0. The value is stored in an Integer,
                            ' so a fractional factor is rounded to whole days before it is priced.
                            Dias = IIf(Not IsDBNull(vRowFil("AGUINALDO_DIF")), vRowFil("AGUINALDO_DIF"), 0)
                        End If

                        .Item("30").Cap1 = Dias
                        .Item("30").Total = (Dias * mTRABAJADOR.SueldoDiario)

                    End If
                End If

                'Manejo de exentos
                Dim vMontoExento As Double
                ' This is the exempt ceiling for the bonus: thirty days of the minimum wage from
                ' GetSalarioMinimo_, less the EX30 already accumulated this year in mANUALES,
                ' floored at 0. A minimum wage of 200 gives 6000, and with 1000 already exempt,
                ' 5000 remains.
                vMontoExento = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30)
                vMontoExento -= mANUALES.Item("EX30").AcumuladoAnual
                vMontoExento = IIf(vMontoExento < 0, 0, vMontoExento)

                'Manejo de exentos
                If .Item("30").Total > vMontoExento Then
                    ' Above the ceiling, the ceiling is exempt and the excess goes to PGR2. A
                    ' bonus of 7000 against a ceiling of 5000 gives EX30 5000 and PGR2 +2000.
                    .Item("EX30").Total = vMontoExento
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = vMontoExento
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                Else
                    ' At or under the ceiling the whole bonus is exempt, and the PGR2 addition is
                    ' 0.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                End If
                'FIN

            Catch ex As Exception
                MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
            End Try

        End With
    End Function


    'Termina
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        ' Prices indemnity 32 without any exempt split or PGR addition; ProcesarCalculoFiniquito
        ' calls c_EXENTOS_INDEMNIZACION_ after steps 32 to 33. ClaveFiniquito is compared here as
        ' it stands, without the Trim used in p_20A and p_30.
        Try
            With mCONCEPTOS.Item("32")
                ' A captured 32 under any key other than F05 takes Cap1 as days at the daily wage,
                ' then Cap2, then Cap3 as amounts. Under F05 the capture flag is ignored, and the
                ' F05 branch below recomputes Cap1 and Total.
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then

                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then

                    ' When 32 is not captured, the first nonzero value among AntiguedadMonto,
                    ' IndemnizacionMeses, IndeminizacionDias and AntiguedadDias decides, and Cap1
                    ' ends as a day count. For example, an amount of 9000 at a daily wage of 300
                    ' is shown as 30 days. If all four are 0, 32 keeps the values it already had.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = (mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario)
                        .Total = mFINIQUITO.AntiguedadMonto

                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' The days come from IndemnizacionMeses × 30. For example, 3 months
                        ' gives 90 days × daily wage.
                        .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario

                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = (mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario)

                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = (mFINIQUITO.AntiguedadDias)
                        .Total = (mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario)

                    End If

                ElseIf mFINIQUITO.ClaveFiniquito = "F05" Then

                    ' Under F05, 32's own Cap3 replaces the daily wage as the day rate, so 60 days
                    ' at a Cap3 of 350 give 21000. With Cap3 at 0 the day routes price to 0. The
                    ' amount route keeps its Total, but its Double division gives an infinite Cap1
                    ' rather than an error.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = (mFINIQUITO.AntiguedadMonto / .Cap3)
                        .Total = mFINIQUITO.AntiguedadMonto

                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * .Cap3

                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = (mFINIQUITO.IndeminizacionDias)
                        .Total = (mFINIQUITO.IndeminizacionDias * .Cap3)

                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = (mFINIQUITO.AntiguedadDias)
                        .Total = (mFINIQUITO.AntiguedadDias * .Cap3)

                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        ' Prices 32A as days of pay and adds it in full to PGR3 with no exempt part. A captured
        ' Cap1 or Cap2 is a ready amount. Otherwise the days are AntiguedadDias / 365 × Antiguedad
        ' × 365, which equals AntiguedadDias × Antiguedad. For example, 20 days a year over 3.5
        ' years gives 70 days, or 28000 at a daily wage of 400.
        Try
            With mCONCEPTOS
                Dim vSalario As Double

                vSalario = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO))

                If mCONCEPTOS.Item("32A").Capturado Then

                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1

                    ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2

                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If

                Else
                    mCONCEPTOS.Item("32A").Cap1 = ((mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365))
                    mCONCEPTOS.Item("32A").Total = (mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365))
                End If

                ' The PGR3 addition applies to captured and computed totals alike.
                .Item("PGR3").Total += .Item("32A").Total
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Only a captured 32B is priced, from Cap1 as an amount. Otherwise its earlier Total
        ' stays, and nothing is added to any PGR item.
        Try
            With mCONCEPTOS
                'DOBLE DE FISCALES
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function


    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        ' Prices the seniority premium 33 with the daily base limited to twice the minimum wage
        ' from GetSalarioMinimo_. A captured Cap1 is a day count priced at that base, and Cap2 is
        ' a ready amount. Otherwise Total is PrimaAntiguedad × Antiguedad × base, and Cap1 holds
        ' PrimaAntiguedad rather than the total days. No exempt split or PGR addition is made
        ' here.
        Try
            Dim vSalario As Double

            vSalario = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO))

            If mCONCEPTOS.Item("33").Capturado Then

                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    If mTRABAJADOR.SueldoDiario > (vSalario * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (vSalario * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If

            Else    'No capturado
                ' A minimum wage of 200 limits the base to 400, so a daily wage of 500 is priced
                ' at 400. With PrimaAntiguedad 12 and Antiguedad 5 that gives 400 × 12 × 5 =
                ' 24000. A daily wage of 350 stays at 350.
                If mTRABAJADOR.SueldoDiario > (vSalario * 2) Then
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = (vSalario * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Pays out the worker's savings fund 44 as wholly exempt and sets EX44 to that amount.
        ' This step assigns EX44, while p_44A_LiquidacionFondoAhorroEmpresa adds to it, so this
        ' step must run first. Captured values take the first nonzero of Cap1 to Cap3.
        Try

            Dim vObjConcepto As CLS_CONCEPTO

            vObjConcepto = mCONCEPTOS.Item("44")

            If vObjConcepto.Capturado Then
                If vObjConcepto.Cap1 <> 0 Then
                    vObjConcepto.Total = vObjConcepto.Cap1
                ElseIf vObjConcepto.Cap2 <> 0 Then
                    vObjConcepto.Total = vObjConcepto.Cap2
                ElseIf vObjConcepto.Cap3 <> 0 Then
                    vObjConcepto.Total = vObjConcepto.Cap3
                Else
                    vObjConcepto.Total = 0
                End If
                vObjConcepto.Exento = vObjConcepto.Total
                mCONCEPTOS.Item("EX44").Total = vObjConcepto.Exento
            Else

                ' When 44 is not captured, the amount is the balance of saldo 54 plus this run's
                ' concept 42, so p_42_FondoAhorro must already have run. A balance of 5000 and a
                ' 42 of 300 give 5300, all exempt. Without saldo 54, Total and Exento are not set
                ' here, and 42 is added to whatever they already held.
                If Not mSALDOS.Item("54") Is Nothing Then  'F. AHORRO TRABAJADOR
                    vObjConcepto.Total = mSALDOS.Item("54").Saldo
                    vObjConcepto.Exento = mSALDOS.Item("54").Saldo
                End If

                vObjConcepto.Total += mCONCEPTOS.Item("42").Total
                vObjConcepto.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total = vObjConcepto.Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Makes the same payout for the company's fund 44A from saldo 54A, also adding concept 42.
        ' Its exempt amount is added to EX44, which then holds both funds: 5300 from 44 plus 5300
        ' here gives 10600.
        Try

            Dim vObjConcepto As CLS_CONCEPTO

            vObjConcepto = mCONCEPTOS.Item("44A")

            If vObjConcepto.Capturado Then
                If vObjConcepto.Cap1 <> 0 Then
                    vObjConcepto.Total = vObjConcepto.Cap1
                ElseIf vObjConcepto.Cap2 <> 0 Then
                    vObjConcepto.Total = vObjConcepto.Cap2
                ElseIf vObjConcepto.Cap3 <> 0 Then
                    vObjConcepto.Total = vObjConcepto.Cap3
                Else
                    vObjConcepto.Total = 0
                End If
                vObjConcepto.Exento = vObjConcepto.Total
                mCONCEPTOS.Item("EX44").Total += vObjConcepto.Exento


            Else

                If Not mSALDOS.Item("54A") Is Nothing Then
                    vObjConcepto.Total = mSALDOS.Item("54A").Saldo
                    vObjConcepto.Exento = mSALDOS.Item("54A").Saldo
                End If

                vObjConcepto.Total += mCONCEPTOS.Item("42").Total
                vObjConcepto.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total += vObjConcepto.Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Prices food vouchers 45 and records their exemption in EX49, 49 and EXEN. The day count
        ' is the sum returned by GetTrabajadorVigenteMesAnterior and
        ' GetTrabajadorVigenteMesActual. The ceiling is thirty minimum-wage days. A captured Cap1
        ' is a ready amount; otherwise the amount is the daily wage times days times a factor
        ' chosen by worker type. Either way the amount is limited by the ceiling.
        Try
            With mCONCEPTOS

                'Notas : Quincenales no pagan 
                '         Precio fijo y es semanal


                Dim vTrabajador_V1 As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                vTrabajador_V1 += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)


                ' The Double sum is stored in an Integer, so it is rounded to a whole number of
                ' days.
                Dim vDiasNom As Integer = vTrabajador_V1

                Dim vTopeMontoVales As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30
                ' Math.Round on a Double rounds halves to the even whole number, so the ceiling is
                ' always a whole amount.
                vTopeMontoVales = Math.Round(vTopeMontoVales, 0)

                'Si no se capturo el dato, se calcula de acuerdo a la prorrata
                Dim vMontoVales As Double = 0
                Dim vFactorVales As Double
                ' 45 is zeroed first, so a zero amount leaves 45 at 0 and skips the exemption
                ' writes below, which then keep their earlier values.
                .Item("45").Total = 0

                'capturado
                If .Item("45").Capturado Then
                    vMontoVales = .Item("45").Cap1
                Else 'no capturado
                    If vTrabajador_V1 <> 0 Then

                        ' A worker type starting with S uses ValesDespensaSp, and any other type
                        ' uses ValesDespensaCp. A daily wage of 400, 30 days and a factor of 0.1
                        ' give 1200. With a minimum wage of 200 the ceiling is 6000, so 1200
                        ' stands.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            vFactorVales = gPARAMS02.ValesDespensaSp
                            vMontoVales = mTRABAJADOR.SueldoDiario * vDiasNom * vFactorVales
                        Else
                            vFactorVales = gPARAMS02.ValesDespensaCp
                            vMontoVales = mTRABAJADOR.SueldoDiario * vDiasNom * vFactorVales
                        End If
                    End If
                End If


                If vMontoVales <> 0 Then

                    If vMontoVales > vTopeMontoVales Then vMontoVales = vTopeMontoVales

                    ' Rounds to a whole amount, going up only when the fraction is above one half:
                    ' 1234.6 becomes 1235, while 1234.5 and 1234.4 become 1234.
                    If vMontoVales - Decimal.Truncate(vMontoVales) > 0.5 Then
                        vMontoVales = Decimal.Add(Decimal.Truncate(vMontoVales), Decimal.One)
                    Else
                        vMontoVales = Decimal.Truncate(vMontoVales)
                    End If

                    .Item("45").Total = vMontoVales

                    'Proceso
                    Dim vMontoValesTopeExento As Double
                    ' The amount was already limited to the whole-number ceiling, and this
                    ' rounding cannot push it past that ceiling. So this picks the total, EX49 and
                    ' 49's Exento equal it, and the PGR1 addition below is 0.
                    vMontoValesTopeExento = IIf(.Item("45").Total <= vTopeMontoVales, .Item("45").Total, vTopeMontoVales)
                    .Item("EX49").Total = vMontoValesTopeExento
                    .Item("EXEN").Total += .Item("EX49").Total
                    .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)
                    .Item("49").Exento = vMontoValesTopeExento
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Pays out savings box 49Y, with captured values taking the first nonzero of Cap1 to Cap3.
        ' Otherwise, whether saldo 49Y exists decides if Total is filled, and the amount itself is
        ' read from saldo 64.
        Try

            With mCONCEPTOS.Item("49Y")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3

                    Else
                        .Total = 0

                    End If

                ElseIf Not mSALDOS.Item("49Y") Is Nothing Then
                    .Total = mSALDOS.Item("64").Saldo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function


    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Interest 49Z is priced only from captured values, the first nonzero of Cap1 to Cap3.
        ' When not captured, it keeps its earlier Total.
        Try
            With mCONCEPTOS.Item("49Z")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3

                    Else
                        .Total = 0

                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try

    End Function

    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes the month's income tax 51, or the balance in favor 51A, from the ISPT tables;
        ' it is used when ISPTProyectaPeriodo is 3. The base is this run's PGR1 plus the PGR1
        ' already accumulated in the month, or PGR1's Cap1 alone when PGR1 is captured. PGR2 and
        ' PGR3 are not read here. Tax and credit are each reduced by what was already recorded
        ' this month, so only the month's remaining difference lands on 51.
        Try
            With mCONCEPTOS

                Dim SecuenciasFaltantes As Integer

                SecuenciasFaltantes = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1

                Dim LimiteInferiorISPT As Double
                Dim CuotaFijaISPT As Double
                Dim Excedente As Double
                Dim MontoISPT As Double
                Dim MontoSUBS As Double
                Dim DIF_ISPT As Double

                'Calcular primero Percepciones menos Deducciones
                Dim vPERC_GRAV As Double

                'Zona de Percepciones gravadas
                If .Item("PGR1").Capturado Then
                    ' A captured PGR1 replaces both this run's sum and the monthly accumulation.
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    vPERC_GRAV = .Item("PGR1").Total
                Else
                    vPERC_GRAV = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                End If

                'Zona de Percepciones gravadas Fin
                Dim vIMP1 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vPERC_GRAV)
                Dim vIMP2 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vPERC_GRAV)
                Dim vIMP3 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vPERC_GRAV)

                'Inicio del calculo del ISPT Mensual por art. 113
                If .Item("IMP1").Capturado Then
                    .Item("IMP1").Total = .Item("IMP1").Cap1

                Else
                    '113
                    LimiteInferiorISPT = vIMP1.LimiteInferior
                    ' The tax is computed by bracket as (base − lower limit) × excess rate + fixed
                    ' fee. A base of 10000 in a bracket from 8000 at 20% with a fee of 700 gives
                    ' 2000 × 0.2 + 700 = 1100. With 300 of IMP1 already recorded this month, IMP1
                    ' is 800.
                    CuotaFijaISPT = vIMP1.CuotaFija
                    Excedente = vIMP1.Excedente / 100
                    MontoISPT = ((vPERC_GRAV - LimiteInferiorISPT) * Excedente) + CuotaFijaISPT
                    '113
                    .Item("IMP1").Total = (MontoISPT - mANUALES.Item("IMP1").AcumuladoMensual)
                End If


                'Inicio del calculo del credito por art.115
                If .Item("CRED").Capturado Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                Else
                    '115
                    MontoSUBS = vIMP3.CuotaFija
                    ' The credit is the fixed fee of the GetTablaImpuestos115 row for the same
                    ' base, less the CRED already granted this month.
                    .Item("CRED").Total = MontoSUBS - mANUALES.Item("CRED").AcumuladoMensual
                End If

                ' A positive difference means tax due; zero or negative means a balance in favor.
                ' With IMP1 800 and CRED 200, 51 is 600 and 51A is 0.
                DIF_ISPT = .Item("IMP1").Total - .Item("CRED").Total

                .Item("IMP1").Total = .Item("IMP1").Total
                .Item("CRED").Total = .Item("CRED").Total

                'calculo de impuesto a cargo e impuesto a favor
                If DIF_ISPT > 0 Then
                    'ISPT A CARGO
                    .Item("51").Total = DIF_ISPT
                    .Item("51A").Total = 0
                Else
                    'ISPT A FAVOR
                    .Item("51").Total = 0
                    .Item("51A").Total = DIF_ISPT
                End If

                ' A nonzero 51A is cleared together with 51, so a negative difference ends with
                ' both at 0 unless one of them is captured below.
                If .Item("51A").Total <> 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = 0
                End If


                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If

                ' Captured values override the computed ones. 51A is checked last, so if both are
                ' captured, 51A keeps its Cap1 and 51 ends at 0.
                If .Item("51A").Capturado Then
                    .Item("51A").Total = .Item("51A").Cap1
                    .Item("51").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Deduction 53 mirrors this run's voucher total 45 unless it is captured, so it must
        ' follow p_45_ValesDespensa_FIN.
        Try
            With mCONCEPTOS.Item("53")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    .Total = mCONCEPTOS.Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Returns the savings fund 54B, with captured values taking the first nonzero of Cap1 to
        ' Cap3. Otherwise the amount is derived from the balances only when saldo 54 exists, and
        ' 54B is left as it was when it does not.
        Try
            Dim vAcumuladoF_AHO_ANUAL As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3

                    Else
                        .Total = 0
                    End If
                Else
                    If Not mSALDOS.Item("54") Is Nothing Then
                        ' Both saldos plus twice this run's 42, less what 54B returned this
                        ' year; for example, 5000 + 5000 + 2 × 300 − 1000 = 9600. A missing
                        ' saldo 54A counts as 0.
                        .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") Is Nothing, 0, mSALDOS.Item("54A").Saldo) + (mCONCEPTOS.Item("42").Total * 2) - vAcumuladoF_AHO_ANUAL
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("99")
                If .Capturado Then
                    .Total = .Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Sets the days worked, DVIG. A captured flag or a nonzero Cap1 takes Cap1 as it is.
        ' Otherwise DVIG is the worker's DiasTrabajados less the vacation days DVAC. With
        ' PagoConfianza, a worker type other than SA and a month-end period of at least 15 days,
        ' more than 15 days worked count as 15. So 16 days worked with 2 vacation days gives 13,
        ' and 12 days worked gives 10. A negative result is raised to 0.
        Try
            With mCONCEPTOS
                'Calcula los dias trabajados en el periódo

                '-Si se capturaron los dias, se toman estos valores
                '-Si no se capturaron los dias

                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1

                ElseIf gPARAMS02.PagoConfianza Then
                    If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
                        If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                            .Item("DVIG").Total = 15 - .Item("DVAC").Total
                        Else
                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                    End If
                Else

                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total

                End If

                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0

            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                Dim TablaInaciste As DataTable
                Dim DiasInsidencias As Integer

                'Fechas de ciclo inicio
                Dim vMes As Integer = CInt(mPERIODO.FechaCorteFinal.Month.ToString) - 1
                Dim vAnio As Integer = CInt(mPERIODO.FechaCorteFinal.Year.ToString)
                If vMes <= 0 Then
                    vMes = 12
                    vAnio -= 1
                End If

                Dim vFecInicialT As Date = New Date(vAnio, vMes, 23)
                'Fecha fin 
                Dim vFecFinalT As Date = New Date(mPERIODO.FechaCorteFinal.Year, mPERIODO.FechaCorteFinal.Month, 22)

                TablaInaciste = mTRABAJADOR.GetAusentismos
                If TablaInaciste IsNot Nothing Then
                    ' Counts absence rows of types F, I, O, P, R, S and PE within the period's
                    ' cut-off dates, both ends included, written in the # month/day/year form that
                    ' DataTable.Select reads. Without a table, the count stays at 0.
                    Dim vCriterio As String = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                    DiasInsidencias = TablaInaciste.Select(vCriterio).Length
                End If
                '________________________________________________________________________________________________

                '_____________________________________________________________
                '   CUENTA LOS DIAS DE AUSENTISMOS DEL TRABAJADOR

                .Item("DAUS").Total = 0
                .Item("DAUS").Total = DiasInsidencias

                ' Absences are taken off the DVIG already set, so this must run after the step
                ' that fills DVIG. For example, 20 days with 3 absences leave 17, and the result
                ' never goes below 0.
                .Item("DVIG").Total -= .Item("DAUS").Total
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0


            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try


    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Rounds net pay to a whole amount and books the rounding difference as REDO inside
        ' deductions, so PERC − DEDU stays equal to TOTA. A net of 1234.56 becomes 1235 with REDO
        ' −0.44, and adding −0.44 to DEDU raises the net to 1235. Math.Round rounds halves to
        ' even, so 1234.5 becomes 1234 with REDO 0.5.
        Try

            With mCONCEPTOS

                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                Dim xTOT As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim xRED As Double = (.Item("TOTA").Total - xTOT)
                xRED = Math.Round(xRED, 2)
                .Item("REDO").Total = xRED
                .Item("TOTA").Total = xTOT
                .Item("DEDU").Total += .Item("REDO").Total


            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Runs the inherited EXENTOS_INDEMNIZACION_G_ under this class's own error message.
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function


    '______________________________________________
    'PROCESADOR DE CALCULO DEL FINIQUITO
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        ' The steps defined in this class catch their own errors, so this handler only sees errors
        ' that escape the other calls. Such an error skips every step after it.
        Try

            'totales de dias
            c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '__________________________________________________________________________________________________________

            'PERCEPCIONES FISCALES
            '------------------------------------------
            'al SUELDO y SEPTIMO se les calcula los exentos x SEPTIMO
            'se consideran los dias de sueldos que le debieron de pagar para el periodo quincenal, semanal
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'NO SE LE PAGA SUELDO
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'SE LE PAGA SUELDO
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'VACACIONES POR DISFRUTAR
            ' Must run before p_21_PRIMA_VACACIONAL_FIN_, because it may fill in 21's Cap1 and
            ' mark 21 as captured.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO) ' Calculo de los exentos de muchos periodos
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Its exempt ceiling uses the EX30 accumulated in mANUALES, and its taxable part goes
            ' to PGR2 rather than PGR1.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Steps 32 to 33 only price their concepts, with no exempt split;
            ' c_EXENTOS_INDEMNIZACION_ is called right after them.
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '__________________________________________________________________________________________________________
            '__________________________________________________________________________________________________________


            'OTROS PAGOS
            '------------------------------------------
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Called with "F" before the fund payouts, which add this run's 42 total. 44 must come
            ' before 44A, because 44 sets EX44 and 44A adds to it.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' Fills 45, which d_53_VALES_DESPENSA_FIN later copies as a deduction.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '------------------------------------------

            'DEDUCCIONES CUANDO ES FONACOT O INFONAVIT ES ULTIMO CIERRE
            'LOS EXCEDENTES DE LOS PRESTAMOS DE VACACIONES SE HACEN ANTES QUE TODAS LAS DEMÁS DEDUCCIONES
            'Y DESPUES DE TODAS LAS PERCEPCIONES y DE LIQUIDACIONES DE INFONAVIT, FACONAT.

            'Se pasa despues de las liquidaciones de Prestamos infonavit, fonacot, 
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' These totals run after every perception step above, so all PGR additions have been
            ' made by now.
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Descuentos de Prestamos 18-EX18 ... 28, 29,30, 31, 32-EX32, 17-EX17, 10-EX10
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' Picks the tax method. Any value other than 1, 2 or 3 computes no tax 51 in this run.
            Select Case gPARAMS02.ISPTProyectaPeriodo
                Case 1
                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    'Calculo directo por impuesto sobre el periodo sin proyecciones
                Case 2
                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 3
                    'PROYECTO DE ISPT SubMensual
                    d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End Select


            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Otros Descuentos
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            'PORCIENTOS PARA SALARIOS NETOS E INDEMNIZACION
            'SALARIOS NETOS
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' Perceptions and deductions are totalled again here, after the tax, deductions and
            ' provisions have been written.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub
    '______________________________________________


End Class
