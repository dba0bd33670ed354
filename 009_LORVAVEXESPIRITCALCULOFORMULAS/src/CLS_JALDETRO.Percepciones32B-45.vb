' Computes a set of earning concepts for one worker and period. Each function reads and writes
' entries of the mCONCEPTOS collection, keyed by code. Each function either takes a captured value
' from an entry's Cap fields or derives an amount from day-count concepts, the worker's daily
' wage, balances in mSALDOS and rates in the shared gPARAMS02 object, then sets Total and the
' Exento/Gravado split. Several functions add to the accumulator entries PGR1, PGR2 or PSGR with
' +=, so each should run once per pass. Some read Totals that other code produces (day counts and
' concepts 14, 44, 44A, 28, 71), so those must be filled first, and p_44Z zeroes 44, 44A and 28
' after combining them.
Imports LORVAVEX.ESPIRIT.BDCOMUN

Partial Public Class CLS_JALDETRO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Sets 32B's Total from the first non-zero of Cap1 and Cap2, or 0 when the entry is captured
    ''' but both are zero. A non-captured entry keeps the Total it already holds. No value is
    ''' returned; the results live in the concept entries.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If mCONCEPTOS("32B").Capturado Then
                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0
                    End If
                End If
                ' PGR2 accumulates with +=, so calling this twice in one pass adds 32B's Total
                ' twice.
                .Item("PGR2").Total += .Item("32B").Total
                ' Exento is forced to 0, so Gravado equals Total; for example, Cap1 500 gives
                ' Total 500 and Gravado 500.
                mCONCEPTOS("32B").Exento = 0
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - (mCONCEPTOS("32B").Exento)
            End With

        Catch ex As Exception

            ' The exception is shown and swallowed. Fields assigned before the failure keep their
            ' new values, and the caller carries on as if the call succeeded.
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)

        End Try



    End Function


    ''' <summary>
    ''' A captured entry takes Cap1 directly. Otherwise the paid days are counted, capped at the
    ''' period limit, adjusted for pending, incapacity and absence days, and then multiplied by the
    ''' daily base and by a percentage chosen by the worker's factor category.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            ' AplicaUma equal to "SI" picks UMA_Diario as the daily base; any other text picks
            ' SalarioMinimoDf. IIf evaluates both arguments and returns Object, which is converted
            ' to Double here.
            Dim UMA As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS("40")

                ' A period category whose first character is Q caps the base days at 15; any other
                ' category caps them at 7.
                Dim Limite As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 7)


                Dim DT As Double = 0
                Dim Pl_PremioPunt As Double = 0
                ' Factor category "C" (after trimming) selects PremioPuntualidadCp; anything else
                ' selects PremioPuntualidadSp. The value is used as a multiplier of the day-based
                ' amount.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    Pl_PremioPunt = gPARAMS02.PremioPuntualidadCp
                Else
                    Pl_PremioPunt = gPARAMS02.PremioPuntualidadSp
                End If


                ' A captured entry uses Cap1 even when it is zero; there is no fallback to Cap2 or
                ' Cap3 here.
                If .Capturado Then
                    .Total = .Cap1
                Else
                    ' Only these five day concepts count toward the cap. Pending days are added
                    ' afterwards, so they can push the count above Limite.
                    DT = mCONCEPTOS("DNOM").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DIASZ").Total
                    ' Example with a 7-day limit: DNOM 6 + DVAC 2 = 8, capped to 7; DPEND 1 gives
                    ' 8; DINCAP 2 and DAUS 1 give 5. A negative count becomes 0.
                    DT = IIf(DT > Limite, Limite, DT)

                    DT += mCONCEPTOS("DPEND").Total
                    DT -= mCONCEPTOS("DINCAP").Total
                    DT -= mCONCEPTOS("DAUS").Total
                    DT = IIf(DT < 0, 0, DT)
                    If DT < 0 Then DT = 0
                    ' Cap3 records the day count the amount was based on.
                    .Cap3 = DT
                    ' With a base of 100, 5 days and a factor of 0.1, the premium is 100 × 5 × 0.1
                    ' = 50.
                    Dim P_PremioPunt = UMA * DT
                    .Total = P_PremioPunt * Pl_PremioPunt
                    .Cap3 = DT
                    ' Any DIASF or DIASS days cancel the premium. Cap3 has already been written by
                    ' then, so Cap3 can show days while Total is 0.
                    If mCONCEPTOS("DIASF").Total + mCONCEPTOS("DIASS").Total > 0 Then
                        .Total = 0
                    End If
                End If

                ' Exento is always 0, so the full Total is Gravado. Nothing is added to an
                ' accumulator concept here.
                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes 40A from Cap1 when captured, otherwise keeps its existing Total, then adds it to PGR1
    ''' and marks it fully taxable.
    ''' </summary>
    Public Function p_40A_DESPENSA_C_MONTO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("40A").Capturado Then
                    .Item("40A").Total = .Item("40A").Cap1
                End If
                ' PGR1 receives the Total whether or not it was captured, so a non-captured entry
                ' contributes whatever Total it already holds.
                .Item("PGR1").Total += .Item("40A").Total
                .Item("40A").Exento = 0
                .Item("40A").Gravado = mCONCEPTOS("40A").Total - mCONCEPTOS("40A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40A_DESPENSA_C_MONTO : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Uses the same day counting, cap and floor as p_40_PremioPuntualidad. A captured entry falls
    ''' back through Cap1, Cap2 and Cap3 to 0. The percentage comes from PremioAsistenciaCp or
    ''' PremioAsistenciaSp, and no DIASF/DIASS check zeroes the result.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            Dim UMA As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS("41")
                Dim Limite As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 7)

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

                    Dim mDiasT As Double = 0
                    mDiasT = mCONCEPTOS("DNOM").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DIASZ").Total
                    ' Example for a Q period: DNOM 14 + DIASC 3 = 17, capped to 15; DAUS 2 gives
                    ' 13. With a base of 100 and a factor of 0.1, Total is 130.
                    mDiasT = IIf(mDiasT > Limite, Limite, mDiasT)

                    mDiasT += mCONCEPTOS("DPEND").Total
                    mDiasT -= mCONCEPTOS("DINCAP").Total
                    mDiasT -= mCONCEPTOS("DAUS").Total
                    mDiasT = IIf(mDiasT < 0, 0, mDiasT)
                    If mDiasT < 0 Then mDiasT = 0

                    Dim Monto = UMA * mDiasT

                    .Cap3 = mDiasT
                    ' Factor category "C" after trimming selects the Cp rate; every other value
                    ' selects the Sp rate.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Total = Monto * gPARAMS02.PremioAsistenciaCp
                    Else
                        .Total = Monto * gPARAMS02.PremioAsistenciaSp
                    End If

                    .Cap3 = mDiasT
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Computes concept 42 and its exempt part. A captured entry takes Cap1. Otherwise the amount
    ''' is (daily wage × counted days + concept 14 Total) × a rate chosen by worker type, capped at
    ''' Limite. The exempt part is the amount limited by LimiteEx42, and the taxable remainder goes
    ''' to PSGR.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                     ByVal MOD_CALCULO As String)
        Dim DT As Double = 0
        Dim DIASC As Double = 0
        Dim DAUS As Double = 0

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES

                            Dim FondoAhorro As Double = 0


                            ' mUma drives the cap on the amount and mUmaEx42 drives the exempt
                            ' cap. The exempt choice tests the Boolean Exento_UMA, not the "SI"
                            ' text.
                            Dim mUma As Double = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim mUmaEx42 As Double = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' Example: mUma 100 gives 100 × 30.4166 × 10 × 0.13 = 3954.158, halved
                            ' to 1977.079.
                            Dim Limite = mUma * 30.4166 * 10 * 0.13
                            Limite = Limite / 2

                            ' Same formula with 30 instead of 30.4166 and no halving: mUmaEx42 100
                            ' gives 3900, and 1000 already accumulated leaves 2900. A result at or
                            ' below 0 becomes 0.
                            Dim LimiteEx42 = mUmaEx42 * 30 * 10 * 0.13
                            ' Inside the With mANUALES block, .Item reads mANUALES, so the amount
                            ' already used this month comes from the annual collection. The EX42
                            ' written at the end is in mCONCEPTOS.
                            LimiteEx42 -= .Item("EX42").AcumuladoMensual
                            LimiteEx42 = IIf(LimiteEx42 <= 0, 0, LimiteEx42)
                            Dim P_FondoAhorro As Double = 0

                            Dim Dias = mPERIODO.Dias

                            ' In the captured branch Cap1 holds an amount; in the computed branch
                            ' Cap1 holds a day count.
                            If mCONCEPTOS("42").Capturado Then

                                If mCONCEPTOS("42").Cap1 <> 0 Then
                                    mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                                    FondoAhorro = mCONCEPTOS("42").Total
                                Else
                                    FondoAhorro = 0
                                    mCONCEPTOS("42").Total = FondoAhorro
                                End If

                                ' In calculation mode "F", an entry not flagged IsFiniquito is
                                ' cleared: every Cap field and Total go to 0 and Capturado becomes
                                ' False, so a later call takes the computed branch. Exento then
                                ' also ends at 0.
                                If MOD_CALCULO = "F" And Not (mCONCEPTOS("42").IsFiniquito) Then
                                    FondoAhorro = 0
                                    mCONCEPTOS("42").Cap1 = FondoAhorro
                                    mCONCEPTOS("42").Cap2 = FondoAhorro
                                    mCONCEPTOS("42").Cap3 = FondoAhorro
                                    mCONCEPTOS("42").Total = FondoAhorro
                                    mCONCEPTOS("42").Capturado = False
                                End If

                                ' Exento is the smaller of the amount and the remaining exempt
                                ' limit; for example, an amount of 3000 with 2900 remaining gives
                                ' Exento 2900.
                                If FondoAhorro > LimiteEx42 Then
                                    mCONCEPTOS("42").Exento = LimiteEx42
                                Else
                                    mCONCEPTOS("42").Exento = FondoAhorro
                                End If
                            Else

                                DT = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DFXV").Total
                                DIASC = mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DDESC").Total + mCONCEPTOS("SEPD").Total
                                DAUS = mCONCEPTOS("DAUS").Total

                                ' Counted days are DNOM plus the DIASC sum, minus DAUS. For
                                ' example, DNOM 10 and DVAC 3 with DAUS 1 gives 12; a negative
                                ' result is set to 0.
                                DT = mCONCEPTOS("DNOM").Total + DIASC - DAUS

                                If DT <= 0 Then DT = 0

                                Dim DiasTot = DT
                                ' A worker type whose first character is S selects FondoAhorroSp;
                                ' any other type selects FondoAhorroCp.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    P_FondoAhorro = gPARAMS02.FondoAhorroSp
                                Else
                                    P_FondoAhorro = gPARAMS02.FondoAhorroCp
                                End If


                                ' Concept 14's Total is added before the rate is applied, so it
                                ' must be set before this runs. Example: 200 × 12 + 100 = 2500,
                                ' which at a rate of 0.1 gives 250.
                                FondoAhorro = (((mTRABAJADOR.SueldoDiario * DiasTot) + mCONCEPTOS("14").Total)) * P_FondoAhorro

                                mCONCEPTOS("42").Cap1 = DT
                                mCONCEPTOS("42").Total = FondoAhorro

                                If MOD_CALCULO = "F" And Not (mCONCEPTOS("42").IsFiniquito) Then
                                    FondoAhorro = 0
                                    mCONCEPTOS("42").Cap1 = FondoAhorro
                                    mCONCEPTOS("42").Cap2 = FondoAhorro
                                    mCONCEPTOS("42").Cap3 = FondoAhorro
                                    mCONCEPTOS("42").Total = FondoAhorro
                                    mCONCEPTOS("42").Capturado = False
                                End If

                                ' The cap applies only on the computed branch. It comes after
                                ' Total was first written, so the final Total assignment below
                                ' stores the capped value.
                                If FondoAhorro > Limite Then
                                    FondoAhorro = Limite
                                End If
                                If FondoAhorro > LimiteEx42 Then
                                    mCONCEPTOS("42").Exento = LimiteEx42
                                Else
                                    mCONCEPTOS("42").Exento = FondoAhorro
                                End If
                            End If

                            ' Both branches end here: Total takes FondoAhorro, EX42 mirrors
                            ' Exento, and PSGR accumulates Total − Exento with +=.
                            mCONCEPTOS("42").Total = FondoAhorro
                            mCONCEPTOS("EX42").Total = mCONCEPTOS("42").Exento
                            mCONCEPTOS("PSGR").Total += (mCONCEPTOS("42").Total - mCONCEPTOS("EX42").Total) 'CUAL ES ?

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' A captured entry takes the first non-zero Cap field, or 0; a non-captured entry keeps its
    ''' Total. Exento and Gravado are both 0, and nothing is accumulated.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Uses the first non-zero Cap field regardless of Capturado; when all three are zero, the
    ''' existing Total stays. The full Total goes to PGR1 and to Gravado.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            With mCONCEPTOS

                If .Item("43").Cap1 <> 0 Then
                    .Item("43").Total = .Item("43").Cap1
                ElseIf .Item("43").Cap2 <> 0 Then
                    .Item("43").Total = .Item("43").Cap2
                ElseIf .Item("43").Cap3 <> 0 Then
                    .Item("43").Total = .Item("43").Cap3
                End If

                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' A captured entry takes the first non-zero Cap field, or 0. Otherwise Total becomes the Saldo
    ''' of balance 54.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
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
                    ' When balance 54 is Nothing, Total keeps whatever value it already had.
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                    End If
                End If
                ' Exento and Gravado are both 0, so this amount stays out of the taxable and
                ' exempt splits.
                .Exento = 0
                .Gravado = 0
            End With


        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same rules as p_44_DevolucionFondoAhorroTrabajador, but it writes concept 44A from balance
    ''' 54A.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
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
                .Exento = 0
                .Gravado = 0
            End With


        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' A captured entry takes the first non-zero Cap field, or 0. Otherwise concept 43 is derived
    ''' from the annual accumulation of 54 and concept 71. Exento and Gravado are left as they were.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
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
                    ' Example: AcumuladoAnual 12000 and a 71 Total of 800 give 12000 − 400 =
                    ' 11600. The result is not floored at 0.
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Company-side counterpart that writes concept 43A; captured entries follow the same Cap
    ''' fallback to 0.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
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
                    ' Same formula as the worker side, reading the company's 54A and 71.
                    .Total = mCONCEPTOS("54A").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Combines 44, 44A and 28 into 44Z and then zeroes those three Totals in every case. It must
    ''' therefore run after they are calculated, and a second non-captured call sets 44Z to 0.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' When the entry is captured but every Cap field is zero, the existing 44Z Total
                ' is kept rather than set to 0.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' Example: 44 of 5000, 44A of 5000 and 28 of 300 give a 44Z of 10300.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes concept 45 and its exempt part EX49. Days are the paid-day concepts minus
    ''' incapacity and the listed day kinds. The amount comes from Cap1 or from parameters chosen by
    ''' worker type, computed amounts are capped per period, the exempt part is capped by a monthly
    ''' limit less what EX49 has accumulated, and the taxable remainder goes to PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES
                            ' Days in the calendar month of the period's start date, used to
                            ' prorate a fixed monthly amount; for example, February in a non-leap
                            ' year gives 28.
                            Dim DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                            Dim mDiasT = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DFXV").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DIASZ").Total + mCONCEPTOS("SEPD").Total
                            ' mDiasT has no floor at 0. A negative count yields a non-positive
                            ' amount, and the final block only runs for amounts above 0.
                            mDiasT -= mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total
                            mDiasT -= mCONCEPTOS("DIASF").Total
                            mDiasT -= mCONCEPTOS("DIASJ").Total
                            mDiasT -= mCONCEPTOS("DIASP").Total
                            mDiasT -= mCONCEPTOS("DIASR").Total
                            mDiasT -= mCONCEPTOS("DIASS").Total
                            mDiasT -= mCONCEPTOS("DIASX").Total

                            Dim Uma As Double = IIf(mCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim UmaEx45 As Double = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' Period cap: the base × 30.4 is split across SecuenciasMes, then
                            ' divided by 7 and multiplied by the counted days. For example, base
                            ' 100, 4 sequences and 7 days give 3040 / 4 = 760, then 760 / 7 × 7 =
                            ' 760.
                            Dim LimiteTotal = (Uma * 30.4)
                            LimiteTotal = LimiteTotal / mPERIODO.SecuenciasMes
                            LimiteTotal = (LimiteTotal / 7) * mDiasT

                            Dim LimiteTotalEx45 = (UmaEx45 * 30.4)
                            ' The monthly exempt amount already used is read directly from
                            ' mANUALES("EX49").AcumuladoMensual; a result at or below 0 becomes 0.
                            LimiteTotalEx45 -= mANUALES("EX49").AcumuladoMensual
                            LimiteTotalEx45 = IIf(LimiteTotalEx45 <= 0, 0, LimiteTotalEx45)

                            Dim ValesDespensa As Double = 0

                            Dim ExentoTotal As Double = 0

                            ' A captured entry uses Cap1 without the period cap; only the exempt
                            ' cap applies.
                            If mCONCEPTOS("45").Capturado Then
                                ValesDespensa = mCONCEPTOS("45").Cap1
                                If ValesDespensa > LimiteTotalEx45 Then
                                    ExentoTotal = LimiteTotalEx45
                                Else
                                    ExentoTotal = ValesDespensa
                                End If
                            Else
                                ValesDespensa = 0
                                ' Total and Cap3 are written before the amount is known, so an
                                ' amount that ends at 0 leaves Total at 0 with Cap3 holding the
                                ' days.
                                mCONCEPTOS("45").Total = 0
                                mCONCEPTOS("45").Cap3 = mDiasT
                                Dim P_Vales As Double = 0
                                ' For type S, ValesDespensaSc alone prorates a fixed monthly
                                ' amount and ValesDespensaSp alone is a rate on wages. If both or
                                ' neither are non-zero, the amount stays 0. Example: Sc 1000, a
                                ' 30-day month and 15 days give 500.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then

                                    If (gPARAMS02.ValesDespensaSc > 0) And (gPARAMS02.ValesDespensaSp = 0) Then
                                        P_Vales = gPARAMS02.ValesDespensaSc
                                        ValesDespensa = (P_Vales / DiasMes) * mDiasT
                                    End If

                                    If (gPARAMS02.ValesDespensaSc = 0) And (gPARAMS02.ValesDespensaSp > 0) Then
                                        P_Vales = gPARAMS02.ValesDespensaSp
                                        ValesDespensa = (mTRABAJADOR.SueldoDiario * mDiasT) * P_Vales
                                    End If

                                End If

                                ' Type C follows the same rules with ValesDespensaCc and
                                ' ValesDespensaCp. A type starting with any other letter gets 0.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then

                                    If (gPARAMS02.ValesDespensaCc > 0) And (gPARAMS02.ValesDespensaCp = 0) Then
                                        P_Vales = gPARAMS02.ValesDespensaCc
                                        ValesDespensa = (P_Vales / DiasMes) * mDiasT
                                    End If

                                    If (gPARAMS02.ValesDespensaCc = 0) And (gPARAMS02.ValesDespensaCp > 0) Then
                                        P_Vales = gPARAMS02.ValesDespensaCp
                                        ValesDespensa = (mTRABAJADOR.SueldoDiario * mDiasT) * P_Vales
                                    End If

                                End If

                                ' Only the computed amount is limited by the period cap.
                                If ValesDespensa > LimiteTotal Then ValesDespensa = LimiteTotal

                                If ValesDespensa > LimiteTotalEx45 Then
                                    ExentoTotal = LimiteTotalEx45
                                Else
                                    ExentoTotal = ValesDespensa
                                End If

                            End If

                            ' Nothing is written back when the amount is 0 or less: a captured
                            ' Cap1 of 0 leaves 45's previous Total and Exento as they were, and
                            ' EX49 and PSGR are untouched.
                            If ValesDespensa > 0 Then
                                mCONCEPTOS("45").Total = ValesDespensa

                                ' EX49 in mCONCEPTOS receives this period's exempt amount, the
                                ' same figure stored in 45's Exento.
                                mCONCEPTOS("EX49").Total = ExentoTotal


                                mCONCEPTOS("45").Exento = ExentoTotal
                                mCONCEPTOS("PSGR").Total += (mCONCEPTOS("45").Total - mCONCEPTOS("45").Exento)
                            End If

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

End Class
