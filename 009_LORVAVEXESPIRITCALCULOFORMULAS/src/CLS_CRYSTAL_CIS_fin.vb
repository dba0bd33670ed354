' Computes a worker's final settlement (finiquito) on a shared collection of payroll concepts.
' Each concept is keyed by a short code, holds captured inputs (Capturado, Cap1 to Cap3) and
' receives computed Total, Exento and Gravado values. The p_ methods compute perceptions, the d_
' methods deductions, and the c_ methods day counts or totals, reading the worker, the settlement
' record, global parameters in gPARAMS02 and, where passed, annual accumulations and balances.
' Methods pass results only through that collection: several add their taxable part to the PGR1
' running total, and later steps read concepts such as DVIG, DVAC or EX10 written by earlier ones.
' ProcesarCalculoFiniquito fixes the order: day counters, perceptions, perception totals, taxes
' and deductions, provisions, final totals. Each method catches its own exceptions and shows a
' message box, so a failing step leaves its concepts partly updated and the run continues.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
''' <summary>
''' Settlement versions of concept calculations built on CLS_CRYSTAL_CIS. A concept marked Capturado
''' generally takes its value from the captured fields instead of the formula. Whether a Cap field
''' holds days or an amount differs from concept to concept, so check each method before reusing a
''' Cap value elsewhere.
''' </summary>
Public Class CLS_CRYSTAL_CIS_fin
    Inherits CLS_CRYSTAL_CIS

    Dim OPERACION As String

    Sub New()
    End Sub
    ''' <summary>
    ''' Overtime and double-paid items. Concept 10 is paid at double the hourly rate and 11 at
    ''' triple. Concepts 17 and 18 pay the daily wage twice per captured unit. Concepts 10, 17 and
    ''' 18 draw, in that order, on one exemption ceiling, and the taxable parts are added to PGR1.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try : With mCONCEPTOS
                Dim mTRABA As CLS_TRABAJADOR = mTRABAJADOR
                ' Concepts 10, 11 and EX10 are zeroed first, so a recalculation starts from zero
                ' instead of keeping old totals for these three.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' Factor for the exemption ceiling, taken from concept 10's Cap1 hours even when
                ' only 17 or 18 are captured, and reused for both. Example: Cap1 = 6 gives factor
                ' 1; Cap1 = 12 gives factor 2, doubling the ceiling.
                Dim mFACTOR As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                If .Item("10").Capturado Then
                    ' A nonzero Cap1 with Cap2 zero means Cap1 is hours at double the hourly rate,
                    ' the hourly rate being daily wage / 8. Example: wage 400 and 6 hours give 400
                    ' / 8 * 2 * 6 = 600. If both Cap fields are nonzero, neither rule applies and
                    ' Total stays at the zero set above.
                    If Not .Item("10").Cap1 = 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = CDbl(mTRABA.SueldoDiario / 8) * 2 * CDbl(.Item("10").Cap1)
                    End If
                    ' Cap2 alone is taken as a ready-made amount, without reference to the wage.
                    If .Item("10").Cap1 = 0 And Not .Item("10").Cap2 = 0 Then
                        .Item("10").Total = CDbl(.Item("10").Cap2)
                    End If
                    ' Ceiling = five daily base units (UMA when Exento_UMA is set, otherwise the
                    ' minimum wage) times the factor. Example: base 200 and factor 1 give 1000.
                    Dim mMONTO As Double = CDbl(IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * CInt(mFACTOR)
                    ' A worker earning the minimum wage or less gets the whole amount exempt, and
                    ' nothing is added to PGR1.
                    If CDbl(mTRABA.SueldoDiario) <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ' Otherwise half the overtime is exempt when that half fits under the ceiling,
                    ' and the other half goes to PGR1. Example: Total 600 and half 300 <= 1000
                    ' give EX10 300, PGR1 +300 and Gravado 300.
                    ElseIf .Item("10").Total / 2 <= mMONTO Then
                        .Item("EX10").Total = .Item("10").Total / 2
                        .Item("PGR1").Total += .Item("10").Total / 2
                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' When half exceeds the ceiling, the exempt part is fixed at the ceiling
                        ' and the rest is taxable. Example: Total 2400, half 1200 > 1000, so
                        ' exempt is 1000 and taxable is 1400.
                        .Item("EX10").Total = mMONTO
                        .Item("PGR1").Total += .Item("10").Total - mMONTO
                        .Item("10").Exento = mMONTO
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If
                End If
                If .Item("11").Capturado Then
                    ' Triple time is hours * wage / 8 * 3, fully taxable, with no ceiling.
                    ' Example: wage 400 and 2 hours give 300.
                    .Item("11").Total = (mTRABA.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If
                If .Item("17").Capturado Then
                    ' Same precedence as concept 10: Cap1 units at double the daily wage when Cap2
                    ' is zero, or Cap2 as an amount when Cap1 is zero.
                    If Not .Item("17").Cap1 = 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = CDbl(mTRABA.SueldoDiario * 2 * .Item("17").Cap1)
                    End If
                    If .Item("17").Cap1 = 0 And Not .Item("17").Cap2 = 0 Then
                        .Item("17").Total = CDbl(.Item("17").Cap2)
                    End If
                    Dim mMONTO As Double
                    mMONTO = CDbl(IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * CInt(mFACTOR)
                    If CDbl(mTRABA.SueldoDiario) <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    ' The ceiling is shared with concept 10, so exemption already granted through
                    ' EX10 is counted first. Example: ceiling 1000, EX10 300 and 17 total 1000:
                    ' half 500 + 300 = 800 <= 1000, so 500 is exempt.
                    ElseIf .Item("17").Total / 2 + .Item("EX10").Total <= mMONTO Then
                        .Item("EX17").Total = .Item("17").Total / 2
                        .Item("PGR1").Total += .Item("17").Total / 2
                        .Item("17").Exento = .Item("17").Total / 2
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' When it does not fit, 17 gets only what EX10 left. Example: EX10 700 and
                        ' 17 total 1000: 500 + 700 > 1000, so exempt is 1000 - 700 = 300 and
                        ' taxable is 700.
                        .Item("EX17").Total = mMONTO - .Item("EX10").Total
                        .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                        .Item("17").Exento = mMONTO - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                End If
                If .Item("18").Capturado Then
                    If Not .Item("18").Cap1 = 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = CDbl(mTRABA.SueldoDiario * 2 * .Item("18").Cap1)
                    End If
                    If .Item("18").Cap1 = 0 And Not .Item("18").Cap2 = 0 Then
                        .Item("18").Total = CDbl(.Item("18").Cap2)
                    End If
                    Dim mMONTO As Double
                    mMONTO = CDbl(IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * CInt(mFACTOR)
                    If CDbl(mTRABA.SueldoDiario) <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    ' Concept 18 follows 17's rules, and its room under the ceiling is reduced by
                    ' both EX10 and EX17.
                    ElseIf .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= mMONTO Then
                        .Item("EX18").Total = .Item("18").Total / 2
                        .Item("PGR1").Total += .Item("18").Total / 2
                        .Item("18").Exento = .Item("18").Total / 2
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        .Item("EX18").Total = mMONTO - .Item("EX10").Total - .Item("EX17").Total
                        .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                        .Item("18").Exento = mMONTO - .Item("EX10").Total - .Item("EX17").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End If
                End If
            End With
        Catch ex As Exception
            ' The message identifies the failing step. Totals already written before the exception
            ' stay as they are.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sunday premium (concept 19) = Sundays * daily wage * PrimaDominical rate. Each Sunday is
    ''' exempt up to one daily base unit, and the excess goes to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try : With mCONCEPTOS
                Dim mTRABA As CLS_TRABAJADORc = mTRABAJADOR
                ' Entered when any Sunday count is captured or the concept is flagged. Cap2 is
                ' checked first and skips the exclusion rules that apply to Cap1.
                If Not .Item("19").Cap1 = 0 Or Not .Item("19").Cap2 = 0 Or .Item("19").Capturado Then
                    If .Item("19").Cap2 <> 0 Then
                        ' Example: 2 Sundays, wage 500 and rate 0.25 give 250. With base 200 the
                        ' ceiling is 400, and 250 <= 400 makes the whole amount exempt.
                        .Item("19").Total = .Item("19").Cap2 * CDbl(mTRABA.SueldoDiario) * gPARAMS02.PrimaDominical
                        Dim mMONTO As Double
                        mMONTO = CDbl(IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        ' Above the ceiling, the ceiling is exempt and the excess is taxable.
                        ' Example: wage 2000 gives 2 * 2000 * 0.25 = 1000 > 400, so 400 is exempt
                        ' and 600 goes to PGR1.
                        If .Item("19").Total > mMONTO * .Item("19").Cap2 Then
                            .Item("EX19").Total = mMONTO * .Item("19").Cap2
                            .Item("PGR1").Total += .Item("19").Total - (mMONTO * .Item("19").Cap2)
                            .Item("19").Exento = mMONTO * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ' Cap1 path: the worker is excluded when the worker type, department or
                    ' position appears in the matching parameter list, or when either rest day is
                    ' Sunday. Exclusion clears Capturado and leaves the method with Total
                    ' untouched.
                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' InStr finds substrings, so a key contained inside a longer key in the
                        ' list also counts as a match.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABA.TipoTrabajador.Trim) Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABA.ClaveDepartamento.Trim) Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABA.ClavePuesto.Trim) Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If mTRABA.Descanso1.Trim = "DOMINGO" Or mTRABA.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        ' Same computation and exemption test as the Cap2 branch, using Cap1 as
                        ' the number of Sundays.
                        .Item("19").Total = .Item("19").Cap1 * CDbl(mTRABA.SueldoDiario) * gPARAMS02.PrimaDominical
                        Dim mMONTO As Double
                        mMONTO = CDbl(IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        If .Item("19").Total > mMONTO * .Item("19").Cap1 Then
                            .Item("EX19").Total = mMONTO * .Item("19").Cap1
                            .Item("PGR1").Total += .Item("19").Total - (mMONTO * .Item("19").Cap1)
                            .Item("19").Exento = mMONTO * .Item("19").Cap1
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
    ''' Proportional vacation pay (20A): captured, proportional to days since the last anniversary,
    ''' or taken from a factor table for settlement type F09. The resulting days are then copied
    ''' into DVAC and can seed concept 21 for the vacation premium.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Dim mTRABA As CLS_TRABAJADORc = mTRABAJADOR

        With mCONCEPTOS
            Try
                If .Item("20A").Capturado Then
                    ' Captured: Cap1 days times the wage, or Cap2 as an amount when Cap1 is zero.
                    ' Either way it is fully taxable and added to PGR1.
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * CDbl(mTRABA.SueldoDiario)
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then
                        Dim mDiasVacaciones As Integer
                        ' Concept 21's capture is cleared so the seeding step at the end can fill
                        ' it from this result.
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False
                        Dim mDiasVacacionesExtra As Double = 0
                        Dim mAniversario As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        'Se valida la fecha de baja contra el aniversario para obtener los dias desde el aniversario
                        If mFINIQUITO.FechaBaja < mAniversario Then mAniversario = DateAdd(DateInterval.Year, -1, mAniversario)
                        ' Days from the anniversary to the termination date, inclusive. Example:
                        ' anniversary March 1 and termination March 10 give 10. When termination
                        ' precedes the anniversary returned, the anniversary is moved back a year
                        ' so the count starts from the one already passed.
                        mDiasVacaciones = CInt(DateDiff(DateInterval.Day, mAniversario, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday) + 1)
                        ' The yearly entitlement is spread per calendar day. Example: entitlement
                        ' 12 and 146 days give 12 / 365 * 146 = 4.8 days, and a wage of 300 makes
                        ' 1440.
                        Dim mDiasPorcentaje As Double = mTRABA.PrestacionVacaciones / 365
                        Dim mVacacionesExtra As Double = mDiasVacacionesExtra
                        mVacacionesExtra += mDiasPorcentaje * mDiasVacaciones
                        Dim mImporteVacaciones As Double = mVacacionesExtra * mTRABA.SueldoDiario
                        Dim mPrimaVacacional As Double = .Item("20A").Total * (mTRABA.PrestacionPrimaVacacional / 100)
                        ' Cap1 keeps fractional days, and DVAC and concept 21 read them below.
                        .Item("20A").Cap1 = mVacacionesExtra
                        .Item("20A").Total = mImporteVacaciones
                        .Item("PGR1").Total += mImporteVacaciones
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then
                        Dim mAnios As Integer

                        Dim mVacacionesExtra As Double

                        Dim mDatosFactores As DataTable
                        Dim mFila As DataRow

                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False

                        ' Years of service = inclusive day span \ 365 using integer division.
                        ' Example: 1100 days give 3. A span under 365 gives 0, which is raised to
                        ' 1 so the table lookup always asks for at least one year.
                        mAnios = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday) + 1
                        mAnios = mAnios \ 365
                        mAnios = Convert.ToInt32(Decimal.Truncate(mAnios))
                        mAnios = IIf(mAnios <= 0, 1, mAnios)
                        mVacacionesExtra = 0

                        ' FactoresDiferentes returns a table for the company and years, and the
                        ' first row's VACACIONES_DIF gives the days, with DBNull read as 0. A
                        ' table without rows makes Rows(0) throw, which skips to the catch, so
                        ' DVAC and concept 21 are not set.
                        mDatosFactores = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mAnios)
                        If Not mDatosFactores Is Nothing Then
                            mFila = mDatosFactores.Rows(0)
                            mVacacionesExtra = IIf(Not IsDBNull(mFila("VACACIONES_DIF")), mFila("VACACIONES_DIF"), 0)
                        End If

                        .Item("20A").Cap1 = mVacacionesExtra
                        ' Unlike the other branches, the F09 amount is not added to PGR1 here.
                        .Item("20A").Total = mVacacionesExtra * mTRABA.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If
                End If

                ' DVAC receives the vacation days from 20A's Cap1. p_45A counts these days as paid
                ' days.
                .Item("DVAC").Total = .Item("20A").Cap1
                ' Seeds concept 21 with the vacation days and marks it captured, so p_21 takes its
                ' captured path with these days. This happens only when 21 has no Cap3, no capture
                ' and no Cap1 of its own.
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
    ''' Pays out the pending vacation balance (20B): captured Cap1 days or, when PagaVac is "SI",
    ''' the worker's row in gdtVACACIONESSALDOS. Total = days * wage, fully taxable.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        With mCONCEPTOS
            Try
                Dim mTRABA As CLS_TRABAJADORc = mTRABAJADOR
                Dim mFINI As CLS_FINIQUITO = mFINIQUITO

                Dim mDatosSaldos() As DataRow

                Dim mSaldo As Integer = 0
                Dim mPrestacion As Integer = 0
                Dim mDuracion As Integer = 0
                If .Item("20B").Capturado Then
                    mSaldo = .Item("20B").Cap1
                ElseIf mFINI.PagaVac = "SI" Then
                    ' Single quotes are doubled so a key containing an apostrophe does not break
                    ' the DataTable filter expression. Only the first matching row is used.
                    mDatosSaldos = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" + mFINI.ClaveTrabajador.Replace("'", "''") + "'")
                    If mDatosSaldos.Length > 0 Then
                        ' SALDO, PRESTACION and DURACION go into Integer locals, so fractional
                        ' values become whole numbers.
                        mSaldo = mDatosSaldos(0).Item("SALDO")
                        mPrestacion = mDatosSaldos(0).Item("PRESTACION")
                        mDuracion = mDatosSaldos(0).Item("DURACION")

                        .Item("20B").Cap1 = mSaldo
                        .Item("20B").Cap2 = mPrestacion
                        .Item("20B").Cap3 = mDuracion

                    End If

                End If
                ' The Cap fields are rewritten from the locals. In the captured path Cap2 and Cap3
                ' end up 0. When no row is found or PagaVac is not "SI", all three become 0 and
                ' Total is 0.
                .Item("20B").Cap1 = mSaldo
                .Item("20B").Cap2 = mPrestacion
                .Item("20B").Cap3 = mDuracion

                ' Example: balance 6 days and wage 300 give 1800. Nothing is added to PGR1 here.
                .Item("20B").Total = CDbl(mSaldo) * CDbl(mTRABA.SueldoDiario)
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total

            Catch ex As Exception
                MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Routes the vacation premium (concept 21) to the captured or the proportional calculation.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                Dim mTRABA As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim mAnuales As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                'Si entra al if es por que quiere pagar la prima vacacional completa
                'debido a que solo no le corresponde los dias de vacaciones
                'de forma proporcional
                If .Item("21").Capturado Or Not .Item("21").Cap3.Equals(0) Then
                    ' p_20A sets Capturado on 21 when it seeds Cap1, so the proportional path runs
                    ' only when concept 21 ends up neither captured nor holding a Cap3.
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABA, mPER, mCONCEPTOS, mAnuales)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABA, mPER, mCONCEPTOS, mAnuales)
                End If
            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Year-end bonus (concept 30): captured amount, proportional days since January 1, or a
    ''' factor-table value for F09. The exempt part is then limited to 30 base units minus exemption
    ''' already used this year.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        With mCONCEPTOS
            Try
                Dim mTRABA As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("30").Capturado Then
                    ' In the captured path Cap1 is an amount, not days; Cap2 is the fallback,
                    ' otherwise 0.
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    'esto lo calcula con dias reales OJO
                    If mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then
                        Dim mFechaInicio As Date
                        Dim mDiasAntiguedad As Integer
                        Dim mDiasPorcentaje As Double
                        Dim mImporteAguinaldo As Double

                        Dim mCountAusencias As Integer

                        ' The start is January 1 of the year of FechaBaja, unless the worker
                        ' was hired later than that.
                        mFechaInicio = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                        ' A worker hired after January 1 is counted from the hire date instead.
                        If mFINIQUITO.FechaIngreso >= mFechaInicio Then
                            mFechaInicio = mFINIQUITO.FechaIngreso
                        End If

                        'Descuentos Ausentismos

                        Dim mCara0 As DataTable
                        Dim mTFROM As String
                        mCara0 = mTRABA.GetAusentismos()
                        If Not mCara0 Is Nothing Then
                            ' DataTable filter date literals use #MM/dd/yyyy# whatever the
                            ' culture, hence Format. Each row typed F, P, X or S inside the window
                            ' counts as one day. When GetAusentismos returns Nothing the count
                            ' stays 0.
                            mTFROM = "(fecha_ausentismo>=#" & Format(mFechaInicio, "MM/dd/yyyy") & "#)" &
                                  " AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#)" &
                                  " AND (tipo_ausentismo IN ('F','P','X','S'))"
                            mCountAusencias = mCara0.Select(mTFROM).Length
                        End If

                        ' Example: start January 1 and termination June 30 of a non-leap year give
                        ' 181 days inclusive. Two absences leave 179. An entitlement of 15 gives
                        ' 15 / 365 * 179 ≈ 7.356 days, and a wage of 300 gives ≈ 2206.85.
                        Dim mDiasTotales As Integer = CInt(DateDiff(DateInterval.Day, mFechaInicio, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday) + 1) - mCountAusencias
                        mDiasPorcentaje = mTRABA.PrestacionAguinaldo / 365
                        mDiasAntiguedad = mDiasTotales
                        mImporteAguinaldo = CDbl(mDiasPorcentaje * mDiasAntiguedad * mTRABA.SueldoDiario)
                        ' Cap1 holds the proportional days and Total the amount.
                        .Item("30").Cap1 = mDiasPorcentaje * mDiasAntiguedad
                        .Item("30").Total = mImporteAguinaldo
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then
                        Dim mAnios As Integer

                        Dim mVacacionesExtra As Integer

                        Dim mDatosFactores As DataTable
                        Dim mFila As DataRow

                        ' Same year count as in p_20A's F09 branch: inclusive days \ 365, at least
                        ' 1.
                        mAnios = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday) + 1
                        mAnios = mAnios \ 365
                        mAnios = Convert.ToInt32(Decimal.Truncate(mAnios))
                        mAnios = IIf(mAnios <= 0, 1, mAnios)
                        mVacacionesExtra = 0

                        mDatosFactores = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mAnios)
                        If Not mDatosFactores Is Nothing Then
                            mFila = mDatosFactores.Rows(0)
                            ' AGUINALDO_DIF is stored in an Integer, so fractional days are
                            ' rounded to whole days before multiplying by the wage.
                            mVacacionesExtra = IIf(Not IsDBNull(mFila("AGUINALDO_DIF")), mFila("AGUINALDO_DIF"), 0)
                        End If


                        .Item("30").Cap1 = mVacacionesExtra
                        .Item("30").Total = mVacacionesExtra * mTRABA.SueldoDiario
                    End If
                End If
                Dim mMONTO As Double
                ' Ceiling = 30 base units, reduced by the exempt bonus already accumulated this
                ' year and floored at 0. Example: base 200 gives 6000, and 1000 already exempt
                ' leaves 5000.
                mMONTO = CDbl(IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30))
                mMONTO = mMONTO - mANUALES.Item("EX30").AcumuladoAnual
                mMONTO = IIf(mMONTO < 0, 0, mMONTO)
                ' Above the ceiling, only the ceiling is exempt. Example: Total 7000 with ceiling
                ' 5000 gives 5000 exempt and 2000 taxable. A Total below the ceiling is fully
                ' exempt.
                If (.Item("30").Total > mMONTO) And mMONTO > 0 Then
                    .Item("EX30").Total = mMONTO
                    .Item("30").Exento = mMONTO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf (.Item("30").Total < mMONTO) And mMONTO > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf mMONTO = 0 Then
                    .Item("EX30").Total = 0.01
                    .Item("30").Exento = 0.01
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            Catch ex As Exception
                MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Severance (concept 32): captured values or amounts derived from the settlement record.
    ''' Settlement type F05 uses Cap3 as the daily rate in place of the worker's wage.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        With mCONCEPTOS.Item("32")
            Try
                ' F05 never takes the captured branch; even a captured F05 goes to the F05
                ' derivation below.
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        'si la captura del finiquito solamente trae monto de la indemnizacion
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' When only an amount is given, Cap1 works back the days. Example:
                            ' 20000 / 400 = 50 days.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario

                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario

                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario

                        End If
                    Else
                        'si la captura del finiquito solamente trae monto de la indemnizacion
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' Same priority as above, but Cap3 stands in for the daily wage, so
                            ' Cap3 must hold the rate before this runs.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * .Cap3

                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3

                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * .Cap3

                        End If
                    End If

                End If
            Catch ex As Exception
                MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
            End Try
        End With
    End Function
    'el pago corresponde al ARTO 50 DE LA LEY y se forma en 20 dias por ano
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        ' Severance at twenty days per year (32A). Years come from captured Cap1 or from
        ' AntiguedadDias, and the result is fully taxable at this stage.
        Try
            Dim mSalario As Double = CDbl(IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            Dim mDias As Double
            If mCONCEPTOS.Item("32A").Capturado Then
                ' Captured: Cap1 is years and Cap2 the amount, which stands unless a condition
                ' below recalculates it.
                mDias = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                mDias = mFINIQUITO.AntiguedadDias
                ' Years = AntiguedadDias / 365. A fraction of 0.49 or more rounds up to the next
                ' whole year; otherwise the fractional value is kept. Example: 3832 days give
                ' 10.498, which becomes 11; 3800 days give 10.41, which stays 10.41.
                mDias = mDias / 365
                If (mDias - Convert.ToDouble(Decimal.Truncate(mDias))) >= 0.49 Then
                    mDias = Convert.ToDouble(Decimal.Truncate(mDias) + 1)
                Else
                    mDias = mFINIQUITO.AntiguedadDias / 365
                End If

            End If
            If mDias > 0 Then
                ' For F03, or a worker Antiguedad of 15 or more, Cap1 = years * (Antiguedad * 365)
                ' and Total = wage * Cap1, overriding captured values. Both blocks use the same
                ' formula, so when both apply the second writes the same result.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS.Item("32A").Cap1 = mDias * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = CDbl(mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1)
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = mDias * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = CDbl(mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1)
                End If
            End If
            ' Everything is taxable here; c_EXENTOS_INDEMNIZACION_ runs after this group in
            ' ProcesarCalculoFiniquito.
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                ' Only a captured Cap1 amount is used; otherwise Total keeps whatever it already
                ' held.
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            Catch ex As Exception
                MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Seniority premium (concept 33), with the daily rate capped at twice the base unit (UMA when
    ''' AplicaUma is "SI", else minimum wage).
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim mSalarioMinimoQuince As Double
            mSalarioMinimoQuince = CDbl(IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

            With mCONCEPTOS
                If .Item("33").Capturado Then
                    If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                        ' Captured Cap1 is days at the capped rate. Example with base 200: wage
                        ' 500 > 400 uses 400, and wage 350 uses 350.
                        If mTRABAJADOR.SueldoDiario > mSalarioMinimoQuince * 2 Then
                            .Item("33").Total = .Item("33").Cap1 * (mSalarioMinimoQuince * 2)
                        Else
                            .Item("33").Total = .Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                        .Item("33").Total = .Item("33").Cap2
                    Else
                        .Item("33").Total = 0
                    End If
                Else
                    Dim mAnios As Double
                    ' F03: years from the settlement's Antiguedad, rounded up at a fraction of
                    ' 0.49 or more and otherwise truncated, unlike p_32A which keeps the fraction.
                    ' Total = rate * PrimaAntiguedad * years. Example: rate 400, PrimaAntiguedad
                    ' 12 and 7.6 years rounded to 8 give 38400.
                    If mFINIQUITO.ClaveFiniquito = "F03" Then

                        mAnios = mFINIQUITO.Antiguedad
                        'aqui se agrego esta formula para redondear la cantidad de anios
                        If (mAnios - Convert.ToDouble(Decimal.Truncate(mAnios))) >= 0.49 Then
                            mAnios = Convert.ToDouble(Decimal.Truncate(mAnios) + 1)
                        Else
                            mAnios = Convert.ToDouble(Decimal.Truncate(mAnios))
                        End If

                        If mTRABAJADOR.SueldoDiario > mSalarioMinimoQuince * 2 Then
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = (mSalarioMinimoQuince * 2) * mFINIQUITO.PrimaAntiguedad * mAnios
                        Else
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mAnios
                        End If
                    End If

                    ' The test reads the worker's Antiguedad, while the years come from the
                    ' settlement's Antiguedad. When both this block and the F03 block run, the
                    ' results are identical.
                    If mTRABAJADOR.Antiguedad >= 15 Then

                        mAnios = mFINIQUITO.Antiguedad
                        'aqui se agrego esta formula para redondear la cantidad de anios
                        If (mAnios - Convert.ToDouble(Decimal.Truncate(mAnios))) >= 0.49 Then
                            mAnios = Convert.ToDouble(Decimal.Truncate(mAnios) + 1)
                        Else
                            mAnios = Convert.ToDouble(Decimal.Truncate(mAnios))
                        End If

                        If mTRABAJADOR.SueldoDiario > mSalarioMinimoQuince * 2 Then
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = (mSalarioMinimoQuince * 2) * mFINIQUITO.PrimaAntiguedad * mAnios
                        Else
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mAnios
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try : With mCONCEPTOS
                ' Captured Cap1 becomes Total. Whatever Total holds, captured or left by an
                ' earlier step, is added to PGR1 as fully taxable.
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

    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try : With mCONCEPTOS
                If .Item("41A").Capturado Then
                    ' Cap2 takes precedence over Cap1, and the result is mirrored into 53E.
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


    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABA As CLS_TRABAJADORc

        Try : With mCONCEPTOS
                mTRABA = mTRABAJADOR
                ' Captured days times the wage, also written into 40B. In ProcesarCalculoFiniquito
                ' this runs after p_40B, so 40B's Total is replaced after p_40B has run.
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * CDbl(mTRABA.SueldoDiario)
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

    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        ' Employee savings fund payout (44): a captured amount, or balance 54 plus the current
        ' period's concept 42, always fully exempt.
        Try : With mCONCEPTOS.Item("44")
                'esta busca el saldo del concepto donde acumula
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
                    .Exento = .Total
                    ' EX44 is assigned here and increased by p_44A, so 44 must run before 44A or
                    ' the company share would be overwritten.
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' Without a balance entry for 54, Total and Exento keep their previous values
                    ' before concept 42 is added. Example: balance 5000 and 42 = 300 give 5300
                    ' exempt.
                    If Not mSALDOS.Item("54") Is Nothing Then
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

    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        ' Company savings fund payout (44A): same rules as 44 with balance 54A, adding its exempt
        ' part to EX44.
        Try : With mCONCEPTOS.Item("44A")
                'esta busca el saldo del concepto donde acumula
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
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If Not mSALDOS.Item("54A") Is Nothing Then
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
    ''' Food vouchers (45): a captured amount or wage * days * percentage. The amount is mirrored
    ''' into 49, with the exempt part limited to one base unit per day.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABA As CLS_TRABAJADORc

        Try
            Dim mPER As CLS_PERIODO = mPERIODO
            mTRABA = mTRABAJADOR

            With mCONCEPTOS
                CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABA.Clave.Trim, mPER.Ejercicio, mPER.MesAcumula)
                CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABA.Clave.Trim, mPER.Ejercicio, mPER.MesAcumula)

                Dim mCountDias As Integer
                ' Day count: DNOM when nonzero, otherwise DVIG, and 0 when both are zero. SEPD and
                ' DPEND are then added, and CInt rounds a .5 to the nearest even number.
                If Not .Item("DVIG").Total = 0 And .Item("DNOM").Total = 0 Then
                    mCountDias = CInt(.Item("DVIG").Total)
                ElseIf .Item("DVIG").Total = 0 And Not .Item("DNOM").Total = 0 Then
                    mCountDias = CInt(.Item("DNOM").Total)
                ElseIf Not .Item("DVIG").Total = 0 And Not .Item("DNOM").Total = 0 Then
                    mCountDias = CInt(.Item("DNOM").Total)
                End If
                mCountDias = CInt(mCountDias + .Item("SEPD").Total + .Item("DPEND").Total)

                Dim mMONTO As Double
                ' Ceiling = base * 30 / 30 * days, which is base * days. Example: base 200 and 15
                ' days give 3000.
                mMONTO = CDbl(IIf(.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                mMONTO = mMONTO / 30 * mCountDias

                Dim mEXENTO As Double = 0

                .Item("45").Total = mEXENTO
                ' Captured: the Cap1 amount is fully exempt, and no ceiling is applied.
                If .Item("45").Capturado Then
                    mEXENTO = .Item("45").Cap1
                    .Item("45").Total = mEXENTO

                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = mEXENTO
                    .Item("49").Exento = mEXENTO
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                Else
                    Dim mPorcentaje As Double
                    ' A worker type starting with "S" uses ValesDespensaSp; any other uses
                    ' ValesDespensaCp.
                    If Mid(mTRABA.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mPorcentaje = gPARAMS02.ValesDespensaSp
                    Else
                        mPorcentaje = gPARAMS02.ValesDespensaCp
                    End If


                    ' Example: wage 300, 15 days and rate 0.1 give 450 <= 3000, all exempt. Wage
                    ' 3000 gives 4500, so 3000 is exempt and 1500 taxable.
                    mEXENTO = mTRABA.SueldoDiario * mCountDias * mPorcentaje
                    .Item("45").Total = mEXENTO

                    Dim mEXCEDENTE As Double
                    mEXCEDENTE = IIf(.Item("45").Total <= mMONTO, .Item("45").Total, mMONTO)
                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = mEXCEDENTE
                    .Item("49").Exento = mEXCEDENTE
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTRABA As CLS_TRABAJADORc = mTRABAJADOR
                Dim mANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPER As CLS_PERIODO = mPERIODO

                ' Reset so that cases no branch handles end with 45A at 0.
                .Item("45A").Total = 0

                mTRABA.LoadKardexBasico()

                Dim mDiasMensual As Double
                Dim mCountDiasMensual As Double

                ' Calendar days of the month in which the period starts; for example 28 for a
                ' non-leap February.
                mDiasMensual = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))

                ' Paid days = worked + vacation + seventh day + pending days - absences + DIASO
                ' days. DVAC comes from p_20A, so that must run first.
                mCountDiasMensual = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                mCountDiasMensual = mCountDiasMensual - .Item("DAUS").Total
                mCountDiasMensual = mCountDiasMensual + .Item("DIASO").Total


                Dim mCountDiasAcumuladosMensual As Double
                mCountDiasAcumuladosMensual = mANUAL.Item("DVIG").AcumuladoMensual + mANUAL.Item("DVAC").AcumuladoMensual + mANUAL.Item("SEPD").AcumuladoMensual + mANUAL.Item("DPEND").AcumuladoMensual
                mCountDiasAcumuladosMensual = mCountDiasAcumuladosMensual - mANUAL.Item("DAUS").AcumuladoMensual
                mCountDiasAcumuladosMensual = mCountDiasAcumuladosMensual + mANUAL.Item("DIASO").AcumuladoMensual

                Dim mSALBase As Double
                ' Monthly ceiling = 30 base units rounded to whole money. Example: base 200.5
                ' gives 6015.
                mSALBase = CDbl(IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                mSALBase = Math.Round(mSALBase, 0)


                If .Item("45A").Capturado Then
                    ' Captured Cap2 is an amount with no ceiling. Otherwise company "006" category
                    ' "S" prorates the Cap1 monthly amount, capped. Example: Cap1 1000, a 30-day
                    ' month and 15 paid days give 500. Other captured cases stay 0.
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        If mTRABA.ClaveCompania.Trim = "006" AndAlso mTRABA.CategoriaFactor.Trim = "S" Then
                            .Item("45A").Total = CDbl(((.Item("45A").Cap1) / mDiasMensual) * mCountDiasMensual)
                        End If
                        If .Item("45A").Total > mSALBase Then
                            .Item("45A").Total = mSALBase
                        End If
                    End If
                ElseIf mTRABA.ClaveCompania.Trim = "006" AndAlso mTRABA.CategoriaFactor.Trim = "C" Then
                    ' Uncaptured, only company "006" category "C" gets 10% of the wage per paid
                    ' day, capped. Example: wage 400 and 20 days give 800.
                    .Item("45A").Total = CDbl(mTRABA.SueldoDiario * 0.1 * mCountDiasMensual)
                    If .Item("45A").Total > mSALBase Then
                        .Item("45A").Total = mSALBase
                    End If
                End If

                ' The complement is fully taxable and added to PGR1.
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        ' Savings-box payout (49Y): the first nonzero captured field, or balance 64 when it
        ' exists.
        Try : With mCONCEPTOS.Item("49Y")
                'esta busca el saldo del concepto donde acumula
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
                    If Not mSALDOS.Item("64") Is Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try : With mCONCEPTOS.Item("49Z")
                ' Only captured values are used; otherwise Total keeps its previous value.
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

    ''' <summary>
    ''' Income tax for the settlement is delegated to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC,
    ''' together with the settlement's AplicaPagoSubs flag. The method is Overridable so a derived
    ''' class can replace the tax rule.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            Call MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured Cap1, or a mirror of concept 45's Total floored at 0, so this must run
                ' after p_45_ValesDespensa_FIN.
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
    ''' Savings fund refund (54B) = balances 54 and 54A plus twice the current 42, minus what 54B
    ''' has already accumulated this year.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mTotalAcumulado As Double
            mTotalAcumulado = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")
                'esta busca el saldo del concepto donde acumula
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
                        'este es el cambio realizado en el mes de agosto 2021, dado que pasamos del 10% al 13% se le adiciona el mismo 42

                        .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") IsNot Nothing, mSALDOS.Item("54A").Saldo, 0) + mCONCEPTOS.Item("42").Total * 2 - mTotalAcumulado

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTRABA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim mSalarioMinimoQuince As Double
            mSalarioMinimoQuince = CDbl(IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

            With mCONCEPTOS
                ' Reset so that a worker with no captured fee and no worked days ends with 0.
                .Item("58").Total = 0

                If .Item("58").Capturado Then
                    'aqui va cuando quiere imponer el importe del sindicato
                    .Item("58").Total = .Item("58").Cap1

                    'aqui va cuando no quiere imponer el importe del sindicato

                ElseIf .Item("DVIG").Total <> 0 Then
                    'en el caso de la cuota sindical se descuenta de acuerdo al salario diario.
                    If mTRABA.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABA.ClaveCompania.Trim <> "001" And mTRABA.ClaveCompania.Trim <> "002" And
                        mTRABA.ClaveCompania.Trim <> "003" And mTRABA.ClaveCompania.Trim <> "004" And mTRABA.ClaveCompania.Trim <> "006" And mTRABA.ClaveCompania.Trim <> "012" And mTRABA.ClaveCompania.Trim <> "009") Or (mTRABA.ClaveCompania.Trim = "005" And mTRABA.ClaveSucursal.Trim <> "005") Then
                        ' Reached for category "S" with a nonzero flat fee and a company outside
                        ' the listed keys, or for company "005" at a branch other than "005"
                        ' whatever the category, because And binds tighter than Or.
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf mTRABA.CategoriaFactor.Trim = "S" Then
                        If mTRABA.ClaveCompania.Trim = "003" Then
                            ' Company "003" pays 3% of the daily wage per payroll day. Example:
                            ' wage 400 and 10 days give 120.
                            .Item("58").Total = CDbl(mTRABA.SueldoDiario) * 0.03 * .Item("DNOM").Total
                        End If
                        'el segundo punto solo cuando se hace quincenal
                        If mTRABA.ClaveCompania.Trim = "009" And .Item("DNOM").Total > 0 Then
                            ' Company "009" with payroll days pays twice the flat fee minus what
                            ' 58A has accumulated this month.
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - mANUAL.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Life insurance deduction (58A) for companies "009" and "012", category "S", with at least
    ''' one payroll day. The month is topped up to 69.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mTRABA As CLS_TRABAJADORc = mTRABAJADOR
                'aqui control del pago de 69 y 5 pesos de venta de vida y bienes
                If (mTRABA.ClaveCompania.Trim = "009" Or mTRABA.ClaveCompania.Trim = "012") AndAlso (mTRABA.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1) Then
                    If .Item("58A").Capturado Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        ' Example: 30 already deducted this month leaves 39. At 69 or more, Total
                        ' is left as it was.
                        If mANUAL.Item("58A").AcumuladoMensual < 69 Then
                            .Item("58A").Total = 69 - mANUAL.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Other union deduction (58B), with the same conditions as 58A but a monthly target of 5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mTRABA As CLS_TRABAJADORc = mTRABAJADOR
                'aqui control del pago de 69 y 5 pesos de venta de vida y bienes
                If (mTRABA.ClaveCompania.Trim = "009" Or mTRABA.ClaveCompania.Trim = "012") AndAlso (mTRABA.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1) Then

                    If .Item("58B").Capturado Then
                        .Item("58B").Total = .Item("58B").Cap1
                    Else

                        ' Example: 2 already deducted leaves 3. At 5 or more, Total is left as it
                        ' was.
                        If mANUAL.Item("58B").AcumuladoMensual < 5 Then
                            .Item("58B").Total = 5 - mANUAL.Item("58B").AcumuladoMensual
                        End If

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function

    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'el seguro de vivienda aplica para todos agosto/2015
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        ' Uncaptured: the policy amount minus what was already deducted this
                        ' two-month period, floored at 0. Example: policy 15 and 5 deducted give
                        ' 10.
                        If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                        Else
                            .Item("66").Total = 0
                        End If
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured Cap1 is used; otherwise Total keeps its previous value.
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Incapacity days (DINCAP): captured, or the count of type "I" absence records in a date
    ''' window.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mFechaInicio As Date
            Dim mFechaFinal As Date
            Dim mCountAusencias As Integer = 0
            If mCONCEP.Item("DINCAP").Capturado Then
                mCONCEP.Item("DINCAP").Total = mCONCEP.Item("DINCAP").Cap1
            Else
                'fechas normales
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    mFechaInicio = mPER.FechaCorteInicial
                    mFechaFinal = mPER.FechaCorteFinal
                Else
                    mFechaInicio = mPER.FechaInicial
                    mFechaFinal = mPER.FechaFinal
                End If
                '----aqui el ajuste por la primera incapacidad se jale desde el principio o antes del inicio del periodo
                'validar que las incapacidades hasta antes del inicio del periodo en caso de un periodo mensual no se tomen en cuenta
                If CDate(mTRABA.FechaUltimoMov) >= mFechaInicio And CDate(mTRABA.FechaUltimoMov) <= mFechaFinal Then
                    mFechaInicio = mTRABA.FechaUltimoMov
                End If

                Dim mCara0 As DataTable
                Dim mTFROM As String
                mCara0 = mTRABA.GetAusentismos()
                If Not mCara0 Is Nothing Then
                    mTFROM = "(fecha_ausentismo>=#" & Format(mFechaInicio, "MM/dd/yyyy") & "#)" &
                          " AND (fecha_ausentismo<=#" & Format(mFechaFinal, "MM/dd/yyyy") & "#)" &
                          " AND (tipo_ausentismo IN ('I'))"
                    ' Each matching record counts as one day; a worker without an absence table
                    ' gets 0.
                    mCountAusencias = mCara0.Select(mTFROM).Length
                End If

                mCONCEP.Item("DINCAP").Total = mCountAusencias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unjustified absence days (DIASF): captured, or counted when PagoVigencia is "NO". With any
    ''' other setting and no capture, DIASF keeps its previous value.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTFROM As String
            'faltas

            Dim mCountAusencias As Integer = 0
            If mCONCEP.Item("DIASF").Capturado Then
                mCONCEP.Item("DIASF").Total = mCONCEP.Item("DIASF").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim mFechaInicio As Date
                Dim mFechaFinal As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFechaInicio = mPER.FechaCorteInicial
                    mFechaFinal = mPER.FechaCorteFinal
                Else
                    mFechaInicio = mPER.FechaInicial
                    mFechaFinal = mPER.FechaFinal
                End If
                '----aqui el ajuste por la primera incapacidad se jale desde el principio o antes del inicio del periodo
                'validar que las incapacidades hasta antes del inicio del periodo en caso de un periodo mensual no se tomen en cuenta
                If CDate(mTRABA.FechaUltimoMov) >= mFechaInicio And CDate(mTRABA.FechaUltimoMov) <= mFechaFinal Then
                    mFechaInicio = mTRABA.FechaUltimoMov
                End If
                'se agrego cve146 para las faltas del periodo
                mTFROM = "(cve146='" & mTRABA.Clave.Trim.Replace("'", "''") & "')"
                ' The count comes from every gdtFALTAS row whose cve146 matches the worker key,
                ' with the key's quotes doubled for the filter.
                mCountAusencias = gdtFALTAS.Select(mTFROM).Length
                ' Payroll type "1" is limited to 6 absence days. Example: 8 rows give 6.
                If mTRABA.ClaveTipoNomina.Trim = "1" And mCountAusencias > 6 Then
                    mCountAusencias = 6
                End If
                mCONCEP.Item("DIASF").Cap1 = mCountAusencias
                mCONCEP.Item("DIASF").Total = mCountAusencias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worked days (DVIG): captured, or DiasTrabajados minus vacation days, with a limit of 15 for
    ''' month-end periods under PagoConfianza.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABA As CLS_TRABAJADORc

        Try
            mTRABA = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                ' A nonzero Cap1 counts as captured even when Capturado is False.
                If Not .Item("DVIG").Cap1 = 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    'Si la captura es en el dia de pago, debera mostrar el dia 15 y el dia 30 pagar.
                    If gPARAMS02.PagoConfianza Then
                        ' Non-"SA" workers in a month-end period get at most 15 days. Example:
                        ' period of 15 days, 17 worked and 3 vacation give 12.
                        If mTRABA.TipoTrabajador.Trim <> "SA" And mPER.IsMesFin Then
                            If mPER.Dias >= 15 And mTRABA.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = mTRABA.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = mTRABA.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = mTRABA.DiasTrabajados - .Item("DVAC").Total
                    End If

                End If
                ' The vacation subtraction can go negative, so DVIG is floored at 0.
                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTRABA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCOUNTAUSENTISMOS As Integer
            'para controlar los dias de vacaciones y asignar la categoria dias Aus.

            Dim mMES As Integer = CInt(mPER.FechaCorteFinal.Month.ToString) - 1
            Dim mAnio As Integer = CInt(mPER.FechaCorteFinal.Year.ToString)
            If mMES <= 0 Then
                mMES = 12
                mAnio = mAnio - 1
            End If

            Dim fechaInicio As Date = CDate("23" & "/" & mMES & "/" & mAnio)
            Dim fechaFinal As Date = CDate("22" & "/" & mPER.FechaCorteFinal.Month.ToString & "/" & mPER.FechaCorteFinal.Year.ToString)

            Dim mCara0 As DataTable
            Dim mTFROM As String
            mCara0 = mTRABA.GetAusentismos()
            If Not mCara0 Is Nothing Then
                ' Counts absence records typed F, I, O, P, R, S or PE between the period cut-off
                ' dates, one day per record.
                mTFROM = "(fecha_ausentismo>=#" & Format(mPER.FechaCorteInicial, "MM/dd/yyyy") & "#)" &
                      " AND (fecha_ausentismo<=#" & Format(mPER.FechaCorteFinal, "MM/dd/yyyy") & "#)" &
                      " AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                mCOUNTAUSENTISMOS = mCara0.Select(mTFROM).Length
            End If
            'Se inicializa la variable
            mCONCEP.Item("DAUS").Total = 0
            mCONCEP.Item("DAUS").Total = mCOUNTAUSENTISMOS
            ' DAUS is subtracted from DVIG, so DVIG must already be set, and running this twice
            ' would subtract twice. Example: DVIG 15 and 3 absences give 12.
            mCONCEP.Item("DVIG").Total -= mCONCEP.Item("DAUS").Total
            If mCONCEP.Item("DVIG").Total < 0 Then
                mCONCEP.Item("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net pay to whole money and moves the cents into REDO, which is added to
    ''' deductions so that PERC - DEDU equals the rounded net.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                ' Math.Round rounds a midpoint to the even neighbour; for example 1000.5 becomes
                ' 1000. Example: PERC 12000 and DEDU 1765.44 give 10234.56, so TOTA is 10235, REDO
                ' is -0.44 and DEDU becomes 1765.00.
                Dim mTOTAL As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim mREDONDEO As Double = .Item("TOTA").Total - mTOTAL
                mREDONDEO = Math.Round(mREDONDEO, 2)
                .Item("REDO").Total = mREDONDEO
                .Item("TOTA").Total = mTOTAL
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Exemption for the severance concepts is worked out by
            ' MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_ on the collection after their totals are set.
            Call MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the whole settlement in a fixed order on one concept collection; each step depends on
    ''' values written by the steps before it.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO, LiqPrestamos As Boolean)
        Try
            ' Day counters come first because the salary, voucher and deduction steps below read
            ' DVIG, DVAC, DNOM and the absence counts.
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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
            ' The seventh-day count runs only for weekly periods whose payroll type is not "6".
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            Call p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Overtime must run before the later perception totals, because it accumulates into
            ' PGR1 and sets the EX10 to EX18 exemptions.
            Call p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            Call p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            Call p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Proportional vacation runs before 20B and 21, because it seeds concept 21 and sets
            ' DVAC for p_45A.
            Call p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            Call p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The three severance concepts are computed before c_EXENTOS_INDEMNIZACION_ splits
            ' exempt and taxable parts.
            Call p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_40B runs before p_41C, which then replaces 40B's Total.
            Call p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Food vouchers run before the complement and before d_53, which mirrors concept 45.
            Call p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Call p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Perception, exempt and taxable totals are built before income tax and deductions
            ' read them.
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' Income tax uses the settlement's own subsidy flag.
            Call d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            Call d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The housing credit and housing insurance deductions run only when the worker has
            ' worked days.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                Call d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            Call d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                Call d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If
            Call d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Perceptions are totalled again after deductions and provisions, before the deduction
            ' total and the final net pay steps.
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' An exception escaping any step here stops all the remaining steps.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
