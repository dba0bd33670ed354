' Computes the per-concept amounts of a settlement run for one worker. Every method reads captured
' entries (Capturado with Cap1 to Cap3) or derived data, then writes Total, Exento and Gravado on
' entries of the shared concept collection, keyed by codes such as "10", "EX10" or "PGR1". The
' exempt-amount entries (EX10, EX17, EX18, EX19, EX44) and the taxable accumulator PGR1 are shared
' between methods, so a later step reads or adds to what an earlier one left.
' ProcesarCalculoFiniquito drives the run in a fixed order: day counts first, then perceptions,
' perception totals, deductions, provisions and final totals. Each step catches its own errors and
' shows them in a message box, so a failing step can leave its concepts partly updated while the
' run goes on.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports System.Windows.Forms

Partial Public Class CLS_GARDAZO_fin
    Inherits CLS_GARDAZO

    ''' <summary>
    ''' Pays the vacation-balance days of concept "20B" at the worker's daily salary, all of it
    ''' taxable. Captured days in Cap1 take priority. Otherwise, when the settlement's PagaVac is
    ''' "SI", the balance, benefit and duration come from the worker's row in the global
    ''' gdtVACACIONESSALDOS table. In every other case the days stay zero, so Total is zero.
    ''' </summary>
    Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            With mFINIQUITO
                Dim REGS() As DataRow
                ' Inside this block a leading dot refers to mCONCEPTOS and not to the outer
                ' mFINIQUITO, which is why the settlement is named in full where it is needed.
                With mCONCEPTOS

                    Dim DiasVac As Double = 0
                    Dim DiasPrest As Integer = 0
                    Dim Duracion As Integer = 0

                    If .Item("20B").Capturado Then
                        ' Captured days are used exactly as entered, and the balance table is not
                        ' consulted.
                        DiasVac = .Item("20B").Cap1

                    ElseIf mFINIQUITO.PagaVac = "SI" Then

                        ' Only the first row matching the worker key is used. When no row matches,
                        ' all three locals stay at zero.
                        REGS = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")

                        If REGS.Length > 0 Then

                            DiasVac = REGS(0).Item("SALDO")
                            DiasPrest = REGS(0).Item("PRESTACION")
                            Duracion = REGS(0).Item("DURACION")

                            .Item("20B").Cap1 = DiasVac
                            .Item("20B").Cap2 = DiasPrest
                            .Item("20B").Cap3 = Duracion

                        End If
                    End If
                    ' The locals are written back in every branch. When nothing was captured and
                    ' no balance row was found, Cap1 to Cap3 therefore end at zero.
                    .Item("20B").Cap1 = DiasVac
                    .Item("20B").Cap2 = DiasPrest
                    .Item("20B").Cap3 = Duracion

                    ' For example, 6.5 balance days at a daily salary of 400 give a Total of 2600,
                    ' with Exento 0 and Gravado 2600.
                    .Item("20B").Total = DiasVac * mTRABAJADOR.SueldoDiario
                    .Item("20B").Exento = 0
                    .Item("20B").Gravado = .Item("20B").Total

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds concept "44" and seeds the shared exempt entry EX44.
    ''' p_44A_LiquidacionFondoAhorroEmpresa adds to EX44 afterwards, so this method must run first,
    ''' as the driver does.
    ''' </summary>
    Public Overrides Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim ConceptoI As CLS_CONCEPTO
            With mCONCEPTOS
                ConceptoI = .Item("44")
                With ConceptoI
                    If .Capturado Then
                        ' The first non-zero of Cap1, Cap2 and Cap3 becomes the Total. If all
                        ' three are zero, the Total is zero.
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                        ' The captured amount is added to the Exento the concept already holds
                        ' rather than replacing it. EX44 is then overwritten with that sum.
                        ConceptoI.Exento += .Total
                        mCONCEPTOS.Item("EX44").Total = ConceptoI.Exento
                    Else
                        ' Without a captured value, the Total starts from the "54" balance if that
                        ' balance exists. Otherwise it keeps whatever value it already held. The
                        ' current Total of concept "42" is then added to both Total and Exento, so
                        ' p_42_FONDO_AHORRO_ must have run before this. For example, a balance of
                        ' 5000 and a "42" Total of 300 give Total, Exento and EX44 of 5300.
                        If Not mSALDOS.Item("54") Is Nothing Then
                            .Total = mSALDOS.Item("54").Saldo
                            .Exento = mSALDOS.Item("54").Saldo
                        End If
                        .Total += mCONCEPTOS.Item("42").Total
                        .Exento += mCONCEPTOS.Item("42").Total
                        mCONCEPTOS.Item("EX44").Total = ConceptoI.Exento
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_44_LiquidacionFondoAhorroTrabajador for concept "44A", using the "54A" balance.
    ''' Here EX44 is increased instead of set, so it relies on the "44" step having already written
    ''' EX44 in the same run.
    ''' </summary>
    Public Overrides Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim ConceptoI As CLS_CONCEPTO
            With mCONCEPTOS
                ConceptoI = .Item("44A")
                With ConceptoI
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
                        ConceptoI.Exento += .Total
                        ' Adds this concept's Exento on top of the EX44 value that the "44" step
                        ' left.
                        mCONCEPTOS.Item("EX44").Total += .Exento
                    Else
                        If Not mSALDOS.Item("54A") Is Nothing Then
                            .Total = mSALDOS.Item("54A").Saldo
                            .Exento = mSALDOS.Item("54A").Saldo
                        End If
                        ' Concept "42" is added here as well as in the "44" step. With "54A" at
                        ' 5000 and "42" at 300, EX44 grows from 5300 to 10600.
                        .Total += mCONCEPTOS.Item("42").Total
                        .Exento += mCONCEPTOS.Item("42").Total

                        mCONCEPTOS.Item("EX44").Total += .Exento

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Acts only when "44B" is captured, taking the first non-zero capture value as Total.
    ''' Otherwise the concept is left untouched, and Exento and Gravado are never set here.
    ''' </summary>
    Function p_44B_LiquidacionEjercicioAntFondoTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim ConceptoI As CLS_CONCEPTO

            With mCONCEPTOS
                ConceptoI = .Item("44B")
                With ConceptoI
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
            End With
        Catch ex As Exception
            MessageBox.Show("p_44B_LiquidacionEjercicioAntFondoTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-only rule as the "44B" step, applied to concept "44C". An uncaptured concept
    ''' keeps whatever Total it already had.
    ''' </summary>
    Function p_44C_LiquidacionEjercicioAntFondoEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim ConceptoI As CLS_CONCEPTO

            With mCONCEPTOS
                ConceptoI = .Item("44C")
                With ConceptoI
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
            End With
        Catch ex As Exception
            MessageBox.Show("p_44C_LiquidacionEjercicioAntFondoEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays overtime from the weekly time rows. The rows are first merged per week into
    ''' ColArreglada. Each merged week is then split into double hours (the first 9) and triple
    ''' hours (the rest), and the result is accumulated into concepts "10", "11", EX10, PGR1 and
    ''' finally EXEN.
    ''' </summary>
    Public Overrides Function p_10_HorasExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' When no time collection is passed, nothing runs at all, including the resets of "10",
        ' "EX10" and "11" below, so their earlier values remain.
        If mCONCEPTOSHrs Is Nothing = False Then

            Try
                Dim Porcentaje As Double
                Dim ConceptoT As CLS_TIEMPoEXTRA
                Dim ConceptoE As CLS_TIEMPoEXTRA
                Dim ColArreglada As CLS_TIEMPoEXTRA_COLLECTION
                Dim Sem As Integer
                Dim ResDoble() As Double
                Dim ResTriple() As Double
                With mCONCEPTOS
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0

                    ColArreglada = New CLS_TIEMPoEXTRA_COLLECTION

                    ' A row is merged into the previous week's accumulator only when its Semana
                    ' equals the week of the row just before it. Rows of one week must therefore
                    ' arrive next to each other, or that week is added again as a new entry.
                    For Each ConceptoT In mCONCEPTOSHrs
                        If Not ConceptoT.Semana = Sem Then
                            ConceptoE = New CLS_TIEMPoEXTRA
                            ConceptoE.ClaveConcepto = ConceptoT.Semana.ToString
                        Else
                            ' A repeated week is fetched back from ColArreglada by the week number
                            ' as text.
                            ConceptoE = ColArreglada.Item(ConceptoT.Semana.ToString)

                        End If
                        With ConceptoE
                            .DescansoActuales += ConceptoT.DescansoActuales
                            .DescansoAnteriores += ConceptoT.DescansoAnteriores
                            .DescansoTotal += ConceptoT.DescansoTotal
                            .FestivoActual += ConceptoT.FestivoActual
                            .FestivoAnteriores += ConceptoT.FestivoAnteriores
                            .FestivoTotal += ConceptoT.FestivoTotal
                            .HorasExtraActuales += ConceptoT.HorasExtraActuales
                            .HorasExtraAnteriores += ConceptoT.HorasExtraAnteriores
                            .HorasExtraTotales += ConceptoT.HorasExtraTotales
                            ' ClavePeriodo ends as that of the last row merged into the week. The
                            ' truncated flag is ORed, so one truncated row marks the whole week.
                            .ClavePeriodo = ConceptoT.ClavePeriodo
                            .IsSemanaTrunca = .IsSemanaTrunca Or ConceptoT.IsSemanaTrunca
                        End With
                        With ConceptoE
                            .Semana = ConceptoT.Semana
                            If Not ConceptoT.Semana = Sem Then ColArreglada.Add(ConceptoE)
                        End With
                        Sem = ConceptoT.Semana
                    Next

                    For Each ConceptoT In ColArreglada

                        ' A Porcentaje of 1 is passed as the exempt multiplier, so each week's
                        ' exempt cap is five reference days.
                        Porcentaje = 1
                        With ConceptoT
                            ' For example, 12 current hours give 9 double hours and 3 triple
                            ' hours, while 7 hours give 7 double hours and none triple.
                            .HorasExtraDobles += IIf(ConceptoT.HorasExtraActuales >= 9, 9, ConceptoT.HorasExtraActuales)
                            .HorasExtraTriples += IIf(ConceptoT.HorasExtraActuales >= 9, ConceptoT.HorasExtraActuales - 9, 0)

                        End With

                        'DOBLES
                        If ConceptoT.IsSemanaTrunca = False Then
                            ' The result holds the amount at index 0, the exempt part at 1 and the
                            ' taxable part at 2. A fresh cap applies to each week because
                            ' MontoAnterior is passed as 0.
                            ResDoble = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, ConceptoT.HorasExtraDobles, 0, Porcentaje, .Item("10").Exento_UMA)
                            With .Item("10")
                                .Cap1 += ConceptoT.HorasExtraDobles
                                .Total += ResDoble(0)
                                mCONCEPTOS.Item("EX10").Total += ResDoble(1)
                                mCONCEPTOS.Item("PGR1").Total += ResDoble(2)
                                ' Exento and Gravado accumulate week by week, so Gravado always
                                ' equals Total minus the exempt sum so far.
                                .Exento += ResDoble(1)
                                .Gravado = .Total - .Exento
                            End With
                            'TRIPLES
                            ResTriple = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, ConceptoT.HorasExtraTriples)
                            With .Item("11")
                                .Cap1 += ConceptoT.HorasExtraTriples
                                .Total += ResTriple(0)
                                mCONCEPTOS.Item("PGR1").Total += ResTriple(2)
                                ' Triple hours carry no exempt part, so the full amount goes to
                                ' PGR1 and to Gravado.
                                .Exento = 0
                                .Gravado = .Total - .Exento
                            End With
                        End If

                    Next
                    ' EXEN adds EX17 and EX18 as they stand from earlier steps, alongside the EX10
                    ' just built here.
                    With .Item("EXEN")
                        .Total += mCONCEPTOS.Item("EX10").Total
                        .Total += mCONCEPTOS.Item("EX17").Total
                        .Total += mCONCEPTOS.Item("EX18").Total
                    End With

                End With

            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
            End Try
        End If
    End Function


    ''' <summary>
    ''' Computes concepts "10", "11", "17" and "18" from captured entries only; this is the overtime
    ''' step the driver uses. All four share one exempt cap in the order 10, 17, 18. Each later
    ''' concept may only use what the earlier exempt amounts left, and every taxable part is added
    ''' to PGR1, which is not reset here.
    ''' </summary>
    Function p_10_HORAS_EXTRAS_FIN2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'HORAS EXTRAS DOBLES 
            Dim MultHrs As Integer
            Dim maxExento As Double

            With mCONCEPTOS
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' The multiplier comes from concept "10"'s Cap1 hours (1 below 9 hours, otherwise
                ' 2) and is reused for the caps of "17" and "18".
                MultHrs = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then
                    ' Cap1 holds hours, paid at a quarter of the daily salary per hour (daily / 8
                    ' × 2), and Cap2 holds a direct amount. When both or neither are non-zero, the
                    ' Total stays at the zero set above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8 * 2) * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' The cap is five days of the reference value chosen by Exento_UMA, times
                    ' MultHrs. For example, with a daily salary of 800 and 6 hours, Total is 1200.
                    ' With a reference of 100, the cap is 500; half of 1200 is 600, which exceeds
                    ' 500, so Exento is 500 and 700 goes to PGR1.
                    maxExento = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * MultHrs
                    ' A worker at or below SalarioMinimoDf has the whole amount exempt, and
                    ' nothing is added to PGR1.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ElseIf (.Item("10").Total / 2) <= maxExento Then
                        .Item("EX10").Total = (.Item("10").Total / 2)
                        .Item("PGR1").Total += (.Item("10").Total / 2)
                        .Item("10").Exento = (.Item("10").Total / 2)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        .Item("EX10").Total = maxExento
                        .Item("PGR1").Total += (.Item("10").Total - maxExento)
                        .Item("10").Exento = maxExento
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                    End If
                End If

                ' Triple hours are Cap1 × (daily / 8 × 3) and fully taxable. For example, a daily
                ' salary of 800 and 2 hours give 600, all added to PGR1.
                If .Item("11").Capturado Then
                    .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8 * 3) * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                'festivo trabajado 1 previo al calculo.
                If .Item("17").Capturado Then
                    ' Cap1 holds days paid at double the daily salary. The exempt half is limited
                    ' to the cap minus EX10. With a cap of 500, EX10 of 300 and a Total of 1600,
                    ' EX17 is 200 and 1400 goes to PGR1.
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = (mTRABAJADOR.SueldoDiario * 2) * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    ' The cap is recomputed with concept "17"'s own Exento_UMA flag, but it keeps
                    ' the multiplier taken from concept "10".
                    maxExento = IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * MultHrs
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    ElseIf (.Item("17").Total / 2) + .Item("EX10").Total <= maxExento Then
                        .Item("EX17").Total = (.Item("17").Total / 2)
                        .Item("PGR1").Total += (.Item("17").Total / 2)
                        .Item("17").Exento = (.Item("17").Total / 2)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        .Item("EX17").Total = maxExento - .Item("EX10").Total
                        .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                        .Item("17").Exento = maxExento - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                    End If
                End If

                ' Concept "18" follows the same day-based rule, but its exempt share is what
                ' remains after both EX10 and EX17.
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = (mTRABAJADOR.SueldoDiario * 2) * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    maxExento = IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * MultHrs
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= maxExento Then
                            .Item("EX18").Total = (.Item("18").Total / 2)
                            .Item("PGR1").Total += (.Item("18").Total / 2)
                            .Item("18").Exento = (.Item("18").Total / 2)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = maxExento - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = maxExento - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' When EX10 and EX17 already exceed the cap, the remainder is negative,
                        ' and EX18 is floored at zero.
                        If .Item("EX18").Total <= 0 Then
                            .Item("EX18").Total = 0
                        End If
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Returns a four-slot array: index 0 holds the double-hour amount, index 1 the exempt part and
    ''' index 2 the taxable part. Index 3 is never written. After an error, the message is shown and
    ''' the function returns Nothing.
    ''' </summary>
    Public Overrides Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal ExentoUMA As Boolean) As Double()
        Dim MaxExento As Double
        Dim TOTAL_EXTRAS_DOBLES(3) As Double
        Try
            With mTRABAJADOR
                ' The cap is five reference days times nExentos, with the reference picked by
                ' ExentoUMA. Half of the amount is exempt up to that cap, and the rest is taxable.
                MaxExento = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos
                TOTAL_EXTRAS_DOBLES(0) = (.SueldoDiario / 8 * 2) * Horas
                ' In the low-salary branch, everything is exempt and index 2 stays zero.
                If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    TOTAL_EXTRAS_DOBLES(1) = TOTAL_EXTRAS_DOBLES(0)
                ElseIf (TOTAL_EXTRAS_DOBLES(0) / 2) <= MaxExento Then
                    TOTAL_EXTRAS_DOBLES(1) = (TOTAL_EXTRAS_DOBLES(0) / 2)
                    TOTAL_EXTRAS_DOBLES(2) = (TOTAL_EXTRAS_DOBLES(0) / 2)
                Else
                    TOTAL_EXTRAS_DOBLES(1) = MaxExento
                    TOTAL_EXTRAS_DOBLES(2) = (TOTAL_EXTRAS_DOBLES(0) - MaxExento)
                End If

            End With
            Return TOTAL_EXTRAS_DOBLES
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Triple hours are fully taxable. Index 0 and index 2 both hold daily / 8 × 3 × hours, and
    ''' index 1 stays zero.
    ''' </summary>
    Public Overrides Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim TOTAL_EXTRAS_TRIPLES(3) As Double
        Try
            With mTRABAJADOR
                TOTAL_EXTRAS_TRIPLES(0) = (.SueldoDiario / 8 * 3) * Horas
                TOTAL_EXTRAS_TRIPLES(2) = TOTAL_EXTRAS_TRIPLES(0)
                TOTAL_EXTRAS_TRIPLES(2) = TOTAL_EXTRAS_TRIPLES(0)
            End With
            Return TOTAL_EXTRAS_TRIPLES
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices worked holiday days at double the daily salary and returns the amount, exempt and
    ''' taxable parts in slots 0 to 2. MontoAnterior is the exempt amount already used, and it is
    ''' subtracted from this cap.
    ''' </summary>
    Public Overrides Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim MaxExento As Double
        Dim TOTAL_EXTRAS_DOBLES(3) As Double
        Try


            With mTRABAJADOR

                MaxExento = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos

                Dim SBD As Double
                SBD = .SueldoDiario

                ' The daily salary is only swapped for the earlier one when the worker had a
                ' movement in the period and the holidays table has rows.
                If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) = True AndAlso Not gdtFESTIVOS Is Nothing AndAlso gdtFESTIVOS.Rows.Count > 0 Then

                    ' The filter selects holidays from the start cut-off day to the end of its
                    ' month, plus those from the start of the end month up to the end cut-off day.
                    ' When both cut-offs fall in the same month, the filter is narrowed to the
                    ' single day range between them.
                    Dim str As String = "(mes = " & mPERIODO.FechaCorteInicial.Month & " AND dia >= " & mPERIODO.FechaCorteInicial.Day & ") OR" &
                        " (mes = " & mPERIODO.FechaCorteFinal.Month & " AND dia <= " & mPERIODO.FechaCorteFinal.Day & ")"
                    If mPERIODO.FechaCorteInicial.Month = mPERIODO.FechaCorteFinal.Month Then
                        str = "(mes = " & mPERIODO.FechaCorteInicial.Month & " AND dia >= " & mPERIODO.FechaCorteInicial.Day &
                            " AND dia <= " & mPERIODO.FechaCorteFinal.Day & ")"
                    End If

                    Dim FechaTmp As Date

                    Dim REGS As DataRow() = gdtFESTIVOS.Select(str)
                    If REGS.Length > 0 Then
                        ' Only the first matching holiday is used. Its year is taken from the
                        ' start cut-off when its month is the start month, and otherwise from the
                        ' end cut-off.
                        FechaTmp = CDate(REGS(0)("dia").ToString & "/" & REGS(0)("mes").ToString & "/" & If(CInt(REGS(0)("mes")) = mPERIODO.FechaCorteInicial.Month, mPERIODO.FechaCorteInicial.Year, mPERIODO.FechaCorteFinal.Year))

                        ' A holiday on or before the worker's FechaModificacion is priced at
                        ' SalarioAnterior instead of the current daily salary.
                        If FechaTmp <= .FechaModificacion Then
                            SBD = .SalarioAnterior

                        End If

                    End If
                End If


                ' The low-salary test below still uses SueldoDiario, not the possibly substituted
                ' rate. For example, a rate of 500 for 1 day gives 1000. With a cap of 500 and
                ' MontoAnterior of 200, half plus the prior amount is 700, which exceeds 500, so
                ' the exempt part is 300 and the taxable part is 700.
                TOTAL_EXTRAS_DOBLES(0) = (SBD * 2) * Dias
                If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    TOTAL_EXTRAS_DOBLES(1) = TOTAL_EXTRAS_DOBLES(0)
                ElseIf (TOTAL_EXTRAS_DOBLES(0) / 2) + MontoAnterior <= MaxExento Then
                    TOTAL_EXTRAS_DOBLES(1) = (TOTAL_EXTRAS_DOBLES(0) / 2)
                    TOTAL_EXTRAS_DOBLES(2) = (TOTAL_EXTRAS_DOBLES(0) / 2)
                Else
                    TOTAL_EXTRAS_DOBLES(1) = MaxExento - MontoAnterior
                    TOTAL_EXTRAS_DOBLES(2) = (TOTAL_EXTRAS_DOBLES(0) - MaxExento + MontoAnterior)
                End If
            End With
            Return TOTAL_EXTRAS_DOBLES
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like SUB_FESTIVO_, but for rest days worked, always at the current daily salary with
    ''' no holiday lookup.
    ''' </summary>
    Public Overrides Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim MaxExento As Double
        Dim TOTAL_EXTRAS_DOBLES(3) As Double
        Try
            With mTRABAJADOR
                MaxExento = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos
                TOTAL_EXTRAS_DOBLES(0) = (.SueldoDiario * 2) * Dias
                If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    TOTAL_EXTRAS_DOBLES(1) = TOTAL_EXTRAS_DOBLES(0)
                ElseIf ((TOTAL_EXTRAS_DOBLES(0) / 2) + MontoAnterior) <= MaxExento Then
                    TOTAL_EXTRAS_DOBLES(1) = (TOTAL_EXTRAS_DOBLES(0) / 2)
                    TOTAL_EXTRAS_DOBLES(2) = (TOTAL_EXTRAS_DOBLES(0) / 2)
                Else
                    TOTAL_EXTRAS_DOBLES(1) = MaxExento - MontoAnterior
                    TOTAL_EXTRAS_DOBLES(2) = (TOTAL_EXTRAS_DOBLES(0) - MaxExento + MontoAnterior)
                End If

            End With
            Return TOTAL_EXTRAS_DOBLES
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_( : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Recomputes concept "17" and EX17 on its own cap. In the driver it runs after
    ''' p_10_HORAS_EXTRAS_FIN2, so it overwrites the Total, Exento, Gravado and EX17 set there,
    ''' while the PGR1 amount added there remains.
    ''' </summary>
    Public Overrides Function p_17_TiempoExtraFestivoTrabajado(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'festivo trabajado 1 previo al calculo.
            With mCONCEPTOS.Item("17")
                Dim MaxExento As Double

                ' MaxExento here is a single reference day, chosen by AplicaUma = "SI". The
                ' low-salary test below compares the salary against that value, not against
                ' SalarioMinimoDf.
                MaxExento = IIf(mCONCEPTOS.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim MultHrs As Double = 1
                Dim ExentoMaximo As Double
                ' MultHrs is fixed at 1, so the cap is always five reference days and does not
                ' depend on EX10.
                ExentoMaximo = MaxExento * 5 * MultHrs

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Cap1 counts days at double pay, while Cap2 or Cap3 give a direct amount.
                        ' For example, 2 days at a daily salary of 600 give 2400. With a reference
                        ' of 100 the cap is 500, so Exento is 500 and Gravado is 1900.
                        .Total = (.Cap1 * (mTRABAJADOR.SueldoDiario * 2))
                    ElseIf .Cap2 <> 0 Then
                        .Total = (.Cap2)
                    ElseIf .Cap3 <> 0 Then
                        .Total = (.Cap3)
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = 0
                End If
                'Gravado y Exento
                If .Total > 0 Then
                    If mTRABAJADOR.SueldoDiario <= MaxExento Then
                        .Exento = .Total
                        .Gravado = .Total - .Exento
                    ElseIf (.Total * 0.5) <= ExentoMaximo Then
                        .Exento = (.Total * 0.5)
                        .Gravado = .Total - .Exento
                    Else
                        .Exento = ExentoMaximo
                        .Gravado = .Total - .Exento
                    End If
                    mCONCEPTOS.Item("EX17").Total = .Exento
                Else
                    mCONCEPTOS.Item("EX17").Total = 0
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_17_TiempoExtraFestivoTrabajado : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same rules as p_17_TiempoExtraFestivoTrabajado to concept "18" and EX18. In the
    ''' driver it also runs after p_10_HORAS_EXTRAS_FIN2 and replaces the values set there.
    ''' </summary>
    Function p_18_DescansoTrabajado(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("18")
                Dim MaxExento As Double

                MaxExento = IIf(mCONCEPTOS.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim MultHrs As Double = 1
                Dim ExentoMaximo As Double
                ExentoMaximo = MaxExento * 5 * MultHrs

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = (.Cap1 * (mTRABAJADOR.SueldoDiario * 2))
                    ElseIf .Cap2 <> 0 Then
                        .Total = (.Cap2)
                    ElseIf .Cap3 <> 0 Then
                        .Total = (.Cap3)
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = 0
                End If
                'Gravado y Exento
                If .Total > 0 Then

                    If mTRABAJADOR.SueldoDiario <= MaxExento Then
                        .Exento = .Total
                        .Gravado = .Total - .Exento
                    ElseIf (.Total * 0.5) <= ExentoMaximo Then
                        .Exento = (.Total * 0.5)
                        .Gravado = .Total - .Exento
                    Else
                        .Exento = ExentoMaximo
                        .Gravado = .Total - .Exento
                    End If
                    ' EX18 is set, not added to, so it holds only this concept's exempt part.
                    mCONCEPTOS.Item("EX18").Total = .Exento
                Else
                    mCONCEPTOS.Item("EX18").Total = 0
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_18_DescansoTrabajado : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the Sunday premium of concept "19" as Sundays × daily salary × the PrimaDominical
    ''' parameter. Up to one reference day per Sunday is exempt, and the excess is added to PGR1.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim MaxExento As Double
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The step runs if either count is non-zero or the concept is captured.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        ' A Cap2 count takes priority and skips every exclusion check below. For
                        ' example, 2 Sundays at 500 with a factor of 0.25 give 250. With a
                        ' reference of 100, EX19 is 200 and 50 goes to PGR1.
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            MaxExento = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (MaxExento * .Item("19").Cap2) Then
                                .Item("EX19").Total = (MaxExento * .Item("19").Cap2)
                                .Item("PGR1").Total += (.Item("19").Total - (MaxExento * .Item("19").Cap2))
                                .Item("19").Exento = (MaxExento * .Item("19").Cap2)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' InStr looks for the trimmed code anywhere inside the parameter text.
                            ' Any match clears Capturado and leaves the function, keeping "19"'s
                            ' previous Total.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' Workers who have Sunday as either rest day get no premium through
                            ' Cap1.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            MaxExento = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (MaxExento * .Item("19").Cap1) Then
                                .Item("EX19").Total = (MaxExento * .Item("19").Cap1)
                                .Item("PGR1").Total += (.Item("19").Total - (MaxExento * .Item("19").Cap1))
                                .Item("19").Exento = (MaxExento * .Item("19").Cap1)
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

    ''' <summary>
    ''' Hands the whole tax calculation to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC. The parentheses
    ''' around AplicaPagoSubs make Visual Basic pass a copy, so the callee cannot change the
    ''' caller's variable.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, (AplicaPagoSubs))

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes tax concept "51", subsidy "CRED" and the related concepts "IMP1", "51A" and "800"
    ''' from taxable income PGR1 on a monthly base. A captured "51" is taken as is; when all three
    ''' capture values are zero, its Total is left unchanged.
    ''' </summary>
    Public Overrides Function d_51_Ispt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADOR1 As CLS_TRABAJADORc = Nothing
        Try
            mTRABAJADOR1 = mTRABAJADOR

            With mCONCEPTOS
                If .Item("51").Capturado Then

                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                Else
                    Dim Abs1 As Double
                    Dim Limite_Inferior As Double
                    Dim Cuota_fija As Double
                    Dim Porcentaje_Excedente As Double
                    Dim Impuesto_Marginal As Double
                    Dim Nuevo_Subsidio As Double
                    Dim BaseMensual2 As Double
                    Dim ResctablasImpuestos As CLS_TABLAS_IMPUESTOS
                    Dim ResctablasSubsidios As CLS_TABLAS_IMPUESTOS
                    '<<<------------------------------------------------------------------->>>
                    Dim DiasTrab As Double

                    ' Days of the current period only. These four day concepts must already be
                    ' filled by the day-count steps of the run.
                    DiasTrab = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DICG").Total

                    Dim DiasAusentismoAcumulado As Double = mANUALES.Item("DVIG").AcumuladoMensual
                    Dim DiasPEndientesAcumulado As Double = mANUALES.Item("DPEND").AcumuladoMensual
                    Dim DiasVac As Double = mANUALES.Item("DVAC").AcumuladoMensual
                    Dim DiasPermisoSinGoce As Double = mANUALES.Item("DICG").AcumuladoMensual


                    ' In a month's first period, PGR1 is projected to 30 days. For example, 3000
                    ' over 15 days gives a base of 6000. In later periods, the month's accumulated
                    ' PGR1 is added instead.
                    If mPERIODO.IsMesInicio Then
                        If DiasTrab > 0 Then
                            BaseMensual2 = .Item("PGR1").Total / DiasTrab * 30
                        Else
                            BaseMensual2 = 0
                        End If
                    Else

                        BaseMensual2 = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                    End If
                    ' A captured PGR1 replaces the period Total and is always projected by days,
                    ' whatever the period.
                    If .Item("PGR1").Capturado Then
                        If .Item("PGR1").Cap1 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                        ElseIf .Item("PGR1").Cap2 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                        ElseIf .Item("PGR1").Cap3 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap3
                        End If
                        If DiasTrab > 0 Then
                            BaseMensual2 = .Item("PGR1").Total / DiasTrab * 30
                        Else
                            BaseMensual2 = 0
                        End If
                    End If

                    ResctablasImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseMensual2)
                    ResctablasSubsidios = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseMensual2)
                    ResctablasSubsidios = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseMensual2)

                    Limite_Inferior = ResctablasImpuestos.LimiteInferior
                    Cuota_fija = ResctablasImpuestos.CuotaFija
                    Porcentaje_Excedente = (ResctablasImpuestos.Excedente / 100)

                    ' The marginal tax on the monthly base is the fixed quota plus the rate
                    ' applied above the lower limit. With a base of 6000, a lower limit of 5000, a
                    ' 10 percent rate and a fixed quota of 300, the result is 400.
                    Impuesto_Marginal = ((BaseMensual2 - Limite_Inferior) * Porcentaje_Excedente) + Cuota_fija


                    ' In a month's first period the tax is prorated to the days worked (400 / 30 ×
                    ' 15 = 200). Later periods subtract the IMP1 already accumulated in the month.
                    If mPERIODO.IsMesInicio Then
                        .Item("IMP1").Total = (Impuesto_Marginal / 30) * DiasTrab
                    Else
                        .Item("IMP1").Total = Impuesto_Marginal - mANUALES.Item("IMP1").AcumuladoMensual
                    End If

                    ' The subsidy is the CuotaFija of the last lookup assigned to
                    ' ResctablasSubsidios, prorated or reduced by the accumulated CRED in the same
                    ' way as the tax.
                    Nuevo_Subsidio = ResctablasSubsidios.CuotaFija

                    If mPERIODO.IsMesInicio Then
                        .Item("CRED").Total = (Nuevo_Subsidio / 30) * DiasTrab
                    Else
                        .Item("CRED").Total = Nuevo_Subsidio - mANUALES.Item("CRED").AcumuladoMensual
                    End If

                    If .Item("CRED").Capturado Then
                        If .Item("CRED").Cap1 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        ElseIf .Item("CRED").Cap2 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap2
                        ElseIf .Item("CRED").Cap3 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap3
                        End If
                    End If

                    ' Only a positive tax minus subsidy becomes "51". A zero or negative
                    ' difference leaves "51" at zero.
                    Abs1 = .Item("IMP1").Total - .Item("CRED").Total

                    If Abs1 > 0 Then
                        .Item("51").Total = Abs1
                        .Item("51A").Total = 0

                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If

                    ' In a month's last period, the subsidy days count period plus accumulated
                    ' DVIG, SEPD, DPEND and DVAC, minus absences and the absolute value of
                    ' incapacity days.
                    If mPERIODO.IsMesFin Then
                        Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim NumDiasSubsidio As Double = 0
                        NumDiasSubsidio += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                        NumDiasSubsidio = NumDiasSubsidio - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))

                        NumDiasSubsidio += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                        NumDiasSubsidio = NumDiasSubsidio - (mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual))


                        ' With Aplica_Dev_ISR and a negative IMP1, the refund goes to "800", and
                        ' "51A" is set to the negative subsidy prorated over the counted days. If
                        ' PERC is not positive, IMP1, CRED and "800" are cleared.
                        If mTRABAJADOR1.Aplica_Dev_ISR = True And .Item("IMP1").Total < 0 Then
                            .Item("800").Total = .Item("IMP1").Total * -1
                            .Item("51").Total = 0
                            .Item("51A").Total = ((.Item("CRED").Total / DiasMes) * NumDiasSubsidio) * -1
                            If .Item("PERC").Total <= 0 Then
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("800").Total = 0
                            End If
                        ElseIf mTRABAJADOR1.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("51").Total = 0
                            .Item("51A").Total = 0
                        End If
                    End If

                    ' Any non-zero "51A" reaching this point is cleared along with "51", and CRED
                    ' is set equal to IMP1. Only a captured "51A" below can leave it non-zero.
                    If .Item("51A").Total <> 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                        .Item("CRED").Total = .Item("IMP1").Total
                    End If

                    If .Item("51A").Capturado Then
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            ' mTRABAJADOR1 is assigned as the first statement of the Try, so the worker key is
            ' available for the message.
            MessageBox.Show("d_51_Ispt (" & mTRABAJADOR1.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills day concept "DVIG". A capture takes the first non-zero capture value; otherwise the
    ''' worker's DiasTrabajados is used, floored at zero.
    ''' </summary>
    Function c_DVIG_DiasTrabajadosFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("DVIG")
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
                    .Total = mTRABAJADOR.DiasTrabajados

                    'de regreso validacion para obtener solo los dias en el periodo
                    .Total = IIf(.Total > 0, .Total, 0)
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DiasTrabajadosFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills day concept "DVAC". Without a capture, it uses the worker's DiasVacaciones (floored at
    ''' zero) only when the settlement's ConsideraNomina is set. Otherwise the Total is left as it
    ''' was.
    ''' </summary>
    Function c_DVAC_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("DVAC")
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
                    If mFINIQUITO.ConsideraNomina Then
                        .Total = IIf(mTRABAJADOR.DiasVacaciones > 0, mTRABAJADOR.DiasVacaciones, 0)
                    End If

                End If


            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the whole settlement for one worker on the shared concept collection. Steps that appear
    ''' to read results of earlier ones stay in this order: day counts, perceptions, perception
    ''' totals, deductions, provisions, final totals. An exception that escapes a step skips every
    ''' later step.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try

            ' Day concepts come first. d_51_Ispt, for example, reads DVIG, DVAC, DPEND and DICG.
            c_DVAC_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_DPEND_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajadosFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasAusentismo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIPE_DiasPermisoSinGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DICG_DiasPermisoConGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINC_DiasIncapacidadGeneral(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIMA_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIRT_DiasIncapacidadRiesgo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '<<<<-------------- Percepciones Finiquito  ----------->>>>
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, "F")
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_03_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_06_Faltas(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_06A_PermisoSinGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_06B_PermisoConGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_07_IncapacidadGeneral(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_07B_IncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_07C_IncapacidadRiesgo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The captured-entry overtime step fills "10", "11", "17", "18", their exempt entries
            ' and PGR1. The "17" and "18" steps right after it then recompute those two concepts
            ' on their own caps.
            p_10_HORAS_EXTRAS_FIN2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_13_TurnosDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_17_TiempoExtraFestivoTrabajado(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_18_DescansoTrabajado(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_Vacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)       'Se agrego 26-Feb-2014
            ' Runs after the other vacation steps and fills "20B" from the capture or from the
            ' balance table.
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) 'SE AGREGO PRIMA VACACIONAL POR ANIVERSARIO CONFORME A CIRCULAR 46/2003
            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) 'SE AGREGO PRIMA VACACIONAL  PROPORCIONAL CONFORME A CIRCULAR 46/2003
            p_22_AyudaTransporte(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_AyudaRenta(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_26_Inscentivo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_GratificacionRetiro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PrimaAntiguedad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_35_Compensaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_35A_CompensacionesAnterior(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Must precede the savings-fund settlement steps, because "44" and "44A" add concept
            ' "42"'s Total.
            p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_44B_LiquidacionEjercicioAntFondoTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_44C_LiquidacionEjercicioAntFondoEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' "44" must run before "44A": the first sets EX44 and the second adds to it.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_PSGR_PrevisionSocialGravable(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")


            '<<<<-------------- Totales Percepciones Finiquito  ----------->>>>

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Perception totals are built before deductions, so the tax step sees the final PGR1
            ' and exempt figures.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '<<<<-------------- Deducciones Finiquito ----------->>>>
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' Uses the settlement-specific tax variant with the settlement's AplicaPagoSubs flag,
            ' instead of d_51_Ispt.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51C_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_53_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_53A_ComplementoValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_54E_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_56B_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PIMSP_ProvisionImss(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PINFP_ProvisionInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_AGUI_ProvisionAguinaldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_ProvisionVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_ProvisionSAR(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_ProvisionPrimaVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' c_PERC_PERCEPCIONES_ runs a second time here, after deductions and provisions, ahead
            ' of the deduction total and the net-pay steps.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' The message names the driver, so an error here comes from a step that does not catch
            ' its own exceptions.
            MessageBox.Show("CLS_GARDAZO_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
