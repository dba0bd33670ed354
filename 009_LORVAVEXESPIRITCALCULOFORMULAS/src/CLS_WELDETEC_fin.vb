' Calculates a worker's final pay on leaving: proportional vacation and year-end amounts up to the
' leave date, balances, severance figures, savings-fund payouts, and the tax and deductions on
' them. Each routine reads and writes concept items in one shared CLS_COLLECTION_CONCEPTOS, keyed
' by short codes. Accumulator items such as PGR1 (taxed income), EXEN and the EX-prefixed exempt
' items carry results from one step to the next. ProcesarCalculoFiniquito fixes the call order,
' and a step reads whatever earlier steps left, so the order is part of the contract. Rates and
' caps come from the global gPARAMS02, and lookups use the global tables gdtVACACIONESSALDOS,
' gdtINCAPACIDADES and gdtFALTAS.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.CALCULO.FINIQUITOS

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
''' <summary>
''' Settlement (finiquito) formulas on top of CLS_WELDETEC. Each routine writes Total, Exento and
''' Gravado onto items of mCONCEPTOS. Exceptions are shown in a MessageBox and not rethrown, so
''' ProcesarCalculoFiniquito keeps going with whatever was already written.
''' </summary>
Public Class CLS_WELDETEC_fin
    Inherits CLS_WELDETEC

    ''' <summary>
    ''' Prices overtime concepts 10 and 11 (hours), and 17 and 18 (days at twice the daily wage),
    ''' then splits them into exempt and taxed parts. An amount in Cap2 is used only when Cap1 is
    ''' zero, and hours or days in Cap1 only when Cap2 is zero. If both are set or both are zero, no
    ''' price is assigned. Workers at or below SalarioMinimoDf get the whole amount exempt.
    ''' Otherwise half is exempt up to one cap, which 10, 17 and 18 share in that order, and the
    ''' taxed remainder goes into PGR1.
    ''' </summary>
    Public Overrides Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                Dim mTipo As Integer

                ' These totals are reset because the branches below assign them only when a
                ' capture applies, and the exempt checks for 17 and 18 read EX10.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' The cap multiplier for all three capped concepts comes only from concept 10's
                ' Cap1. Below 9 it is 1, and from 9 up it is 2. Example: Cap1 6 gives 1, Cap1 12
                ' gives 2.
                mTipo = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado = True Then
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        ' The hourly rate is the daily wage over 8, doubled. Example: SueldoDiario
                        ' 400 and Cap1 of 6 hours give 400 / 8 × 2 × 6 = 600.
                        .Item("10").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' The exempt cap is five days of UMA_Diario or SalarioMinimoDf, times mTipo.
                    ' Example with an illustrative daily base of 100 and mTipo 1: cap 500.
                    Dim mExento As Double = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mTipo
                    ' At or below SalarioMinimoDf the whole amount is exempt, and nothing is added
                    ' to PGR1.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Half is exempt while that half fits in the cap, and the taxed half goes
                        ' to PGR1. Continuing the example, 600 / 2 = 300 ≤ 500, so EX10 is 300 and
                        ' PGR1 grows by 300. With a Total of 1400, half is 700, which is above
                        ' 500. The exempt part then stops at 500, and 900 is taxed.
                        If (.Item("10").Total / 2) <= mExento Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = mExento
                            .Item("PGR1").Total += (.Item("10").Total - mExento)
                            .Item("10").Exento = mExento
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If
                If .Item("11").Capturado = True Then
                    ' Triple-time hours are paid at the daily wage / 8 × 3 per hour. There is no
                    ' exempt part, so the whole amount is added to PGR1.
                    .Item("11").Total = mTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If
                If .Item("17").Capturado = True Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Cap1 counts days here, each paid at twice the daily wage. If both caps
                        ' or neither are set, Total keeps its value from entry, because this
                        ' routine does not reset 17.
                        .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    Dim mExento As Double = IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mTipo
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Concept 17 shares the cap with EX10. Its half is exempt only if that
                        ' half plus EX10 still fits; otherwise it gets what is left of the cap.
                        ' Example: cap 500, EX10 300 and a 17 Total of 800 give 400 + 300 > 500,
                        ' so EX17 is 200 and 600 goes to PGR1.
                        If ((.Item("17").Total / 2) + .Item("EX10").Total) <= mExento Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = mExento - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = mExento - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If
                If .Item("18").Capturado = True Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    Dim mExento As Double = IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mTipo
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Sharing works as for 17, now against EX10 plus EX17, so 18 gets only
                        ' what the first two left of the cap.
                        If ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total) <= mExento Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = (mExento - .Item("EX10").Total - .Item("EX17").Total)
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = mExento - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' When EX10 and EX17 already use more than the cap, the remainder is
                        ' negative, and EX18's total is floored at zero.
                        If .Item("EX18").Total <= 0 Then
                            .Item("EX18").Total = 0
                        End If
                    End If
                End If

                ' EXEN is added to with += rather than set, so it keeps whatever earlier routines
                ' put in it.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 19 as days × daily wage × gPARAMS02.PrimaDominical. The exempt part is
    ''' capped at one day of UMA_Diario or SalarioMinimoDf per counted day. Cap2 takes priority over
    ''' Cap1, and the worker exclusions apply only on the Cap1 path.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' Runs when either count is nonzero or the concept is marked captured. A
                    ' captured concept with both counts zero gets nothing written.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                        If .Item("19").Cap2 <> 0 Then    'prima dominical CAP 2 
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim mExento As Double = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Example: Cap2 2, SueldoDiario 400 and PrimaDominical 0.25 give a
                            ' Total of 200. With an illustrative base of 100 the cap is 200, Total
                            ' is not above it, and all 200 is exempt. With a base of 80 the cap is
                            ' 160, so EX19 is 160 and 40 goes to PGR1.
                            If .Item("19").Total > mExento * .Item("19").Cap2 Then
                                .Item("EX19").Total = mExento * .Item("19").Cap2
                                .Item("PGR1").Total += (.Item("19").Total - mExento * .Item("19").Cap2)
                                .Item("19").Exento = mExento * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' The exclusion lists are tested with InStr, which finds the trimmed
                            ' key anywhere inside the parameter text. A match clears Capturado and
                            ' leaves the function with 19's Total, Exento and Gravado untouched.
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
                            ' A worker with either rest day equal to DOMINGO after trimming is
                            ' excluded in the same way.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' Pricing and cap follow the Cap2 branch, with Cap1 as the day count.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim mExento As Double = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > mExento * .Item("19").Cap1 Then
                                .Item("EX19").Total = mExento * .Item("19").Cap1
                                .Item("PGR1").Total += (.Item("19").Total - mExento * .Item("19").Cap1)
                                .Item("19").Exento = mExento * .Item("19").Cap1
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
    ''' Computes proportional vacation pay (concept 20A), fully taxed and added to PGR1. A capture
    ''' uses Cap1 as an amount, or Cap2 as days at the daily wage. Otherwise the days since the last
    ''' anniversary of FechaIngreso are prorated against the yearly vacation entitlement.
    ''' </summary>
    Public Function p_20A_VACACIONES_prop_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mFINIQUITO As CLS_FINIQUITO) As Integer

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With .Item("20A")
                        If .Capturado = True Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2 * mTRABAJADOR.SueldoDiario
                            Else
                                .Total = 0
                            End If
                            ' PGR1 receives the whole amount because the exempt part is zero.
                            mCONCEPTOS("PGR1").Total += .Total

                            .Exento = 0
                            .Gravado = .Total - .Exento
                        Else
                            'Calcula Prop Vac
                            Dim mFechaUltimoAniversario As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                            ' fnUltimoAniversario works from today's date. When the worker's
                            ' FechaBaja is before that anniversary, the year before's anniversary
                            ' is used so the span starts before the leave date. Example: hire date
                            ' 15 March, an anniversary of 15 March this year and a leave date of
                            ' 10 January this year move the start to 15 March of last year.
                            If mTRABAJADOR.FechaBaja < mFechaUltimoAniversario Then
                                mFechaUltimoAniversario = DateAdd(DateInterval.Year, -1, mFechaUltimoAniversario)
                            End If

                            Dim mPorc As Double
                            Dim mDiasTotal As Integer
                            Dim mValorDia As Double
                            Dim mTotalVac As Double

                            ' The day count is inclusive: both the anniversary and the leave date
                            ' count. From 15 March to 26 May is 72 + 1 = 73 days.
                            mDiasTotal = DateDiff(DateInterval.Day, mFechaUltimoAniversario, mFINIQUITO.FechaBaja) + 1

                            ' The accrual rate is entitlement days per year over 365. Example: 12
                            ' / 365 × 73 = 2.4 days, which at SueldoDiario 400 is 960.
                            mPorc = mTRABAJADOR.PrestacionVacaciones / 365

                            mValorDia = mPorc * mDiasTotal
                            mTotalVac = mValorDia * mTRABAJADOR.SueldoDiario

                            ' Cap1 is overwritten with the accrued days (2.4 in the example), not
                            ' with an amount.
                            .Cap1 = mPorc * mDiasTotal
                            .Total = mTotalVac
                            mCONCEPTOS("PGR1").Total += .Total

                            .Exento = 0
                            .Gravado = .Total - .Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_WELDETEC_fin.p_20A_VACACIONES_prop_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Pays the remaining vacation balance (concept 20B) as days × daily wage, fully taxed, and
    ''' adds nothing to PGR1 here. The days come from a capture in Cap1, or from the worker's row in
    ''' gdtVACACIONESSALDOS when the settlement's PagaVac is "SI". Otherwise they are zero.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim mDias As Integer = 0
                Dim mPrestacion As Integer = 0
                Dim mDuracion As Integer = 0
                If .Item("20B").Capturado = True Then
                    mDias = .Item("20B").Cap1
                Else
                    If mFINIQUITO.PagaVac = "SI" Then
                        'Calculo en clases de Saldos
                        Dim mRowsSaldos As DataRow()
                        ' Only the first matching row is read. SALDO, PRESTACION and DURACION are
                        ' stored into Integer locals, so fractional values become whole numbers.
                        mRowsSaldos = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
                        If mRowsSaldos.Length > 0 Then
                            mDias = mRowsSaldos(0).Item("SALDO")
                            mPrestacion = mRowsSaldos(0).Item("PRESTACION")
                            mDuracion = mRowsSaldos(0).Item("DURACION")

                            .Item("20B").Cap1 = mDias
                            .Item("20B").Cap2 = mPrestacion
                            .Item("20B").Cap3 = mDuracion
                        End If
                    End If
                End If

                ' Cap1 to Cap3 are rewritten from the locals on every path. A captured run keeps
                ' its Cap1 days but has Cap2 and Cap3 set to zero. Example: 5 days at 400 give a
                ' Total of 2000, all taxed.
                .Item("20B").Cap1 = mDias
                .Item("20B").Cap2 = mPrestacion
                .Item("20B").Cap3 = mDuracion
                .Item("20B").Total = mDias * mTRABAJADOR.SueldoDiario

                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 30 and its exempt part. The exempt cap is 30 days of UMA or minimum wage,
    ''' less the EX30 already accumulated this year. A capture supplies the amount in Cap1 or Cap2.
    ''' Otherwise the amount accrues from 1 January of the leave year, or from the hire date if
    ''' later, through FechaBaja, less absence and disability rows.
    ''' </summary>
    Public Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mFINIQUITO As CLS_FINIQUITO)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With .Item("30")
                        If .Capturado = True Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            Else
                                .Total = 0
                            End If
                        Else
                            'Calcula aguinaldo
                            Dim mDias As Integer
                            Dim mPorc As Double
                            Dim mTotalDias As Double
                            Dim mTotalAguin As Double

                            'Selecciona a partir del 01 de Enero del año de la baja o a partir de IngresoReingreso
                            Dim mFecha As Date = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                            ' A hire date on or after 1 January starts the span at hiring instead.
                            If mFINIQUITO.FechaIngreso >= mFecha Then
                                mFecha = mFINIQUITO.FechaIngreso
                            End If

                            Dim mFaltas As Integer = 0
                            Dim mIncap As Integer = 0
                            Dim mTabla As DataTable

                            ' AUSENTISMOS
                            mTabla = mTRABAJADOR.GetAusentismos
                            Dim mFiltro As String
                            If Not mTabla Is Nothing Then
                                ' DataTable.Select date literals take the #MM/dd/yyyy# form. Only
                                ' absence types F, P, X and S inside the span are counted, one per
                                ' row.
                                mFiltro = "(fecha_ausentismo>=#" & Format(mFecha, "MM/dd/yyyy") & "#) AND " & _
                                    "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                    "(tipo_ausentismo IN ('F','P','X','S'))"

                                mFaltas = mTabla.Select(mFiltro).Length
                            End If
                            ' INCAPACIDADES
                            If Not gdtINCAPACIDADES Is Nothing Then
                                ' Disability rows match on the worker key and on a fecha compared
                                ' against quoted dd/MM/yyyy text. Each matching row takes one day
                                ' off the count.
                                mFiltro = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & _
                                    "') and (fecha>='" & Format(mFecha, "dd/MM/yyyy") & "' and fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"
                                mIncap = gdtINCAPACIDADES.Select(mFiltro).Length
                            End If

                            ' Example: 1 January to 31 March of a non-leap year is 89 + 1 = 90
                            ' days. With 2 absences and no disability rows, 88 days count.
                            mDias = DateDiff(DateInterval.Day, mFecha, mFINIQUITO.FechaBaja) + 1
                            mDias = mDias - (mFaltas + mIncap)
                            ' At PrestacionAguinaldo 15 the accrual is 15 / 365 × 88 ≈ 3.616 days,
                            ' and at SueldoDiario 400 the amount is about 1446.58. Cap1 keeps the
                            ' days.
                            mPorc = mTRABAJADOR.PrestacionAguinaldo / 365
                            mTotalDias = mPorc * mDias
                            mTotalAguin = mTotalDias * mTRABAJADOR.SueldoDiario

                            .Cap1 = mPorc * mDias
                            .Total = mTotalAguin

                        End If
                        Dim mExento As Double
                        ' The exemption cap is 30 days of the base, less EX30 accumulated in
                        ' mANUALES, floored at zero. Example with a base of 100: 3000 − 1000
                        ' already exempt = 2000.
                        mExento = IIf(.Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                        mExento = mExento - mANUALES("EX30").AcumuladoAnual
                        mExento = IIf(mExento <= 0, 0, mExento)

                        ' The three branches cover every case because mExento is never negative.
                        ' Above the cap, the exempt part stops at the cap: 2500 gives 2000 exempt
                        ' and 500 taxed. Within the cap, all of it is exempt, as with 1446.58.
                        ' With no cap left, all of it is taxed. Neither part is added to PGR1
                        ' here.
                        If .Total > mExento And mExento > 0 Then
                            mCONCEPTOS("EX30").Total = mExento
                            .Exento = mExento
                            .Gravado = .Total - .Exento

                        ElseIf .Total <= mExento And mExento > 0 Then
                            mCONCEPTOS("EX30").Total = .Total
                            .Exento = .Total
                            .Gravado = .Total - .Exento

                        ElseIf mExento = 0 Then
                            mCONCEPTOS("EX30").Total = 0
                            .Exento = 0
                            .Gravado = .Total - .Exento

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Sets the concept 32 total and its day equivalent in Cap1. A capture gives days in Cap1 or an
    ''' amount in Cap2. Otherwise the settlement's amount is used first, then months at 30 days
    ''' each, then days. When all three are zero, nothing is written.
    ''' </summary>
    Public Function p_32_GRATIFICACION_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                With .Item("32")
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            .Total = 0
                        End If
                    Else
                        If mFINIQUITO.IndemnizacionMonto <> 0 Then
                            ' Cap1 records the amount as days of wage. Example: 12000 at 400 per
                            ' day gives 30.
                            .Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.IndemnizacionMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months count as 30 days each, so 3 months at 400 give 90 days and
                            ' 36000.
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario


                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario

                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Follows p_32's precedence for concept 32A, using the settlement's Antiguedad amount, months
    ''' and days fields.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            With mCONCEPTOS
                With .Item("32A")
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            .Total = 0
                        End If
                    Else
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMeses * 30
                            .Total = mFINIQUITO.AntiguedadMeses * 30 * mTRABAJADOR.SueldoDiario

                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario

                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 33 with the daily wage capped at twice a base. The base is UMA_Diario when
    ''' the concept's AplicaUma is "SI", and SalarioMinimoDf otherwise. A capture gives days in Cap1
    ''' or an amount in Cap2. Otherwise the settlement's PrimaAntiguedad days per year are
    ''' multiplied by the worker's Antiguedad.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mFINIQUITO As CLS_FINIQUITO) As Integer
        Try
            Dim UMA As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mTRABAJADOR
                With mCONCEPTOS
                    With .Item("33")
                        If .Capturado = True Then
                            If .Cap1 <> 0 Then
                                ' Above twice the base, the double base is used as the daily wage;
                                ' at or below it, the actual wage is used.
                                If mTRABAJADOR.SueldoDiario > UMA * 2 Then
                                    .Total = .Cap1 * (UMA * 2)
                                Else
                                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                                End If
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            Else
                                .Total = 0
                            End If
                        Else

                            If mTRABAJADOR.SueldoDiario > UMA * 2 Then
                                .Cap1 = mFINIQUITO.PrimaAntiguedad
                                ' Example: base 100 and SueldoDiario 400, which exceeds 200, with
                                ' 12 days per year over 5 years give 200 × 12 × 5 = 12000. Cap1
                                ' stores 12, not the total days.
                                .Total = (UMA * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad

                            Else
                                .Cap1 = mFINIQUITO.PrimaAntiguedad
                                .Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays out concept 44 fully exempt and sets EX44 to the exempt amount. A capture uses the
    ''' first nonzero of Cap1 to Cap3. Otherwise the amount is the balance under key 54 in mSALDOS
    ''' plus concept 42's current total.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
              ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer

        Try
            With mCONCEPTOS

                With .Item("44")
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                        .Exento = .Total
                        ' EX44 is assigned, not added to, so this routine must run before p_44A,
                        ' which adds its own exempt part. ProcesarCalculoFiniquito keeps that
                        ' order.
                        mCONCEPTOS("EX44").Total = .Exento
                    Else

                        'Calculo en clases de Saldos
                        If Not mSALDOS("54") Is Nothing Then
                            ' When mSALDOS gives Nothing for 54, Total and Exento keep their
                            ' values from before this routine, and 42 is still added to them.
                            .Total = mSALDOS("54").Saldo
                            .Exento = mSALDOS("54").Saldo
                        End If

                        ' Concept 42 must already be computed, and p_42_FONDO_AHORRO_ runs just
                        ' before this in ProcesarCalculoFiniquito. Example: a balance of 4000 and
                        ' a concept 42 of 250 give a Total and Exento of 4250.
                        .Total += mCONCEPTOS("42").Total
                        .Exento += mCONCEPTOS("42").Total
                        mCONCEPTOS("EX44").Total = .Exento

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works like p_44 for concept 44A with the balance under key 54A. It adds its exempt amount
    ''' onto EX44 rather than replacing it, so EX44 ends as the sum of both payouts.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
          ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer
        Try
            With mCONCEPTOS

                With .Item("44A")
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                        .Exento = .Total
                        mCONCEPTOS("EX44").Total += .Exento
                    Else

                        'Calculo en clases de Saldos
                        If Not mSALDOS("54A") Is Nothing Then
                            .Total = mSALDOS("54A").Saldo
                            .Exento = mSALDOS("54A").Saldo
                        End If

                        ' Concept 42's total is added here as well, on top of its addition in
                        ' p_44.
                        .Total += mCONCEPTOS("42").Total
                        .Exento += mCONCEPTOS("42").Total
                        mCONCEPTOS("EX44").Total += .Exento

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45 prorated by the days paid in this run. It splits the amount against a
    ''' monthly exempt cap that is shared with earlier payrolls of the same month.
    ''' </summary>
    Public Overrides Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mAnuales As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mImporteCalculado As Double
                    Dim mImporteMensual As Double
                    Dim mExento As Double
                    Dim mExentoTope As Double
                    ' Days paid are DVIG + DVAC + DPEND, so the day-count routines must already
                    ' have run.
                    Dim mTotalDias As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total

                    mExentoTope = IIf(.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                    ' Math.Round with no mode rounds halves to even, so a cap of 3050.5 becomes
                    ' 3050.
                    mExentoTope = Math.Round(mExentoTope, 0)
                    If .Item("45").Capturado = True Then
                        ' A capture gives the amount in Cap1 directly and skips proration.
                        mImporteCalculado = .Item("45").Cap1
                    Else

                        If mTRABAJADOR.CategoriaFactor = "S" Then
                            mImporteMensual = gPARAMS02.ValesDespensaSc
                        Else
                            mImporteMensual = gPARAMS02.ValesDespensaCc
                        End If
                        If mImporteMensual <> 0 Then
                            ' The monthly amount is prorated by the length of the month holding
                            ' FechaInicial. Example: 1000 per month, a 31-day month and 10 days
                            ' give 322.58.
                            Dim mDiasPeriodoMaximo As Double = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                            mImporteCalculado = (mImporteMensual / mDiasPeriodoMaximo) * mTotalDias
                        End If
                    End If
                    If (mImporteCalculado > 0) Then
                        ' Any positive result gains one unit, captured amounts included, so 322.58
                        ' becomes 323.58.
                        mImporteCalculado = mImporteCalculado + 1
                    End If
                    .Item("45").Total = mImporteCalculado
                    Dim mExentosDespensaAcum As Double
                    mExentosDespensaAcum = mAnuales("45").AcumuladoMensual
                    ' If this period plus the month-to-date stays within the cap, it is all
                    ' exempt. Otherwise the exempt part is the room the month has left in the cap.
                    mExento = IIf(.Item("45").Total + mExentosDespensaAcum <= mExentoTope, .Item("45").Total, Math.Max(0, mExentoTope - mExentosDespensaAcum))
                    ' EXEN and PGR1 are assigned from this concept alone rather than added to, so
                    ' sums that earlier routines placed in them are replaced at this step.
                    .Item("EX49").Total = mExento
                    .Item("EXEN").Total = .Item("EX49").Total
                    .Item("PGR1").Total = .Item("45").Total - .Item("EX49").Total

                    .Item("45").Exento = mExento
                    .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Concept 70 is fully taxed. A capture sets Total from Cap1; without one, the existing Total
    ''' is kept and is still added to PGR1.
    ''' </summary>
    Public Function p_70_Diferencia_TipoCambio_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        Try

            With mCONCEPTOS
                If .Item("70").Capturado = True Then
                    .Item("70").Total = .Item("70").Cap1
                End If
                .Item("PGR1").Total += .Item("70").Total

                .Item("70").Exento = 0
                .Item("70").Gravado = .Item("70").Total - .Item("70").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_70_Diferencia_TipoCambio_ : " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' This is the overridable tax step that ProcesarCalculoFiniquito calls. All the work is done
    ''' by MOD_FUNCIONES.CalculaISRFiniquitoIncisoC, with AplicaPagoSubs taken from the settlement.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                  ByVal AplicaPagoSubs As Boolean)

        Try
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes monthly-projected tax into IMP1, 51 and 51A. A captured Cap1 on 51 or 51A replaces
    ''' the whole calculation. Otherwise the taxed income in PGR1, plus the month's accumulated PGR1
    ''' after the first payroll, is scaled to a month with the 30.4166 factor. It then goes through
    ''' the bracket table and is scaled back to the days paid.
    ''' </summary>
    Public Overrides Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("51").Capturado = True Then
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        End If
                    Else
                        If .Item("51A").Capturado = True Then
                            If .Item("51A").Cap1 <> 0 Then
                                .Item("51A").Total = .Item("51A").Cap1
                            End If
                        Else
                            Dim mDiasTrabajados As Double
                            Dim tLI As Double
                            Dim tCF As Double
                            Dim PorExc As Double
                            Dim tISR As Double
                            Dim mDiasISR As Double
                            ' These are the days paid in this run. mDiasTrabajadosA holds the days
                            ' already paid earlier in the same month.
                            mDiasTrabajados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                            Dim mDiasTrabajadosA As Double = mANUALES("DVIG").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual

                            ' Proyección de Sueldos para Subsidio al Empleo: Determina la cantidad a proyectar  
                            If mPERIODO.IsMesInicio = True Then
                                If mDiasTrabajados > 0 Then
                                    ' Example: PGR1 5000 over 15 days gives 5000 / 15 × 30.4166 ≈
                                    ' 10138.87 as the monthly base. With zero days, the amount is
                                    ' used unscaled.
                                    mDiasISR = .Item("PGR1").Total / mDiasTrabajados * 30.4166
                                Else
                                    mDiasISR = .Item("PGR1").Total
                                End If
                            Else
                                If mDiasTrabajados + mDiasTrabajadosA > 0 Then
                                    ' After the first payroll of the month, the base uses the
                                    ' month's totals: (PGR1 + accumulated PGR1) over (days +
                                    ' accumulated days).
                                    mDiasISR = (.Item("PGR1").Total + mANUALES("PGR1").AcumuladoMensual) / (mDiasTrabajados + mDiasTrabajadosA) * 30.4166
                                Else
                                    mDiasISR = .Item("PGR1").Total + mANUALES("PGR1").AcumuladoMensual
                                End If
                            End If
                            ' A nonzero Cap1, Cap2 or Cap3 on PGR1 replaces PGR1's Total. It is
                            ' then reprojected over this run's days only, without the month's
                            ' accumulations.
                            If .Item("PGR1").Cap1 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap1
                                mDiasISR = IIf(mDiasTrabajados > 0, .Item("PGR1").Total / mDiasTrabajados * 30.4166, .Item("PGR1").Total)
                            ElseIf .Item("PGR1").Cap2 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap2
                                mDiasISR = IIf(mDiasTrabajados > 0, .Item("PGR1").Total / mDiasTrabajados * 30.4166, .Item("PGR1").Total)
                            ElseIf .Item("PGR1").Cap3 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap3
                                mDiasISR = IIf(mDiasTrabajados > 0, .Item("PGR1").Total / mDiasTrabajados * 30.4166, .Item("PGR1").Total)
                            End If

                            ' The bracket formula is (base − LimiteInferior) × Excedente% +
                            ' CuotaFija. With an illustrative bracket of 8000, 20% and 700, the
                            ' base of 10138.87 gives 2138.87 × 0.2 + 700 ≈ 1127.77.
                            Dim TablaImpuesto As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mDiasISR)
                            tLI = TablaImpuesto.LimiteInferior
                            tCF = TablaImpuesto.CuotaFija
                            PorExc = TablaImpuesto.Excedente / 100
                            tISR = (mDiasISR - tLI) * PorExc + tCF

                            If mPERIODO.IsMesInicio = True Then
                                If mDiasTrabajados > 0 Then
                                    ' The monthly tax is scaled back to the days paid: 1127.77 /
                                    ' 30.4166 × 15 ≈ 556.16.
                                    tISR = tISR / 30.4166 * mDiasTrabajados
                                End If
                                .Item("IMP1").Total = tISR
                            Else
                                If mDiasTrabajados + mDiasTrabajadosA > 0 Then
                                    tISR = tISR / 30.4166 * (mDiasTrabajados + mDiasTrabajadosA)
                                End If
                                ' Later in the month the tax covers every day paid so far, and
                                ' IMP1 keeps only the part not yet withheld. This difference can
                                ' be negative.
                                .Item("IMP1").Total = tISR - mANUALES("IMP1").AcumuladoMensual
                            End If

                            Dim mISR As Double = .Item("IMP1").Total

                            ' Only a positive IMP1 becomes withholding in 51; otherwise 51 and 51A
                            ' are zero.
                            If mISR > 0 Then
                                .Item("51").Total = mISR
                                .Item("51A").Total = 0
                            Else
                                .Item("51").Total = 0
                                .Item("51A").Total = 0
                            End If

                            If mPERIODO.IsMesFin = True Then
                                Dim mDiast As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                                Dim mDiasTrAcum As Double = 0


                                ' The month's paid days are DVIG, SEPD, DPEND and DVAC, less DAUS
                                ' and the absolute value of DINCAP, counting both this run and the
                                ' month's accumulations.
                                mDiasTrAcum += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total

                                mDiasTrAcum -= .Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total)

                                mDiasTrAcum += mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual

                                mDiasTrAcum -= mANUALES("DAUS").AcumuladoMensual + IIf(mANUALES("DINCAP").AcumuladoMensual < 0, mANUALES("DINCAP").AcumuladoMensual * -1, mANUALES("DINCAP").AcumuladoMensual)


                                ' With refunds allowed and a negative IMP1, 800 gets the refund as
                                ' a positive amount, and 51A a negative share of CRED prorated by
                                ' mDiasTrAcum over the month's length. Example: CRED 300, a 30-day
                                ' month and 20 days give −200. With no perceptions, IMP1, CRED and
                                ' 800 are zeroed. Without refunds, a negative IMP1 clears IMP1,
                                ' CRED, 51 and 51A.
                                If mTRABAJADOR.Aplica_Dev_ISR = True And .Item("IMP1").Total < 0 Then
                                    .Item("800").Total = .Item("IMP1").Total * -1
                                    .Item("51").Total = 0
                                    .Item("51A").Total = .Item("CRED").Total / mDiast * mDiasTrAcum * -1
                                    If .Item("PERC").Total <= 0 Then
                                        .Item("IMP1").Total = 0
                                        .Item("CRED").Total = 0
                                        .Item("800").Total = 0
                                    End If
                                ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then
                                    .Item("IMP1").Total = 0
                                    .Item("CRED").Total = 0
                                    .Item("51").Total = 0
                                    .Item("51A").Total = 0
                                End If

                            End If

                        End If
                    End If
                    ' A captured IMP1 overrides IMP1 last, on every path including a captured 51
                    ' or 51A, and 51 is not recomputed from it.
                    If .Item("IMP1").Capturado = True Then
                        If .Item("IMP1").Cap1 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        ElseIf .Item("IMP1").Cap2 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap2
                        ElseIf .Item("IMP1").Cap3 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap3
                        End If


                    End If

                End With
            End With
        Catch ex As Exception

            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Adds an extra withholding to 51B for concepts 30, 21 and 04A when their Reglamento is 86.
    ''' Each amount is spread to a monthly share (/ 365 × 30.4). The tax on monthly salary plus that
    ''' share is compared with the tax on salary alone, and the rate this gives on the share is
    ''' applied to the whole amount. The results for 30, 21 and 04A land in
    ''' mImporteConIsptCalculadoSinIsptActual, mImporteConIsptCalculado and mImporteTotalCalculado
    ''' respectively.
    ''' </summary>
    Public Overrides Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mConceptos2 As CLS_COLLECTION_CONCEPTOS
        Dim mSalario As Double
        Dim mImporteConIsptCalculado As Double
        Dim mImporteConIsptCalculadoSinIsptActual As Double
        Dim mNominasIsptCalculado As Double
        Dim mNominasIsptCalculadoSinIsptActual As Double
        Dim mIsptCalculado As Double
        Dim mImporteTotalCalculado As Double
        Dim mIsptPromedio As Double
        Dim mImporteCalculoDos As Double

        Dim i_21y50 As Double
        Dim diasPeriodo As Integer

        Dim mImpuestosSueldo As New CLS_IMPUESTOS
        Dim mImpuestosSueldoAguinaldo As New CLS_IMPUESTOS
        Dim mImpuestosSueldoPrimaVac As New CLS_IMPUESTOS


        Try
            mConceptos2 = mCONCEPTOS

            diasPeriodo = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' Monthly salary is the daily wage times the days in the month of FechaInicial.
            ' mImpuestosSueldo holds its tax as the baseline for all three differences.
            mSalario = mTRABAJADOR.SueldoDiario * diasPeriodo

            mImpuestosSueldo.CalculoReglamento113_(mSalario)

            ' ##############   REGLAMENTO 86 FRACCION V  ##############  
            If mConceptos2.Item("30").Reglamento = 86 Then
                ' Only the taxed part of 30 is used, so p_30_AGUINALDO_ must have set EX30 first.
                ' Example: 3650 taxed gives a share of 3650 / 365 × 30.4 = 304. If the tax grows
                ' by 60.8 with that share, the rate is 0.2 and the withholding is 730.
                i_21y50 = mConceptos2.Item("30").Total - mConceptos2.Item("EX30").Total
                mNominasIsptCalculado = i_21y50 / 365 * 30.4
                mImporteCalculoDos = mSalario + mNominasIsptCalculado

                mImpuestosSueldoAguinaldo.CalculoReglamento113_(mImporteCalculoDos)
                mIsptPromedio = mImpuestosSueldoAguinaldo.ISPT - mImpuestosSueldo.ISPT

                If mNominasIsptCalculado <> 0 Then
                    mIsptCalculado = mIsptPromedio / mNominasIsptCalculado
                    mImporteConIsptCalculadoSinIsptActual = i_21y50 * mIsptCalculado
                Else
                    mImporteConIsptCalculadoSinIsptActual = 0
                End If

            Else
                mImporteConIsptCalculadoSinIsptActual = 0
            End If
            ' ##############   REGLAMENTO 86 FRACCION VI  ##############  

            If mConceptos2.Item("21").Reglamento = 86 Then
                ' Concept 21 uses its total less EX21.
                i_21y50 = mConceptos2.Item("21").Total - mConceptos2.Item("EX21").Total
                mNominasIsptCalculadoSinIsptActual = i_21y50 / 365 * 30.4
                mImporteCalculoDos = mSalario + mNominasIsptCalculadoSinIsptActual

                mImpuestosSueldoPrimaVac.CalculoReglamento113_(mImporteCalculoDos)
                mIsptPromedio = mImpuestosSueldoPrimaVac.ISPT - mImpuestosSueldo.ISPT

                If mNominasIsptCalculadoSinIsptActual <> 0 Then
                    mIsptCalculado = mIsptPromedio / mNominasIsptCalculadoSinIsptActual
                    mImporteConIsptCalculado = i_21y50 * mIsptCalculado
                Else
                    mImporteConIsptCalculado = 0
                End If

            Else
                mImporteConIsptCalculado = 0
            End If

            ' ##############   REGLAMENTO 86 FRACCION VI  ##############  
            If mCONCEPTOS("04A").Reglamento = 86 Then
                ' Concept 04A uses its whole total, with no exempt part subtracted, and reuses
                ' mImpuestosSueldoPrimaVac.
                i_21y50 = mCONCEPTOS("04A").Total
                mNominasIsptCalculadoSinIsptActual = i_21y50 / 365 * 30.4
                mImporteCalculoDos = mSalario + mNominasIsptCalculadoSinIsptActual

                mImpuestosSueldoPrimaVac.CalculoReglamento113_(mImporteCalculoDos)
                mIsptPromedio = mImpuestosSueldoPrimaVac.ISPT - mImpuestosSueldo.ISPT

                If mNominasIsptCalculadoSinIsptActual <> 0 Then
                    mIsptCalculado = mIsptPromedio / mNominasIsptCalculadoSinIsptActual
                    mImporteTotalCalculado = i_21y50 * mIsptCalculado
                Else
                    mImporteTotalCalculado = 0
                End If

            Else
                mImporteTotalCalculado = 0
            End If

            ' The sum is added onto 51B rather than assigned, so it combines with whatever 51B
            ' already held.
            mConceptos2.Item("51B").Total += mImporteConIsptCalculadoSinIsptActual + mImporteConIsptCalculado + mImporteTotalCalculado

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 51C to PGR3 times an effective rate: the tax from CalculoReglamento113SinSubsEmp_ on
    ''' monthly salary, divided by that salary. Example: salary 12000 with tax 1200 gives 0.1, so a
    ''' PGR3 of 5000 gives 500. 51C is left as it was when PGR3 or that tax is not positive.
    ''' </summary>
    Public Overrides Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mConceptos2 As CLS_COLLECTION_CONCEPTOS
        Dim mSalario As Double
        Dim diasPeriodo As Integer
        Dim mIsptProp As Double = 0
        Dim kk As Double
        Dim mImpuestosSueldoAguinaldo As New CLS_IMPUESTOS
        Try
            mConceptos2 = mCONCEPTOS

            diasPeriodo = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            mSalario = mTRABAJADOR.SueldoDiario * diasPeriodo


            ' ##### REGLAMENTO 79 
            'Paga el aguinaldo , vacp, prima dominical y vacaciones devengadas Y REGLAMENTO79
            If mConceptos2.Item("PGR3").Total > 0 Then
                mImpuestosSueldoAguinaldo.CalculoReglamento113SinSubsEmp_(mSalario)

                If mImpuestosSueldoAguinaldo.ISPT > 0 Then
                    mIsptProp = mImpuestosSueldoAguinaldo.ISPT / mSalario
                    kk = mConceptos2.Item("PGR3").Total * mIsptProp
                    mConceptos2.Item("51C").Total = kk
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Cap1 wins when it is nonzero or the concept is captured, so a captured 54B with Cap1 zero
    ''' gets 0 and Cap2 and Cap3 are ignored. Otherwise the amount is twice the year's accumulated
    ''' 54 plus twice this run's 54, less the 54B already paid this year. The first nonzero cap of a
    ''' captured 54C is added on top. Example: 3000 accumulated, 200 now and 1000 paid give 6000 +
    ''' 400 − 1000 = 5400.
    ''' </summary>
    Public Overrides Function d_54B_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Try

            With mCONCEPTOS
                With .Item("54B")
                    If .Cap1 <> 0 Or .Capturado = True Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else

                        .Total = mANUALES("54").AcumuladoAnual * 2 - mANUALES("54B").AcumuladoAnual
                        .Total += mCONCEPTOS.Item("54").Total * 2
                        If mCONCEPTOS.Item("54C").Capturado = True Then
                            If mCONCEPTOS.Item("54C").Cap1 <> 0 Then
                                .Total += mCONCEPTOS.Item("54C").Cap1
                            ElseIf mCONCEPTOS.Item("54C").Cap2 <> 0 Then
                                .Total += mCONCEPTOS.Item("54C").Cap2
                            ElseIf mCONCEPTOS.Item("54C").Cap3 <> 0 Then
                                .Total += mCONCEPTOS.Item("54C").Cap3
                            End If
                        End If


                    End If

                End With
            End With
        Catch ex As Exception

            MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Only a captured 58 is changed, taking Cap1 or zero. ProcesarCalculoFiniquito calls this only
    ''' when PERC is positive.
    ''' </summary>
    Public Overrides Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '' DEDUCCION CUOTA SINDICAL
            With mCONCEPTOS
                If .Item("58").Capturado = True Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' A captured 60 takes the first nonzero of Cap1 to Cap3. When it is captured with all caps
    ''' zero, or not captured, Total is left as it is.
    ''' </summary>
    Public Overrides Function d_60_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60").Capturado = True Then
                    If .Item("60").Cap1 <> 0 Then
                        .Item("60").Total = .Item("60").Cap1
                    ElseIf .Item("60").Cap2 <> 0 Then
                        .Item("60").Total = .Item("60").Cap2
                    ElseIf .Item("60").Cap3 <> 0 Then
                        .Item("60").Total = .Item("60").Cap3
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Works like d_54B_ for concept 71, with the year's accumulated 44 and 44A also added.
    ''' Example: accumulated 54 of 3000, accumulated 71 of 1000, this run's 54 of 200, and
    ''' accumulated 44 and 44A of 500 each give 6000 − 1000 + 400 + 1000 = 6400.
    ''' </summary>
    Public Function d_71_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADOR, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mACUMULADOS As CLS_COLLECTION_CONCEPTOS) As Integer

        Try
            With mCONCEPTOS

                With .Item("71")
                    If .Cap1 <> 0 Or .Capturado = True Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else

                        .Total = mACUMULADOS("54").AcumuladoAnual * 2 - mACUMULADOS("71").AcumuladoAnual
                        .Total += mCONCEPTOS.Item("54").Total * 2
                        .Total += mACUMULADOS("44").AcumuladoAnual + mACUMULADOS("44A").AcumuladoAnual

                    End If
                End With
            End With
        Catch ex As Exception

            MessageBox.Show("d_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets DAUS for the period from three parts: two counts from MOD_FUNCIONES helpers, plus one
    ''' per gdtFALTAS row for this worker with tipo O and a date inside the period. Each unit of the
    ''' first count also costs 0.1666 extra days, which are taken from DVIG and added to DAUS.
    ''' </summary>
    Public Overrides Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim kk As Integer = 0


        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mFaltasPes As Double = MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2(mTRABAJADOR.Clave, .FechaInicial, .FechaFinal)
                        Dim mDiasDescansoCOM As Double = MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia_WELDETEC21(mTRABAJADOR.Clave, .FechaInicial, .FechaFinal)
                        Dim mDias156 As Double

                        Dim mFiltro As String

                        ' fha194 is compared with quoted dd/MM/yyyy text built from the period's
                        ' dates.
                        mFiltro = "(cve146='" & mTRABAJADOR.Clave & _
                                "') and (fha194>='" & Format(mPERIODO.FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo='O')"

                        kk = gdtFALTAS.Select(mFiltro).Length

                        ' Example: a first count of 3 gives 0.4998 extra, so DVIG drops by 0.4998
                        ' and DAUS = second count + 3 + 0.4998 + rows. Below 1, no extra applies.
                        If mFaltasPes >= 1 Then
                            mDias156 = mFaltasPes * 0.1666
                            mCONCEPTOS.Item("DVIG").Total -= mDias156
                            mCONCEPTOS.Item("DAUS").Total = mDiasDescansoCOM + mFaltasPes + mDias156 + kk
                        Else
                            mCONCEPTOS.Item("DAUS").Total = mDiasDescansoCOM + mFaltasPes + kk
                        End If
                    End With
                End With
            End With
        Catch ex As Exception

            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Delegates exemption work to MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_. ProcesarCalculoFiniquito
    ''' runs it after 32, 32A, 32B and 33 have their totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception

            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets FINI to PERC minus DEDU only for the pay type EFECTIVO, compared case-insensitively
    ''' after trimming. Other pay types leave FINI unchanged.
    ''' </summary>
    Public Function c_TOTA_FINI_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer

        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("FINI").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception

            MessageBox.Show("c_TOTA_FINI_NOMINA_EN_EFECTIVO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes the same net as the cash variant, for the TARJETA or CHEQUE pay types.
    ''' </summary>
    Public Function c_CHEQ_FINI_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("FINI").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception

            MessageBox.Show("c_CHEQ_FINI_NOMINA_ELECTRONICA_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Fallback for perception concepts (TipoConcepto P) still at zero after the specific routines;
    ''' a capture supplies the first nonzero of Cap1 to Cap3. It resets Exento to zero, and Gravado
    ''' is set to the total only for ClaseCon NORMAL. Concepts that a routine already gave a nonzero
    ''' total are skipped, but one computed to exactly zero still gets the fallback.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                            ByVal Operacion As String)
        Dim mConcepto As CLS_CONCEPTO

        Try
            For Each mConcepto In mCONCEPTOS

                If mConcepto.TipoConcepto.Trim.ToUpper = "P" And mConcepto.Total = 0 Then

                    If mConcepto.Capturado = True Then
                        If mConcepto.Cap1 <> 0 Then
                            mConcepto.Total = mConcepto.Cap1
                        ElseIf mConcepto.Cap2 <> 0 Then
                            mConcepto.Total = mConcepto.Cap2
                        ElseIf mConcepto.Cap3 <> 0 Then
                            mConcepto.Total = mConcepto.Cap3
                        Else
                            mConcepto.Total = 0
                        End If
                    End If
                    mConcepto.Exento = 0
                    mConcepto.Gravado = IIf(mConcepto.ClaseCon = "NORMAL", mConcepto.Total, 0)

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the latest anniversary of FechaIngreso strictly before today. A 29 February hire
    ''' date maps to 28 February in non-leap years. An anniversary that falls today does not count,
    ''' so the year before's is returned. Example: hired on 15 March with today 10 January, this
    ''' year's 15 March is still ahead, so 15 March of last year is returned.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim mFechaIngAux As String
        Dim Dia As Integer
        Dim Mes As Integer


        Dim mfechaUltimoAnioIngreso As Date

        Mes = FechaIngreso.Month
        Dia = FechaIngreso.Day

        If Mes = 2 And Dia = 29 Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                mFechaIngAux = CInt(Dia - 1) & "/" & Mes & "/" & Date.Now.Year.ToString
            Else
                mFechaIngAux = Dia & "/" & Mes & "/" & Date.Now.Year.ToString
            End If
        Else
            mFechaIngAux = Dia & "/" & Mes & "/" & Date.Now.Year.ToString
        End If

        ' The date is built as day/month/year text and parsed by Convert.ToDateTime using the
        ' current culture's date order.
        mfechaUltimoAnioIngreso = Convert.ToDateTime(mFechaIngAux)

        ' DateDiff in days is positive only when the anniversary is before today.
        If DateDiff(DateInterval.Day, mfechaUltimoAnioIngreso, Date.Now) > 0 Then
            Return mfechaUltimoAnioIngreso
        End If


        If Mes = 2 And Dia = 29 Then
            If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                mFechaIngAux = CInt(Dia - 1) & "/" & Mes & "/" & Date.Now.Year - 1
            Else
                mFechaIngAux = Dia & "/" & Mes & "/" & Date.Now.Year - 1
            End If
        Else
            mFechaIngAux = Dia & "/" & Mes & "/" & Date.Now.Year - 1
        End If

        mfechaUltimoAnioIngreso = Convert.ToDateTime(mFechaIngAux)

        Return mfechaUltimoAnioIngreso
    End Function

    ''' <summary>
    ''' Runs the settlement in dependency order. Day counters come first, because later amounts
    ''' prorate by DVIG, DVAC and DPEND. Next come the perceptions, the zero-total fallback, and the
    ''' PERC, EXEN and PGR1 totals. Then the balances, deductions and tax steps run, reading PGR1
    ''' and the exempt items. PERC and DEDU are computed again at the end. Moving a step can feed it
    ''' values that have not been computed yet.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                      ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mFINIQUITO As CLS_FINIQUITO, _
                      ByVal LiqPrestamos As Boolean)

        Try

            c_DVAC_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINC_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "F")
            p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20A_VACACIONES_prop_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_32_GRATIFICACION_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_70_Diferencia_TipoCambio_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' This must follow every p_ routine, since it fills only perceptions still at zero.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC is built here so the test below can read it, and again at the end after the
            ' deductions.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            'PROYECCION ISR PROPIA
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Both regulation steps read totals set above: 30, EX30, 21, EX21, 04A and PGR3.
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_53A_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_54C_FONDO_AHORRO_DICIEMBRE_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Concepts 58, 58A and 60 are computed only when PERC, summed above, is positive.
            If mCONCEPTOS("PERC").Total > 0 Then
                d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_60_SEG_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
            d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60A_SEG_VIDA_CONFI_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65D_LIBROS_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65F_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_66_FUNCIONARIOS_Y_EMPLEADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The totals are recomputed after all deductions so PERC and DEDU reflect the final
            ' amounts.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        Catch ex As Exception

            MessageBox.Show("CLS_WELDETEC_fin.ProcesarCalculoFiniquito : " & ex.Message)
            ' Unlike the individual routines, a failure here is shown and then rethrown to the
            ' caller.
            Throw

        End Try
    End Sub

End Class
End Namespace
