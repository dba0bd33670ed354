' Computes payroll concepts for attendance and productivity premiums, savings-fund contributions,
' and savings-fund returns and liquidations. Every method reads and writes entries of the shared
' concept collection, keyed by code. A captured value wins, either Cap1 or the first non-zero of
' Cap1 to Cap3; otherwise a formula uses the worker, the global parameters in gPARAMS02 and
' day-count concepts such as DNOM, DVIG and DAUS. Several methods add into the running
' accumulators PGR1, PSGR and EX44, and some write to other concepts (41C sets 40B; 44Z consumes
' and zeroes 44, 44A and 28), so call order and repeated calls matter. Any exception is shown in a
' MessageBox and swallowed, which can leave the collection partly updated.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.DATOS
Imports LORVAVEX.ESPIRIT.FORMULAS.HELPER
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_COL : Implements I_FORMULARIO

    ''' <summary>
    ''' Attendance premium, concept 41. No value is ever returned, so callers get Nothing; the
    ''' result lives in the concept's Total, Exento and Gravado.
    ''' </summary>
    Public Function p_41_PremioAsistencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                             , mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' AplicaUma = "SI" picks the daily UMA as the daily base; any other value picks the
            ' minimum wage.
            Dim BaseUMA As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim UMADiario As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Dias As Double = mCONCEPTOS("DNOM").Total
            ' This is the cap applied to computed premiums: the daily base times the payroll days.
            ' For example, 100 × 15 DNOM days gives 1500.
            Dim BaseGravada = BaseUMA * Dias
            Dim BaseExenta = 0.0
            Dim PTU = 0.0
            Dim Concepto As CLS_CONCEPTO

            With mTRABAJADOR
                Concepto = mCONCEPTOS("41")
                With Concepto
                    ' Captured values are taken as they are and skip the cap below. Cap1 has
                    ' priority, then Cap2, then Cap3; if all are zero, the Total is 0.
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
                        ' Only categories "C" and "S" get a formula. For any other category, Total
                        ' keeps whatever value it held before this call.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            ' For each category, exactly one of the percentage or the fixed amount
                            ' must be non-zero. If both are set or both are zero, neither branch
                            ' runs and Total is left untouched.
                            If gPARAMS02.PremioAsistenciaCp > 0 And gPARAMS02.PremioAsistenciaCc = 0 Then
                                ' Percentage form: daily salary × percentage × DVIG days. For
                                ' example, 400 × 0.1 × 15 = 600.
                                .Total = mTRABAJADOR.SueldoDiario * gPARAMS02.PremioAsistenciaCp * mCONCEPTOS("DVIG").Total
                            End If
                            If gPARAMS02.PremioAsistenciaCp = 0 And gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        End If
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            If gPARAMS02.PremioAsistenciaSp > 0 And gPARAMS02.PremioAsistenciaSc = 0 Then
                                .Total = mTRABAJADOR.SueldoDiario * gPARAMS02.PremioAsistenciaSp * mCONCEPTOS("DVIG").Total
                            End If
                            If gPARAMS02.PremioAsistenciaSp = 0 And gPARAMS02.PremioAsistenciaSc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaSc
                            End If
                        End If
                        ' Clamps the formula result to BaseGravada. Continuing the examples above,
                        ' 600 stays 600, but 1800 against a cap of 1500 becomes 1500.
                        If .Total >= BaseGravada Then .Total = BaseGravada
                    End If
                    ' The whole premium is taxable; nothing is exempt.
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Manual-only concept 41A. When it is not captured, Total keeps its prior value and Gravado
    ''' mirrors it. Nothing is added to PGR1.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                             , mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Estrictamente manual
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    .Item("41A").Total = .Item("41A").Cap1
                End If
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 41B. A capture wins; otherwise one company/branch pair takes the amount captured on
    ''' 40B.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                             , mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                    .Item("41B").Total = .Item("40B").Cap1 'captura del concepto sustituto
                End If
                ' Adds rather than assigns, so each call adds the current Total to PGR1 again.
                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 41C. Its amount is also copied into 40B, including 40B's taxable split, in both
    ''' branches.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                             , mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Here Cap1 is a multiplier of the daily salary, not an amount. For example, Cap1
                ' = 2 with a salary of 300 gives 600.
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And ((mTRABAJADOR.TipoTrabajador.Trim = "SNA") Or (mTRABAJADOR.TipoTrabajador.Trim = "SPA")) And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                    ' The eligible group earns one daily salary.
                    .Item("41C").Total = mTRABAJADOR.SueldoDiario
                    ' The premium is lost when DAUS differs from DIASO or any DIASR is recorded.
                    ' For example, DAUS 1 and DIASO 1 with DIASR 0 keeps the salary; DAUS 2 and
                    ' DIASO 1 zeroes it.
                    If .Item("DAUS").Total - .Item("DIASO").Total <> 0 Or .Item("DIASR").Total <> 0 Then
                        .Item("41C").Total = 0
                    End If
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                ' When neither branch applies, the prior Total is still added to PGR1 and split,
                ' and 40B is not touched.
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Manual-only concept 41D. Its Total, captured or prior, is added to PGR1 and is fully
    ''' taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                             , mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Estrictamente manual
        Try
            With mCONCEPTOS
                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Manual-only concept 41E, handled the same way as 41D: added to PGR1 and fully taxable.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                             , mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Estrictamente manual
        Try
            With mCONCEPTOS
                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings-fund contribution, concept 42. MOD_CALCULO "F" drops vacation days and, unless the
    ''' concept is flagged IsFiniquito, zeroes and un-captures the concept. The locals ending in
    ''' Salario refer to the same objects as the parameters, so writes through either name are
    ''' shared.
    ''' </summary>
    Public Function p_42_FondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, MOD_CALCULO As String)
        Dim mPeriodoSalario As CLS_PERIODO
        Dim mtrabajadorSalario As CLS_TRABAJADORc
        Dim mconceptosSalario As CLS_COLLECTION_CONCEPTOS
        Dim manualesSalario As CLS_COLLECTION_CONCEPTOS
        Dim BASE_SUELDO, BASE_GRAVADA, BASE_EXENTA, BASE_IMSS, BASE_UMA As Double
        Dim Diastmp As Double
        Dim WithBonos As Double
        Dim DiasChecador As Double
        Dim DiasReales As Double

        Try
            mPeriodoSalario = mPERIODO
            mtrabajadorSalario = mTRABAJADOR
            mconceptosSalario = mCONCEPTOS
            manualesSalario = mANUALES
            'Distinto topico por periodo y categoria por trabajador
            BASE_UMA = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim BaseUMADiario As Double
            ' The exemption base uses the Exento_UMA flag, while the taxable base above uses
            ' AplicaUma, so the two can differ.
            BaseUMADiario = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Diastmp = mconceptosSalario("DVAC").Total
            If MOD_CALCULO = "F" Then
                Diastmp = 0
            End If
            ' Monthly ceiling: base × 30 × 10 × 0.13. For example, 100 gives 3900.
            BASE_GRAVADA = BASE_UMA * 30 * 10 * 0.13
            ' Prorates the monthly ceiling to a daily amount times the counted days. For example,
            ' 3900 / 30 = 130; with DNOM 15 and the other day concepts 0, that gives 1950.
            BASE_GRAVADA = (BASE_GRAVADA / 30) * (mconceptosSalario("DNOM").Total + Diastmp + mconceptosSalario("SEPD").Total + mconceptosSalario("DPEND").Total + mconceptosSalario("DIASO").Total)
            BASE_EXENTA = BaseUMADiario * 30 * 10 * 0.13
            ' Deducts the EX42 exemption already accumulated this month, floored at zero. For
            ' example, 3900 − 3000 = 900, while 3900 − 4000 becomes 0.
            BASE_EXENTA = BASE_EXENTA - manualesSalario("EX42").AcumuladoMensual
            BASE_EXENTA = IIf(BASE_EXENTA <= 0, 0, BASE_EXENTA)
            'DIAS IMSS 
            Dim PorcentajeFondoDeAhorro As Double
            Dim DIAS_IMSS As Double
            Dim TIENE_DEVOL_FA As Boolean
            Dim r_ConceptoDevFondAho() As DataRow
            Dim Concepto As CLS_CONCEPTO
            Dim Dias = mPERIODO.Dias

            ' Captured path: Cap1 is the amount, and all of it is treated as exempt.
            If mCONCEPTOS("42").Capturado Then

                If (mCONCEPTOS("42").Cap1 <> 0) Then
                    mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                    WithBonos = mCONCEPTOS("42").Total
                Else
                    WithBonos = 0
                    mCONCEPTOS("42").Total = WithBonos
                End If


                ' In finiquito mode, a concept not flagged IsFiniquito is cleared, including its
                ' capture flag.
                If (MOD_CALCULO = "F") And (mCONCEPTOS("42").IsFiniquito = False) Then
                    WithBonos = 0
                    mCONCEPTOS("42").Cap1 = WithBonos
                    mCONCEPTOS("42").Cap2 = WithBonos
                    mCONCEPTOS("42").Cap3 = WithBonos
                    mCONCEPTOS("42").Total = WithBonos
                    mCONCEPTOS("42").Capturado = False

                End If
                mCONCEPTOS("42").Exento = WithBonos

                mCONCEPTOS("EX42").Total = mCONCEPTOS("42").Exento

                ' Adds only the taxable part, Total − EX42, to PSGR. The same accumulation runs
                ' again after the If block.
                mCONCEPTOS("PSGR").Total += (mCONCEPTOS("42").Total - mCONCEPTOS("EX42").Total)
            Else
                ' Each list in gPARAMS02 must wrap every key in commas for a match. On a match,
                ' the method jumps past all remaining assignments, leaving concept 42, EX42 and
                ' PSGR as they were.
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                    GoTo Salgo
                ElseIf InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                    GoTo Salgo
                Else

                    DIAS_IMSS = mCONCEPTOS("DVIG").Total + Diastmp + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                    DiasChecador = Diastmp + mconceptosSalario("DIASC").Total + mconceptosSalario("DPEND").Total + mconceptosSalario("SEPD").Total
                    DiasReales = mconceptosSalario("DAUS").Total - mconceptosSalario("DIASO").Total

                    ' Replaces the value computed just above: DVIG plus time-clock days minus
                    ' (DAUS − DIASO). For example, 15 + 2 − (3 − 1) = 15. The result is floored at
                    ' zero.
                    DIAS_IMSS = mCONCEPTOS("DVIG").Total + DiasChecador - DiasReales

                    If DIAS_IMSS <= 0 Then
                        DIAS_IMSS = 0
                    End If

                    'Establece el procentaje
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        ' A worker type whose first letter is "S" uses the Sp rate; any other type
                        ' uses the Cp rate.
                        PorcentajeFondoDeAhorro = gPARAMS02.FondoAhorroSp
                    Else
                        PorcentajeFondoDeAhorro = gPARAMS02.FondoAhorroCp
                    End If

                    ' Contribution = daily salary × days × rate. For example, 300 × 15 × 0.1 =
                    ' 450.
                    WithBonos = mTRABAJADOR.SueldoDiario * DIAS_IMSS * PorcentajeFondoDeAhorro
                    'Tope % Menor y Exento el 100% del UMA
                    mconceptosSalario("42").Cap1 = DIAS_IMSS
                    mconceptosSalario("42").Total = WithBonos

                    If (MOD_CALCULO = "F") And (mCONCEPTOS("42").IsFiniquito = False) Then
                        WithBonos = 0
                        mCONCEPTOS("42").Cap1 = WithBonos
                        mCONCEPTOS("42").Cap2 = WithBonos
                        mCONCEPTOS("42").Cap3 = WithBonos
                        mCONCEPTOS("42").Total = WithBonos
                        mCONCEPTOS("42").Capturado = False

                    End If

                    ' Caps the contribution at the prorated ceiling. Only the capped value reaches
                    ' Total, through the assignment after the If block.
                    If WithBonos > BASE_GRAVADA Then
                        WithBonos = BASE_GRAVADA
                    End If

                    ' Exento is the smaller of the contribution and the remaining monthly
                    ' exemption. For example, 450 against 900 gives 450 exempt; against 300 it
                    ' gives 300 exempt and 150 taxable.
                    If WithBonos > BASE_EXENTA Then
                        mconceptosSalario("42").Exento = BASE_EXENTA
                    Else
                        mconceptosSalario("42").Exento = WithBonos
                    End If
                End If

            End If

            ' Runs for both branches. In the captured path it rewrites the same values, and PSGR
            ' again receives Total − EX42.
            mconceptosSalario("42").Total = WithBonos
            mconceptosSalario("EX42").Total = mconceptosSalario("42").Exento

            mconceptosSalario("PSGR").Total += (mconceptosSalario("42").Total - mconceptosSalario("EX42").Total)
            'CALCULOS PARA EL TIPO DE NOMINA DE FINIQUITO
            If mPeriodoSalario.TipoNomina = 6 Then
                ' Payroll type 6 zeroes the concept after PSGR has already been incremented, so
                ' PSGR keeps that amount.
                mconceptosSalario("42").Total = 0
                mconceptosSalario("EX42").Total = 0
                mconceptosSalario("42").Exento = 0
                mconceptosSalario("42").Gravado = 0
            End If


            ' For company "001", workers flagged COMP_EJECUTIVA have concept 42 netted out of a
            ' positive concept 13.
            If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                ' Single quotes are doubled so the key is a valid literal in the DataTable.Select
                ' filter.
                r_ConceptoDevFondAho = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                TIENE_DEVOL_FA = False
                ' Only the first matching row is read, and a DBNull flag counts as False.
                If r_ConceptoDevFondAho.Length > 0 Then TIENE_DEVOL_FA = IIf(IsDBNull(r_ConceptoDevFondAho(0)("COMP_EJECUTIVA")) = False, r_ConceptoDevFondAho(0)("COMP_EJECUTIVA"), False)

                If TIENE_DEVOL_FA = True AndAlso mCONCEPTOS("13").Total > 0 Then

                    With mCONCEPTOS("13")
                        ' Subtracts the final 42 Total, which is 0 for payroll type 6, and makes
                        ' concept 13 fully taxable.
                        .Total -= mCONCEPTOS("42").Total
                        .Exento = 0
                        .Gravado = .Total - .Exento
                    End With

                End If
            End If

        Catch e As Exception
            ' The message reports the exception and the method returns normally, so any
            ' assignments made before the failure remain.
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & e.Message)
        End Try

' Target of the excluded department and position jumps; nothing after the jump point is applied.
Salgo:
    End Function
    ''' <summary>
    ''' Manual-only concept 42A. Whatever its Total, Exento and Gravado are both set to 0.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                             , mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Estrictamente manual
        Try
            With mCONCEPTOS("42A")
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
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Manual-only concept 43, added to PGR1. p_43_LiquidacionFondoAhorroTrabajador below also
    ''' writes concept 43's Total.
    ''' </summary>
    Public Function p_43_ValesGasolina_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                             )
        'Estrictamente manual
        Try
            With mCONCEPTOS
                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worker-side fund return, concept 44. Without a capture, it takes the whole balance of saldo
    ''' 54 as exempt. With a capture, Exento and Gravado are not updated here.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                             , mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Estrictamente manual
        Try
            With mCONCEPTOS("44")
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
                    ' When saldo 54 is absent, Total keeps its prior value and EX44 is not
                    ' touched.
                    If mSALDOS("54") Is Nothing Then
                        'SIN ACUMULADO ANUAL
                    Else
                        .Total = mSALDOS("54").Saldo
                        .Exento = .Total
                        .Gravado = 0
                        ' Accumulates into EX44, which p_44A also adds to, so EX44 holds the sum
                        ' of both returns.
                        mCONCEPTOS("EX44").Total += .Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Company-side fund return, concept 44A. It mirrors p_44 but reads saldo 54A and adds into the
    ''' same EX44.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                             , mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Estrictamente manual
        Try
            With mCONCEPTOS("44A")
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
                    If mSALDOS("54A") Is Nothing Then
                        'SIN ACUMULADO ANUAL
                    Else
                        .Total = mSALDOS("54A").Saldo
                        .Exento = .Total
                        .Gravado = 0
                        mCONCEPTOS("EX44").Total += .Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Liquidation amount for concept 43. Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                             , mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Estrictamente manual
        Try
            With mCONCEPTOS("43")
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
                    ' Division binds before subtraction, so only half of concept 71 is deducted.
                    ' For example, 1000 − 200 / 2 = 900.
                    .Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                             , mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Estrictamente manual
        Try
            With mCONCEPTOS("43A")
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
                    ' This is the same formula as concept 43, based on concept 54A.
                    .Total = mCONCEPTOS("54A").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Combines the fund returns into concept 44Z, so it must run after 44, 44A and 28 are
    ''' computed.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' If it is captured but all three captures are zero, Total keeps its prior value.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' Sums the worker return, the company return and concept 28.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total 'Reporte Recibo FAH
                End If
                ' The sources are zeroed in both branches, so their amounts appear only under 44Z.
                ' EX44 is not cleared.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                ' The combined amount is reported with zero exempt and zero taxable parts.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function


End Class
