' Computes individual perception and deduction concepts for one worker in one period by reading
' and rewriting entries of the concept collection, keyed by string codes, in place. Each method
' first checks the concept's Capturado flag and Cap fields. When the concept is not captured, it
' derives the amount from day-count concepts, the worker's salary and the global gPARAMS02 values.
' Most methods then split Total into Exento and Gravado, and some add the taxable remainder to the
' shared "PGR2" or "PSGR" totals with +=. "44Z" reads and then zeroes "44", "44A" and "28I", so
' those must be computed before it. Every method catches its own exceptions, shows the message and
' returns, so a failure leaves the collection partly updated and the caller carries on.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.DAO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MinetraLogic

Partial Public Class CLS_CYVEVIK : Implements I_FORMULARIO
#Region "percepcion"


    ''' <summary>
    ''' Takes the "31" total from the first nonzero capture field when captured, then splits it into
    ''' an exempt part capped at fifteen times a daily base and a taxable rest. A non-captured "31"
    ''' keeps whatever Total it already had.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS

                ' Cap1 wins over Cap2, and Cap2 over Cap3; if all three are zero the total is
                ' reset to 0 rather than left unchanged.
                If .Item("31").Capturado = True Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                End If

                ' Exento_UMA picks the daily base. Example: with a base of 100 the cap is 1500, so
                ' a total of 2000 gives EX31 = 1500, adds 500 to PGR2 and sets Gravado to 500.
                Dim mTOPE_AUX As Double = IIf(.Item("31").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                If .Item("31").Total > mTOPE_AUX Then
                    .Item("EX31").Total = mTOPE_AUX
                    ' PGR2 is accumulated rather than assigned, so calling this method twice in
                    ' one run adds the taxable part twice.
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = mTOPE_AUX
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    ' In this branch the total fits under the cap, so the PGR2 addition is zero
                    ' and Gravado ends at 0.
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If

            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes "40" from counted days and either a salary factor or a fixed period amount, capped
    ''' at the daily base times the "DNOM" days. Exento is forced to 0, so all of it is taxable.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR

                Dim UMA_Aux As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim SMD_Aux As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim mDiasNominales As Double = mCONCEPTOS("DNOM").Total
                Dim mLimExento As Double = UMA_Aux * mDiasNominales
                Dim mQuincenas As Double
                Dim mFaltas As Double

                With mCONCEPTOS.Item("40")

                    ' On the captured path Cap1 is used as-is, without the mLimExento cap, but it
                    ' still flows into the Exento/Gravado split below.
                    If .Capturado Then
                        .Total = .Cap1
                    Else

                        ' Trab_p_punt is searched for the worker key wrapped in commas, so the
                        ' list needs leading and trailing commas (",A,B,") for whole-key matches.
                        ' A listed worker exits before Exento and Gravado are set, which leaves
                        ' "40" unchanged.
                        If InStr(gPARAMS02.Trab_p_punt, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then Exit Function

                        ' With PagoVigencia "NO", "DAUS" days are subtracted from the sum of
                        ' "DVIG", "SEPD" and "DPEND". Any other value uses the sum without that
                        ' subtraction.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            mFaltas = (mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total) - mCONCEPTOS("DAUS").Total
                        Else
                            mFaltas = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                        End If

                        ' Period categories starting with Q or S set the divisor to 15 or 7.
                        ' Any other category uses the period's days for the fixed-amount
                        ' branches.
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                            mQuincenas = 15
                        ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                            mQuincenas = 7
                        Else
                            mQuincenas = mPERIODO.Dias
                        End If

                        ' "C" workers use the Cp/Cc parameters and others use Sp/Sc. A positive
                        ' factor wins over the fixed amount: Cp = 0.1 with SueldoDiario 500 and 10
                        ' days gives 500. With only Cc = 300 on a "Q" period, 300/15 × 10 = 200.
                        ' If neither parameter is positive, Total keeps its prior value.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                .Total = (mTRABAJADOR.SueldoDiario * gPARAMS02.PremioPuntualidadCp) * mFaltas
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = (gPARAMS02.PremioPuntualidadCc / mQuincenas) * mFaltas
                            End If

                        Else

                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = (mTRABAJADOR.SueldoDiario * gPARAMS02.PremioPuntualidadSp) * mFaltas
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                .Total = (gPARAMS02.PremioPuntualidadSc / mQuincenas) * mFaltas
                            End If

                        End If

                        ' Caps the amount at UMA_Aux × "DNOM"; for example, a base of 100 and 15
                        ' "DNOM" days limit it to 1500.
                        If .Total >= mLimExento Then
                            .Total = mLimExento
                        End If

                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento

                End With

            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Follows the same flow as "40", but uses the Trab_p_asis exclusion list and the
    ''' PremioAsistencia parameters. Its factor branches multiply UMA_Aux instead of the worker's
    ''' daily salary.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR

                Dim UMA_Aux As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim SMD_Aux As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim mDiasNominales As Double = mCONCEPTOS("DNOM").Total
                Dim mLimExento As Double = UMA_Aux * mDiasNominales
                Dim mQuincenas As Double
                Dim mFaltas As Double

                With mCONCEPTOS.Item("41")

                    If .Capturado Then
                        .Total = .Cap1
                    Else

                        If InStr(gPARAMS02.Trab_p_asis, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then Exit Function

                        If gPARAMS02.PagoVigencia = "NO" Then
                            mFaltas = (mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total) - mCONCEPTOS("DAUS").Total
                        Else
                            mFaltas = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                        End If

                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                            mQuincenas = 15
                        ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                            mQuincenas = 7
                        Else
                            mQuincenas = mPERIODO.Dias
                        End If

                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = (UMA_Aux * gPARAMS02.PremioAsistenciaCp) * mFaltas
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = (gPARAMS02.PremioAsistenciaCc / mQuincenas) * mFaltas
                            End If

                        Else

                            ' For non-"C" workers the order is reversed: the fixed Sc amount is
                            ' checked before the Sp factor, so a positive Sc hides Sp.
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                .Total = (gPARAMS02.PremioAsistenciaSc / mQuincenas) * mFaltas
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = (UMA_Aux * gPARAMS02.PremioAsistenciaSp) * mFaltas
                            End If

                        End If

                        ' Applies the same cap as "40" (UMA_Aux times the "DNOM" days), and only
                        ' to computed amounts, never to captured ones.
                        If .Total >= mLimExento Then
                            .Total = mLimExento
                        End If

                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento

                End With

            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes "42" from salary, counted days and a percentage, bounded by a per-day limit. Its
    ''' exempt part is held under a monthly ceiling, reduced by what "EX42" has already accumulated
    ''' this month. With MOD_CALCULO "F", "DVAC" days are dropped, and unless the concept is flagged
    ''' IsFiniquito, "42" is zeroed entirely.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal MOD_CALCULO As String)

        Dim mFaltas_Aux As Double = 0
        Dim mVacac_Aux As Double = 0
        Dim mFaltas2_Aux As Double = 0


        Try
            With mPERIODO
                With mTRABAJADOR
                    With mANUALES
                        With mCONCEPTOS

                            Dim UMA_Aux As Double = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim SMD_Aux As Double = IIf(mCONCEPTOS("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            Dim Limite As Double
                            Dim LimExento As Double
                            Dim Faltas As Double
                            Dim Cantidad_Aux As Double
                            Dim Porcentaje As Double
                            Dim mTopeExento As Double
                            Dim mAcumuladoExento As Double

                            mVacac_Aux = .Item("DVAC").Total

                            ' In mode "F", "DVAC" days are ignored both for the limit and for the
                            ' day count below.
                            If MOD_CALCULO = "F" Then
                                mVacac_Aux = 0
                            End If

                            ' Uses a monthly base of 30.4 days × 10 × 0.13, prorated per 30 days.
                            ' Example: a base of 100 gives 3952, so for 15 "DNOM" days and no
                            ' others, Limite = 3952/30 × 15 ≈ 1976.
                            Limite = UMA_Aux * 30.4 * 10 * 0.13
                            Limite = (Limite / 30) * (.Item("DNOM").Total + mVacac_Aux + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                            ' The exempt ceiling uses the Exento_UMA base without proration. It is
                            ' reduced by the monthly accumulation of "EX42" and floored at 0; for
                            ' example, a ceiling of 3952 with 3000 already exempt leaves 952.
                            LimExento = SMD_Aux * 30.4 * 10 * 0.13

                            mAcumuladoExento = mANUALES("EX42").AcumuladoMensual

                            LimExento = LimExento - mAcumuladoExento

                            LimExento = IIf(LimExento <= 0, 0, LimExento)

                            Dim mDiasPeriodo As Double = mPERIODO.Dias

                            ' Captured amounts skip the Limite cap; only their exempt part is
                            ' bounded by LimExento.
                            If .Item("42").Capturado Then

                                .Item("42").Total = .Item("42").Cap1

                                Cantidad_Aux = .Item("42").Total


                                ' In mode "F" a concept not flagged IsFiniquito is cleared and its
                                ' capture flag is dropped. Exento then falls to 0, because 0 never
                                ' exceeds the non-negative LimExento.
                                If MOD_CALCULO = "F" And .Item("42").IsFiniquito = False Then
                                    Cantidad_Aux = 0
                                    .Item("42").Cap1 = Cantidad_Aux
                                    .Item("42").Cap2 = Cantidad_Aux
                                    .Item("42").Cap3 = Cantidad_Aux
                                    .Item("42").Total = Cantidad_Aux
                                    .Item("42").Capturado = False
                                End If

                                If Cantidad_Aux > LimExento Then
                                    .Item("42").Exento = LimExento
                                Else
                                    .Item("42").Exento = Cantidad_Aux
                                End If


                            ElseIf InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                ' The department and position lists use the same comma-wrapped
                                ' match as the premiums. Exiting here leaves "42", "EX42" and
                                ' "PSGR" untouched.
                                Exit Function

                            ElseIf InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                Exit Function

                            Else

                                Faltas = mCONCEPTOS("DVIG").Total + mVacac_Aux + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total

                                mFaltas_Aux = mVacac_Aux + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                                mFaltas2_Aux = mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIASO").Total
                                ' The day count is "DVIG" plus "DVAC", "DIASC", "DPEND" and
                                ' "SEPD", minus the net of "DAUS" over "DIASO", and it is floored
                                ' at 0 on the next line.
                                Faltas = mCONCEPTOS("DVIG").Total + mFaltas_Aux - mFaltas2_Aux


                                If Faltas <= 0 Then Faltas = 0
                                ' A TipoTrabajador starting with "S" selects FondoAhorroSp;
                                ' anything else selects FondoAhorroCp. Example: SueldoDiario 400,
                                ' 15 days and 0.13 give 780.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    Porcentaje = gPARAMS02.FondoAhorroSp
                                Else
                                    Porcentaje = gPARAMS02.FondoAhorroCp
                                End If

                                Cantidad_Aux = (mTRABAJADOR.SueldoDiario * Faltas) * Porcentaje

                                ' Cap1 receives the day count, not an amount, so after a computed
                                ' run Cap1 holds days.
                                .Item("42").Cap1 = Faltas


                                If MOD_CALCULO = "F" And .Item("42").IsFiniquito = False Then
                                    Cantidad_Aux = 0
                                    .Item("42").Cap1 = Cantidad_Aux
                                    .Item("42").Cap2 = Cantidad_Aux
                                    .Item("42").Cap3 = Cantidad_Aux
                                    .Item("42").Total = Cantidad_Aux
                                    .Item("42").Capturado = False
                                End If


                                ' The amount is capped first by the prorated Limite, then its
                                ' exempt part by LimExento. For example, 780 against a Limite of
                                ' 1976 stays 780, and with a LimExento of 952 all 780 is exempt.
                                If Cantidad_Aux > Limite Then Cantidad_Aux = Limite
                                If Cantidad_Aux > LimExento Then
                                    .Item("42").Exento = LimExento
                                Else
                                    .Item("42").Exento = Cantidad_Aux
                                End If


                            End If

                            ' Total is set from Cantidad_Aux on both the captured and computed
                            ' paths, and "PSGR" accumulates the taxable difference with +=.
                            mCONCEPTOS("42").Total = Cantidad_Aux
                            mCONCEPTOS("EX42").Total = mCONCEPTOS("42").Exento
                            mCONCEPTOS("PSGR").Total += (mCONCEPTOS("42").Total - mCONCEPTOS("EX42").Total)

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Takes "44" from Cap1 when captured, otherwise from the "54" balance when that lookup returns
    ''' an object. The whole amount is treated as exempt and mirrored into "EX44", and if neither
    ''' source applies, Total keeps its prior value.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado = True Then
                    .Total = .Cap1
                Else
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                    End If
                End If
                .Exento = .Total
                .Gravado = .Total - .Exento

            End With
            mCONCEPTOS.Item("EX44").Total = mCONCEPTOS.Item("44").Exento
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like "44", but with the "54A" balance and the "EX44A" mirror; the whole amount is
    ''' exempt, so Gravado ends at 0.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado = True Then
                    .Total = .Cap1
                Else
                    If mSALDOS("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                    End If
                End If
                .Exento = .Total
                .Gravado = .Total - .Exento
            End With
            mCONCEPTOS.Item("EX44A").Total = mCONCEPTOS.Item("44A").Exento
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Gathers "44", "44A" and "28I" into "44Z" and then zeroes those three totals, so the amount
    ''' is reported only under "44Z". Both Exento and Gravado of "44Z" are set to 0.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With .Item("44Z")

                    ' A capture with all three fields at zero leaves the "44Z" Total unchanged,
                    ' whereas "31" resets its total to 0 in that case.
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        End If
                    Else
                        .Total = mCONCEPTOS("44").Total + mCONCEPTOS("44A").Total + mCONCEPTOS("28I").Total
                    End If

                End With

                ' The zeroing runs on both paths, so a captured "44Z" also discards the source
                ' totals.
                mCONCEPTOS("44").Total = 0
                mCONCEPTOS("44A").Total = 0
                mCONCEPTOS("28I").Total = 0
                mCONCEPTOS("44Z").Exento = 0
                mCONCEPTOS("44Z").Gravado = 0

            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes "45" from this period's days plus the month's accumulated days, and records its
    ''' exempt part as "49" and "EX49". A computed amount is produced only when the period closes a
    ''' month (IsMesFin), while captured amounts are used in any period.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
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

                            ' The period's days are "DVIG", "DVAC", "SEPD" and "DPEND", minus the
                            ' net of "DAUS" over "DIASO".
                            Dim numdias As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                            numdias = numdias - (.Item("DAUS").Total - .Item("DIASO").Total)

                            ' A hire date inside the period replaces that count with calendar days
                            ' from hire to period end, inclusive, ignoring the day concepts; for
                            ' example, a hire on the 10th with a period ending on the 15th gives
                            ' 6.
                            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And _
                               mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then

                                numdias = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                            End If

                            ' The month's earlier days come from the same concepts'
                            ' AcumuladoMensual in mANUALES, so totalDias covers the month so far.
                            Dim NumdiasAM As Double = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual
                            NumdiasAM = NumdiasAM - (mANUALES("DAUS").AcumuladoMensual - mANUALES("DIASO").AcumuladoMensual)

                            Dim totalDias As Double = numdias + NumdiasAM
                            Dim diasmes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                            Dim UMA_Aux As Double = IIf(.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim Limite As Double = UMA_Aux * 30.4

                            Dim SMD_Aux As Double = IIf(mCONCEPTOS("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim LimUMA As Double = SMD_Aux * 30.4


                            ' Limite prorates 30.4 daily bases per 30 days, so a base of 100 and
                            ' 30 total days give 3040. LimUMA is the full 30.4-day ceiling less
                            ' the "EX49" already exempt this month, floored at 0.
                            Limite = (Limite / 30) * totalDias
                            LimUMA = LimUMA - mANUALES("EX49").AcumuladoMensual
                            LimUMA = IIf(LimUMA <= 0, 0, LimUMA)

                            Dim c_Aux As Double = 0
                            Dim Count_Aux As Double

                            ' A captured Cap1 is not capped by Limite; only its exempt part is
                            ' bounded by LimUMA.
                            If .Item("45").Capturado Then

                                c_Aux = .Item("45").Cap1

                                If c_Aux > LimUMA Then
                                    Count_Aux = LimUMA
                                Else
                                    Count_Aux = c_Aux
                                End If


                            ElseIf mPERIODO.IsMesFin Then

                                Dim porcentaje As Double
                                ' "C" workers use ValesDespensaCp and others use ValesDespensaSp.
                                ' Example: SueldoDiario 400, 30 days and 0.1 give 1200, under a
                                ' Limite of 3040, and with a LimUMA of 3040 all 1200 is exempt.
                                porcentaje = IIf(mTRABAJADOR.CategoriaFactor.Trim = "C", gPARAMS02.ValesDespensaCp, gPARAMS02.ValesDespensaSp)

                                c_Aux = (mTRABAJADOR.SueldoDiario * totalDias) * porcentaje


                                If c_Aux > Limite Then c_Aux = Limite
                                If c_Aux > LimUMA Then
                                    Count_Aux = LimUMA
                                Else
                                    Count_Aux = c_Aux
                                End If

                            End If

                            ' When neither branch ran, c_Aux and Count_Aux stay 0, so "45", "49"
                            ' and "EX49" are all written as 0 in periods that don't close a month.
                            .Item("45").Total = c_Aux

                            .Item("49").Total = Count_Aux
                            .Item("49").Exento = Count_Aux
                            .Item("EX49").Total = Count_Aux

                            ' Only the part above the exempt amount is added to "PSGR".
                            .Item("PSGR").Total += (.Item("45").Total - .Item("49").Exento)


                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces the "46" Total; otherwise the existing Total stays. The whole
    ''' amount is taxable because Exento is fixed at 0.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("46").Capturado = True Then
                    .Item("46").Total = .Item("46").Cap1
                End If

                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same pattern as "46" for "48": a captured Cap1 becomes Total, and Gravado equals
    ''' Total because Exento is 0.
    ''' </summary>
    Public Function p_48_INDEM_POR_RIESGO_ENFERMEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("48").Capturado = True Then
                    .Item("48").Total = .Item("48").Cap1
                End If

                .Item("48").Exento = 0
                .Item("48").Gravado = .Item("48").Total - .Item("48").Exento
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_48_INDEM_POR_RIESGO_ENFERMEDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies a captured Cap1 into the "890Z" Total and touches nothing else, so Exento and Gravado
    ''' keep their prior values.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("890Z").Capturado = True Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DEDUCCION"

    ''' <summary>
    ''' Copies a captured Cap1 into the "590Z" Total; a non-captured concept is left unchanged, and
    ''' no exempt or taxable split is made.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("590Z").Capturado = True Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uses the same pattern as "46" for "50": a captured Cap1 becomes Total, and the whole amount
    ''' is taxable because Exento is set to 0.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("50").Capturado = True Then
                    .Item("50").Total = .Item("50").Cap1
                End If

                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_ : " & ex.Message)
        End Try
    End Function
#End Region
End Class
