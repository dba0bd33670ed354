' Computes payroll concepts 40 through 46 for one worker and one period by reading and writing
' items of a concept collection keyed by code strings, so the routines share data only through
' those items' Total, Exento and Gravado fields. Each routine first uses amounts captured on the
' item, through Capturado or a nonzero Cap1, Cap2 or Cap3, and otherwise derives the amount from
' other items' totals, worker fields and gPARAMS02 parameters. Several routines add into running
' totals such as PGR1, PERC, PSGR and EX44 with +=, so whatever those items already hold is
' carried into the result, and items read here such as 01, 05, DVIG or 54 must be filled first.
' Exceptions are caught and shown in a message box, and values written before the failure stay in
' place.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_FLAMENCO_CV
    Implements I_FORMULARIO


    ''' <summary>
    ''' Puntualidad premium (item 40): uses Cap1 when captured, otherwise a percentage of items
    ''' 01+02P+05+20 or a per-day rate, depending on worker type and the count returned by
    ''' fnGetFaltasPremioPuntualidadAsistencia. The whole amount is gravado and is added to PGR1 and
    ''' PERC.
    ''' </summary>
    Public Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured amount is taken verbatim from Cap1, and no worker-type or count test
                ' applies.
                If .Item("40").Capturado Then
                    .Item("40").Total = .Item("40").Cap1
                    .Item("PGR1").Total += .Item("40").Total
                    .Item("PERC").Total += .Item("40").Total
                    .Item("40").Exento = 0
                    .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
                Else
                    Dim UmaR As Double = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Types CA, CAA, CBC, CDA, CFA, CG, CH and CI get the percentage with no count
                    ' check; for example 01=3000, 02P=0, 05=500, 20=0 and PremioPuntualidadCp=0.1
                    ' give 350.
                    If mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CAA" Or mTRABAJADOR.TipoTrabajador.Trim = "CBC" Or mTRABAJADOR.TipoTrabajador.Trim = "CDA" Or mTRABAJADOR.TipoTrabajador.Trim = "CFA" Or mTRABAJADOR.TipoTrabajador.Trim = "CG" Or mTRABAJADOR.TipoTrabajador.Trim = "CH" Or mTRABAJADOR.TipoTrabajador.Trim = "CI" Then
                        .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioPuntualidadCp
                    ElseIf mTRABAJADOR.TipoTrabajador.Trim = "CB" Or mTRABAJADOR.TipoTrabajador.Trim = "CBB" Or mTRABAJADOR.TipoTrabajador.Trim = "CC" Or mTRABAJADOR.TipoTrabajador.Trim = "CD" Or mTRABAJADOR.TipoTrabajador.Trim = "CE" Or mTRABAJADOR.TipoTrabajador.Trim = "CF" Then
                        ' For types CB through CF the count must be 0 or 1; with 2 or more, Total
                        ' is not assigned here.
                        If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) < 2 Then
                            .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioPuntualidadCp
                        End If
                    End If

                    ' This is a separate If rather than an ElseIf, but SA and SB match neither
                    ' list above, so only one branch sets Total. These types need a count of
                    ' exactly 0 and are paid per day instead of by percentage.
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                        If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) = 0 Then
                            ' The trimmed position key must equal one of the two listed
                            ' positions, "0605" or "0626".
                            If mTRABAJADOR.ClavePuesto.Trim = "0605" Or mTRABAJADOR.ClavePuesto.Trim = "0626" Then
                                ' Per-day rate of 11 times the days in DVIG+DIAS+DPXP; for example
                                ' 15 days give 165.
                                .Item("40").Total = 11 * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPXP").Total)
                            Else
                                ' With 15 days this gives 124.99995, and no rounding is applied
                                ' here.
                                .Item("40").Total = (8.33333) * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPXP").Total)
                            End If
                        End If
                    End If

                    ' When no branch assigned Total, for example for another worker type or a
                    ' count too high, the value Total already held is what gets added to PGR1 and
                    ' PERC.
                    .Item("PGR1").Total += .Item("40").Total
                    .Item("PERC").Total += .Item("40").Total
                    ' The premium is fully gravado, so Gravado equals Total.
                    .Item("40").Exento = 0
                    .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
                End If
            End With
        Catch ex As Exception
            ' The calculation is not stopped; items updated before the error keep their new
            ' values.
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Asistencia premium (item 41): same structure as item 40, but it also accepts Cap2 or Cap3
    ''' amounts and uses separate factors for the SA/SB group.
    ''' </summary>
    Public Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 wins when it is nonzero or the item is captured; only when Cap1 is zero and
                ' the item is not captured are Cap2 and then Cap3 tried.
                If (.Item("41").Cap1 = 0) = False Or .Item("41").Capturado Then
                    .Item("41").Total = .Item("41").Cap1
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0.0
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                ElseIf (.Item("41").Cap2 <> 0) Then
                    .Item("41").Total = .Item("41").Cap2
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0.0
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                ElseIf (.Item("41").Cap3 <> 0) Then
                    .Item("41").Total = .Item("41").Cap3
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0.0
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                Else
                    Dim UmaR As Double = IIf(.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Same worker-type groups and base items as item 40, but scaled by
                    ' PremioAsistenciaCp.
                    If mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CAA" Or mTRABAJADOR.TipoTrabajador.Trim = "CBC" Or mTRABAJADOR.TipoTrabajador.Trim = "CDA" Or mTRABAJADOR.TipoTrabajador.Trim = "CFA" Or mTRABAJADOR.TipoTrabajador.Trim = "CG" Or mTRABAJADOR.TipoTrabajador.Trim = "CH" Or mTRABAJADOR.TipoTrabajador.Trim = "CI" Then
                        .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioAsistenciaCp
                    ElseIf mTRABAJADOR.TipoTrabajador.Trim = "CB" Or mTRABAJADOR.TipoTrabajador.Trim = "CBB" Or mTRABAJADOR.TipoTrabajador.Trim = "CC" Or mTRABAJADOR.TipoTrabajador.Trim = "CD" Or mTRABAJADOR.TipoTrabajador.Trim = "CE" Or mTRABAJADOR.TipoTrabajador.Trim = "CF" Then
                        ' As in item 40, a count of 0 or 1 is required for this group.
                        If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) < 2 Then
                            .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioAsistenciaCp
                        End If
                    End If

                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                        If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) = 0 Then
                            ' Unlike item 40, SA and SB use the same percentage base as the other
                            ' groups, scaled by PremioAsistenciaSp.
                            .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioAsistenciaSp
                        End If
                    End If
                    ' If no branch set Total, its previous value is accumulated into PGR1 and
                    ' PERC.
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0.0
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings-fund contribution (item 42): computes the amount, caps it, and splits it into an
    ''' exempt part limited by a monthly allowance. It then copies the amount to items 54A and 54,
    ''' stores the exempt part in EX42 and adds the non-exempt part to PSGR.
    ''' </summary>
    Public Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES
                            ' Inside the innermost With, a bare .Item refers to mANUALES, which is
                            ' why the mCONCEPTOS items are named explicitly.
                            Dim SalarioMinimoDf As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim UmaR As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim ExcentoFA As Double
                            ' The base times 30*10*0.13, that is the base times 39; a base of 100
                            ' gives 3900.
                            Dim gExencion As Double = SalarioMinimoDf * 30 * 10 * 0.13
                            Dim ExcentoDgf1 As Double = gExencion
                            ' Half of the limit caps the computed contribution; with a base of 100
                            ' the cap is 1950.
                            ExcentoDgf1 = ExcentoDgf1 / 2

                            ' The exempt allowance is UmaR times 39, reduced by the month's
                            ' accumulated EX42 from mANUALES and floored at zero; UmaR 100 with
                            ' 3000 accumulated leaves 900.
                            ExcentoFA = UmaR * 30 * 10 * 0.13
                            ExcentoFA = ExcentoFA - .Item("EX42").AcumuladoMensual
                            ExcentoFA = IIf(ExcentoFA <= 0, 0, ExcentoFA)

                            Dim DiasTrabajador = mPERIODO.Dias
                            Dim mFondoAhorro As Double
                            Dim mFondoAhorroVacA As Double
                            Dim mFondoAhorroHxtraA As Double
                            Dim FactorFondoAhorro As Double

                            ' Days for the period are the sum of items DVIG, DIAS and DPXP.
                            Dim DiasTrabajoMes As Double = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DIAS").Total + mCONCEPTOS("DPXP").Total

                            ' A captured Cap1 is used as is and is not limited by the ExcentoDgf1
                            ' cap; only the exempt split applies.
                            If mCONCEPTOS.Item("42").Capturado Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                mFondoAhorro = mCONCEPTOS.Item("42").Total
                                If mFondoAhorro > ExcentoFA Then
                                    mCONCEPTOS.Item("42").Exento = ExcentoFA
                                Else
                                    mCONCEPTOS.Item("42").Exento = mFondoAhorro
                                End If
                            Else
                                ' SA and SB use FondoAhorroSp; every other worker type uses
                                ' FondoAhorroCp.
                                If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                                    FactorFondoAhorro = gPARAMS02.FondoAhorroSp
                                Else
                                    FactorFondoAhorro = gPARAMS02.FondoAhorroCp
                                End If

                                ' Example: SueldoDiario 400, 15 days and a factor of 0.13 give
                                ' 780.
                                mFondoAhorro = mTRABAJADOR.SueldoDiario * DiasTrabajoMes * FactorFondoAhorro
                                ' The test also holds for zero, so this part is always computed;
                                ' item 05 = 1000 adds 130, giving 910.
                                If mCONCEPTOS("05").Total >= 0 Then
                                    mFondoAhorroVacA = mCONCEPTOS("05").Total * FactorFondoAhorro
                                End If
                                ' Item 14 adds its total times the same factor when it is nonzero.
                                If mCONCEPTOS("14").Total <> 0 Then
                                    mFondoAhorroHxtraA = mCONCEPTOS("14").Total * FactorFondoAhorro
                                End If

                                mFondoAhorro += mFondoAhorroVacA
                                mFondoAhorro += mFondoAhorroHxtraA

                                ' 910 is below the 1950 cap from the example, so it stays 910.
                                If mFondoAhorro > ExcentoDgf1 Then
                                    mFondoAhorro = ExcentoDgf1
                                End If


                                ' Exento is the smaller of the amount and the allowance: 910
                                ' against 900 gives 900.
                                If mFondoAhorro > ExcentoFA Then
                                    mCONCEPTOS.Item("42").Exento = ExcentoFA
                                Else
                                    mCONCEPTOS.Item("42").Exento = mFondoAhorro
                                End If
                            End If
                            ' Items 42, 54A and 54 all receive the same amount, which p_43 and
                            ' p_43A later read from 54.
                            mCONCEPTOS.Item("42").Total = mFondoAhorro
                            mCONCEPTOS.Item("54A").Total = mFondoAhorro
                            mCONCEPTOS.Item("54").Total = mFondoAhorro
                            mCONCEPTOS.Item("EX42").Total = mCONCEPTOS.Item("42").Exento
                            ' Only the non-exempt part goes to PSGR; in the example 910 - 900 =
                            ' 10.
                            mCONCEPTOS.Item("PSGR").Total += (mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("EX42").Total)
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings-fund interest (item 42A): always fully exempt, and the exempt amount is copied to
    ''' EX42A.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("42A")
                ' When the item is not captured, Total keeps whatever value it already holds.
                If .Capturado Then
                    .Total = .Cap1
                End If
                .Exento = .Total
                .Gravado = 0
                mCONCEPTOS.Item("EX42A").Total = .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Worker savings-fund return (item 44): takes the first nonzero captured amount, or else the
    ''' balance of item 54 from mSALDOS, and marks it fully exempt in EX44.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                ' When captured, Cap1, Cap2 and Cap3 are tried in order, and all zeros give a
                ' Total of 0.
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
                    ' With no balance entry for 54, Total is left unchanged.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                    End If
                End If
                ' Exento equals Total, so Gravado is always 0.
                .Exento = .Total
                .Gravado = .Total - .Exento
                mCONCEPTOS.Item("EX44").Total = .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Company savings-fund return (item 44A): same rules as item 44 but reads balance 54A.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                Else
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                    End If
                End If
                .Exento = .Total
                .Gravado = .Total - .Exento
                ' This adds to EX44 instead of assigning it, so p_44 has to run first; otherwise
                ' p_44's assignment would discard this amount.
                mCONCEPTOS.Item("EX44").Total += .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Worker savings-fund settlement (item 43): only sets Total, with no exempt or gravado split.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43")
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
                    ' The annual accumulation of item 54 minus half of item 71's total; for
                    ' example 12000 - 2000/2 = 11000.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Company settlement (item 43A): the same rules and formula as item 43, applied to item 43A.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43A")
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
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Food-voucher concept (item 45): paid only on the month-end period unless captured, capped at
    ''' 500, and split into an exempt part limited by a monthly allowance. The exempt part is
    ''' mirrored into items 49 and EX49, and the rest goes to PSGR.
    ''' </summary>
    Public Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mCONCEPTOSANUALES
                            ' Days include this period's DVIG+DIAS+DPXP plus the month's
                            ' accumulated values of the same items, so the month-end payment
                            ' covers the whole month; for example 10 + 5 gives 15.
                            Dim DiasTrabajoMes As Double = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DIAS").Total + mCONCEPTOS("DPXP").Total
                            DiasTrabajoMes += mCONCEPTOSANUALES("DVIG").AcumuladoMensual + mCONCEPTOSANUALES("DIAS").AcumuladoMensual + mCONCEPTOSANUALES("DPXP").AcumuladoMensual
                            Dim SalarioMinimoDf As Double = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim UmaR As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' This value only initialises PERCEP27, which is then replaced by 500.
                            Dim gExencion As Double = gPARAMS02.SalarioMinimoDf * 30
                            gExencion = Redondea(gExencion)
                            ' The allowance is UmaR times 30, reduced by the month's accumulated
                            ' EX49 and floored at zero before rounding.
                            Dim ExcentoVal As Double = UmaR * 30
                            ExcentoVal = ExcentoVal - mCONCEPTOSANUALES.Item("EX49").AcumuladoMensual
                            ExcentoVal = IIf(ExcentoVal <= 0, 0, ExcentoVal)
                            ExcentoVal = Redondea(ExcentoVal)
                            Dim PERCEP27 As Double = gExencion

                            ' Both categories end with a cap of 500.
                            If mTRABAJADOR.CategoriaFactor = "C" Then
                                PERCEP27 = 500
                            Else
                                PERCEP27 = 500
                            End If

                            Dim mSalVales As Double
                            Dim FactorSalVales As Double
                            Dim PERCEP28 As Double
                            If mCONCEPTOS.Item("45").Capturado Then
                                mSalVales = mCONCEPTOS.Item("45").Cap1
                                mCONCEPTOS.Item("45").Total = mSalVales
                                PERCEP28 = mSalVales

                            Else
                                ' Outside the month-end period, or for a category other than S or
                                ' C, mSalVales stays 0 and nothing is written below.
                                If mTRABAJADOR.CategoriaFactor = "S" And mPERIODO.IsMesFin Then
                                    mSalVales = gPARAMS02.ValesDespensaSc / 30 * DiasTrabajoMes
                                ElseIf mTRABAJADOR.CategoriaFactor = "C" And mPERIODO.IsMesFin Then
                                    FactorSalVales = gPARAMS02.ValesDespensaCp
                                    mSalVales = mTRABAJADOR.SueldoDiario * DiasTrabajoMes * FactorSalVales
                                End If

                                ' Example: category S with ValesDespensaSc 900 and 15 days gives
                                ' 900/30*15 = 450, below the 500 cap.
                                mSalVales = Redondea(mSalVales)
                                ' With 30 days the same example gives 900, which is cut to 500.
                                If mSalVales > PERCEP27 Then
                                    mSalVales = PERCEP27
                                End If

                                ' The exempt part is the smaller of the amount and the allowance;
                                ' with UmaR 100 and nothing accumulated, the allowance is 3000, so
                                ' 450 is fully exempt.
                                If mSalVales > ExcentoVal Then
                                    PERCEP28 = ExcentoVal
                                Else
                                    PERCEP28 = mSalVales
                                End If
                            End If

                            ' A captured Cap1 of zero or less still set item 45's Total above, but
                            ' the exempt split, items 49/EX49 and PSGR are skipped.
                            If mSalVales > 0 Then
                                mCONCEPTOS.Item("45").Total = mSalVales
                                mCONCEPTOS.Item("45").Exento = PERCEP28

                                mCONCEPTOS.Item("49").Total = PERCEP28
                                mCONCEPTOS.Item("49").Exento = PERCEP28

                                mCONCEPTOS.Item("EX49").Total = PERCEP28
                                ' Only the amount above the exempt part reaches PSGR; in the
                                ' examples above that is 0.
                                mCONCEPTOS.Item("PSGR").Total += (mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("45").Exento)
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Voucher complement (item 45A): works only on captured amounts, and its exemption is
    ''' SalarioMinimoDf times 30.
    ''' </summary>
    Public Function p_45A_COMPLEMENTO_VALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim SalarioMinimoDf As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Without a capture, no field of item 45A is changed.
                    If .Item("45A").Capturado Then
                        Dim gExencion As Double
                        Dim mSalVales = .Item("45A").Cap1
                        .Item("45A").Total = mSalVales
                        ' The exemption always uses gPARAMS02.SalarioMinimoDf, not the local value
                        ' chosen through AplicaUma.
                        gExencion = gPARAMS02.SalarioMinimoDf * 30
                        ' Example: a minimum of 200 gives an exemption of 6000, so Cap1 7000
                        ' yields Exento 6000 and Gravado 1000, and PSGR grows by 1000.
                        If mSalVales > gExencion Then
                            .Item("45A").Exento = gExencion
                            .Item("45A").Gravado = .Item("45A").Total - gExencion
                            .Item("PSGR").Total += (.Item("45A").Total - gExencion)
                        Else
                            .Item("45A").Exento = mSalVales
                            .Item("45A").Gravado = 0
                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Incapacity subsidy (item 46): derives the amount from Cap1, Cap2 or Cap3 and makes it fully
    ''' gravado or fully exempt according to gPARAMS02.Subsidio_Incap; it is not added to PGR1 or
    ''' PERC here.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' With Subsidio_Incap set to Ninguna, item 46 is left untouched.
                    If gPARAMS02.Subsidio_Incap <> eIncapacidadType.Ninguna Then
                        If mCONCEPTOS.Item("46").Cap1 <> 0 Then
                            ' Cap1 counts days paid at 40% of SueldoDiario, so 500 * 0.4 * 3 gives
                            ' 600; Cap2 counts days at the full daily wage, and Cap3 is a direct
                            ' amount. With all three zero, Total keeps its previous value.
                            mCONCEPTOS.Item("46").Total = .SueldoDiario * 0.4 * mCONCEPTOS.Item("46").Cap1
                        ElseIf mCONCEPTOS.Item("46").Cap2 <> 0 Then
                            mCONCEPTOS.Item("46").Total = .SueldoDiario * mCONCEPTOS.Item("46").Cap2
                        ElseIf mCONCEPTOS.Item("46").Cap3 <> 0 Then
                            mCONCEPTOS.Item("46").Total = mCONCEPTOS.Item("46").Cap3
                        End If

                        ' Patron makes the whole amount gravado.
                        If gPARAMS02.Subsidio_Incap = eIncapacidadType.Patron Then
                            mCONCEPTOS.Item("46").Exento = 0
                            mCONCEPTOS.Item("46").Gravado = mCONCEPTOS.Item("46").Total
                        End If

                        ' IMSS makes the whole amount exempt; any other setting leaves Exento and
                        ' Gravado as they were.
                        If gPARAMS02.Subsidio_Incap = eIncapacidadType.IMSS Then
                            mCONCEPTOS.Item("46").Exento = mCONCEPTOS.Item("46").Total
                            mCONCEPTOS.Item("46").Gravado = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function



End Class
