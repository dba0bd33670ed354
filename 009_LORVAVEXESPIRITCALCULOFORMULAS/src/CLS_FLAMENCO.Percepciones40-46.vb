' Computes a worker's per-period payroll concepts for punctuality and attendance bonuses, savings
' fund contributions, interest, returns and liquidations, grocery vouchers and their complement,
' and the disability subsidy. Each concept is an entry in a string-keyed concept collection. A
' routine first checks the captured values (Capturado, Cap1 to Cap3); if they don't apply, it
' derives the amount from other concepts' totals, the worker type or category, absence counts and
' global parameters in gPARAMS02. It then writes Total, Exento and Gravado and adds to the shared
' running totals PGR1, PERC or PSGR. Because routines read totals that other routines write, the
' caller must run the source concepts first: 01, 02P, 05, 14 and 20 before these bonuses and fund
' amounts, and p_44 before p_44A. Each routine catches its own exceptions and shows them in a
' message box, so anything it wrote before the failure stays in the collection.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_FORMULAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Math
Imports System.Windows.Forms
Imports ConsoftCore.v5._2._5._2
Imports LORVAVEX.ESPIRIT.CALCULO.DATA


Partial Public Class CLS_FLAMENCO : Implements I_FORMULARIO

    ''' <summary>
    ''' Punctuality bonus, concept 40. A captured amount is used as is. Otherwise the amount depends
    ''' on the worker-type group. The result is added to PGR1 and PERC and treated as fully taxable.
    ''' If the worker type matches no group, or the absence test fails, Total is not assigned here,
    ''' so whatever it already holds is what gets added.
    ''' </summary>
    Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' On the captured path Cap1 becomes the whole amount, with nothing exempt. The
                ' early exit skips the shared accumulation at the end, which is why this branch
                ' adds to PGR1 and PERC itself.
                If .Item("40").Capturado Then
                    .Item("40").Total = .Item("40").Cap1
                    .Item("PGR1").Total += .Item("40").Total
                    .Item("PERC").Total += .Item("40").Total
                    .Item("40").Exento = 0
                    .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
                    Exit Function
                End If
                Dim Uma As Double = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' This group is paid without any absence check. The base is the sum of the totals
                ' of 01, 02P, 05 and 20, times PremioPuntualidadCp. For example, a base of 3000
                ' with a parameter of 0.1 gives 300.
                If mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CAA" Or
                   mTRABAJADOR.TipoTrabajador.Trim = "CBC" Or
                   mTRABAJADOR.TipoTrabajador.Trim = "CDA" Or mTRABAJADOR.TipoTrabajador.Trim = "CFA" Or
                   mTRABAJADOR.TipoTrabajador.Trim = "CG" Or
                   mTRABAJADOR.TipoTrabajador.Trim = "CH" Or mTRABAJADOR.TipoTrabajador.Trim = "CI" Then
                    .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioPuntualidadCp
                    'Autotransportes
                ElseIf mTRABAJADOR.TipoTrabajador.Trim = "CB" Or mTRABAJADOR.TipoTrabajador.Trim = "CBB" Or
                    mTRABAJADOR.TipoTrabajador.Trim = "CC" Or
                    mTRABAJADOR.TipoTrabajador.Trim = "CD" Or mTRABAJADOR.TipoTrabajador.Trim = "CE" Or
                    mTRABAJADOR.TipoTrabajador.Trim = "CF" Then
                    ' This group is paid only with fewer than 2 absences between the period's
                    ' cut-off dates. With 2 or more, Total is left untouched.
                    If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) < 2 Then
                        .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioPuntualidadCp
                    End If
                End If

                ' This test runs independently of the groups above and needs zero absences. The
                ' amount here is a per-day rate times the days in DVIG, DIAS and DPXP, not a share
                ' of pay.
                If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                    If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) = 0 Then
                        ' InStr returns the 1-based position of the trimmed position code in the
                        ' list text. Under Option Strict Off a nonzero position counts as True, so
                        ' codes 0605 and 0626 take the higher rate.
                        If InStr("0605,0626", mTRABAJADOR.ClavePuesto.Trim) Then
                            ' With 15 days in total, this gives 11 × 15 = 165.
                            .Item("40").Total = (11 * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPXP").Total))
                        Else
                            ' With 15 days this gives 8.33333 × 15 = 124.99995. No rounding is
                            ' applied here.
                            .Item("40").Total = (8.33333 * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPXP").Total))
                        End If
                    End If
                End If

                ' Exento is zero, so Gravado always equals Total for the calculated bonus.
                .Item("PGR1").Total += .Item("40").Total
                .Item("PERC").Total += .Item("40").Total
                .Item("40").Exento = 0
                .Item("40").Gravado = .Item("40").Total - .Item("40").Exento

            End With
        Catch ex As Exception
            ' Any exception is reported and swallowed. Amounts already added to PGR1 or PERC
            ' before the failure are not reversed.
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Attendance bonus, concept 41, built like the punctuality bonus. The difference is that any
    ''' nonzero Cap1, Cap2 or Cap3 overrides the calculation, and the SA/SB group uses the same
    ''' pay-based sum with PremioAsistenciaSp instead of a per-day rate.
    ''' </summary>
    Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured flag or any nonzero Cap1, Cap2 or Cap3 skips the calculation, and
                ' each such branch takes Total from the capture field it tested.
                If .Item("41").Cap1 <> 0 Or .Item("41").Capturado Then
                    ' The captured flag alone also lands in this branch. So a captured concept
                    ' with Cap1 = 0 and Cap2 = 500 gets Total 0, because Cap2 and Cap3 are read
                    ' only when the flag is off.
                    .Item("41").Total = .Item("41").Cap1
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                ElseIf .Item("41").Cap2 <> 0 Then
                    .Item("41").Total = .Item("41").Cap2
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                ElseIf .Item("41").Cap3 <> 0 Then
                    .Item("41").Total = .Item("41").Cap3
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                Else
                    Dim Uma As Double = IIf(.Item("41").AplicaUma = "SI",
                      gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    If mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CAA" Or
                      mTRABAJADOR.TipoTrabajador.Trim = "CBC" Or
                      mTRABAJADOR.TipoTrabajador.Trim = "CDA" Or mTRABAJADOR.TipoTrabajador.Trim = "CFA" Or
                      mTRABAJADOR.TipoTrabajador.Trim = "CG" Or
                      mTRABAJADOR.TipoTrabajador.Trim = "CH" Or mTRABAJADOR.TipoTrabajador.Trim = "CI" Then
                        .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioAsistenciaCp
                        'Autotransportes
                    ElseIf mTRABAJADOR.TipoTrabajador.Trim = "CB" Or mTRABAJADOR.TipoTrabajador.Trim = "CBB" Or
                        mTRABAJADOR.TipoTrabajador.Trim = "CC" Or
                        mTRABAJADOR.TipoTrabajador.Trim = "CD" Or mTRABAJADOR.TipoTrabajador.Trim = "CE" Or
                        mTRABAJADOR.TipoTrabajador.Trim = "CF" Then
                        ' Fewer than 2 absences in the cut-off range is required. Otherwise Total
                        ' keeps its incoming value.
                        If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) < 2 Then
                            .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioAsistenciaCp
                        End If
                    End If

                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                        If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) = 0 Then
                            ' This needs zero absences. For example, a base of 3000 with
                            ' PremioAsistenciaSp 0.05 gives 150.
                            .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioAsistenciaSp
                        End If
                    End If

                    ' The accumulation sits inside the Else, so each captured branch above repeats
                    ' it on its own. No path adds twice.
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                End If
            End With
        Catch ex As Exception
            ' Errors are shown and swallowed, so the caller continues with whatever partial totals
            ' exist.
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings fund, concept 42. It computes the contribution, caps it, and splits it into exempt
    ''' and taxable parts. The exempt room is limited by what the annual collection's EX42 already
    ''' holds for the month. The result is mirrored into 54 and 54A, and the taxable part goes into
    ''' PSGR.
    ''' </summary>
    Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' AplicaUma is compared to the text "SI". Exento_UMA, on the next line, is used
                ' directly as a condition, and late binding converts it.
                Dim mUma_Diario As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mUMA_Exento_Diario As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' 30 × 10 × 0.13 equals 39, so the nominal cap is 39 daily values. With a daily
                ' value of 100 it is 3900, and the half used below is 1950.
                Dim MontoBimestralNominalMaximo As Double = mUma_Diario * (30 * 10 * 0.13)
                Dim MontoBimestralNominalMaximoPartes As Double = MontoBimestralNominalMaximo / 2

                Dim MontoBimestralExentoMaximo As Double = mUMA_Exento_Diario * (30 * 10 * 0.13) '--EXENTO
                ' The exempt cap is reduced by the exempt amount already recorded this month. With
                ' a daily value of 100 and 1000 already used, 2900 remains.
                MontoBimestralExentoMaximo -= mANUALES.Item("EX42").AcumuladoMensual

                ' The remaining exempt room is floored at zero, so a prior overrun never produces
                ' a negative exemption.
                MontoBimestralExentoMaximo = IIf(MontoBimestralExentoMaximo <= 0, 0, MontoBimestralExentoMaximo)

                Dim tmp_Dias = mPERIODO.Dias

                ' This is the same day count used by the bonuses: DVIG plus DIAS plus DPXP.
                Dim diasPremio As Double = .Item("DVIG").Total + .Item("DIAS").Total + .Item("DPXP").Total

                Dim Acumulado As Double

                ' A captured amount is not checked against the nominal cap. Only its exempt part
                ' is limited by the remaining exempt room.
                If .Item("42").Capturado Then

                    .Item("42").Total = .Item("42").Cap1
                    Acumulado = .Item("42").Total
                    If Acumulado > MontoBimestralExentoMaximo Then
                        .Item("42").Exento = MontoBimestralExentoMaximo
                    Else
                        .Item("42").Exento = Acumulado
                    End If

                Else

                    Dim mPorcentajeFondoAhorro As Double

                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then

                        mPorcentajeFondoAhorro = gPARAMS02.FondoAhorroSp
                    Else

                        mPorcentajeFondoAhorro = gPARAMS02.FondoAhorroCp

                    End If

                    ' For example, a daily salary of 200, 15 days and a rate of 0.13 give 390.
                    Acumulado = (mTRABAJADOR.SueldoDiario * (diasPremio) * mPorcentajeFondoAhorro)

                    Dim tmpVacaciones As Double
                    Dim tmpAguinaldo As Double

                    'Incluye importe de vacaciones proporcionales
                    If .Item("05").Total < 0 Then
                    Else
                        ' A negative vacation total is skipped, leaving tmpVacaciones at 0. A
                        ' positive total adds its percentage, so 200 at 0.13 adds 26.
                        tmpVacaciones = (.Item("05").Total * mPorcentajeFondoAhorro)
                    End If

                    'incluye importe de aguinaldo proporcional
                    If .Item("14").Total <> 0 Then
                        ' Any nonzero year-end bonus total adds its share, and that includes
                        ' negative values.
                        tmpAguinaldo = (.Item("14").Total * mPorcentajeFondoAhorro)
                    End If

                    'Incluye importe completo de vacaciones 
                    Acumulado += tmpVacaciones

                    'Incluye importe de aguinaldo proporcional
                    Acumulado += tmpAguinaldo

                    ' Continuing the example, 416 stays below the half cap of 1950. Anything above
                    ' it is clipped to exactly 1950.
                    If Acumulado > MontoBimestralNominalMaximoPartes Then
                        Acumulado = MontoBimestralNominalMaximoPartes
                    End If

                    ' With 416 and 2900 of room, all 416 is exempt. With 100 of room, 100 is
                    ' exempt and the remaining 316 becomes taxable through PSGR.
                    If Acumulado > MontoBimestralExentoMaximo Then
                        .Item("42").Exento = MontoBimestralExentoMaximo
                    Else
                        .Item("42").Exento = Acumulado
                    End If

                End If

                ' Both branches end here. Concepts 54A and 54 receive the same amount as 42, and
                ' EX42 records the exemption for later periods. The Gravado of concept 42 is not
                ' assigned; its taxable part reaches PSGR only as the difference.
                .Item("42").Total = Acumulado
                .Item("54A").Total = Acumulado
                .Item("54").Total = Acumulado
                .Item("EX42").Total = .Item("42").Exento
                .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)

            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings fund interest, concept 42A, is treated as fully exempt. When it is not captured,
    ''' Total keeps its incoming value. The exempt amount is copied to EX42A.
    ''' </summary>
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS("42A")
                If .Capturado Then
                    .Total = .Cap1
                End If
                .Exento = .Total
                .Gravado = 0
                mCONCEPTOS("EX42A").Total = .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Worker-side savings fund return, concept 44. A captured entry takes the first nonzero of
    ''' Cap1, Cap2 and Cap3, or 0. Otherwise the balance of saldo 54 is used, and if that entry is
    ''' Nothing, Total keeps its incoming value. The amount is fully exempt. EX44 is overwritten
    ''' with it, which is why p_44A, which adds to EX44, must run afterwards.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                    End If
                End If
                .Exento = .Total
                .Gravado = .Total - .Exento
                mCONCEPTOS("EX44").Total = .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Company-side return, concept 44A. It follows the same capture precedence and uses the
    ''' balance of saldo 54A, and it is fully exempt.
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
                    If mSALDOS("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                    End If

                End If
                .Exento = .Total
                .Gravado = .Total - .Exento
                ' Adding rather than assigning makes EX44 the combined exemption of both returns.
                ' For example, 1000 from 44 plus 1200 from 44A gives 2200.
                mCONCEPTOS("EX44").Total += .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Worker-side fund liquidation, concept 43. A captured entry takes the first nonzero capture
    ''' field. Otherwise the amount is the annual accumulation of concept 54 minus half of concept
    ''' 71's total, so 5000 − 800 / 2 gives 4600. Exento and Gravado are not set here.
    ''' </summary>
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Company-side liquidation, concept 43A. It uses the same capture precedence and computes from
    ''' concept 54 and concept 71, the same inputs as p_43.
    ''' </summary>
    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Grocery vouchers, concept 45. The amount is calculated only in the month-end period, capped
    ''' at a nominal maximum, and split against the exemption room left in the annual collection's
    ''' EX49. Concept 49 mirrors the exempt part, and the taxable part goes into PSGR.
    ''' </summary>
    Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim MontoBimestralExentoMaximo As Double
                Dim MontoBimestralNominalMaximo As Double
                Dim Acumulado As Double
                Dim MontoBimestral As Double
                Dim AcumuladoDespensas As Double
                Dim mUMAValesDespensa As Double

                ' Acumulado holds a day count here, not money. It is this period's days plus the
                ' month's days already accumulated in the annual collection, for example 15 + 15 =
                ' 30.
                Acumulado = (.Item("DVIG").Total +
                             .Item("DIAS").Total +
                             .Item("DPXP").Total)

                Acumulado += (mCONCEPTOSANUALES("DVIG").AcumuladoMensual +
                              mCONCEPTOSANUALES("DIAS").AcumuladoMensual +
                              mCONCEPTOSANUALES("DPXP").AcumuladoMensual)

                mUMAValesDespensa = IIf(.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim UMAValesDespensaExento = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)



                ' A nominal cap based on the minimum wage is computed and rounded here, but the
                ' CategoriaFactor test below replaces it with 500 in both branches.
                MontoBimestralNominalMaximo = gPARAMS02.SalarioMinimoDf * 30
                'Redondeo del monto nominal maximo
                MontoBimestralNominalMaximo = Redondea(MontoBimestralNominalMaximo)

                ' The exempt room is 30 daily values minus the month's prior EX49 exemptions,
                ' floored at zero and then rounded.
                MontoBimestralExentoMaximo = UMAValesDespensaExento * 30
                MontoBimestralExentoMaximo = MontoBimestralExentoMaximo - mCONCEPTOSANUALES("EX49").AcumuladoMensual

                MontoBimestralExentoMaximo = IIf(MontoBimestralExentoMaximo <= 0, 0, MontoBimestralExentoMaximo)
                'Redondeo del monto exento maximo
                MontoBimestralExentoMaximo = Redondea(MontoBimestralExentoMaximo)

                'Generales 
                If mTRABAJADOR.CategoriaFactor = "C" Then
                    MontoBimestralNominalMaximo = 500
                Else
                    MontoBimestralNominalMaximo = 500
                End If

                Dim factorPartes As Double  '--ok

                ' A captured Cap1 is used as both the total and the exempt amount. It is not
                ' compared with the nominal cap or the exempt room.
                If .Item("45").Capturado Then
                    '-- Cuando Sindicato envia el monto Total a pagar de vales de despensa
                    MontoBimestral = .Item("45").Cap1
                    .Item("45").Total = MontoBimestral
                    AcumuladoDespensas = MontoBimestral

                Else

                    ' Outside the month-end period, or for a category other than S or C,
                    ' MontoBimestral stays 0 and nothing is written below. For S, ValesDespensaSc
                    ' of 600 over 30 days gives 600, which is then clipped to 500.
                    If mTRABAJADOR.CategoriaFactor = "S" And mPERIODO.IsMesFin Then
                        MontoBimestral = (gPARAMS02.ValesDespensaSc / 30) * (Acumulado) '--ok
                    ElseIf mTRABAJADOR.CategoriaFactor = "C" And mPERIODO.IsMesFin Then
                        factorPartes = gPARAMS02.ValesDespensaCp '--ok
                        MontoBimestral = (mTRABAJADOR.SueldoDiario * Acumulado * factorPartes)  '--ok
                    End If
                    MontoBimestral = Redondea(MontoBimestral)
                    If MontoBimestral > MontoBimestralNominalMaximo Then
                        MontoBimestral = MontoBimestralNominalMaximo
                    End If

                    ' The exempt part is the smaller of the amount and the remaining room. For
                    ' example, 500 against 400 of room gives 400 exempt and 100 taxable.
                    If MontoBimestral <= MontoBimestralExentoMaximo Then 'No rebaso el monto maximo
                        AcumuladoDespensas = MontoBimestral
                    Else 'Rebaso el monto Maximo
                        AcumuladoDespensas = MontoBimestralExentoMaximo
                    End If

                End If

                ' Only a positive amount updates concepts 45, 49 and EX49 and adds to PSGR. With a
                ' zero result, those entries keep their incoming values.
                If MontoBimestral > 0 Then
                    .Item("45").Total = MontoBimestral
                    .Item("45").Exento = AcumuladoDespensas
                    .Item("49").Total = AcumuladoDespensas
                    .Item("49").Exento = AcumuladoDespensas

                    'Acumulados Anuales, para validar el limite maximo de exencion
                    .Item("EX49").Total = AcumuladoDespensas
                    .Item("PSGR").Total += (.Item("45").Total - .Item("45").Exento)
                End If

            End With


        Catch ex As Exception
            ' The message includes the trimmed worker key, so the failing worker can be
            ' identified.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Voucher complement, concept 45A. It acts only when captured. The exempt part is capped at 30
    ''' times the minimum wage, and the excess is taxable and added to PSGR. With a minimum wage of
    ''' 250 the cap is 7500, so a capture of 8000 gives 7500 exempt and 500 taxable.
    ''' </summary>
    Function p_45A_COMPLEMENTO_VALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ValesUma = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                If .Item("45A").Capturado Then
                    Dim tmpComplementoVales As Double = .Item("45A").Cap1
                    .Item("45A").Total = tmpComplementoVales

                    Dim tmpNominal As Double = gPARAMS02.SalarioMinimoDf * 30 '-- ok
                    If tmpComplementoVales > tmpNominal Then
                        .Item("45A").Exento = tmpNominal
                        .Item("45A").Gravado = .Item("45A").Total - tmpNominal
                        .Item("PSGR").Total += (.Item("45A").Total - tmpNominal)
                    Else
                        .Item("45A").Exento = tmpComplementoVales
                        .Item("45A").Gravado = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Disability subsidy, concept 46. Cap1 is read as days paid at 0.4 of the daily salary, Cap2
    ''' as days at the full salary, and Cap3 as a direct amount, taken in that order of precedence.
    ''' For example, a salary of 300 with Cap1 = 3 gives 360. Nothing is added to PGR1, PERC or PSGR
    ''' here.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
               ByVal mPERIODO As CLS_PERIODO,
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' A Subsidio_Incap of 0 turns the concept off completely and leaves Total, Exento
                ' and Gravado as they were.
                If gPARAMS02.Subsidio_Incap = 0 Then
                    Exit Function
                End If

                If .Item("46").Cap1 <> 0 Then
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1

                ElseIf .Item("46").Cap2 <> 0 Then
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                ElseIf .Item("46").Cap3 <> 0 Then
                    .Item("46").Total = .Item("46").Cap3
                End If


                ' Mode 1 makes the subsidy fully taxable and mode 2 fully exempt. Any other
                ' nonzero mode sets Total but leaves Exento and Gravado unchanged.
                If gPARAMS02.Subsidio_Incap = 1 Then
                    .Item("46").Exento = 0
                    .Item("46").Gravado = .Item("46").Total
                End If

                If gPARAMS02.Subsidio_Incap = 2 Then
                    .Item("46").Exento = .Item("46").Total
                    .Item("46").Gravado = 0
                End If


            End With


        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function


End Class
