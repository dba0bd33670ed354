' Calculates one worker's payroll perception concepts in a partial class that implements
' I_FORMULARIO. Each method reads and writes entries of the shared concepts collection by code,
' filling Total, Exento and Gravado. Several methods add their result into the running totals PGR1
' or PSGR, so each must run once per calculation or those totals count the amount twice. A
' captured value (Capturado with Cap1 to Cap3) overrides the computed amount. Exempt caps come
' from gPARAMS02, using either the UMA or the SalarioMinimoDf daily value, less what mANUALES has
' already accumulated this month. Order matters: p_44Z_LIQFAEMPTRAB_ consumes 44, 44A and 28 and
' then zeroes them.
Option Strict Off
Imports Microsoft.VisualBasic.DateAndTime
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_TORLERA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Concept 41C is fully taxable. When captured, Cap1 is multiplied by the daily salary and the
    ''' product is mirrored into 40B, also fully taxable. For example, Cap1 = 2 and SueldoDiario =
    ''' 300 give 600 in both 41C and 40B. When not captured, whatever Total 41C already holds is
    ''' used unchanged.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("41C").Capturado = True Then
                        .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                    ' The addition to PGR1 runs on every call, captured or not, so the concept's
                    ' current Total always reaches the PGR1 running sum.
                    .Item("PGR1").Total += .Item("41C").Total
                    .Item("41C").Exento = 0
                    .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 41D takes Cap1 directly as its amount when captured and otherwise keeps its existing
    ''' Total. The whole amount is taxable and is added to PGR1.
    ''' </summary>
    Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41D").Capturado = True Then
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
    ''' Same pattern as 41D for concept 41E: captured Cap1 becomes Total, nothing is exempt, and the
    ''' amount is added to PGR1.
    ''' </summary>
    Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41E").Capturado = True Then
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
    ''' Computes concept 42 from either a captured Cap1 or from gPARAMS02 rules over the worker's
    ''' effective days. It splits the amount into an exempt part (stored in 42.Exento and EX42) and
    ''' adds the taxable remainder to PSGR. MOD_CALCULO = "F" drops vacation days from the day
    ''' counts and zeroes the concept unless it is flagged IsFiniquito.
    ''' </summary>
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Dim mValor As Double
        Dim mTOPE_EXENTO As Double, mTOPE_GRAVADO As Double, mGalletas As Double, mNumeroDias As Double
        Dim mDiasVigentes As Double = 0

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mANUALES
                        With mCONCEPTOS
                            ' AplicaUma is compared as the string "SI", while Exento_UMA is used
                            ' directly as the IIf condition. The two limits can therefore come
                            ' from different daily bases.
                            mTOPE_GRAVADO = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            mTOPE_EXENTO = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            mGalletas = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 7, 15)

                            Dim mDiasVacaciones As Double = .Item("DVAC").Total
                            ' In "F" mode vacation days are left out of both the prorated taxable
                            ' cap and the effective days used below.
                            If MOD_CALCULO = "F" Then mDiasVacaciones = 0
                            ' The monthly taxable cap is the daily base times 30 times 10 times
                            ' 0.13, that is base times 39. It is then prorated by the period's
                            ' counted days. Example: base 100 gives 3900; with DNOM 15 and other
                            ' day counts 0 the cap becomes 3900 / 30 * 15 = 1950.
                            mTOPE_GRAVADO = mTOPE_GRAVADO * 30 * 10 * 0.13
                            mTOPE_GRAVADO = mTOPE_GRAVADO / 30 * (.Item("DNOM").Total + mDiasVacaciones + _
                                        .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)
                            ' The exempt cap uses the same 39-times formula but is not prorated.
                            ' What EX42 has accumulated this month is subtracted and the result is
                            ' floored at zero. Example: base 100 gives 3900; with 3000 accumulated
                            ' the remaining exempt room is 900.
                            mTOPE_EXENTO = mTOPE_EXENTO * 30 * 10 * 0.13
                            mTOPE_EXENTO = mTOPE_EXENTO - mANUALES.Item("EX42").AcumuladoMensual
                            mTOPE_EXENTO = IIf(mTOPE_EXENTO <= 0, 0, mTOPE_EXENTO)
                            mNumeroDias = mPERIODO.Dias
                            ' Captured branch: Cap1 becomes the amount and only the exempt cap is
                            ' applied. The prorated taxable cap is not applied to a captured
                            ' value.
                            If mCONCEPTOS.Item("42").Capturado = True Then
                                .Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                mValor = mCONCEPTOS.Item("42").Total

                                ' In "F" mode a concept without IsFiniquito is cleared entirely,
                                ' including its captures and the Capturado flag. A later run
                                ' therefore takes the uncaptured path.
                                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                    mValor = 0
                                    mCONCEPTOS.Item("42").Cap1 = mValor
                                    mCONCEPTOS.Item("42").Cap2 = mValor
                                    mCONCEPTOS.Item("42").Cap3 = mValor
                                    mCONCEPTOS.Item("42").Total = mValor
                                    mCONCEPTOS.Item("42").Capturado = False
                                End If

                                ' The exempt part is the smaller of the amount and the remaining
                                ' exempt room. For example, 1200 against 900 of room yields 900
                                ' exempt.
                                If mValor > mTOPE_EXENTO Then
                                    .Item("42").Exento = mTOPE_EXENTO
                                Else
                                    .Item("42").Exento = mValor
                                End If
                            Else
                                ' Department and position exclusions are matched as comma-wrapped
                                ' keys inside comma-separated parameter strings. The lists
                                ' therefore need leading and trailing commas, for example
                                ' ",D01,D02,". A nonzero InStr position acts as True under Option
                                ' Strict Off. Exiting here skips every write below, so 42, EX42
                                ' and PSGR keep their prior values.
                                If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                                    Exit Function
                                End If
                                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                    Exit Function
                                End If
                                'calculo de Dias Vigentes
                                mDiasVigentes = .Item("DVIG").Total + mDiasVacaciones + .Item("SEPD").Total + _
                                                 .Item("DPEND").Total + .Item("DIASO").Total

                                ' These are enjoyment days: vacation (zero in "F" mode), DIASC,
                                ' DPEND and SEPD.
                                Dim mDiasDisfrute As Double = mDiasVacaciones + .Item("DIASC").Total + _
                                    .Item("DPEND").Total + .Item("SEPD").Total

                                ' Absences count net of DIASO, so DIASO days do not reduce the
                                ' effective days.
                                Dim mDV1 As Double = .Item("DAUS").Total - .Item("DIASO").Total
                                ' Effective days equal DVIG plus enjoyment days minus net
                                ' absences, floored at zero. Example: DVIG 15, enjoyment 0, DAUS 2
                                ' and DIASO 0 give 13.
                                mDiasVigentes = .Item("DVIG").Total + mDiasDisfrute - mDV1
                                If mDiasVigentes <= 0 Then mDiasVigentes = 0

                                If mTRABAJADOR.CategoriaFactor = "S" Then

                                    ' Each category uses either a percentage of salary or a fixed
                                    ' amount, chosen by which parameter is nonzero. If both are
                                    ' zero or both are nonzero, mValor stays 0. Example for
                                    ' percentage: 300 * 13 * 0.1 = 390. Example for fixed: 700 / 7
                                    ' * 13 = 1300 when mGalletas is 7.
                                    If gPARAMS02.FondoAhorroSp > 0 And gPARAMS02.FondoAhorroSc = 0 Then
                                        mValor = mTRABAJADOR.SueldoDiario * mDiasVigentes * gPARAMS02.FondoAhorroSp
                                    End If
                                    If gPARAMS02.FondoAhorroSp = 0 And gPARAMS02.FondoAhorroSc > 0 Then
                                        mValor = gPARAMS02.FondoAhorroSc / mGalletas * mDiasVigentes
                                    End If
                                End If
                                ' Same selection for category "C", using the Cp percentage and Cc
                                ' fixed parameters.
                                If mTRABAJADOR.CategoriaFactor = "C" Then

                                    If gPARAMS02.FondoAhorroCp > 0 And gPARAMS02.FondoAhorroCc = 0 Then
                                        mValor = mTRABAJADOR.SueldoDiario * mDiasVigentes * gPARAMS02.FondoAhorroCp
                                    End If

                                    If gPARAMS02.FondoAhorroCp = 0 And gPARAMS02.FondoAhorroCc > 0 Then
                                        mValor = gPARAMS02.FondoAhorroCc / mGalletas * mDiasVigentes
                                    End If
                                End If
                                ' Cap1 records the effective day count used for the calculation,
                                ' even though the concept was not captured.
                                .Item("42").Cap1 = mDiasVigentes

                                ' The same "F"-mode clearing as in the captured branch; it also
                                ' wipes the day count just stored in Cap1.
                                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                    mValor = 0
                                    mCONCEPTOS.Item("42").Cap1 = mValor
                                    mCONCEPTOS.Item("42").Cap2 = mValor
                                    mCONCEPTOS.Item("42").Cap3 = mValor
                                    mCONCEPTOS.Item("42").Total = mValor
                                    mCONCEPTOS.Item("42").Capturado = False
                                End If


                                ' The computed amount is capped at the prorated taxable limit
                                ' before the exempt split. In the 1950 example, 2500 becomes 1950.
                                If mValor > mTOPE_GRAVADO Then
                                    mValor = mTOPE_GRAVADO
                                End If

                                If mValor > mTOPE_EXENTO Then
                                    .Item("42").Exento = mTOPE_EXENTO
                                Else
                                    .Item("42").Exento = mValor
                                End If

                            End If
                            .Item("42").Total = mValor
                            ' EX42 mirrors the exempt part. Its monthly accumulation in mANUALES
                            ' is what the exempt cap above subtracts.
                            .Item("EX42").Total = .Item("42").Exento
                            ' PSGR receives only the taxable part. For example, Total 500 with 300
                            ' exempt adds 200.
                            .Item("PSGR").Total += .Item("42").Total - .Item("EX42").Total

                            ' This reset runs after PSGR has already been increased. On a
                            ' Finiquitos payroll the taxable part is taken back out of PSGR
                            ' before 42 and EX42 are set to zero.
                            If mPERIODO.TipoNomina = enuTipoNomina.Finiquitos Then
                                .Item("PSGR").Total -= .Item("42").Total - .Item("EX42").Total
                                .Item("42").Total = 0
                                .Item("EX42").Total = 0
                                .Item("42").Exento = 0
                                .Item("42").Gravado = 0
                            End If

                        End With 'mCONCEPTOS
                    End With 'mANUALES
                End With 'mTRABAJADOR
            End With 'mPERIODO

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 42A takes the first nonzero of Cap1, Cap2 and Cap3 when captured, and 0 if all three
    ''' are zero. Uncaptured, the existing Total stays. Exento and Gravado are both zeroed and
    ''' nothing is added to PGR1 or PSGR.
    ''' </summary>
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("42A")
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
                End If
                .Exento = 0
                .Gravado = 0
            End With 'mCONCEPTOS.Item("42A")
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 43 is fully taxable and added to PGR1. p_43_LiquidacionFondoAhorroTrabajador writes
    ''' the same entry 43, so whichever of the two runs last determines its Total.
    ''' </summary>
    Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("43").Capturado = True Then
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
    ''' Concept 44 takes the first nonzero capture, or 0. Uncaptured, it takes the Saldo of balance
    ''' 54 when that balance exists, and otherwise keeps its existing Total. Exento and Gravado are
    ''' zeroed and no running total is touched.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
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
                Else
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With 'mCONCEPTOS.Item("44")
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 44A mirrors 44 but draws its uncaptured amount from balance 54A.
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")  'CONCEPTO DE EMPRESA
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
                Else
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With 'mCONCEPTOS.Item("44A")
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uncaptured, concept 43 becomes the annual accumulation of concept 54 minus half of concept
    ''' 71's current Total. Example: 10000 - 800 / 2 = 9600. Concept 71 must already be computed for
    ''' the result to reflect it. Exento and Gravado are not set here.
    ''' </summary>
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43")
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
                Else
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual() - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With 'mCONCEPTOS.Item("43")
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 43A uses the same 54 and 71 formula as 43. When neither is captured, both receive
    ''' the same amount.
    ''' </summary>
    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43A")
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
                Else
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual() - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With 'mCONCEPTOS.Item("43A")
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    '---------------------------------------------------------------------------------------------------
    ' CUANDO EL TRABAJADOR RECIBA LA LIQUIDACIÓN ALLI SE CALCULA TODO

    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 44Z gathers 44, 44A and 28 into one amount. When captured and all three Cap
        ' values are zero, Total keeps its previous value rather than becoming 0. Uncaptured, for
        ' example, 5000 + 5000 + 1200 = 11200. It must run after p_44 and p_44A, and a second
        ' uncaptured run would read the zeroed sources and give 0.
        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado = True Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' Zeroing the sources leaves the amounts only in 44Z, so they are not paid twice.
                .Item("44").Total = 0
                .Item("44A").Total = 0

                'para los efectos de la liquidacion ya no va la prima de vacaciones
                .Item("28").Total = 0

                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With 'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45 from a captured Cap1 or from gPARAMS02 rules over effective days. The
    ''' amount is capped at a daily base times effective days, and the exempt part is limited to 30
    ''' daily bases less this month's EX49 accumulation. Only a positive amount is written, along
    ''' with 49, EX49 and the taxable part added to PSGR.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mANUALES
                        With mCONCEPTOS
                            Dim mValesDespensa, mTOPE_EXENTO, mTopeDiario, mPorcent As Double
                            Dim mDiasAsistidos, mDiasAusentes, mDiasVigentes As Double
                            Dim mValor, mExento As Double
                            Dim mGalletas As Double = 0

                            ' mGalletas is 7 when the period category starts with "S" and 15
                            ' otherwise; it is the divisor that prorates fixed amounts over
                            ' effective days.
                            mGalletas = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 7, 15)

                            ' Effective days are DVIG + DVAC + SEPD + DPEND minus all absences.
                            ' Unlike concept 42, DIASO is not netted out here.
                            mDiasVigentes = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                            mDiasAusentes = .Item("DAUS").Total
                            mDiasVigentes = mDiasVigentes - mDiasAusentes
                            mDiasAsistidos = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + _
                                     mANUALES.Item("DPEND").AcumuladoMensual
                            mDiasAsistidos = mDiasAsistidos - mANUALES.Item("DAUS").AcumuladoMensual
                            Dim mDiasDelMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                            'calculo del exento
                            mTopeDiario = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim mTotalEX As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                            ' This cap applies to the computed amount only. Example: base 100 and
                            ' 13 effective days allow at most 1300.
                            mValor = mTopeDiario * mDiasVigentes
                            ' Exempt room is 30 daily bases less EX49's monthly accumulation,
                            ' floored at zero. Example: 100 * 30 = 3000, less 2000 accumulated,
                            ' leaves 1000.
                            mTOPE_EXENTO = mTotalEX * 30
                            mTOPE_EXENTO = mTOPE_EXENTO - mANUALES.Item("EX49").AcumuladoMensual
                            mTOPE_EXENTO = IIf(mTOPE_EXENTO <= 0, 0, mTOPE_EXENTO)
                            '--------------------
                            mValesDespensa = 0
                            ' A captured amount skips the daily-base cap and is only split against
                            ' the exempt room.
                            If mCONCEPTOS.Item("45").Capturado = True Then
                                mValesDespensa = mCONCEPTOS.Item("45").Cap1
                                If mValesDespensa > mTOPE_EXENTO Then
                                    mExento = mTOPE_EXENTO
                                Else
                                    mExento = mValesDespensa
                                End If
                            Else
                                ' CategoriaFactor is trimmed here before comparison.
                                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                    ' Percentage mode reduces the salary-based amount by the same
                                    ' percentage of concepts 02G and 02T. Example: 300 * 13 * 0.1
                                    ' = 390, minus 100 * 0.1 for 02G, gives 380.
                                    If gPARAMS02.ValesDespensaSp > 0 And gPARAMS02.ValesDespensaSc = 0 Then
                                        mPorcent = gPARAMS02.ValesDespensaSp
                                        mValesDespensa = mTRABAJADOR.SueldoDiario * mDiasVigentes * mPorcent
                                        mValesDespensa = mValesDespensa - (.Item("02G").Total * mPorcent)
                                        mValesDespensa = mValesDespensa - (.Item("02T").Total * mPorcent)
                                    End If
                                    ' Fixed mode prorates the parameter over effective days.
                                    ' Example: 700 / 7 * 13 = 1300.
                                    If gPARAMS02.ValesDespensaSp = 0 And gPARAMS02.ValesDespensaSc > 0 Then
                                        mPorcent = gPARAMS02.ValesDespensaSc
                                        mValesDespensa = mPorcent / mGalletas * mDiasVigentes
                                    End If
                                End If
                                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    If gPARAMS02.ValesDespensaCp > 0 And gPARAMS02.ValesDespensaCc = 0 Then
                                        mPorcent = gPARAMS02.ValesDespensaCp
                                        mValesDespensa = mTRABAJADOR.SueldoDiario * mDiasVigentes * mPorcent
                                        mValesDespensa = mValesDespensa - (.Item("02G").Total * mPorcent)
                                        mValesDespensa = mValesDespensa - (.Item("02T").Total * mPorcent)
                                    End If
                                    If gPARAMS02.ValesDespensaCp = 0 And gPARAMS02.ValesDespensaCc > 0 Then
                                        mPorcent = gPARAMS02.ValesDespensaCc
                                        mValesDespensa = mPorcent / mGalletas * mDiasVigentes
                                    End If
                                End If
                                If mValesDespensa > mValor Then
                                    mValesDespensa = mValor
                                End If

                                If mValesDespensa > mTOPE_EXENTO Then
                                    mExento = mTOPE_EXENTO
                                Else
                                    mExento = mValesDespensa
                                End If


                            End If ' .Item("45").Capturado = True

                            ' A zero or negative result writes nothing, so 45, 49 and EX49 keep
                            ' prior values and PSGR is unchanged. Both 49 and EX49 receive the
                            ' exempt part.
                            If mValesDespensa > 0 Then

                                .Item("45").Total = mValesDespensa
                                .Item("45").Exento = mExento
                                .Item("49").Total = mExento
                                .Item("EX49").Total = mExento
                                ' Only the non-exempt part of 45 is added to PSGR.
                                .Item("PSGR").Total += .Item("45").Total - .Item("45").Exento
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
    ''' Computes concept 45A as a fully taxable amount. Total is first reset to 0, so only a
    ''' captured Cap1 produces a value. That value is capped at the daily base times effective days,
    ''' and the result is added to PGR1.
    ''' </summary>
    Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mValor As Double
            With mPERIODO
                With mTRABAJADOR
                    With mANUALES
                        With mCONCEPTOS

                            Dim IsCajero As Boolean = False
                            .Item("45A").Total = 0
                            ' The worker's basic kardex is loaded before the day counts are read.
                            mTRABAJADOR.LoadKardexBasico()

                            Dim mDias1 As Double = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                            Dim mDiasVigentes1 As Double = 0
                            Dim mDiasAusentes1 As Double = 0
                            Dim mDiasVigentes2 As Double = 0
                            Dim mDiasAusentes2 As Double = 0

                            mDiasVigentes1 = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + _
                                     .Item("DPEND").Total
                            ' Here absences are net of DIASO, so DIASO days do not lower the
                            ' effective days.
                            mDiasAusentes1 = .Item("DAUS").Total - .Item("DIASO").Total

                            mDiasVigentes1 = mDiasVigentes1 - mDiasAusentes1

                            mDiasVigentes2 = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + _
                                     mANUALES.Item("DPEND").AcumuladoMensual
                            mDiasAusentes2 = mANUALES.Item("DAUS").AcumuladoMensual + mANUALES.Item("DIASO").AcumuladoMensual
                            mDiasVigentes2 = mDiasVigentes2 - mDiasAusentes2

                            Dim mTopeDiario As Double = IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, _
                                                       gPARAMS02.SalarioMinimoDf)
                            mTopeDiario = mTopeDiario * mDiasVigentes1

                            ' When absences exceed counted days the cap would be negative, so it
                            ' is floored at zero. Example: base 100 and 10 days cap Cap1 = 1500 at
                            ' 1000.
                            If mTopeDiario < 0 Then mTopeDiario = 0
                            If .Item("45A").Capturado = True Then
                                .Item("45A").Total = .Item("45A").Cap1
                            End If
                            If .Item("45A").Total > mTopeDiario Then
                                .Item("45A").Total = mTopeDiario

                            End If

                            ' The whole capped amount goes to PGR1 and nothing is exempt.
                            .Item("PGR1").Total += .Item("45A").Total
                            .Item("45A").Exento = 0
                            .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

                        End With 'mCONCEPTOS
                    End With 'mANUALES
                End With 'mTRABAJADOR
            End With 'mPERIODO

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
End Class
