' Computes the concept amounts of one worker's termination settlement, held in a shared
' CLS_COLLECTION_CONCEPTOS keyed by concept code. Each step either takes an entry's typed values
' (Capturado, Cap1, Cap2, Cap3) or derives the amount from worker, period, settlement, balance or
' annual data, then writes Total and, for many concepts, the Exento and Gravado split. Exemptions
' are capped by multiples of gPARAMS02's daily UMA or minimum wage, and taxable parts are added
' into the shared PGR1 entry. ProcesarCalculoFiniquito calls the steps in a fixed order, so later
' steps read totals that earlier ones leave. Every step shows its own exceptions in a message box,
' and only ProcesarCalculoFiniquito rethrows.
Imports LORVAVEX.ESPIRIT.CALCULO.TRABAJADORES
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CONTROL.NOMINAS
Imports LORVAVEX.ESPIRIT.CALCULO.MOVIMIENTOS
Imports ConsoftLogic.AccesoLogica.Connection.Cache
Imports ConsoftLogic.AccesoLogica

''' <summary>
''' Extends CLS_CRYSTAL_BELVOTRA with settlement variants of its concept steps. Calls in
''' ProcesarCalculoFiniquito that have no body in this class, such as p_01_Sueldo,
''' fnAplicaPercepciones or d_52_Imss, resolve to members reached through that base class or the
''' imported namespaces. The three Overridable methods here (c_DINCAP_DiasIncapacidadEGFIN,
''' c_DIASF_DiasFaltaInjustificada_FIN and d_51_ISPT_ProyectaSUBSMen_FIN) can be replaced by a
''' subclass without changing the driver.
''' </summary>
Public Class CLS_CRYSTAL_BELVOTRA_fin
    Inherits CLS_CRYSTAL_BELVOTRA
    Private OPERACION As String
    ''' <summary>
    ''' Splits concepts 10, 11, 17 and 18 into exempt and taxable parts. Only 10, 11 and EX10 are
    ''' zeroed on entry, so 17, 18, EX17 and EX18 keep their earlier values unless a branch below
    ''' assigns them. Concepts 10, 17 and 18 draw on one shared exemption limit in that order. Each
    ''' later concept compares its own exempt half plus the EX amounts already granted against that
    ''' limit, so the order of the three blocks decides who gets the exemption first.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim lTrabajador As CLS_TRABAJADOR
            With mCONCEPTOS
                lTrabajador = mTRABAJADOR
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' mFactor doubles the exemption limit once concept 10's Cap1 reaches 9. A Cap1 of
                ' 8 gives 1 and a Cap1 of 9 gives 2. The factor is taken from concept 10 only, and
                ' the limits for 17 and 18 are computed with it as well.
                Dim mFactor As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)

                'Calculo 10 Segundo Renglon
                If .Item("10").Capturado Then
                    ' With hours in Cap1 and nothing in Cap2, the pay is the hourly rate
                    ' (SueldoDiario / 8) doubled. SueldoDiario 400 and Cap1 4 give 400 / 8 × 2 × 4
                    ' = 400. An amount in Cap2 with no hours is taken as is. When both or neither
                    ' are filled, Total stays at the 0 set above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then .Item("10").Total = lTrabajador.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then .Item("10").Total = .Item("10").Cap2
                    ' The limit is five daily bases (UMA when Exento_UMA is set, else the minimum
                    ' wage) times mFactor. With a base of 100 and mFactor 1, the limit is 500.
                    Dim mExentoHorasExtra As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mFactor
                    ' A worker whose SueldoDiario is at or below the minimum wage gets the whole
                    ' amount exempt, and nothing is added to PGR1.
                    If lTrabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half the pay is exempt up to the limit, and the taxable rest
                        ' is added to PGR1. Total 400 with limit 500 gives 200 exempt and 200
                        ' taxable. Total 1,200 with the same limit gives 600 against 500, so 500
                        ' is exempt and 700 goes to PGR1.
                        If (.Item("10").Total / 2 <= mExentoHorasExtra) Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += (.Item("10").Total / 2)
                            .Item("10").Exento = (.Item("10").Total / 2)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = mExentoHorasExtra
                            .Item("PGR1").Total += (.Item("10").Total - mExentoHorasExtra)
                            .Item("10").Exento = mExentoHorasExtra
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If
                'Calculo 11 Tercer Renglon
                If .Item("11").Capturado Then
                    ' Concept 11 pays the hourly rate tripled and has no exemption. SueldoDiario
                    ' 400 and Cap1 2 give 400 / 8 × 3 × 2 = 300, all of it added to PGR1. When the
                    ' entry is not captured, Total stays at the 0 set above.
                    .Item("11").Total = lTrabajador.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                'Calculo 17
                If .Item("17").Capturado Then
                    ' Here Cap1 is multiplied by the full daily salary, not the hourly rate.
                    ' SueldoDiario 400 and Cap1 1 give 800.
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then .Item("17").Total = lTrabajador.SueldoDiario * 2 * .Item("17").Cap1
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then .Item("17").Total = .Item("17").Cap2
                    Dim mExentoHorasExtra As Double = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mFactor
                    If lTrabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The check adds EX10's granted amount, so concept 17 only gets what
                        ' concept 10 left of the limit. Take limit 500 and EX10 200. A Total of
                        ' 400 gives 200 + 200 = 400, which is within the limit, so 200 is exempt.
                        ' A Total of 800 gives 400 + 200 = 600, which is over, so EX17 is 500 −
                        ' 200 = 300 and 800 − 300 = 500 goes to PGR1.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= mExentoHorasExtra Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += (.Item("17").Total / 2)
                            .Item("17").Exento = (.Item("17").Total / 2)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = mExentoHorasExtra - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = mExentoHorasExtra - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then .Item("18").Total = lTrabajador.SueldoDiario * 2 * .Item("18").Cap1
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then .Item("18").Total = .Item("18").Cap2
                    Dim mExentoHorasExtra As Double = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mFactor
                    If lTrabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Concept 18 draws on what remains after both EX10 and EX17. With limit
                        ' 500, EX10 200 and EX17 300, nothing is left, so a Total of 600 gets EX18
                        ' 0 and the whole 600 is added to PGR1.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= mExentoHorasExtra Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += (.Item("18").Total / 2)
                            .Item("18").Exento = (.Item("18").Total / 2)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = mExentoHorasExtra - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = mExentoHorasExtra - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices concept 19 as a day count times SueldoDiario times the gPARAMS02.PrimaDominical rate.
    ''' One daily base (UMA or minimum wage) per day is exempt, and any excess is added to PGR1. The
    ''' step runs when either count is non-zero or the entry is captured. A non-zero Cap2 wins over
    ''' Cap1 and is priced without the exclusion checks; only a Cap1 count goes through them.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                    ' Cap2 is used as a condition, so any non-zero value counts as True. Cap2 2,
                    ' SueldoDiario 400 and rate 0.25 give Total 200. With a base of 80 the cap is
                    ' 160, so EX19 is 160 and 40 goes to PGR1. With a base of 100 the cap is 200,
                    ' and the whole 200 is exempt, because only an amount strictly above the cap
                    ' is split.
                    If .Item("19").Cap2 Then
                        .Item("19").Total = .Item("19").Cap2 * lTrabajador.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim mExentoPrimaDominical As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > (mExentoPrimaDominical * .Item("19").Cap2) Then
                            .Item("EX19").Total = mExentoPrimaDominical * .Item("19").Cap2
                            .Item("PGR1").Total += (.Item("19").Total - (mExentoPrimaDominical * .Item("19").Cap2))
                            .Item("19").Exento = mExentoPrimaDominical * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap1 Then
                        ' The key is matched whole, between commas, as p_19_PRIMA_DOMINICAL_ does:
                        ' "1" is not found in ",10,20,".
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & lTrabajador.TipoTrabajador.Trim & ",") Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & lTrabajador.ClaveDepartamento.Trim & ",") Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & lTrabajador.ClavePuesto.Trim & ",") Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        ' A worker whose first or second rest day is DOMINGO is excluded the same
                        ' way: Capturado is cleared and the function returns before pricing.
                        If lTrabajador.Descanso1.Trim = "DOMINGO" Or lTrabajador.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        ' This is the same pricing and exemption as the Cap2 branch, with Cap1 as
                        ' the day count.
                        .Item("19").Total = .Item("19").Cap1 * lTrabajador.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim mExentoPrimaDominical As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > (mExentoPrimaDominical * .Item("19").Cap1) Then
                            .Item("EX19").Total = mExentoPrimaDominical * .Item("19").Cap1
                            .Item("PGR1").Total += (.Item("19").Total - (mExentoPrimaDominical * .Item("19").Cap1))
                            .Item("19").Exento = mExentoPrimaDominical * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets concept 20A from a captured day count or amount, or derives it from the settlement's
    ''' dates. Settlement key F09 takes its day count from FactoresDiferentes instead. On every
    ''' path, DVAC then receives 20A's Cap1, and concept 21 may take the same value. This is how
    ''' this step steers p_21_PRIMA_VACACIONAL_FIN_ and feeds p_45A_ComplementoVales_FIN_, both of
    ''' which run later in ProcesarCalculoFiniquito.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CALCULO.FINIQUITOS.CLS_FINIQUITO) As Object
        With mCONCEPTOS
            Dim lTrabajador = mTRABAJADOR
            Try
                If .Item("20A").Capturado Then
                    ' Any non-zero Cap1 is read as True and priced as days. Otherwise Cap2 is
                    ' taken as an amount, even when it is 0. Either way, the amount is fully
                    ' taxable and added to PGR1.
                    If .Item("20A").Cap1 Then
                        .Item("20A").Total = .Item("20A").Cap1 * lTrabajador.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else ' no esta capturado, se calcula en automatico
                    ' Both automatic paths first clear concept 21's Cap1 and Capturado. This lets
                    ' the block at the end of the method hand 21 this step's day count, unless
                    ' 21's Cap3 is set.
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False
                        Dim mAjustePropuesta As Double = 0
                        ' The accrual span starts at the date fnUltimoAniversario returns for the
                        ' hire date. It is moved one year back when termination falls before that
                        ' date, so the span never starts after FechaBaja.
                        Dim fUniversal As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        If mFINIQUITO.FechaBaja < fUniversal Then fUniversal = DateAdd(DateInterval.Year, -1, fUniversal)

                        ' The + 1 makes the day count inclusive. PrestacionVacaciones 12 and 91
                        ' days from the anniversary to termination give 12 / 365 × 91 ≈ 2.9918
                        ' days, which go into Cap1. With SueldoDiario 400, Total is about
                        ' 1,196.71. mAjustePropuesta starts the day count at 0.
                        Dim mDiasUltimoAniversario As Integer = DateDiff(DateInterval.Day, fUniversal, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                        Dim mDiasProporcion As Double = lTrabajador.PrestacionVacaciones / 365
                        Dim mCalculoDias As Double = mAjustePropuesta
                        mCalculoDias += (mDiasProporcion * mDiasUltimoAniversario)
                        Dim mMontoVacaciones As Double = mCalculoDias * lTrabajador.SueldoDiario
                        Dim mMontoPrimaVacacional As Double = (.Item("20A").Total * lTrabajador.PrestacionPrimaVacacional) / 100
                        .Item("20A").Cap1 = mCalculoDias
                        .Item("20A").Total = mMontoVacaciones
                        .Item("PGR1").Total += mMontoVacaciones
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False

                        'Factores Diferentes
                        Dim mPeriodosLaborados As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                        mPeriodosLaborados \= 365

                        mPeriodosLaborados = Decimal.Truncate(mPeriodosLaborados)
                        mPeriodosLaborados = IIf(mPeriodosLaborados <= 0, 1, mPeriodosLaborados)

                        Dim mMonto As Double = 0
                        ' The first row's VACACIONES_DIF is taken as days, or 0 when it is DBNull.
                        ' A Nothing table leaves 0 days. An empty table makes Rows(0) throw, which
                        ' the Catch below reports. Unlike the other two paths, this amount is not
                        ' added to PGR1.
                        Dim ldtDiasDiferentes = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mPeriodosLaborados)
                        If ldtDiasDiferentes IsNot Nothing Then
                            Dim drFactoresDiferentes = ldtDiasDiferentes.Rows(0)
                            mMonto = IIf(Not IsDBNull(drFactoresDiferentes("VACACIONES_DIF")), drFactoresDiferentes("VACACIONES_DIF"), 0)
                        End If
                        .Item("20A").Cap1 = mMonto
                        .Item("20A").Total = mMonto * lTrabajador.SueldoDiario

                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If

                End If
                ' DVAC receives 20A's day count on every path. p_45A_ComplementoVales_FIN_ later
                ' adds DVAC into its day base.
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1 'Actualizacion del ACAR
                ' Concept 21 takes 20A's days as its Cap1 and is marked captured only when its
                ' Cap3 is 0, it is not already captured and its Cap1 is 0. After the automatic
                ' paths reset 21, this is what sends p_21_PRIMA_VACACIONAL_FIN_ down its captured
                ' branch.
                If mCONCEPTOS.Item("21").Cap3 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                    If mCONCEPTOS.Item("21").Cap1 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Prices concept 20B as pending days times SueldoDiario, fully taxable, without touching PGR1.
    ''' The days come from Cap1 when the entry is captured. Otherwise, when the settlement's PagaVac
    ''' is "SI", they come from the worker's first row in gdtVACACIONESSALDOS; in any other case
    ''' they are 0.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CALCULO.FINIQUITOS.CLS_FINIQUITO) As Object
        Try
            With mCONCEPTOS
                Dim lTrabajador = mTRABAJADOR
                Dim lFiniquito = mFINIQUITO
                Dim ldrrVacacionesSaldos As DataRow()
                Dim lintDiasPendientes As Integer = 0
                Dim lintPrestacion As Integer = 0
                Dim lintDuracion As Integer = 0
                If .Item("20B").Capturado Then
                    ' The day counters are Integer, so any fractional Cap1 is rounded to a whole
                    ' day by the implicit conversion.
                    lintDiasPendientes = .Item("20B").Cap1
                Else
                    If lFiniquito.PagaVac = "SI" Then
                        ' The filter quotes the settlement's worker key as a string literal. Only
                        ' the first matching row is read, and no match leaves all three counts at
                        ' 0.
                        ldrrVacacionesSaldos = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & lFiniquito.ClaveTrabajador & "'")
                        If ldrrVacacionesSaldos.Length > 0 Then
                            lintDiasPendientes = ldrrVacacionesSaldos(0)("SALDO")
                            lintPrestacion = ldrrVacacionesSaldos(0)("PRESTACION")
                            lintDuracion = ldrrVacacionesSaldos(0)("DURACION")
                            .Item("20B").Cap1 = lintDiasPendientes
                            .Item("20B").Cap2 = lintPrestacion
                            .Item("20B").Cap3 = lintDuracion
                        End If
                    End If
                End If
                ' These writes run on every path. A captured entry keeps its Cap1 but has Cap2 and
                ' Cap3 reset to 0. A worker without a saldo row ends with all three at 0 and Total
                ' 0. SALDO 6 and SueldoDiario 400 give Total 2,400, all of it in Gravado.
                .Item("20B").Cap1 = lintDiasPendientes
                .Item("20B").Cap2 = lintPrestacion
                .Item("20B").Cap3 = lintDuracion
                .Item("20B").Total = lintDiasPendientes * lTrabajador.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dispatches concept 21 to p_21_PRIMA_VACACIONAL_CAPTURADA_ or
    ''' p_21_PRIMA_VACACIONAL_PROPORCIONAL_.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            ' A captured entry or a non-zero Cap3 takes the captured routine.
            ' p_20A_VacacionesProporcion runs earlier and can mark 21 captured, with its own day
            ' count in Cap1, which sends the call here.
            If mCONCEPTOS.Item("21").Capturado Or mCONCEPTOS.Item("21").Cap3 <> 0 Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 30 from a captured amount, a days-per-year proportion of the current year, or
    ''' FactoresDiferentes under key F09. It then splits the result against a yearly exemption of 30
    ''' daily bases, less the EX30 already granted this year in mANUALES. Nothing is added to PGR1
    ''' here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Dim lTrabajador As CLS_TRABAJADOR
        Dim _mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            _mCONCEPTOS = mCONCEPTOS
            lTrabajador = mTRABAJADOR
            With _mCONCEPTOS
                Dim mFechaIngAño As Date
                ' When captured, Cap1 and then Cap2 are read as amounts, not days. With neither
                ' set, Total is 0.
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        ' Both day and month are 1, so the date reads the same in any culture. The
                        ' year comes from the termination date, not from the period.
                        mFechaIngAño = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                        ' The span starts on the later of January 1 of the termination year and
                        ' the hire date.
                        If mFINIQUITO.FechaIngreso >= mFechaIngAño Then mFechaIngAño = mFINIQUITO.FechaIngreso
                        Dim dtAusentismos = lTrabajador.GetAusentismos
                        Dim mDiasAusentimo As Integer
                        If dtAusentismos IsNot Nothing Then
                            Dim mFiltro As String
                            ' Counts absences of types F, P, X and S between the span start and
                            ' FechaBaja, one day per row. With no absence table, the count stays
                            ' at its default of 0.
                            mFiltro = "(fecha_ausentismo>=#" & Format(mFechaIngAño, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            mDiasAusentimo = dtAusentismos.Select(mFiltro).Length
                        End If
                        ' With 120 inclusive days and 5 absences, 115 days remain.
                        ' PrestacionAguinaldo 15 gives 15 / 365 × 115 ≈ 4.726 days in Cap1.
                        ' SueldoDiario 400 then gives a Total of about 1,890.41.
                        Dim mDiasUltimoAniversario As Integer = DateDiff(DateInterval.Day, mFechaIngAño, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                        mDiasUltimoAniversario = mDiasUltimoAniversario - mDiasAusentimo
                        Dim mDiasProporcion As Double = lTrabajador.PrestacionAguinaldo / 365
                        Dim mMontoAguinaldo As Double = (mDiasProporcion * mDiasUltimoAniversario * lTrabajador.SueldoDiario)
                        .Item("30").Cap1 = mDiasProporcion * mDiasUltimoAniversario
                        .Item("30").Total = mMontoAguinaldo
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        ' Uses the same whole-year count as p_20A_VacacionesProporcion, with a
                        ' floor of 1, to select the FactoresDiferentes row.
                        Dim mPeriodosLaborados As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                        mPeriodosLaborados \= 365
                        mPeriodosLaborados = Decimal.Truncate(mPeriodosLaborados)
                        mPeriodosLaborados = IIf(mPeriodosLaborados <= 0, 1, mPeriodosLaborados)
                        'Factores Diferentes
                        Dim mMonto As Integer = 0
                        ' AGUINALDO_DIF is stored in an Integer, so a fractional day value is
                        ' rounded before it becomes Cap1 and is multiplied by SueldoDiario. A
                        ' Nothing table gives 0, and an empty one throws into the Catch.
                        Dim ldtDiasDiferentes = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mPeriodosLaborados)
                        If ldtDiasDiferentes IsNot Nothing Then
                            Dim drFactoresDiferentes = ldtDiasDiferentes.Rows(0)
                            mMonto = IIf(Not IsDBNull(drFactoresDiferentes("AGUINALDO_DIF")), drFactoresDiferentes("AGUINALDO_DIF"), 0)
                        End If

                        .Item("30").Cap1 = mMonto
                        .Item("30").Total = mMonto * lTrabajador.SueldoDiario

                    End If
                End If
                ' The yearly exemption is 30 daily bases, reduced by the EX30 already accumulated
                ' this year and floored at 0. A base of 100 gives 3,000. With 1,200 already
                ' granted, 1,800 remains.
                Dim mExentoAguinaldo As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                'Exento de Liq
                mExentoAguinaldo = mExentoAguinaldo - mANUALES.Item("EX30").AcumuladoAnual
                mExentoAguinaldo = IIf(mExentoAguinaldo < 0, 0, mExentoAguinaldo)
                ' When Total is above the remaining limit, the limit is exempt: 1,890.41 against
                ' 1,800 gives 1,800 exempt and 90.41 taxable. When Total is below the limit, all
                ' of it is exempt. When the limit is 0, all of it is taxable. A Total exactly
                ' equal to a positive limit matches no branch, so EX30, Exento and Gravado keep
                ' their prior values.
                If .Item("30").Total > mExentoAguinaldo And mExentoAguinaldo > 0 Then
                    .Item("EX30").Total = mExentoAguinaldo
                    .Item("30").Exento = mExentoAguinaldo
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total < mExentoAguinaldo And mExentoAguinaldo > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf mExentoAguinaldo = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 32's day count and Total from captured values or from the settlement's amount,
    ''' month or day fields. The Exento and Gravado split is not made here; c_EXENTOS_INDEMNIZACION_
    ''' runs after all of 32, 32A, 32B and 33.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CALCULO.FINIQUITOS.CLS_FINIQUITO) As Object

        Try
            With mCONCEPTOS.Item("32")
                ' Captured values are used only when the settlement key is not F05. Cap1 is priced
                ' as days at SueldoDiario, and failing that Cap2 or Cap3 is taken as an amount.
                ' Under F05, the captured values are ignored and the derived branch below runs
                ' instead.
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 Then
                        .Total = .Cap2
                    ElseIf .Cap3 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        ' The first non-zero field among AntiguedadMonto, IndemnizacionMeses,
                        ' IndeminizacionDias and AntiguedadDias decides, and a month counts as 30
                        ' days. 3 months with SueldoDiario 400 give Cap1 90 and Total 36,000. An
                        ' amount is turned back into days by dividing it by SueldoDiario. When all
                        ' four fields are 0, Cap1 and Total stay as they were.
                        If mFINIQUITO.AntiguedadMonto Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        ' Under F05 the same field order applies, but the entry's own Cap3
                        ' replaces SueldoDiario as the daily rate. Cap3 is used both as the
                        ' multiplier and as the divisor for AntiguedadMonto.
                        If mFINIQUITO.AntiguedadMonto Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * .Cap3
                        ElseIf mFINIQUITO.IndeminizacionDias Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                        ElseIf mFINIQUITO.AntiguedadDias Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * .Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets concept 32A from a captured factor and amount, or from a year factor derived from
    ''' AntiguedadDias. The amount is rewritten from the worker's Antiguedad when the settlement key
    ''' is F03 or the worker's Antiguedad is 15 or more. The result is always fully taxable.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     mFINIQUITO As CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim mCantidadDias As Double = 0
            Dim mFactor As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' A captured entry supplies the factor in Cap1 and the amount in Cap2. The block below
            ' still rewrites Cap1 and Total when its conditions hold.
            If mCONCEPTOS.Item("32A").Capturado Then
                mCantidadDias = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                ' The year factor is AntiguedadDias / 365. A fractional part of 0.49 or more
                ' rounds up to the next whole year; anything less keeps the exact fraction. 2,010
                ' days (≈ 5.507) become 6, while 2,000 days (≈ 5.479) stay 5.479.
                mCantidadDias = mFINIQUITO.AntiguedadDias
                mCantidadDias = mCantidadDias / 365
                If (mCantidadDias - Convert.ToDouble(Decimal.Truncate(mCantidadDias))) >= 0.49 Then
                    mCantidadDias = Convert.ToInt32(Decimal.Add(Decimal.Truncate(mCantidadDias), 1))
                Else
                    mCantidadDias = mFINIQUITO.AntiguedadDias / 365
                End If
            End If
            ' Applies only to a positive factor. For key F03, or for a worker whose Antiguedad is
            ' 15 or more, Cap1 becomes the factor × Antiguedad × 365 and Total becomes
            ' SueldoDiario × Cap1. Both conditions compute the same result, so meeting both
            ' changes nothing; meeting neither leaves Total as it was.
            If mCantidadDias > 0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS.Item("32A").Cap1 = mCantidadDias * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = mCantidadDias * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If

            End If

            ' Exento is always 0, so Gravado equals whichever Total the paths above left.
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured entry sets anything: Cap1 becomes Total as an amount. Otherwise Total,
    ''' Exento and Gravado are left untouched.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets concept 33 as days times a daily rate, where the rate is SueldoDiario capped at twice
    ''' the daily base (UMA when AplicaUma is "SI", else minimum wage). A captured Cap1 or Cap2 is
    ''' used first. Otherwise, key F03 or a worker Antiguedad of 15 or more derive the amount from
    ''' PrimaAntiguedad and rounded years. The split is not made here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mFINIQUITO As CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim mFactor As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 Then
                    ' Only a salary strictly above 2 × base is cut down to the cap. Base 100 and
                    ' SueldoDiario 400 give a rate of 200, so a captured Cap1 of 12 yields 2,400.
                    ' A salary of 150 is used as is, and Cap1 12 then yields 1,800.
                    If mTRABAJADOR.SueldoDiario > (mFactor * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (mFactor * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                Dim mAntiguedadAnios As Double
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    ' The settlement's Antiguedad is rounded to whole years: up when the fraction
                    ' is 0.49 or more, down otherwise. So 6.5 becomes 7 and 6.4 becomes 6. Cap1
                    ' records PrimaAntiguedad, and Total is rate × PrimaAntiguedad × years: rate
                    ' 200, PrimaAntiguedad 12 and 7 years give 16,800.
                    mAntiguedadAnios = mFINIQUITO.Antiguedad
                    If (mAntiguedadAnios - Convert.ToDouble(Decimal.Truncate(mAntiguedadAnios))) >= 0.49 Then
                        mAntiguedadAnios = Convert.ToInt32(Decimal.Add(Decimal.Truncate(mAntiguedadAnios), 1))
                    Else
                        mAntiguedadAnios = Convert.ToInt32(Decimal.Truncate(mAntiguedadAnios))
                    End If
                    If mTRABAJADOR.SueldoDiario > (mFactor * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mFactor * 2) * mFINIQUITO.PrimaAntiguedad * mAntiguedadAnios
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mAntiguedadAnios
                    End If
                End If
                ' The worker rule repeats the F03 computation, so a settlement matching both gets
                ' the same result. Matching neither leaves Cap1 and Total unchanged.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mAntiguedadAnios = mFINIQUITO.Antiguedad
                    If (mAntiguedadAnios - Convert.ToDouble(Decimal.Truncate(mAntiguedadAnios))) >= 0.49 Then
                        mAntiguedadAnios = Convert.ToInt32(Decimal.Add(Decimal.Truncate(mAntiguedadAnios), 1))
                    Else
                        mAntiguedadAnios = Convert.ToInt32(Decimal.Truncate(mAntiguedadAnios))
                    End If
                    If mTRABAJADOR.SueldoDiario > (mFactor * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mFactor * 2) * mFINIQUITO.PrimaAntiguedad * mAntiguedadAnios
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mAntiguedadAnios
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 becomes the amount. Otherwise Total keeps whatever earlier steps left. In
    ''' both cases that Total is added to PGR1 and booked fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For a captured entry, a non-zero Cap2 amount wins over Cap1. The result is copied into 53E's
    ''' Total. Captured or not, 41A's Total is added to PGR1 and booked fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total
                End If
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured Cap1 is priced as days at SueldoDiario and mirrored into 40B with a fully taxable
    ''' split. 41C's own Total is added to PGR1 in every case.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim lTrabajador = mTRABAJADOR
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * lTrabajador.SueldoDiario
                    ' ProcesarCalculoFiniquito runs this step after
                    ' p_40B_PREMIO_PUNTUALIDAD_A_FIN_. The 40B Total written here therefore
                    ' replaces the Total and split that step left, after that step has already
                    ' added its own value into PGR1.
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 44 from a captured amount, or from the "54" balance plus concept 42's Total.
    ''' The whole amount is exempt. EX44 is assigned here and only added to by
    ''' p_44A_LiquidacionFondoAhorroEmpresa, so this step must run before that one.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    ' The first non-zero of Cap1, Cap2 and Cap3 is taken as an amount, or 0 when
                    ' all are zero.
                    If .Cap1 Then
                        .Total = .Cap1
                    ElseIf .Cap2 Then
                        .Total = .Cap2
                    ElseIf .Cap3 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' Without a "54" balance, Total and Exento keep their prior values before
                    ' concept 42's Total is added to both. A balance of 5,000 and a 42 Total of
                    ' 250 give 5,250, all of it exempt.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_44_LiquidacionFondoAhorroTrabajador for concept 44A and the "54A" balance, with
    ''' concept 42's Total added on this side too.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado Then
                    If .Cap1 Then
                        .Total = .Cap1
                    ElseIf .Cap2 Then
                        .Total = .Cap2
                    ElseIf .Cap3 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    ' Adds to the EX44 that p_44_LiquidacionFondoAhorroTrabajador assigned. With
                    ' 5,250 on each side, EX44 ends at 10,500.
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets concept 45 from a captured amount, or from SueldoDiario × a day count × a rate chosen
    ''' by worker type. Concept 49 carries the matching Total and its exempt split.
    ''' d_53_VALES_DESPENSA_FIN later copies 45's Total.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim lTrabajador As CLS_TRABAJADORc
        Dim _mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mrPERIODO As CLS_PERIODO
        Try
            mrPERIODO = mPERIODO
            lTrabajador = mTRABAJADOR
            _mCONCEPTOS = mCONCEPTOS
            Dim mValesDespensaDiarios As Integer
            Dim mtrabajadorAsist = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(lTrabajador.Clave.Trim, mrPERIODO.Ejercicio, mrPERIODO.MesAcumula)
            Dim mtrabajadorAsist2 = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(lTrabajador.Clave.Trim, mrPERIODO.Ejercicio, mrPERIODO.MesAcumula)
            With _mCONCEPTOS
                ' The day count is DVIG when DNOM is 0, DNOM whenever DNOM is non-zero, and 0 when
                ' both are 0. SEPD and DPEND are then added. The Integer variable rounds a
                ' fractional sum to whole days.
                If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                    mValesDespensaDiarios = .Item("DVIG").Total
                ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                    mValesDespensaDiarios = .Item("DNOM").Total
                ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                    mValesDespensaDiarios = .Item("DNOM").Total
                End If
                mValesDespensaDiarios = mValesDespensaDiarios + .Item("SEPD").Total + .Item("DPEND").Total
                ' The exempt cap is 30 daily bases divided back by 30 and multiplied by the days,
                ' which is one base per day. Base 100 and 15 days give 1,500.
                Dim mExento As Double = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                mExento = mExento / 30 * mValesDespensaDiarios

                Dim mMonto As Double = 0
                .Item("45").Total = mMonto
                ' A captured Cap1 is taken as the amount and copied into 49 and EX49 as wholly
                ' exempt, without applying the cap.
                If .Item("45").Capturado Then
                    mMonto = .Item("45").Cap1
                    .Item("45").Total = mMonto
                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = mMonto
                    .Item("49").Exento = mMonto
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                Else
                    Dim mValesDespensa As Double
                    ' The rate depends on the first letter of TipoTrabajador: "S" takes
                    ' ValesDespensaSp, and anything else takes ValesDespensaCp. SueldoDiario 400,
                    ' 15 days and rate 0.1 give 600. That is under a 1,500 cap, so all 600 is
                    ' exempt in 49, and only an amount above the cap leaves a taxable part.
                    If Mid(lTrabajador.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mValesDespensa = gPARAMS02.ValesDespensaSp
                    Else
                        mValesDespensa = gPARAMS02.ValesDespensaCp
                    End If
                    mMonto = lTrabajador.SueldoDiario * mValesDespensaDiarios * mValesDespensa
                    .Item("45").Total = mMonto
                    'Vales Despensa
                    Dim mMontoExento As Double = IIf(.Item("45").Total <= mExento, .Item("45").Total, mExento)
                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = mMontoExento
                    .Item("49").Exento = mMontoExento
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & lTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' Sets concept 45A from a captured amount, or from a monthly Cap1 prorated over this period's
    ''' day base and capped. The result is fully taxable and always added to PGR1. An uncaptured
    ''' entry keeps the 0 set on entry.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim _mCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mANUV As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPERI As CLS_PERIODO = mPERIODO
            _mCONCEPTOS.Item("45A").Total = 0
            lTrabajador.LoadKardexBasico()

            Dim mDiasPeriodo As Double = DateTime.DaysInMonth(DateAndTime.Year(mPERI.FechaInicial), DateAndTime.Month(mPERI.FechaInicial))

            Dim mDias As Double
            ' The current-period day base is DVIG + DVAC + SEPD + DPEND − DAUS + DIASO. The days
            ' p_20A_VacacionesProporcion stored in DVAC therefore count toward it.
            mDias = _mCONCEPTOS.Item("DVIG").Total + _mCONCEPTOS.Item("DVAC").Total + _mCONCEPTOS.Item("SEPD").Total + _mCONCEPTOS.Item("DPEND").Total
            mDias = mDias - _mCONCEPTOS.Item("DAUS").Total + _mCONCEPTOS.Item("DIASO").Total

            Dim mDiasMes As Double
            mDiasMes = mANUV.Item("DVIG").AcumuladoMensual + mANUV.Item("DVAC").AcumuladoMensual + mANUV.Item("SEPD").AcumuladoMensual + mANUV.Item("DPEND").AcumuladoMensual
            mDiasMes = mDiasMes - mANUV.Item("DAUS").AcumuladoMensual + mANUV.Item("DIASO").AcumuladoMensual

            ' The cap is 30 daily bases (UMA when AplicaUma is "SI"), rounded to a whole amount.
            Dim mExentoTopado As Double = IIf(_mCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
            mExentoTopado = Math.Round(mExentoTopado, 0)
            If _mCONCEPTOS.Item("45A").Capturado Then
                ' A non-zero Cap2 is an amount and is taken uncapped. Otherwise Cap1 is divided by
                ' 30 and multiplied by the day base: Cap1 1,200 over 15 days gives 600, under a
                ' 3,000 cap. A prorated value above the cap is cut to it.
                If _mCONCEPTOS.Item("45A").Cap2 Then
                    _mCONCEPTOS.Item("45A").Total = _mCONCEPTOS.Item("45A").Cap2
                Else
                    _mCONCEPTOS.Item("45A").Total = _mCONCEPTOS.Item("45A").Cap1 / 30 * mDias
                    If _mCONCEPTOS.Item("45A").Total > mExentoTopado Then _mCONCEPTOS.Item("45A").Total = mExentoTopado
                End If
            End If
            _mCONCEPTOS.Item("PGR1").Total += _mCONCEPTOS.Item("45A").Total
            _mCONCEPTOS.Item("45A").Exento = 0
            _mCONCEPTOS.Item("45A").Gravado = _mCONCEPTOS.Item("45A").Total - _mCONCEPTOS.Item("45A").Exento


        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured entry takes the first non-zero of Cap1, Cap2 and Cap3 as an amount. Otherwise the
    ''' "64" balance becomes Total, and without that balance Total keeps its prior value. No Exento
    ''' or Gravado split is set here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("49Y")

                If .Capturado Then
                    If .Cap1 Then
                        .Total = .Cap1
                    ElseIf .Cap2 Then
                        .Total = .Cap2
                    ElseIf .Cap3 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    If mSALDOS.Item("64") IsNot Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets concept 49Z only when it is captured, from the first non-zero of Cap1, Cap2 and Cap3.
    ''' An uncaptured entry keeps its prior Total.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("49Z")

                If .Capturado Then
                    If .Cap1 Then
                        .Total = .Cap1
                    ElseIf .Cap2 Then
                        .Total = .Cap2
                    ElseIf .Cap3 Then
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


    ' ISPT
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal AplicaPagoSubs As Boolean)

        ' Delegates the settlement tax to CalculaISRFiniquitoIncisoC and passes AplicaPagoSubs,
        ' which ProcesarCalculoFiniquito takes from the settlement. The wrapper only adds the
        ' message-box handler.
        Try

            CalculaISRFiniquitoIncisoC(mTRABAJADOR,
                                       mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 wins. Otherwise 53 copies 45's Total, floored at 0, so this step must follow
    ''' p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    If .Item("45").Total < 0 Then
                        .Item("53").Total = 0
                    Else
                        .Item("53").Total = .Item("45").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 54B from a captured amount, or from the "54" and "54A" balances plus concept 42
    ''' less what was already returned this year.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        'DEVOLUCION FA
        Try
            Dim mDevolucionAcumulado = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")
                If .Capturado Then
                    If .Cap1 Then
                        .Total = .Cap1
                    ElseIf .Cap2 Then
                        .Total = .Cap2
                    ElseIf .Cap3 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mSALDOS.Item("54") IsNot Nothing Then
                        ' Without a "54" balance, Total is left unchanged even when "54A" exists.
                        ' With it, Total = balance 54 + balance 54A (0 when absent) + twice
                        ' concept 42's Total − the annual 54B accumulation. For example, 5,000 +
                        ' 5,000 + 2 × 250 − 1,000 = 9,500.
                        .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") IsNot Nothing, mSALDOS.Item("54A").Saldo, 0) + (mCONCEPTOS.Item("42").Total * 2) - mDevolucionAcumulado
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 58 from a captured Cap1, or, when DVIG is non-zero, to either a flat amount or
    ''' 3% of SueldoDiario per base day.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim _mCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mFactor As Double = IIf(_mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            ' Total is reset so that a worker who meets none of the rules below ends with 0.
            _mCONCEPTOS.Item("58").Total = 0
            If _mCONCEPTOS.Item("58").Capturado Then
                _mCONCEPTOS.Item("58").Total = _mCONCEPTOS.Item("58").Cap1
            Else
                If _mCONCEPTOS.Item("DVIG").Total <> 0 Then
                    ' VB's And binds tighter than Or. The flat amount therefore applies to
                    ' category "S" workers with a non-zero CuotaSindicalMonto outside the listed
                    ' company keys, or to any worker of company "005" whose branch key is not
                    ' "005", whatever the category.
                    If lTrabajador.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 _
                        And (lTrabajador.ClaveCompania.Trim <> "001" _
                        And lTrabajador.ClaveCompania.Trim <> "002" _
                        And lTrabajador.ClaveCompania.Trim <> "003" _
                        And lTrabajador.ClaveCompania.Trim <> "004" _
                        And lTrabajador.ClaveCompania.Trim <> "006" _
                        And lTrabajador.ClaveCompania.Trim <> "012" _
                        And lTrabajador.ClaveCompania.Trim <> "009") Or
                       lTrabajador.ClaveCompania.Trim = "005" And lTrabajador.ClaveSucursal.Trim <> "005" Then
                        _mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        ' Other category "S" workers pay 3% of SueldoDiario per base day, where
                        ' the base is DVIG + DPEND − DAUS. SueldoDiario 400 with 15, 0 and 1 gives
                        ' 400 × 0.03 × 14 = 168. Workers of any other category keep 0.
                        If lTrabajador.CategoriaFactor.Trim = "S" Then
                            Dim mDiasBasePeriodoActual As Double
                            mDiasBasePeriodoActual = _mCONCEPTOS.Item("DVIG").Total + _mCONCEPTOS.Item("DPEND").Total
                            mDiasBasePeriodoActual = mDiasBasePeriodoActual - _mCONCEPTOS.Item("DAUS").Total
                            _mCONCEPTOS.Item("58").Total = lTrabajador.SueldoDiario * 0.03 * mDiasBasePeriodoActual
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to companies "009" and "012", category "S" workers and a DNOM of at least 1.
    ''' Everyone else keeps their prior Total.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim _mCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _mCONCEPTOSANU As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR

            If lTrabajador.ClaveCompania.Trim = "009" Or lTrabajador.ClaveCompania.Trim = "012" Then
                If lTrabajador.CategoriaFactor.Trim = "S" And _mCONCEPTOS.Item("DNOM").Total >= 1 Then
                    If _mCONCEPTOS.Item("58A").Capturado Then
                        _mCONCEPTOS.Item("58A").Total = _mCONCEPTOS.Item("58A").Cap1
                    Else
                        ' Tops the month's deduction up to 69. With 40 already accumulated this
                        ' month, Total is 29. At 69 or more, Total is left as it was.
                        If _mCONCEPTOSANU.Item("58A").AcumuladoMensual < 69 Then _mCONCEPTOS.Item("58A").Total = 69 - _mCONCEPTOSANU.Item("58A").AcumuladoMensual
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uses the same gate as d_58A_SEGURO_VIDA_CROC_FIN_: companies "009" and "012", category "S"
    ''' and a DNOM of at least 1.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim _mCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _mCONCEPTOSANU As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR

            If lTrabajador.ClaveCompania.Trim = "009" Or lTrabajador.ClaveCompania.Trim = "012" Then
                If lTrabajador.CategoriaFactor.Trim = "S" And _mCONCEPTOS.Item("DNOM").Total >= 1 Then
                    If _mCONCEPTOS.Item("58B").Capturado Then
                        _mCONCEPTOS.Item("58B").Total = _mCONCEPTOS.Item("58B").Cap1
                    Else
                        ' Tops the month up to 5. With 3 accumulated, Total is 2; at 5 or more,
                        ' Total is left as it was.
                        If _mCONCEPTOSANU.Item("58B").AcumuladoMensual < 5 Then _mCONCEPTOS.Item("58B").Total = 5 - _mCONCEPTOSANU.Item("58B").AcumuladoMensual
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Applies only when concept 56 is non-zero. ProcesarCalculoFiniquito also calls this step only
    ''' when DVIG is positive.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim _mCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _mCONCEPTOSANU As CLS_COLLECTION_CONCEPTOS = mANUALES
            If _mCONCEPTOS.Item("56").Total <> 0 Then
                If _mCONCEPTOS.Item("66").Capturado Then
                    ' Takes the first non-zero of Cap1, Cap2 and Cap3. The final Else reassigns
                    ' Cap1, which is 0 at that point, so Total becomes 0.
                    If _mCONCEPTOS.Item("66").Cap1 Then
                        _mCONCEPTOS.Item("66").Total = _mCONCEPTOS.Item("66").Cap1
                    ElseIf _mCONCEPTOS.Item("66").Cap2 Then
                        _mCONCEPTOS.Item("66").Total = _mCONCEPTOS.Item("66").Cap2
                    ElseIf _mCONCEPTOS.Item("66").Cap3 Then
                        _mCONCEPTOS.Item("66").Total = _mCONCEPTOS.Item("66").Cap3
                    Else
                        _mCONCEPTOS.Item("66").Total = _mCONCEPTOS.Item("66").Cap1
                    End If
                Else
                    ' When the entry is not captured, this tops the bimonthly accumulation up to
                    ' PolizaSeguroInfonavit. A policy of 15 with 10 already charged gives 5; at or
                    ' above the policy amount, Total is 0.
                    If _mCONCEPTOSANU.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        _mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - _mCONCEPTOSANU.Item("66").AcumuladoBimestral
                    Else
                        _mCONCEPTOS.Item("66").Total = 0
                    End If
                End If
            Else
                _mCONCEPTOS.Item("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets concept 99. Otherwise its Total is left as it was.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function


    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim _mCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIO As CLS_PERIODO = mPERIODO
            Dim mFechaInicio As Date
            Dim mFechaFin As Date
            Dim mDiasAusentimo As Integer = 0
            With _mCONCEPTOS

                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1

                Else
                    ' "A" selects the period's cutoff dates; any other value selects its nominal
                    ' dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mFechaInicio = mPERIO.FechaCorteInicial
                        mFechaFin = mPERIO.FechaCorteFinal
                    Else
                        mFechaInicio = mPERIO.FechaInicial
                        mFechaFin = mPERIO.FechaFinal
                    End If
                    ' When the worker's last movement falls inside the window, counting starts on
                    ' that date, so days before it are not counted.
                    If lTrabajador.FechaUltimoMov >= mFechaInicio And lTrabajador.FechaUltimoMov <= mFechaFin Then
                        mFechaInicio = lTrabajador.FechaUltimoMov
                    End If
                    Dim dtAusentismos = lTrabajador.GetAusentismos
                    If dtAusentismos IsNot Nothing Then
                        Dim mFiltro As String
                        ' Counts one day per absence row of type I. With no absence table, the
                        ' count is 0.
                        mFiltro = "(fecha_ausentismo>=#" & Format(mFechaInicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFechaFin, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                        mDiasAusentimo = dtAusentismos.Select(mFiltro).Length
                    End If
                    .Item("DINCAP").Total = mDiasAusentimo
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts DIASF from a captured Cap1, or from gdtFALTAS when PagoVigencia is "NO". Otherwise an
    ''' uncaptured DIASF keeps its prior Total.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mDiasAusentimo As Integer = 0
            Dim _mCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIO As CLS_PERIODO = mPERIODO
            With _mCONCEPTOS
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim mFiltro As String
                        Dim mFechaInicio As Date
                        Dim mFechaFin As Date
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaInicio = mPERIO.FechaCorteInicial
                            mFechaFin = mPERIO.FechaCorteFinal
                        Else
                            mFechaInicio = mPERIO.FechaInicial
                            mFechaFin = mPERIO.FechaFinal
                        End If
                        If lTrabajador.FechaUltimoMov >= mFechaInicio And lTrabajador.FechaUltimoMov <= mFechaFin Then
                            mFechaInicio = lTrabajador.FechaUltimoMov
                        End If

                        ' Counts the rows in gdtFALTAS whose cve146 equals the trimmed worker key.
                        mFiltro = "(cve146='" & lTrabajador.Clave.Trim & "')"
                        mDiasAusentimo = gdtFALTAS.Select(mFiltro).Length
                        ' Payroll type "1" is capped at 6, so 8 rows give 6. Cap1 and Total both
                        ' receive the final count.
                        If lTrabajador.ClaveTipoNomina.Trim = "1" And mDiasAusentimo > 6 Then
                            mDiasAusentimo = 6
                        End If
                        .Item("DIASF").Cap1 = mDiasAusentimo
                        .Item("DIASF").Total = mDiasAusentimo
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVIG from Cap1, or from DiasTrabajados less the DVAC already stored, clamped at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim lTrabajador As CLS_TRABAJADORc
        Dim _mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            lTrabajador = mTRABAJADOR
            Dim mPERIO As CLS_PERIODO = mPERIODO
            _mCONCEPTOS = mCONCEPTOS
            ' A non-zero Cap1 is used even when Capturado is not set.
            If _mCONCEPTOS.Item("DVIG").Cap1 <> 0 Or _mCONCEPTOS.Item("DVIG").Capturado Then
                _mCONCEPTOS.Item("DVIG").Total = _mCONCEPTOS.Item("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza = True Then
                    ' With PagoConfianza on, non-SA workers in a period flagged IsMesFin are held
                    ' to at most 15 days when the period has 15 or more days. DiasTrabajados 16
                    ' and DVAC 3 give 15 − 3 = 12, while DiasTrabajados 14 gives 11. All other
                    ' cases subtract DVAC from DiasTrabajados.
                    If lTrabajador.TipoTrabajador.Trim <> "SA" And mPERIO.IsMesFin Then
                        ' AQUI VALIDA LAS QUINCENAS
                        If mPERIO.Dias >= 15 And lTrabajador.DiasTrabajados > 15 Then
                            _mCONCEPTOS.Item("DVIG").Total = 15 - _mCONCEPTOS.Item("DVAC").Total
                        Else
                            _mCONCEPTOS.Item("DVIG").Total = lTrabajador.DiasTrabajados - _mCONCEPTOS.Item("DVAC").Total
                        End If
                    Else
                        _mCONCEPTOS.Item("DVIG").Total = lTrabajador.DiasTrabajados - _mCONCEPTOS.Item("DVAC").Total
                    End If
                ElseIf gPARAMS02.PagoConfianza = False Then
                    _mCONCEPTOS.Item("DVIG").Total = lTrabajador.DiasTrabajados - _mCONCEPTOS.Item("DVAC").Total
                End If
            End If
            ' A negative result after subtracting DVAC is clamped to 0.
            If _mCONCEPTOS.Item("DVIG").Total < 0 Then
                _mCONCEPTOS.Item("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & lTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absences for DAUS and takes them out of DVIG.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim _mCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIO As CLS_PERIODO = mPERIODO

            Dim MesTrabajado As Integer = mPERIO.FechaCorteFinal.Month.ToString - 1
            Dim AnioTrabajado As Integer = mPERIO.FechaCorteFinal.Year.ToString
            If MesTrabajado <= 0 Then
                MesTrabajado = 12
                AnioTrabajado = AnioTrabajado - 1
            End If

            Dim ldtInicioAcumuladoISR As Date
            Dim ldtFinalAcumuladoISR As Date
            ldtInicioAcumuladoISR = CDate("23" & "/" & MesTrabajado & "/" & AnioTrabajado)
            ldtFinalAcumuladoISR = CDate("22" & "/" & mPERIO.FechaCorteFinal.Month.ToString & "/" & mPERIO.FechaCorteFinal.Year.ToString)
            Dim dtAusentismos = lTrabajador.GetAusentismos
            Dim mDiasAUSENTISMOS As Integer
            If dtAusentismos IsNot Nothing Then
                Dim mFiltro As String
                ' Counts absence rows of types F, I, O, P, R, S and PE between the period's cutoff
                ' dates. With no absence table, the count is 0.
                mFiltro = "(fecha_ausentismo>=#" & Format(mPERIO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                mDiasAUSENTISMOS = dtAusentismos.Select(mFiltro).Length
            End If

            _mCONCEPTOS.Item("DAUS").Total = 0
            _mCONCEPTOS.Item("DAUS").Total = mDiasAUSENTISMOS
            With _mCONCEPTOS
                ' DAUS is subtracted from DVIG in place and floored at 0, so DVIG 15 with 2
                ' absences gives 13. DVIG must already be set, and each further call subtracts
                ' DAUS again.
                .Item("DVIG").Total -= _mCONCEPTOS.Item("DAUS").Total
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net pay to a whole amount and books the difference as REDO.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' PERC 2,000 and DEDU 765.44 give 1,234.56, which rounds to 1,235. REDO is −0.44,
                ' and DEDU becomes 765.00, so PERC − DEDU still equals TOTA. Math.Round defaults
                ' to round-half-to-even, so 1,234.50 gives 1,234.
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                Dim mCConValor As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim mRedondeo As Double = .Item("TOTA").Total - mCConValor
                mRedondeo = Math.Round(mRedondeo, 2)

                .Item("REDO").Total = mRedondeo
                .Item("TOTA").Total = mCConValor
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs EXENTOS_INDEMNIZACION_G_ inside its own handler, so a failure there is shown in a
    ''' message box and the settlement run continues.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Exentos Indemnizacion 
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR,
                                  mPERIODO,
                                  mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs one settlement for a worker over one shared concept collection. Day counters come
    ''' first, then perceptions, then aggregation, tax, deductions and provisions, and finally the
    ''' totals, each step reading what earlier ones wrote. Steps that catch their own exceptions let
    ''' the sequence continue after a failure.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mFINIQUITO As CALCULO.FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)

        Try
            ' Day counters are filled first because the perception steps read them. For example,
            ' p_45_ValesDespensa_FIN reads DVIG, DNOM, SEPD and DPEND, and
            ' p_45A_ComplementoVales_FIN_ also reads DAUS and DIASO.
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR,
                                            mPERIODO,
                                            mCONCEPTOS)

            'Dias Incapacidad Fin
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR,
                                            mPERIODO,
                                            mCONCEPTOS)

            'Dias Permiso Solidario
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR,
                                         mPERIODO,
                                         mCONCEPTOS)

            'Dias Permiso Sin Sueldo
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR,
                                         mPERIODO,
                                         mCONCEPTOS)

            'Dias Retardos
            c_DIASR_DiasRetardo(mTRABAJADOR,
                                mPERIODO,
                                mCONCEPTOS)
            'Dias Suspendido
            c_DIASS_DiasSuspendido(mTRABAJADOR,
                                   mPERIODO,
                                   mCONCEPTOS)
            'Dias Saldo Ausentismos
            c_DAUS_DiasDeAusentismos(mTRABAJADOR,
                                     mPERIODO,
                                     mCONCEPTOS)

            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR,
                                         mPERIODO,
                                         mCONCEPTOS)

            c_DDESC_DiasDeDescanso(mTRABAJADOR,
                           mPERIODO,
                           mCONCEPTOS)

            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR,
                                            mPERIODO,
                                            mCONCEPTOS)

            'Dias Vacaciones Disfrutar
            c_DVAC_DiasDeVacaciones(mTRABAJADOR,
                                    mPERIODO,
                                    mCONCEPTOS)

            '*** DIAS TRABAJADOS
            c_DVIG_DiasTrabajados(mTRABAJADOR,
                                  mPERIODO,
                                  mCONCEPTOS)

            'Dias Nomina
            c_DNOM_DiasDeNomina(mTRABAJADOR,
                                mPERIODO,
                                mCONCEPTOS)

            ' SEPTIMO DIA  
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                ' The SEPD count is computed only for SEMANAL periods whose TipoNomina is not "6".
                c_SEPD_SeptimoDia(mTRABAJADOR,
                                  mPERIODO,
                                  mCONCEPTOS)
            End If


            '*** PERCEPCIONES
            p_01_Sueldo(mTRABAJADOR,
                        mPERIODO,
                        mCONCEPTOS,
                        mANUALES,
                        mSALDOS,
                        mHORAsEXTRAS,
                        "F") 'SUELDO NORMAL

            p_02_SeptimoDia(mTRABAJADOR,
                          mPERIODO,
                          mCONCEPTOS,
                          mANUALES,
                          mSALDOS,
                          mHORAsEXTRAS)

            p_02A_FaltaInjust(mTRABAJADOR,
                              mPERIODO,
                              mCONCEPTOS,
                              mANUALES,
                              mSALDOS,
                              mHORAsEXTRAS)

            'Incapacidad Enfermedad General
            p_02B_IncapEG(mTRABAJADOR,
                          mPERIODO,
                          mCONCEPTOS,
                          mANUALES,
                          mSALDOS,
                          mHORAsEXTRAS)

            'Incapacidad Maternidad
            p_02C_IncapMaternidad(mTRABAJADOR,
                                  mPERIODO,
                                  mCONCEPTOS,
                                  mANUALES,
                                  mSALDOS,
                                  mHORAsEXTRAS)

            p_02D_IncapRT(mTRABAJADOR,
                          mPERIODO,
                          mCONCEPTOS,
                          mANUALES,
                          mSALDOS,
                          mHORAsEXTRAS)

            p_02E_PermisoSolidario(mTRABAJADOR,
                                  mPERIODO,
                                  mCONCEPTOS,
                                  mANUALES,
                                  mSALDOS,
                                  mHORAsEXTRAS)

            p_02F_PermisoSSueldo(mTRABAJADOR,
                                     mPERIODO,
                                     mCONCEPTOS,
                                     mANUALES,
                                     mSALDOS,
                                     mHORAsEXTRAS)

            p_02G_Retardos(mTRABAJADOR,
                           mPERIODO,
                           mCONCEPTOS,
                           mANUALES,
                           mSALDOS,
                           mHORAsEXTRAS)
            '  Permiso Suspendido pc
            p_02H_Suspendido(mTRABAJADOR,
                             mPERIODO,
                             mCONCEPTOS,
                             mANUALES,
                             mSALDOS,
                             mHORAsEXTRAS)

            p_02I_PermisoCSueldo(mTRABAJADOR,
                                      mPERIODO,
                                      mCONCEPTOS,
                                      mANUALES,
                                      mSALDOS,
                                      mHORAsEXTRAS)

            p_03_Comisiones(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mANUALES,
                            mSALDOS,
                            mHORAsEXTRAS)

            p_04_CuartosExtras(mTRABAJADOR,
                              mPERIODO,
                              mCONCEPTOS,
                              mANUALES,
                              mSALDOS,
                              mHORAsEXTRAS)

            p_05_DiasPendientes(mTRABAJADOR,
                                mPERIODO,
                                mCONCEPTOS,
                                mANUALES,
                                mSALDOS,
                                mHORAsEXTRAS,
                                "F")

            p_06_RembolsoInfonavit(mTRABAJADOR,
                                   mPERIODO,
                                   mCONCEPTOS,
                                   mANUALES,
                                   mSALDOS,
                                   mHORAsEXTRAS)

            p_07_CompensacionRET(mTRABAJADOR,
                                mPERIODO,
                                mCONCEPTOS,
                                mANUALES,
                                mSALDOS,
                                mHORAsEXTRAS)

            p_08_CompensacionEXT(mTRABAJADOR,
                                 mPERIODO,
                                 mCONCEPTOS,
                                 mANUALES,
                                 mSALDOS,
                                 mHORAsEXTRAS)

            p_08A_CompensacionCCT(mTRABAJADOR,
                                 mPERIODO,
                                 mCONCEPTOS,
                                 mANUALES,
                                 mSALDOS,
                                 mHORAsEXTRAS)

            'Horas Extras
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR,
                                  mPERIODO,
                                  mCONCEPTOS,
                                  mHORAsEXTRAS)

            ' By this point p_10_HORAS_EXTRAS_FIN has already added the taxable parts of concepts
            ' 10, 11, 17 and 18 into PGR1.
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR,
                                     mPERIODO,
                                     mCONCEPTOS,
                                     mHORAsEXTRAS)

            p_12_COMPENSACION_SALARIO_(mTRABAJADOR,
                                       mPERIODO,
                                       mCONCEPTOS)

            p_12_COMPENSACION_SALARIO_(mTRABAJADOR,
                                       mPERIODO,
                                       mCONCEPTOS)

            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR,
                                        mPERIODO,
                                        mCONCEPTOS,
                                        mANUALES,
                                        mSALDOS,
                                        mHORAsEXTRAS)

            p_14_COMPENSACION_RENTA_(mTRABAJADOR,
                                     mPERIODO,
                                     mCONCEPTOS)

            p_15_TURNOS_DOBLES_(mTRABAJADOR,
                                mPERIODO,
                                mCONCEPTOS)
            'Devolucion Fonacot
            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR,
                                   mPERIODO,
                                   mCONCEPTOS)

            'COMPENSACION GRATIFICACION
            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR,
                                              mPERIODO,
                                              mCONCEPTOS)
            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR,
                                           mPERIODO,
                                           mCONCEPTOS)

            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR,
                                   mPERIODO,
                                   mCONCEPTOS)

            'Prima Dominical
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR,
                                      mPERIODO,
                                      mCONCEPTOS)
            'Vacaciones
            p_20_VACACIONES_(mTRABAJADOR,
                           mPERIODO,
                           mCONCEPTOS)
            'vacaciones proporcion fin
            p_20A_VacacionesProporcion(mTRABAJADOR,
                                       mPERIODO,
                                       mCONCEPTOS,
                                       mFINIQUITO)

            ' p_20A_VacacionesProporcion, just above, sets DVAC and may mark concept 21 captured
            ' with its day count. That decides the branch p_21_PRIMA_VACACIONAL_FIN_ takes in the
            ' next call.
            p_20B_LiqSaldoVacaciones(mTRABAJADOR,
                                     mPERIODO,
                                     mCONCEPTOS,
                                     mFINIQUITO)

            ' Prima Vacacional vacaciones
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR,
                                       mPERIODO,
                                       mCONCEPTOS,
                                       mANUALES)

            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR,
                                       mPERIODO,
                                       mCONCEPTOS)

            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR,
                                     mPERIODO,
                                     mCONCEPTOS)

            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR,
                                     mPERIODO,
                                     mCONCEPTOS)

            p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR,
                                           mPERIODO,
                                           mCONCEPTOS)

            p_25_INCENTIVO_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS)

            p_27_AYUDA_RENTA_(mTRABAJADOR,
                             mPERIODO,
                             mCONCEPTOS)

            p_27B_AYUDA_GASOLINA_(mTRABAJADOR,
                                    mPERIODO,
                                    mCONCEPTOS)

            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR,
                                   mPERIODO,
                                   mCONCEPTOS)

            p_27E_UTILES_ESCOLARES_(mTRABAJADOR,
                                   mPERIODO,
                                   mCONCEPTOS)

            p_28_AYUDA_DEFUNCION_(mTRABAJADOR,
                                 mPERIODO,
                                 mCONCEPTOS)

            p_29_BONO_(mTRABAJADOR,
                       mPERIODO,
                       mCONCEPTOS)

            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR,
                                       mPERIODO,
                                       mCONCEPTOS)

            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR,
                                     mPERIODO,
                                     mCONCEPTOS)

            ' Concept 30 reads the annual EX30 accumulation in mANUALES to shrink its exemption.
            p_30_AguinaldoProporcion(mTRABAJADOR,
                                     mPERIODO,
                                     mCONCEPTOS,
                                     mANUALES,
                                     mFINIQUITO)

            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR,
                                         mPERIODO,
                                         mCONCEPTOS)

            ' Concepts 32, 32A, 32B and 33 are computed without an exempt split.
            ' c_EXENTOS_INDEMNIZACION_ follows them.
            p_32_Indemnizacion(mTRABAJADOR,
                                      mPERIODO,
                                      mCONCEPTOS,
                                      mFINIQUITO)

            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR,
                                   mPERIODO,
                                   mCONCEPTOS,
                                   mFINIQUITO)

            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR,
                              mPERIODO,
                              mCONCEPTOS)

            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR,
                            mPERIODO,
                            mCONCEPTOS,
                            mFINIQUITO)

            ' This runs after all four indemnity-related Totals are final.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR,
                                    mPERIODO,
                                    mCONCEPTOS)

            'Premio Puntualidad
            p_40_PremioPuntualidad(mTRABAJADOR,
                                   mPERIODO,
                                   mCONCEPTOS,
                                   mANUALES,
                                   mSALDOS,
                                   mHORAsEXTRAS)

            ' p_40B_PREMIO_PUNTUALIDAD_A_FIN_ runs before p_41C_PREMIO_ASISTENCIA_CC_FIN_, which
            ' may later overwrite 40B's Total and split.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR,
                                   mPERIODO,
                                   mCONCEPTOS,
                                   mANUALES,
                                   mSALDOS,
                                   mHORAsEXTRAS)

            'Premio Asistencia
            p_41_PremioAsistencia(mTRABAJADOR,
                                mPERIODO,
                                mCONCEPTOS,
                                mANUALES,
                                mSALDOS,
                                mHORAsEXTRAS)

            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR,
                                mPERIODO,
                                mCONCEPTOS,
                                mANUALES,
                                mSALDOS,
                                mHORAsEXTRAS)

            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR,
                                    mPERIODO,
                                    mCONCEPTOS,
                                    mANUALES,
                                    mSALDOS,
                                    mHORAsEXTRAS)

            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR,
                                mPERIODO,
                                mCONCEPTOS,
                                mANUALES,
                                mSALDOS,
                                mHORAsEXTRAS)

            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR,
                                    mPERIODO,
                                    mCONCEPTOS,
                                    mANUALES,
                                    mSALDOS,
                                    mHORAsEXTRAS)

            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR,
                                        mPERIODO,
                                        mCONCEPTOS,
                                        mANUALES,
                                        mSALDOS,
                                        mHORAsEXTRAS)

            'Fondo de Ahorro
            p_42_FondoAhorro(mTRABAJADOR,
                           mPERIODO,
                           mCONCEPTOS,
                           mANUALES,
                           mSALDOS,
                           mHORAsEXTRAS,
                           "F")

            p_43_ValesGasolina_(mTRABAJADOR,
                           mPERIODO,
                           mCONCEPTOS)

            ' p_42_FondoAhorro has already set concept 42's Total, which both fund steps add.
            ' Concept 44 must come before 44A because it assigns EX44 and 44A adds to it.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR,
                                                  mPERIODO,
                                                  mCONCEPTOS,
                                                  mSALDOS)

            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR,
                                                mPERIODO,
                                                mCONCEPTOS,
                                                mSALDOS)

            ' d_53_VALES_DESPENSA_FIN, much later, copies the 45 Total set here.
            p_45_ValesDespensa_FIN(mTRABAJADOR,
                                mPERIODO,
                                mCONCEPTOS,
                                mANUALES,
                                mSALDOS,
                                mHORAsEXTRAS)

            p_45A_ComplementoVales_FIN_(mTRABAJADOR,
                                mPERIODO,
                                mCONCEPTOS,
                                mANUALES,
                                mSALDOS,
                                mHORAsEXTRAS)

            'Subsidio por Incap
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR,
                           mPERIODO,
                           mCONCEPTOS)

            ' Both balance steps take either a captured amount or, for 49Y, the "64" balance.
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR,
                                          mPERIODO,
                                          mCONCEPTOS,
                                          mANUALES,
                                          mSALDOS)

            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR,
                                        mPERIODO,
                                        mCONCEPTOS,
                                        mANUALES,
                                        mSALDOS)

            'Ajuste Sueldos 
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR,
                                      mPERIODO,
                                      mCONCEPTOS)

            p_56B_RembolsoInfonavit(mTRABAJADOR,
                                   mPERIODO,
                                   mCONCEPTOS,
                                   mANUALES,
                                   mSALDOS,
                                   mHORAsEXTRAS)

            'APLICA PERCEPCIONES
            fnAplicaPercepciones(mTRABAJADOR,
                                  mPERIODO,
                                  mCONCEPTOS,
                                  mANUALES,
                                  mSALDOS,
                                  mHORAsEXTRAS,
                                  "F")
            'SUELDO NEGATIVO
            p_890Z_AJUSTE_(mTRABAJADOR,
                          mPERIODO,
                          mCONCEPTOS)


            'Percepciones 
            c_PERC_PERCEPCIONES_(mTRABAJADOR,
                                 mPERIODO,
                                 mCONCEPTOS)
            'Exentos 
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR,
                                   mPERIODO,
                                   mCONCEPTOS)
            'Percepcion Gravada
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR,
                                       mPERIODO,
                                       mCONCEPTOS)

            ' Runs with LiqPrestamos passed through, after PERC, EXEN and PGR1 have been
            ' aggregated from the perceptions above.
            fnAplicaSaldoSyDeducciones(mTRABAJADOR,
                                mPERIODO,
                                mCONCEPTOS,
                                mANUALES,
                                mSALDOS,
                                mHORAsEXTRAS, LiqPrestamos, "F")

            ' ISPT
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR,
                                      mPERIODO,
                                      mCONCEPTOS,
                                      mANUALES,
                                      mFINIQUITO.AplicaPagoSubs)

            ' These two steps follow the tax step directly.
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Reglamento 86
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS) 'Reglamento 79

            d_52_Imss(mTRABAJADOR,
                     mPERIODO,
                     mCONCEPTOS,
                     mANUALES,
                     mSALDOS,
                     mHORAsEXTRAS,
                     "F")

            d_53_VALES_DESPENSA_FIN(mTRABAJADOR,
                                mPERIODO,
                                mCONCEPTOS)

            d_54_FONDO_AHORRO_(mTRABAJADOR,
                               mPERIODO,
                               mCONCEPTOS,
                               mSALDOS,
                               mANUALES)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR,
                                       mPERIODO,
                                       mCONCEPTOS)


            ' The credit deduction runs only when DVIG is positive.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR,
                                       mPERIODO,
                                       mCONCEPTOS,
                                       mANUALES,
                                       mSALDOS,
                                       mHORAsEXTRAS)
            End If

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR,
                                   mPERIODO,
                                   mCONCEPTOS)

            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR,
                               mPERIODO,
                               mCONCEPTOS,
                               mANUALES)

            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR,
                               mPERIODO,
                               mCONCEPTOS,
                               mANUALES)

            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR,
                               mPERIODO,
                               mCONCEPTOS,
                               mANUALES)

            d_59_COMEDOREMPLEADOS_(mTRABAJADOR,
                             mPERIODO,
                             mCONCEPTOS)

            d_61_ANTICIPO_SUELDO_(mTRABAJADOR,
                                 mPERIODO,
                                 mCONCEPTOS)

            ' d_66_SEGURO_VIVIENDA_FIN_ additionally needs a non-zero concept 56, which the
            ' guarded d_56_CreditoInfonavit above may have set.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR,
                                          mPERIODO,
                                          mCONCEPTOS,
                                          mANUALES)
            End If

            d_99_SobreGiroFin_(mTRABAJADOR,
                              mPERIODO,
                              mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR,
                          mPERIODO,
                          mCONCEPTOS)


            '***PROVISIONES
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR,
                                    mPERIODO,
                                    mCONCEPTOS)

            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR,
                                         mPERIODO,
                                         mCONCEPTOS)

            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR,
                                        mPERIODO,
                                        mCONCEPTOS)

            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR,
                                         mPERIODO,
                                         mCONCEPTOS)

            c_SAR_PROVISION_SAR_(mTRABAJADOR,
                                 mPERIODO,
                                 mCONCEPTOS)

            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR,
                                                mPERIODO,
                                                mCONCEPTOS)
            ' PERC is summed a second time after every deduction and provision step.
            ' c_DEDU_DEDUCCIONES_ and c_CHEQ_NOMINA_ELECTRONICA_ follow it.
            c_PERC_PERCEPCIONES_(mTRABAJADOR,
                                mPERIODO,
                                mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR,
                                mPERIODO,
                                mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR,
                                    mPERIODO,
                                    mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR,
                                 mPERIODO,
                                 mCONCEPTOS)
        Catch ex As Exception
            ' This catches failures outside the steps that handle their own exceptions, and those
            ' the steps pass on (p_01_Sueldo); it passes them on to CLS_FINIQUITO, which saves
            ' nothing of the run.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            ' A Throw with no argument rethrows the same exception and keeps its original stack
            ' trace.
            Throw
        End Try

    End Sub


End Class
