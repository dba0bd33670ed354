' Computes the concept totals of a worker's separation settlement: overtime, vacation days and
' premium, year-end bonus, indemnities, seniority premium, savings fund and savings box payouts,
' vouchers, income tax, day counts and the rounded net. All methods share the concepts collection
' keyed by code strings, writing Total, Cap1, Exento and Gravado and adding into running buckets
' such as PGR1, PGR2, PGR3, EX44 and EXEN. Later steps read values left by earlier ones: EX10
' limits 17 and 18, 20A feeds DVAC and 21, 44 resets EX44 for 44A, and 45 feeds 53. A concept
' marked Capturado replaces the calculation with its Cap1, Cap2 or Cap3 value.
' ProcesarCalculoFiniquito runs the steps in a fixed order, and each step catches its own
' exceptions and shows them in a MessageBox.
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Calls made here but not declared in this class, such as the day counters, p_01_Sueldo or
''' fnAplicaPercepciones, resolve through CLS_IXRALIO or the imported modules.
''' </summary>
Public Class CLS_IXRALIO_fin
    Inherits CLS_IXRALIO

    Private OPERACION As String

    ''' <summary>
    ''' Prices concepts 10 and 11 from hours and concepts 17 and 18 from days, then splits 10, 17
    ''' and 18 into exempt and taxable parts. The three share one exempt pool, mUMA × 5 × sectores,
    ''' so the order 10, 17, 18 matters: each later concept can only use what the earlier ones left
    ''' in EX10 and EX17. Taxable parts are added to PGR1.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTRABAJADORc As CLS_TRABAJADOR = mTRABAJADOR

                ' Only 10, 11 and EX10 are reset. 17, 18, EX17 and EX18 keep whatever Total they
                ' had if they are not captured, or if both Cap1 and Cap2 are set.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' The number of exempt blocks comes from concept 10's hours even when it is
                ' applied to 17 and 18. Example: Cap1 = 6 gives 1, and Cap1 = 12 gives 2, which
                ' doubles the pool.
                Dim sectores As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then

                    ' Cap1 is hours at double rate: SueldoDiario / 8 per hour × 2. Example:
                    ' SueldoDiario 400 and 6 hours give 400/8 × 2 × 6 = 600. A Cap2 amount is used
                    ' only when Cap1 is 0, and when both are set Total stays at the 0 written
                    ' above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then .Item("10").Total = mTRABAJADORc.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then .Item("10").Total = .Item("10").Cap2

                    ' The per-concept Exento_UMA flag picks which daily base drives both the
                    ' low-wage test and the size of the pool.
                    Dim mUMA As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim exunds As Double = mUMA * 5 * sectores

                    ' A worker earning no more than the daily base gets the whole amount exempt,
                    ' and nothing is added to PGR1.
                    If mTRABAJADORc.SueldoDiario <= mUMA Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                    ' Otherwise half the amount is exempt while that half fits the pool. Example:
                    ' mUMA 100 and sectores 1 give a pool of 500. A Total of 600 has a half of
                    ' 300, which is ≤ 500, so EX10 = 300 and PGR1 grows by 300.
                    ElseIf .Item("10").Total / 2 <= exunds Then
                        .Item("EX10").Total = .Item("10").Total / 2
                        .Item("PGR1").Total += .Item("10").Total / 2
                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                    Else
                        ' When half exceeds the pool, only the pool is exempt. Example: Total 1400
                        ' with pool 500 gives EX10 = 500 and adds 900 to PGR1.
                        .Item("EX10").Total = exunds
                        .Item("PGR1").Total += .Item("10").Total - exunds
                        .Item("10").Exento = exunds
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                    End If

                End If

                If .Item("11").Capturado Then
                    ' Concept 11 is triple-rate hours and fully taxable. Example: 400/8 × 3 × 4
                    ' hours = 600, all added to PGR1. Cap2 is not read for it.
                    .Item("11").Total = mTRABAJADORc.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                End If

                ' Concept 17 is priced per day at SueldoDiario × 2 × Cap1, with no hourly divisor.
                ' Its exemption uses only the pool left after EX10.
                If .Item("17").Capturado Then

                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then .Item("17").Total = mTRABAJADORc.SueldoDiario * 2 * .Item("17").Cap1
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then .Item("17").Total = .Item("17").Cap2

                    Dim mUMA As Double = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim exunds As Double = mUMA * 5 * sectores

                    If mTRABAJADORc.SueldoDiario <= mUMA Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                    Else

                        ' Example: pool 500, EX10 300 and Total17 800 give 400 + 300 = 700 > 500.
                        ' So EX17 = 500 − 300 = 200, and PGR1 grows by 800 − 200 = 600.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= exunds Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                        Else
                            .Item("EX17").Total = exunds - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = exunds - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                        End If

                    End If

                End If

                If .Item("18").Capturado Then

                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then .Item("18").Total = mTRABAJADORc.SueldoDiario * 2 * .Item("18").Cap1
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then .Item("18").Total = .Item("18").Cap2

                    Dim mUMA As Double = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim exunds As Double = mUMA * 5 * sectores

                    If mTRABAJADORc.SueldoDiario <= mUMA Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                    Else

                        ' Concept 18 takes what remains after both EX10 and EX17. The remaining
                        ' exempt can go to zero or below when the earlier concepts used the whole
                        ' pool.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= exunds Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                        Else
                            .Item("EX18").Total = exunds - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = exunds - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                        End If

                        ' Applied only in the above-base branch and only to EX18's Total; 18's own
                        ' Exento and Gravado keep the value computed above.
                        If .Item("EX18").Total <= 0 Then .Item("EX18").Total = 0.01

                    End If

                End If

            End With

        Catch ex As Exception
            ' The exception is shown and swallowed, so totals already written stay in place and
            ' ProcesarCalculoFiniquito continues with the next step.
            MessageBox.Show("HORAS_EXTRAS_() : " + ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Sets 20A (vacation pay) and its day count in Cap1, then copies those days to DVAC and, when
    ''' concept 21 has no days yet, into 21 as a captured value. p_21_PRIMA_VACACIONAL_FIN_ runs
    ''' right after this in ProcesarCalculoFiniquito and relies on that.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
        Dim mConceptos_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try

            Dim dias_Proporcion As Integer

            ' Captured: Cap1 is days × SueldoDiario, or Cap2 is an amount; either way it is fully
            ' taxable. With a Cap2 amount, Cap1 stays 0, so DVAC below gets 0 days.
            If mConceptos_.Item("20A").Capturado Then
                If mConceptos_.Item("20A").Cap1 <> 0 Then
                    mConceptos_.Item("20A").Total = mConceptos_.Item("20A").Cap1 * mTRABAJADORc.SueldoDiario
                ElseIf mConceptos_.Item("20A").Cap2 <> 0 Then
                    mConceptos_.Item("20A").Total = mConceptos_.Item("20A").Cap2
                Else
                    mConceptos_.Item("20A").Total = 0
                End If
                mConceptos_.Item("PGR1").Total += mConceptos_.Item("20A").Total
                mConceptos_.Item("20A").Exento = 0
                mConceptos_.Item("20A").Gravado = mConceptos_.Item("20A").Total - mConceptos_.Item("20A").Exento

            Else

                ' Every settlement key other than F09 pays the pending vacation balance plus days
                ' accrued since the last anniversary.
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then ' FINIQUITO ORDINARIO

                    Dim dias_vacaciones As Double = CLS_TRABAJADORc.GetSaldoDiasVacaciones(mTRABAJADORc.Clave.Trim)

                    ' If the exit date falls before the anniversary fnUltimoAniversario returns,
                    ' the count starts one year earlier, so the accrual window never starts after
                    ' FechaBaja.
                    Dim mayor_aniversario As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If mFINIQUITO.FechaBaja < mayor_aniversario Then mayor_aniversario = DateAdd(DateInterval.Year, -1, mayor_aniversario)

                    ' Counts both ends. Example: from an anniversary on the 1st to an exit on the
                    ' 10th of the same month is 10 days.
                    dias_Proporcion = DateDiff(DateInterval.Day, mayor_aniversario, mFINIQUITO.FechaBaja) + 1

                    ' Daily accrual is the yearly vacation entitlement / 365. Example:
                    ' PrestacionVacaciones 12 and 73 days accrue 12/365 × 73 = 2.4 days. With a
                    ' balance of 3 days that makes 5.4 days, or 2160 at SueldoDiario 400.
                    Dim dias_proporcion_ As Double = mTRABAJADORc.PrestacionVacaciones / 365
                    Dim dias_ As Double = dias_vacaciones
                    dias_ = dias_ + (dias_proporcion_ * dias_Proporcion)
                    Dim vacaciones_ = dias_ * mTRABAJADORc.SueldoDiario

                    mConceptos_.Item("20A").Cap1 = dias_
                    mConceptos_.Item("20A").Total = vacaciones_
                    ' In this branch the full vacation pay is taxable and goes to PGR1; the F09
                    ' branch below does not add to PGR1.
                    mConceptos_.Item("PGR1").Total += vacaciones_
                    mConceptos_.Item("20A").Exento = 0
                    mConceptos_.Item("20A").Gravado = mConceptos_.Item("20A").Total - mConceptos_.Item("20A").Exento

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then ' UNICAMENTE DE VACACIONES

                    ' PARA F09 FIN PAGO DIRECTO DE DIAS NO PAGADOS DE VACACIONES
                    '---------------------------------------------------------
                    dias_Proporcion = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1

                    ' Whole years of service from the inclusive day count, with a minimum of 1.
                    ' Example: 800 days give 2 and 200 days give 1.
                    Dim periodo_trabajador As Integer = dias_Proporcion \ 365
                    periodo_trabajador = Convert.ToInt32(Decimal.Truncate(CType(periodo_trabajador, Decimal)))

                    periodo_trabajador = IIf(periodo_trabajador <= 0, 1, periodo_trabajador)

                    Dim dias_ As Double = 0
                    ' The day count comes from the VACACIONES_DIF column of the first row
                    ' FactoresDiferentes returns for that year of service. A DBNull value or a
                    ' Nothing table leaves 0 days. A table with no rows makes Rows(0) throw into
                    ' the Catch.
                    Dim dtFacTrabajador As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", periodo_trabajador)
                    If Not dtFacTrabajador Is Nothing Then
                        Dim dr As DataRow = dtFacTrabajador.Rows(0)
                        dias_ = IIf(Not IsDBNull(dr("VACACIONES_DIF")), dr("VACACIONES_DIF"), 0)

                    End If

                    Dim vacaciones_ = dias_ * mTRABAJADORc.SueldoDiario

                    mConceptos_.Item("20A").Cap1 = dias_
                    mConceptos_.Item("20A").Total = vacaciones_
                    mConceptos_.Item("20A").Exento = 0
                    mConceptos_.Item("20A").Gravado = mConceptos_.Item("20A").Total - mConceptos_.Item("20A").Exento

                    '---------------------------------------------------------

                End If

            End If
            ' -- ------------------------------------------------------------
            ' AGREGAR DIAS DE VACACIONES A DVAC
            mConceptos_.Item("DVAC").Total = mConceptos_.Item("20A").Cap1

            ' Only fills concept 21 when it has neither days nor a captured flag. Setting
            ' Capturado makes the vacation premium use these days instead of its proportional
            ' calculation.
            If (mCONCEPTOS.Item("21").Cap1 = 0 And Not mCONCEPTOS.Item("21").Capturado) Then
                mCONCEPTOS.Item("21").Cap1 = mConceptos_.Item("20A").Cap1
                mCONCEPTOS.Item("21").Capturado = True

            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " + ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Dispatches the vacation premium. A captured 21 first gets Cap2 from the worker's f_pvaca and
    ''' goes to the captured routine; otherwise the proportional routine runs. p_20A can switch 21
    ''' to captured before this call.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODOc As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mCONCEPTOSANUALESc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                If .Item("21").Capturado Then

                    .Item("21").Cap2 = mTRABAJADORc.f_pvaca
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADORc, mPERIODOc, mCONCEPTOSc, mCONCEPTOSANUALESc)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADORc, mPERIODOc, mCONCEPTOSc, mCONCEPTOSANUALESc)

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Sets concept 30 (year-end bonus) as days in Cap1 and an amount in Total, then splits it
    ''' against a yearly exempt limit. The taxable part goes to PGR2, not PGR1.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim mTRABAJADORc As CLS_TRABAJADOR = mTRABAJADOR
                Dim years_ As Integer
                Dim dias_Proporcion As Integer

                ' Captured: Cap1 or Cap2 is taken as the amount itself, not as days.
                If .Item("30").Capturado Then

                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1

                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2

                    Else
                        .Item("30").Total = 0

                    End If

                Else

                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then ' FINIQUITO ORDINARIO

                        ' The window starts on January 1 of the current calendar year from
                        ' Date.Now, not the period's year, or on the hire date if that is later.
                        Dim dia_aguinaldo As Date = "01/01/" + Date.Now.Year.ToString
                        If mTRABAJADORc.FechaIngreso >= dia_aguinaldo Then dia_aguinaldo = mTRABAJADORc.FechaIngreso

                        Dim dtAusent As DataTable = mTRABAJADORc.GetAusentismos()
                        Dim criterio As String
                        Dim filas_F_S_X_P As Integer

                        If Not dtAusent Is Nothing Then
                            ' Counts absence rows of types F, P, X and S dated inside the window,
                            ' both ends included; each matching row takes one day off the count.
                            criterio = "(fecha_ausentismo>=#" & Format(dia_aguinaldo, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mTRABAJADORc.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            filas_F_S_X_P = dtAusent.Select(criterio).Length

                        End If

                        ' Example: window Jan 1 to Mar 31 gives DateDiff 89, minus 4 absences =
                        ' 85, plus 1 for the inclusive end = 86. PrestacionAguinaldo 15 gives
                        ' 15/365 × 86 ≈ 3.53 days. An exit before the window start gives 0.
                        dias_Proporcion = DateDiff(DateInterval.Day, dia_aguinaldo, mTRABAJADORc.FechaBaja)
                        dias_Proporcion = dias_Proporcion - filas_F_S_X_P
                        If mTRABAJADORc.FechaBaja >= dia_aguinaldo Then
                            dias_Proporcion = dias_Proporcion + 1

                        Else
                            dias_Proporcion = 0

                        End If

                        Dim dagui = mTRABAJADORc.PrestacionAguinaldo / 365
                        Dim mdias = CType(dias_Proporcion, Double)
                        Dim montoProporcion = dagui * mdias * mTRABAJADORc.SueldoDiario

                        .Item("30").Cap1 = dagui * mdias
                        .Item("30").Total = montoProporcion

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then ' UNICAMENTE DE VACACIONES
                        '---------------------------------------------------------
                        years_ = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        years_ = years_ \ 365
                        years_ = Convert.ToInt32(Decimal.Truncate(CType(years_, Decimal)))
                        years_ = IIf(years_ <= 0, 1, years_)

                        dias_Proporcion = 0
                        ' F09 takes the bonus days from AGUINALDO_DIF for the year-of-service row,
                        ' converted to Integer on assignment. A missing table or DBNull gives 0.
                        Dim dtFacTrabajador As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", years_)
                        If Not dtFacTrabajador Is Nothing Then
                            Dim dr As DataRow = dtFacTrabajador.Rows(0)
                            dias_Proporcion = IIf(Not IsDBNull(dr("AGUINALDO_DIF")), dr("AGUINALDO_DIF"), 0)

                        End If

                        .Item("30").Cap1 = dias_Proporcion
                        .Item("30").Total = dias_Proporcion * mTRABAJADORc.SueldoDiario
                        '---------------------------------------------------------

                    End If
                End If

                ' The exempt limit is 30 daily units minus what EX30 already exempted this year,
                ' floored at 0. Example: daily base 100 gives 3000; with 1000 already exempt the
                ' limit is 2000, so a bonus of 2500 splits into EX30 2000 and PGR2 += 500.
                Dim lmite_exento As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                lmite_exento = lmite_exento - mANUALES("EX30").AcumuladoAnual
                lmite_exento = IIf(lmite_exento < 0, 0, lmite_exento)

                If .Item("30").Total > lmite_exento Then
                    .Item("EX30").Total = lmite_exento
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = lmite_exento
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " + ex.Message)

        End Try
    End Function

    ' PARA FINIQUITOS
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            ' Sets concept 32 (indemnity) in days (Cap1) and amount (Total), with no exempt or
            ' taxable split here; c_EXENTOS_INDEMNIZACION_ runs later in the pipeline.
            With mCONCEPTOS.Item("32")

                ' The captured values are used only when the key is not F05. Cap1 is days at
                ' SueldoDiario, and Cap2 or Cap3 are amounts, taken in that order.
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
                ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then

                    ' Not captured: the first nonzero settlement field wins, in the order amount,
                    ' months, days, seniority days. Example: IndemnizacionMeses 3 and SueldoDiario
                    ' 400 give Cap1 90 and Total 36000. If all four are 0, Cap1 and Total keep
                    ' their prior values.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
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
                ElseIf mFINIQUITO.ClaveFiniquito = "F05" Then

                    ' F05 ignores the captured flag and uses .Cap3 as the daily rate instead of
                    ' SueldoDiario, with the same priority order. Example: AntiguedadMonto 12000
                    ' and Cap3 400 give Cap1 30.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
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

            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " + ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Sets concept 32A, adds its whole Total to PGR3, and marks it fully taxable. A captured Cap1
    ''' or Cap2 is taken as an amount.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            Dim mConceptos_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mUMA As Double = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS.Item("32A").Capturado Then
                If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1

                ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2

                Else
                    mCONCEPTOS.Item("32A").Total = 0

                End If
            Else
                ' The /365 and ×365 cancel, so the days equal AntiguedadDias × Antiguedad.
                ' Example: 20 days × 5 years = 100 days, or 40000 at SueldoDiario 400.
                mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadDias / 365 * (mTRABAJADOR.Antiguedad * 365)
                mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)

            End If

            mConceptos_.Item("PGR3").Total += mConceptos_.Item("32A").Total
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " + ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Only a captured 32B is priced, with Cap1 as the amount; otherwise Total is left as it was.
    ''' No exempt or bucket totals are touched.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then .Item("32B").Total = .Item("32B").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seniority premium (33) with the daily base capped at twice the daily unit, chosen by
    ''' AplicaUma = "SI". A wage equal to the cap gives the same base either way.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim mUMA As Double = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS.Item("33").Capturado Then

                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' Captured Cap1 is days at the capped base. Example: unit 100 and SueldoDiario
                    ' 400 give a base of 200, so 12 days = 2400. Cap2 is a direct amount.
                    If mTRABAJADOR.SueldoDiario > mUMA * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (mUMA * 2)

                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario

                    End If

                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2

                Else
                    mCONCEPTOS.Item("33").Total = 0

                End If
            Else

                ' Not captured: Cap1 records PrimaAntiguedad and Total is base × PrimaAntiguedad ×
                ' Antiguedad. Example: 200 × 12 × 5 = 12000.
                If mTRABAJADOR.SueldoDiario > mUMA * 2 Then
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = mUMA * 2 * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad

                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad

                End If

            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays out the worker's savings fund as concept 44, fully exempt, and assigns (not adds) EX44.
    ''' It must run before p_44A, which adds to EX44.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("44")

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

                    ' A captured amount is the first nonzero of Cap1, Cap2 and Cap3, and all of it
                    ' is exempt.
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento

                Else

                    ' The balance of saldo 54 is used only when that saldo exists. The current
                    ' period's concept 42 is then added on top. With no saldo, that addition
                    ' stacks on whatever Total and Exento already held.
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
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Company side of the savings fund: same rules as 44, but it reads saldo 54A and adds concept
    ''' 42 again. Its exempt amount is added to EX44, so EX44 ends as the sum of both sides.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("44A")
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
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45 (pantry vouchers) from days the worker was active in the previous and
    ''' current accrual months, rounds it to whole units, and caps it at 30 daily units. It records
    ''' the exempt part in EX49, then adds to EXEN and PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Try
            Dim mPERIODOc As CLS_PERIODO = mPERIODO
            mTRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS_ = mCONCEPTOS
            Dim dias_trabajador As Double
            Dim dias_vales As Integer

            ' dias_trabajador is the sum of the days both lookups return for the worker's key,
            ' exercise and accrual month.
            dias_trabajador = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADORc.Clave.Trim(), mPERIODOc.Ejercicio, mPERIODOc.MesAcumula)
            dias_trabajador += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADORc.Clave.Trim(), mPERIODOc.Ejercicio, mPERIODOc.MesAcumula)
            ' Assigning a Double to an Integer rounds to the nearest whole number, with ties to
            ' even. Example: 15.5 days become 16.
            dias_vales = dias_trabajador

            ' The cap is 30 × the daily unit chosen by Exento_UMA, rounded to a whole number.
            ' Example: 100.5 × 30 = 3015.
            Dim tope_exento_vales As Double = CDbl(IIf(mCONCEPTOS_("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
            tope_exento_vales = Round(tope_exento_vales, 0)

            Dim monto_vales_proporcion As Double = 0
            mCONCEPTOS_.Item("45").Total = 0

            If mCONCEPTOS_("45").Capturado Then
                monto_vales_proporcion = mCONCEPTOS_.Item("45").Cap1

            ElseIf dias_trabajador <> 0 Then

                Dim cuota_vales As Double

                ' A worker type starting with "S" uses ValesDespensaSp as the rate on wages; any
                ' other uses ValesDespensaCp. Example: 400 × 30 days × 0.10 = 1200.
                If Mid(mTRABAJADORc.TipoTrabajador.Trim, 1, 1) = "S" Then
                    cuota_vales = gPARAMS02.ValesDespensaSp
                    monto_vales_proporcion = mTRABAJADORc.SueldoDiario * dias_vales * cuota_vales

                Else
                    cuota_vales = gPARAMS02.ValesDespensaCp
                    monto_vales_proporcion = mTRABAJADORc.SueldoDiario * dias_vales * cuota_vales

                End If
            End If

            If monto_vales_proporcion <> 0 Then

                ' After the cap, a fraction above .5 rounds up and anything else is truncated.
                ' Example: 1234.51 becomes 1235, and 1234.50 becomes 1234.
                If monto_vales_proporcion > tope_exento_vales Then monto_vales_proporcion = tope_exento_vales
                If monto_vales_proporcion - Convert.ToDouble(Decimal.Truncate(CType(monto_vales_proporcion, Decimal))) > 0.5 Then
                    monto_vales_proporcion = Decimal.Add(Decimal.Truncate(CType(monto_vales_proporcion, Decimal)), 1)

                Else
                    monto_vales_proporcion = Decimal.Truncate(CType(monto_vales_proporcion, Decimal))

                End If

                mCONCEPTOS_.Item("45").Total = monto_vales_proporcion

                ' Since the amount is already capped at tope_exento_vales, exento equals the
                ' total, and the PGR1 addition below comes to zero.
                Dim exento As Double = IIf(mCONCEPTOS_.Item("45").Total <= tope_exento_vales, mCONCEPTOS_.Item("45").Total, tope_exento_vales)
                mCONCEPTOS_.Item("EX49").Total = exento

                mCONCEPTOS_.Item("EXEN").Total += mCONCEPTOS_.Item("EX49").Total
                mCONCEPTOS_.Item("PGR1").Total += mCONCEPTOS_.Item("45").Total - mCONCEPTOS_.Item("EX49").Total

                mCONCEPTOS_.Item("45").Exento = exento
                mCONCEPTOS_.Item("45").Gravado = mCONCEPTOS_.Item("45").Total - mCONCEPTOS_.Item("45").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" + mTRABAJADORc.Clave.Trim + "): " + ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Pays out the savings box as 49Y: a captured Cap1, Cap2 or Cap3 amount, or the balance of
    ''' saldo 64 when it exists. Without either, Total keeps its prior value.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                Else
                    If Not mSALDOS.Item("64") Is Nothing Then
                        .Total = mSALDOS.Item("64").Saldo

                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings box interest (49Z) is set only when captured, from the first nonzero Cap; otherwise
    ''' Total is left untouched.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " + ex.Message)

        End Try
    End Function

    '''''' ********************************************************************************************************************
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORc As CLS_TRABAJADORc

        ' Projects the month's income tax: tax and credit are computed on this period's PGR1 plus
        ' the month's accumulated PGR1, and the amounts already withheld this month are
        ' subtracted. The net goes to 51 when positive.
        Try
            mTRABAJADORc = mTRABAJADOR
            Dim mPERIODOc As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOS_ = mCONCEPTOS
            Dim mANUALESC = mANUALES
            Dim total_gravable As Double
            Dim corte = mPERIODOc.SecuenciasMes - mPERIODOc.SecuenciaActual + 1
            Dim N4_Total As Double

            ' A captured PGR1 replaces both the current total and the monthly accumulation as the
            ' taxable base.
            If mCONCEPTOS_("PGR1").Capturado Then
                mCONCEPTOS_.Item("PGR1").Total = mCONCEPTOS_.Item("PGR1").Cap1
                total_gravable = mCONCEPTOS_.Item("PGR1").Total
            Else
                total_gravable = mCONCEPTOS_.Item("PGR1").Total + mANUALESC.Item("PGR1").AcumuladoMensual
            End If

            Dim r_limiteInferior As Double
            Dim r_cuotaFija As Double
            Dim r_excedente As Double
            Dim r_impuesto As Double
            Dim r_credito As Double
            ' 
            Dim limiteInferior As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(total_gravable)
            Dim credito As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(total_gravable)
            Dim limiteSuperior As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(total_gravable)
            ' 
            If mCONCEPTOS_.Item("IMP1").Capturado Then
                mCONCEPTOS_.Item("IMP1").Total = mCONCEPTOS_.Item("IMP1").Cap1
            Else
                ' Tax is (base − lower limit) × excess rate + fixed fee, from the row
                ' GetTablaImpuestos113 returns for the base. Example: base 10000, limit 8000, rate
                ' 20, fee 500 give 2000 × 0.20 + 500 = 900.
                r_limiteInferior = limiteInferior.LimiteInferior
                r_cuotaFija = limiteInferior.CuotaFija
                r_excedente = limiteInferior.Excedente / 100
                r_impuesto = (total_gravable - r_limiteInferior) * r_excedente + r_cuotaFija
                mCONCEPTOS_.Item("IMP1").Total = r_impuesto - mANUALESC.Item("IMP1").AcumuladoMensual
            End If

            If mCONCEPTOS_.Item("CRED").Capturado Then
                mCONCEPTOS_.Item("CRED").Total = mCONCEPTOS_.Item("CRED").Cap1
            Else
                ' The credit is the CuotaFija of the row GetTablaImpuestos115 returns for the same
                ' base, minus CRED already accumulated this month.
                r_credito = limiteSuperior.CuotaFija
                mCONCEPTOS_.Item("CRED").Total = r_credito - mANUALESC.Item("CRED").AcumuladoMensual
            End If

            ' Example: IMP1 900 and CRED 300 give 600 in 51. With IMP1 200 and CRED 300 the −100
            ' goes to 51A and is then cleared below.
            N4_Total = mCONCEPTOS_.Item("IMP1").Total - mCONCEPTOS_.Item("CRED").Total
            mCONCEPTOS_.Item("IMP1").Total = mCONCEPTOS_.Item("IMP1").Total
            mCONCEPTOS_.Item("CRED").Total = mCONCEPTOS_.Item("CRED").Total

            If N4_Total > 0 Then
                mCONCEPTOS_.Item("51").Total = N4_Total
                mCONCEPTOS_.Item("51A").Total = 0
            Else
                mCONCEPTOS_.Item("51").Total = 0
                mCONCEPTOS_.Item("51A").Total = N4_Total
            End If

            ' Any nonzero 51A clears both, so an uncaptured negative result leaves both 51 and 51A
            ' at 0.
            If mCONCEPTOS_.Item("51A").Total <> 0 Then
                mCONCEPTOS_.Item("51").Total = 0
                mCONCEPTOS_.Item("51A").Total = 0
            End If
            ' Captured values override everything above. If both 51 and 51A are captured, 51A runs
            ' last and 51 ends at 0.
            If mCONCEPTOS_.Item("51").Capturado Then
                mCONCEPTOS_.Item("51").Total = mCONCEPTOS_.Item("51").Cap1
                mCONCEPTOS_.Item("51A").Total = 0
            End If

            If mCONCEPTOS_.Item("51A").Capturado Then
                mCONCEPTOS_.Item("51A").Total = mCONCEPTOS_.Item("51A").Cap1
                mCONCEPTOS_.Item("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" + mTRABAJADORc.Clave.Trim + "): " + ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Income tax on this settlement alone. The base is PGR1's current Total, with nothing
    ''' accumulated added or withheld amounts subtracted; otherwise it follows the same table steps
    ''' and 51 and 51A rules as the projection.
    ''' </summary>
    Public Overridable Function d_51_ISPT_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ = mCONCEPTOS
            Dim r_limiteInferior As Double
            Dim r_cuotaFija As Double
            Dim r_excedente As Double
            Dim r_impuesto As Double
            Dim r_credito As Double
            Dim td_IMP1_51_51A As Double

            ' PGR1 must already hold its final value, so this runs after the perception totals in
            ' ProcesarCalculoFiniquito.
            Dim total_gravable As Double = mCONCEPTOS_.Item("PGR1").Total
            Dim limiteInferior As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(total_gravable)
            Dim credito As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(total_gravable)
            Dim limiteSuperior As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(total_gravable)

            If mCONCEPTOS_.Item("IMP1").Capturado Then
                mCONCEPTOS_.Item("IMP1").Total = mCONCEPTOS_.Item("IMP1").Cap1
            Else
                r_limiteInferior = limiteInferior.LimiteInferior
                r_cuotaFija = limiteInferior.CuotaFija
                r_excedente = limiteInferior.Excedente / 100
                r_impuesto = (total_gravable - r_limiteInferior) * r_excedente + r_cuotaFija
                mCONCEPTOS_.Item("IMP1").Total = r_impuesto

            End If

            If mCONCEPTOS_.Item("CRED").Capturado Then
                mCONCEPTOS_.Item("CRED").Total = mCONCEPTOS_.Item("CRED").Cap1
            Else
                r_credito = limiteSuperior.CuotaFija
                mCONCEPTOS_.Item("CRED").Total = r_credito
            End If

            td_IMP1_51_51A = mCONCEPTOS_.Item("IMP1").Total - mCONCEPTOS_.Item("CRED").Total

            If td_IMP1_51_51A > 0 Then
                mCONCEPTOS_.Item("51").Total = td_IMP1_51_51A
                mCONCEPTOS_.Item("51A").Total = 0
            Else
                mCONCEPTOS_.Item("51").Total = 0
                mCONCEPTOS_.Item("51A").Total = td_IMP1_51_51A
            End If

            ' A negative IMP1, whether from the table or captured, is moved as a positive amount
            ' into concept 800, and 51 and 51A are cleared.
            If mCONCEPTOS_.Item("IMP1").Total < 0 Then
                mCONCEPTOS_.Item("800").Total = mCONCEPTOS_.Item("IMP1").Total * -1
                mCONCEPTOS_.Item("51").Total = 0
                mCONCEPTOS_.Item("51A").Total = 0
            End If


            If mCONCEPTOS_.Item("51A").Total <> 0 Then
                mCONCEPTOS_.Item("51").Total = 0
                mCONCEPTOS_.Item("51A").Total = 0
            End If

            If mCONCEPTOS_.Item("51").Capturado Then
                mCONCEPTOS_.Item("51").Total = mCONCEPTOS_.Item("51").Cap1
                mCONCEPTOS_.Item("51A").Total = 0
            End If

            If mCONCEPTOS_.Item("51A").Capturado Then
                mCONCEPTOS_.Item("51A").Total = mCONCEPTOS_.Item("51A").Cap1
                mCONCEPTOS_.Item("51").Total = 0

            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_FIN : " + ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' The voucher deduction 53 mirrors 45's Total unless captured, so p_45_ValesDespensa_FIN must
    ''' run first; in ProcesarCalculoFiniquito it does.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Refunds the savings fund as 54B: a captured Cap1, Cap2 or Cap3 amount, or both fund balances
    ''' plus the current contribution counted twice, less what 54B already paid this year.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim aca_54B As Double = mANUALES.Item("54B").AcumuladoAnual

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
                        ' Example: saldo 54 5000, saldo 54A 5000 and 42 = 200 give 5000 + 5000 +
                        ' 400 − 1000 already paid = 9400.
                        .Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + (mCONCEPTOS.Item("42").Total * 2) - aca_54B
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " + ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Concept 99 is set only when captured, from Cap1; otherwise Total is left as it was.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ = mCONCEPTOS

            If mCONCEPTOS_.Item("99").Capturado Then
                mCONCEPTOS_.Item("99").Total = mCONCEPTOS_.Item("99").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the worked days DVIG net of vacation days in DVAC, so DVAC must be filled first (p_20A
    ''' copies its days there). The result is floored at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Try

            mTRABAJADORc = mTRABAJADOR
            Dim mPERIODOc As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOS_ = mCONCEPTOS

            If mCONCEPTOS_.Item("DVIG").Capturado Then
                mCONCEPTOS_.Item("DVIG").Total = mCONCEPTOS_.Item("DVIG").Cap1

            ElseIf gPARAMS02.PagoConfianza Then
                ' With PagoConfianza on, a worker type other than "SA" in a month-end period with
                ' at least 15 period days and more than 15 worked days is limited to 15. Example:
                ' 20 worked and 3 vacation days give 12.
                If mTRABAJADORc.TipoTrabajador.Trim <> "SA" And mPERIODOc.IsMesFin Then
                    If mPERIODOc.Dias >= 15 And mTRABAJADORc.DiasTrabajados > 15 Then
                        mCONCEPTOS_.Item("DVIG").Total = 15 - mCONCEPTOS_.Item("DVAC").Total

                    Else
                        mCONCEPTOS_.Item("DVIG").Total = mTRABAJADORc.DiasTrabajados - mCONCEPTOS_.Item("DVAC").Total

                    End If

                Else
                    mCONCEPTOS_.Item("DVIG").Total = mTRABAJADORc.DiasTrabajados - mCONCEPTOS_.Item("DVAC").Total

                End If

            Else
                mCONCEPTOS_.Item("DVIG").Total = mTRABAJADORc.DiasTrabajados - mCONCEPTOS_.Item("DVAC").Total

            End If

            If mCONCEPTOS_.Item("DVIG").Total < 0 Then mCONCEPTOS_.Item("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + mTRABAJADORc.Clave.Trim + "): " + ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Counts absence rows within the period's cut dates and takes that count off DVIG, so it must
    ''' run after DVIG is set. DVIG never goes below 0.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Try

            mTRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS_ = mCONCEPTOS
            Dim mPERIODOc As CLS_PERIODO = mPERIODO
            Dim mes As Integer = CInt(mPERIODOc.FechaCorteFinal.Month.ToString()) - 1
            Dim anterioryear As Integer = mPERIODOc.FechaCorteFinal.Year.ToString()

            If mes <= 0 Then
                mes = 12
                anterioryear = anterioryear - 1

            End If

            Dim dtDiasTrabajadorInicio As Date = "23/" + CStr(mes) + "/" + CStr(anterioryear)
            Dim dtDiasTrabajadorFinal As Date = "22/" + mPERIODOc.FechaCorteFinal.Month.ToString() + "/" + mPERIODOc.FechaCorteFinal.Year.ToString()
            Dim dtDiasAusentinmos As DataTable = mTRABAJADORc.GetAusentismos()
            Dim filasAusentismos As Integer
            Dim criterio As String
            Dim selRows() As DataRow

            If Not dtDiasAusentinmos Is Nothing Then
                ' Types F, I, O, P, R, S and PE are counted, both cut dates included. Example:
                ' DVIG 12 with 3 matching rows becomes 9.
                criterio = "(fecha_ausentismo>=#" & Format(mPERIODOc.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODOc.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                selRows = dtDiasAusentinmos.Select(criterio)
                filasAusentismos = selRows.Length
            End If

            mCONCEPTOS_.Item("DAUS").Total = 0
            mCONCEPTOS_.Item("DAUS").Total = filasAusentismos

            mCONCEPTOS_.Item("DVIG").Total -= mCONCEPTOS_.Item("DAUS").Total
            If mCONCEPTOS_.Item("DVIG").Total < 0 Then mCONCEPTOS_.Item("DVIG").Total = 0


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " + ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Rounds the net pay to whole units and books the difference as REDO in the deductions, so
    ''' PERC − DEDU still equals TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ = mCONCEPTOS
            mCONCEPTOS_.Item("TOTA").Total = mCONCEPTOS_.Item("PERC").Total - mCONCEPTOS_.Item("DEDU").Total
            ' Math.Round rounds ties to even. Example: 10000.40 − 1500.00 = 8500.40 gives TOTA
            ' 8500 and REDO 0.40, so DEDU becomes 1500.40. A net of 8500.60 gives 8501 and REDO
            ' −0.40, which lowers DEDU.
            Dim total_ = Math.Round(mCONCEPTOS_.Item("TOTA").Total, 0)
            Dim redondeo_ As Double = mCONCEPTOS_.Item("TOTA").Total - total_
            redondeo_ = Math.Round(redondeo_, 2)
            mCONCEPTOS_.Item("REDO").Total = redondeo_
            mCONCEPTOS_.Item("TOTA").Total = total_
            mCONCEPTOS_.Item("DEDU").Total += mCONCEPTOS_.Item("REDO").Total
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " + ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Delegates the exempt split of the indemnity concepts to
    ''' MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_. It runs after 32, 32A and 33 are priced.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the whole settlement in a fixed order: day counters, perceptions, perception totals,
    ''' balances and deductions, income tax, other deductions, provisions, and final totals. Each
    ''' step reads concepts left by earlier ones, so moving a step can change later results. The
    ''' methods shown here catch their own errors, so one failing step does not stop the rest.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            ' The day counters come first because the wage, vacation and tax steps below read the
            ' day concepts they fill.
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

            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Overtime runs after the base pay steps and before the other perceptions; its taxable
            ' parts start adding into PGR1 from here.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_20A must precede p_21_PRIMA_VACACIONAL_FIN_, since it can mark concept 21 as
            ' captured and give it the vacation days.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27B_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' The indemnity exemption runs only after 32, 32A and 33 have their totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            ' The savings fund payouts follow p_42_FondoAhorro because both read concept 42's
            ' Total. p_44 must precede p_44A, since it assigns EX44 and p_44A adds to it.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            '------------------------------------------------------------------------------------------
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '------------------------------------------------------------------------------------------
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' The settlement tax runs after the PGR1 total and after the balances and deductions
            ' pass.
            d_51_ISPT_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)


            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)


            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' The voucher deduction follows p_45_ValesDespensa_FIN, called earlier, because it
            ' copies 45's Total.
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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

            ' The provisions and the final PERC, DEDU and payment totals run last, once every
            ' perception and deduction is set.
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " + ex.Message)
        End Try
    End Sub

End Class
