' Computes the earnings side of a payroll run for one worker. Each p_ method reads the worker, the
' period and captured values from a shared concept collection keyed by codes such as "01", "DVIG"
' and "PGR1", then writes Total, Exento and Gravado back into that same collection. Several
' methods add to the running earnings total "PGR1", and some read or add to the day counter
' "DVIG", so call order matters: p_01_Sueldo sets or reads DVIG before p_02_SeptimoDia adds to it.
' p_10_HORAS_EXTRAS_ sums the overtime rows and splits each amount into exempt and taxed parts
' through the private SUB_ helpers, which cap the exempt share using the minimum wage from
' MOD_FUNCIONES.GetSalarioMinimo_. Every method catches its own exceptions and shows a message
' box, so a failure leaves in the collection whatever values were already written.
Imports System.Data.SqlClient
Imports MinetraCore._5._2._5._2


Imports MinetraLogic._5._2._5._2
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_GARDARIO
    Implements I_FORMULARIO

#Region "PERCEPCIONES"

    ''' <summary>
    ''' Base salary, concept "01". A captured Cap1 is a day count and a captured Cap2 is a fixed
    ''' amount. Without a capture, the first letter of the operation mode chooses daily pay ("A") or
    ''' the monthly salary ("C"). With any other mode letter and no capture, Total keeps the value
    ''' it came in with. The period, annual, balance and overtime arguments are not read.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                ByVal mPERIODO As CLS_PERIODO,
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                )
        Try
            Dim THIS_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            With (mCONCEPTOS)
                '------------------------------------------------- INICIO  PERCPCIONES
                'capturado
                If (.Item("01").Capturado = True) Then
                    ' Captured days replace DVIG outright rather than adding to it, so any earlier
                    ' addition to DVIG is lost; p_02_SeptimoDia depends on running after this.
                    ' Example: Cap1 = 6 and SueldoDiario = 300 gives DVIG 6 and Total 1800.
                    If .Item("01").Cap1 <> 0 Then
                        .Item("DVIG").Total = .Item("01").Cap1
                        .Item("01").Total = (THIS_TRABAJADOR.SueldoDiario * .Item("01").Cap1)
                    ElseIf .Item("01").Cap2 <> 0 Then
                        .Item("01").Total = .Item("01").Cap2
                    Else
                        .Item("01").Total = 0.0
                    End If
                    'original
                ElseIf (Mid(LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.Modo_Operacion, 1, 1) = "A") Then
                    ' Mode "A" takes the day count from DVIG and also records it in Cap1, so the
                    ' concept carries the days it was paid for.
                    .Item("01").Cap1 = .Item("DVIG").Total
                    .Item("01").Total = (THIS_TRABAJADOR.SueldoDiario * .Item("DVIG").Total)
                    'mensual
                ElseIf (Mid(LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.Modo_Operacion, 1, 1) = "C") Then
                    .Item("01").Total = THIS_TRABAJADOR.SueldoMensual
                End If
                ' Salary is fully taxed, and its Total is added to PGR1 whichever branch ran, even
                ' when Total was left unchanged.
                .Item("01").Exento = 0
                .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                .Item("PGR1").Total += .Item("01").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seventh-day pay, concept "02". It both reads DVIG and adds its own day count to it, so it
    ''' must run after p_01_Sueldo has set DVIG. Unlike the salary, this total is not added to PGR1
    ''' here.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                          )
        Try

            With (mCONCEPTOS.Item("02"))
                'capturado
                If .Capturado = True Then
                    ' Only Cap1 is treated as days and added to DVIG. Cap2 and Cap3 are taken as
                    ' amounts and checked in that order, so the first nonzero one wins.
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DVIG").Total += .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                    'original
                Else
                    ' Derived days scale with the days already in DVIG: with DVIG at 6, Cap1 comes
                    ' out at about 1.0 and Total at one day of SueldoDiario. Because Cap1 is added
                    ' back into DVIG, a second call in the same run would add to it again.
                    Dim oDias As Object = mCONCEPTOS.Item("DVIG").Total
                    .Cap1 = oDias * 0.16666666666666674
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    mCONCEPTOS.Item("DVIG").Total += .Cap1
                End If
            End With
            mCONCEPTOS.Item("02").Exento = 0.0
            mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paternity leave, concept "02P". Without a capture, the day count comes from the DPXP concept
    ''' and is paid at SueldoDiario per day. The result is fully taxed and is not added to PGR1
    ''' here.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                          )
        Try

            With (mCONCEPTOS.Item("02P"))
                'capturado
                If .Capturado = True Then
                    ' A captured Cap1 is used as the amount itself; it is not multiplied by the
                    ' daily wage as in the other day-based concepts.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0.0
                    End If
                    'original
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Annual bonus, concept "03". The first nonzero of Cap1, Cap2 and Cap3 becomes Total, and
    ''' Capturado is not checked. If all three are zero, Total keeps its incoming value, which is
    ''' still added to PGR1 and treated as fully taxed.
    ''' </summary>
    Public Function p_03_BonificacionAnual(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                          )
        Try
            With (mCONCEPTOS)
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0.0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Extra rooms, concept "04". Only a captured, nonzero Cap1 sets Total, as Cap1 times the
    ''' CuartosExtras rate in the global parameters. Example: Cap1 = 3 with a rate of 50 gives 150.
    ''' In every other case the incoming Total is kept and still added to PGR1.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                         )
        Try
            With (mCONCEPTOS)
                If .Item("04").Capturado = True Then
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = (.Item("04").Cap1 * LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.CuartosExtras)
                    End If
                End If
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0.0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pending days, concept "05", with the day count held in "DPEND". DPEND is cleared first, but
    ''' the "05" total is set only when days are found; otherwise its incoming value is what reaches
    ''' PGR1.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                          )
        Try
            With (mCONCEPTOS)
                .Item("DPEND").Total = 0.0
                If .Item("DPEND").Capturado = True Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                    End If
                Else
                    ' Days are derived only for a worker who had no earnings in the previous
                    ' period and whose last movement is "A" or "R" and falls inside that period's
                    ' dates. The count runs from the movement date to the start of the current
                    ' period. Example: a movement on the 10th with the period starting on the 16th
                    ' gives 6 days, paid at SueldoDiario.
                    If (mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") AndAlso (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt)) Then
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        ' A movement dated after the period start would give a negative count, so
                        ' it is clamped to zero days and a zero amount.
                        If (.Item("DPEND").Total < 0) Then
                            .Item("DPEND").Total = 0
                        End If
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                    End If
                End If
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0.0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Commissions, concept "06", follow the same rule as the annual bonus. The first nonzero
    ''' capture field becomes Total, otherwise the incoming Total is kept, and the result is added
    ''' to PGR1 as fully taxed.
    ''' </summary>
    Public Function p_06_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                 ByVal mPERIODO As CLS_PERIODO,
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                 )
        Try
            With (mCONCEPTOS)
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If
                .Item("PGR1").Total += .Item("06").Total
                .Item("06").Exento = 0.0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_06_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overtime. All overtime rows are summed into one record. Hours up to 18 are paid at double
    ''' rate and the rest at triple rate, and holiday ("17") and rest-day ("18") work is paid as
    ''' well. Each gross amount goes to its concept, and its exempt part goes to the matching EX
    ''' concept and to Exento. IsSemanaTrunca on the summed record decides whether current or
    ''' earlier hours are used. Nothing is done when the overtime collection is Nothing.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION
                   )
        If Not (mCONCEPTOSHrs Is Nothing) Then
            Try
                Dim monto_01 As Double = 0
                Dim mTIEMPoEXTRA As CLS_TIEMPoEXTRA
                With (mCONCEPTOS)
                    ' Only these totals are reset. Cap1 of 10, 17 and 18, and the totals
                    ' of 17, 18, EX17 and EX18, are not, so the += below adds onto whatever
                    ' they already hold.
                    .Item("10").Total = 0.0
                    .Item("EX10").Total = 0.0
                    .Item("11").Total = 0.0
                    .Item("BIMS").Total = 0.0

                    ' The summed record starts empty. Its Descanso, Festivo and HorasExtra fields
                    ' add up across all rows, while ClavePeriodo and Semana keep the last row's
                    ' values.
                    mTIEMPoEXTRA = New CLS_TIEMPoEXTRA
                    Dim bPrimero As Boolean = True
                    '1
                    For Each Tex As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                        With (mTIEMPoEXTRA)
                            .DescansoActuales += Tex.DescansoActuales
                            .DescansoAnteriores += Tex.DescansoAnteriores
                            .DescansoTotal += Tex.DescansoTotal
                            .FestivoActual += Tex.FestivoActual
                            .FestivoAnteriores += Tex.FestivoAnteriores
                            .FestivoTotal += Tex.FestivoTotal
                            .HorasExtraActuales += Tex.HorasExtraActuales
                            .HorasExtraAnteriores += Tex.HorasExtraAnteriores
                            .HorasExtraTotales += Tex.HorasExtraTotales
                            mTIEMPoEXTRA.ClavePeriodo = Tex.ClavePeriodo
                            ' Total is borrowed as a counter here. It goes up by one for each
                            ' row whose Semana differs from the row before it. The first row
                            ' is not counted. The count only decides nExentos below.
                            .Total += IIf(Not bPrimero AndAlso mTIEMPoEXTRA.Semana <> Tex.Semana, 1, 0)
                            bPrimero = False
                            mTIEMPoEXTRA.Semana = Tex.Semana
                        End With
                    Next
                    '2
                    Dim Horas_Extras_Semanal As Double = 0
                    Dim nHORAS As Integer = 18
                    ' When the rows span more than one Semana, the exempt allowance doubles:
                    ' nExentos is 2 if the counter found a change and 1 otherwise. The helpers
                    ' multiply their minimum-wage cap by this value.
                    Dim nExentos As Double = IIf(mTIEMPoEXTRA.Total > 0, 2, 1)
                    ' Total is reset here so that the week counter does not stay in the record.
                    mTIEMPoEXTRA.Total = 0

                    Dim Monto As Double() 'Decimal
                    Dim MontoTriples As Double()
                    Dim MontoFestivo(3) As Double
                    Dim MontoDescanso As Double()
                    Dim cant As Double
                    '3
                    Select Case mTIEMPoEXTRA.IsSemanaTrunca
                        Case False
                            ' Example: 22 current hours pays 18 at double rate and 4 at triple
                            ' rate. With 12 hours, all 12 go to the double-rate branch.
                            If mTIEMPoEXTRA.HorasExtraActuales > nHORAS Then
                                cant = nHORAS
                                Monto = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, cant, 0, nExentos)
                                .Item("10").Cap1 += cant
                                .Item("10").Total += Monto(0)
                                .Item("EX10").Total += Monto(1)
                                .Item("PGR1").Total += Monto(2)
                                .Item("10").Exento += Monto(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                cant = mTIEMPoEXTRA.HorasExtraActuales - nHORAS

                                ' A nonzero captured Cap1 on "11" replaces the computed count of
                                ' triple-rate hours.
                                If .Item("11").Cap1 <> 0 Then
                                    cant = .Item("11").Cap1
                                End If

                                MontoTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, cant)
                                .Item("11").Cap1 = cant
                                .Item("11").Total += MontoTriples(0)
                                .Item("PGR1").Total += MontoTriples(2)
                                .Item("11").Exento = 0.0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                            Else
                                cant = mTIEMPoEXTRA.HorasExtraActuales
                                Monto = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, cant, 0, nExentos)
                                .Item("10").Cap1 += cant
                                .Item("10").Total += Monto(0)
                                .Item("EX10").Total += Monto(1)
                                .Item("PGR1").Total += Monto(2)
                                .Item("10").Exento += Monto(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                ' At 18 hours or fewer, triple pay is computed only when "11"
                                ' carries a captured hour count.
                                If .Item("11").Cap1 <> 0 Then
                                    cant = .Item("11").Cap1
                                    MontoTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, cant)
                                    .Item("11").Cap1 = cant
                                    .Item("11").Total += MontoTriples(0)
                                    .Item("PGR1").Total += MontoTriples(2)
                                    .Item("11").Exento = 0.0
                                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                                End If
                            End If

                            ' With a captured amount in Cap2, that amount becomes the holiday
                            ' Total, but the exempt and taxed parts still come from the computed
                            ' holiday pay.
                            If .Item("17").Cap2 <> 0 Then
                                cant = mTIEMPoEXTRA.FestivoActual
                                MontoFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, cant, Monto(1), nExentos)
                                .Item("17").Total = .Item("17").Cap2
                                .Item("EX17").Total += MontoFestivo(1)
                                .Item("PGR1").Total += MontoFestivo(2)
                                .Item("17").Exento += MontoFestivo(1)
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            Else
                                cant = mTIEMPoEXTRA.FestivoActual
                                MontoFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, cant, Monto(1), nExentos)
                                .Item("17").Cap1 += cant
                                .Item("17").Total += MontoFestivo(0)
                                .Item("EX17").Total += MontoFestivo(1)
                                .Item("PGR1").Total += MontoFestivo(2)
                                .Item("17").Exento += MontoFestivo(1)
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            End If

                            cant = mTIEMPoEXTRA.DescansoActuales
                            ' The rest-day exempt cap is reduced by the exempt amounts already
                            ' given to double hours and holidays, so all three share one
                            ' allowance.
                            MontoDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, cant, Monto(1) + MontoFestivo(1), nExentos)
                            .Item("18").Cap1 += cant
                            .Item("18").Total += MontoDescanso(0)
                            .Item("EX18").Total += MontoDescanso(1)
                            .Item("PGR1").Total += MontoDescanso(2)
                            .Item("18").Exento += MontoDescanso(1)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        ' Truncated-week branch. The same steps run on the earlier-period hours
                        ' and days, and each helper is called twice, with the second call taking a
                        ' value from the first as its previous amount. Only the second result is
                        ' posted.
                        Case Else
                            If mTIEMPoEXTRA.HorasExtraAnteriores > nHORAS Then
                                cant = nHORAS
                                Monto = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, cant, 0, nExentos)
                                Dim ac As Double = Monto(0)
                                Dim ac1 As Double = Monto(1)
                                Dim ac2 As Double = Monto(2)
                                Monto = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, cant, ac1, nExentos)
                                .Item("10").Cap1 += cant
                                .Item("10").Total += Monto(0)
                                .Item("EX10").Total += Monto(1)
                                .Item("PGR1").Total += Monto(2)
                                .Item("10").Exento += Monto(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                cant = mTIEMPoEXTRA.HorasExtraAnteriores - nHORAS
                                ' In this branch the triple-rate amount goes only to the "11"
                                ' Total and is not added to PGR1, and a captured Cap1 on "11" does
                                ' not replace the hour count.
                                MontoTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, cant)
                                Dim ac3 As Double = MontoTriples(0)
                                Dim ac4 As Double = MontoTriples(1)
                                Dim ac5 As Double = MontoTriples(2)
                                .Item("11").Cap1 = cant
                                .Item("11").Total += MontoTriples(0)
                                .Item("11").Exento = 0.0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                            Else
                                cant = mTIEMPoEXTRA.HorasExtraAnteriores
                                Monto = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, cant, 0, nExentos)
                                Dim ac As Double = Monto(0)
                                Dim ac1 As Double = Monto(1)
                                Dim ac2 As Double = Monto(2)
                                Monto = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, cant, ac1, nExentos)
                                .Item("10").Cap1 += cant
                                .Item("10").Total += Monto(0)
                                .Item("EX10").Total += Monto(1)
                                .Item("PGR1").Total += Monto(2)
                                .Item("10").Exento += Monto(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            End If

                            ' With a captured holiday amount no holiday pay is computed, so
                            ' MontoFestivo stays all zeros and the rest-day cap below is reduced
                            ' only by the double-hour exemption.
                            If .Item("17").Cap2 <> 0 Then
                                .Item("17").Total = .Item("17").Cap2
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            Else
                                cant = mTIEMPoEXTRA.FestivoAnteriores
                                MontoFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, cant, Monto(1), nExentos)

                                Dim ac As Double = MontoFestivo(0)
                                Dim ac1 As Double = MontoFestivo(1)
                                Dim ac2 As Double = MontoFestivo(2)
                                ' The second holiday call passes the gross holiday amount from the
                                ' first call as its previous amount.
                                MontoFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, cant, ac, nExentos)

                                .Item("17").Cap1 += cant
                                .Item("17").Total += MontoFestivo(0)
                                .Item("EX17").Total += MontoFestivo(1)
                                .Item("PGR1").Total += MontoFestivo(2)
                                .Item("17").Exento += MontoFestivo(1)
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            End If

                            cant = mTIEMPoEXTRA.DescansoAnteriores
                            MontoDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, cant, Monto(1) + MontoFestivo(1), nExentos)
                            Dim act As Double = MontoDescanso(0)
                            Dim act1 As Double = MontoDescanso(1)
                            Dim act2 As Double = MontoDescanso(2)

                            ' The second rest-day call passes the first call's gross rest-day
                            ' amount, not the exempt amounts, as its previous amount. The cap
                            ' therefore becomes five minimum wages times nExentos minus that gross
                            ' amount, floored at zero.
                            MontoDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, cant, act, nExentos)
                            .Item("18").Cap1 += cant
                            .Item("18").Total += MontoDescanso(0)
                            .Item("EX18").Total += MontoDescanso(1)
                            .Item("PGR1").Total += MontoDescanso(2)
                            .Item("18").Exento += MontoDescanso(1)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End Select
                    ' EX17 and EX18 are not reset on entry, so EXEN receives their full
                    ' accumulated totals, not only this call's share.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total
                End With
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
            End Try
        End If
    End Function

#Region "CALCULOS"

    ''' <summary>
    ''' Triple-rate hours. Pay is SueldoDiario / 8 times 3 per hour. The gross goes in index 0 and
    ''' the taxed amount in index 2, while index 1, the exempt part, stays zero. Example:
    ''' SueldoDiario 400 and 4 hours gives 50 × 3 × 4 = 600. Zero or negative hours return all
    ''' zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Try
            With (mTRABAJADOR)
                Dim Monto(3) As Double
                If Horas > 0 Then
                    Monto(0) = (((.SueldoDiario / 8) * 3) * Horas)
                    Monto(2) = Monto(0)
                    Monto(2) = Monto(0)
                End If
                Return Monto
            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Double-rate hours. Gross pay is SueldoDiario / 8 times 2 per hour. A worker at or below the
    ''' minimum wage gets the whole gross as exempt, with nothing taxed. Otherwise half the gross is
    ''' exempt up to a cap of five minimum wages times nExentos, and the rest is taxed. Example:
    ''' SueldoDiario 400, minimum 200, nExentos 1 and 9 hours give gross 900 and cap 1000, so 450 is
    ''' exempt and 450 taxed.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()
        Try
            With (mTRABAJADOR)
                Dim Monto(3) As Double
                Dim salarioMin As Double
                Dim MontoExento As Double
                If Horas > 0 Then
                    salarioMin = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    MontoExento = salarioMin * 5 * nExentos
                    Monto(0) = (((.SueldoDiario / 8) * 2) * Horas)
                    If .SueldoDiario <= salarioMin Then
                        Monto(1) = Monto(0)
                    Else
                        If Monto(0) / 2 <= MontoExento Then
                            Monto(1) = Monto(0) / 2
                            Monto(2) = Monto(0) / 2
                        Else
                            Monto(1) = MontoExento
                            Monto(2) = Monto(0) - MontoExento
                        End If
                    End If
                End If
                Return Monto
            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest-day work. Gross pay is twice SueldoDiario per day, split like the double-rate hours,
    ''' except that the cap of five minimum wages times nExentos is first reduced by MontoAnterior
    ''' and floored at zero. Example: SueldoDiario 400, minimum 200, nExentos 1, MontoAnterior 450
    ''' and 1 day give gross 800 and cap 550, so 400 is exempt and 400 taxed. With MontoAnterior
    ''' 1200 the cap is 0 and all 800 is taxed.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Try
            With (mTRABAJADOR)
                Dim Monto(3) As Double
                Dim salarioMin As Double
                Dim MontoExento As Double
                If Dias > 0 Then
                    salarioMin = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    MontoExento = salarioMin * 5 * nExentos - MontoAnterior
                    If MontoExento < 0 Then MontoExento = 0
                    Monto(0) = (.SueldoDiario * 2) * Dias
                    If .SueldoDiario <= salarioMin Then
                        Monto(1) = Monto(0)
                    Else
                        If Monto(0) / 2 <= MontoExento Then
                            Monto(1) = Monto(0) / 2
                            Monto(2) = Monto(0) / 2
                        Else
                            Monto(1) = MontoExento
                            Monto(2) = Monto(0) - MontoExento
                        End If
                    End If
                End If
                Return Monto
            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
#End Region

#End Region

End Class
