' Computes payroll perception concepts for one worker and period. Each concept is an entry in the
' concept collection, looked up by a string code. Most methods take the amount from the first
' nonzero captured value (Cap1, then Cap2, then Cap3) when the concept is marked Capturado.
' Otherwise they derive it from the worker, the period, or the global gPARAMS02 values. They then
' split the amount into Exento and Gravado and add portions into companion entries such as EX30,
' PGR2, PGR3 and EXEN. Order matters between methods: p_44Z reads and then zeroes 44, 44A and 28,
' and two different methods write concept 43.
Option Strict Off
Option Explicit On

Imports Procnasa.v5
Imports Espirit_INVERT.MOD_GLOBAL
Imports Espirit_INVERT.CLS_TIPOSDEC.CLS_TIPO_PERIODO
Imports Espirit_INVERT.CLS_ENUMS_MDIAS
Partial Public Class CLS_BAHIA
    Implements I_FORMULARIO
#Region "EXTENDIDAS"

    ''' <summary>
    ''' Computes concept 30 and splits it into an exempt part and a taxable part. The exempt part is
    ''' capped by 30 daily base units, less what EX30 has already accumulated for the year. Every
    ''' other method in this region shares this pattern: errors are shown in a message box rather
    ''' than rethrown, and the function returns no value.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' A captured Cap1 is a number of days paid at the daily wage. A captured Cap2 is a
            ' fixed amount. With both zero, the total is forced to 0.
            If mCONCEPTOS("30").Capturado Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else

                    mCONCEPTOS("30").Total = 0
                End If
            Else
                ' Without capture, Cap1 is still read as days, so an empty Cap1 gives a total of
                ' 0.
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            ' IIf evaluates both branches before it picks one. Exento_UMA chooses between
            ' UMA_Diario and SalarioMinimoDf as the daily base. For example, a base of 100 gives a
            ' yearly exemption ceiling of 3000.
            Dim mTotalSalarioMinimoSinAguinaldoActual As Double = IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' Subtracting the exemption already used this year makes the ceiling shrink across
            ' periods. With 1000 already in EX30, only 2000 remains.
            mTotalSalarioMinimoSinAguinaldoActual -= mANUALES("EX30").AcumuladoAnual
            ' The remaining ceiling is clamped at zero, so prior overuse makes the whole new
            ' amount taxable and never a negative exemption.
            mTotalSalarioMinimoSinAguinaldoActual = IIf((mTotalSalarioMinimoSinAguinaldoActual < 0), 0, mTotalSalarioMinimoSinAguinaldoActual)
            ' Worked case: Cap1=15 and SueldoDiario=300 give Total=4500. Against a remaining
            ' ceiling of 2000, EX30 gets 2000, PGR2 grows by 2500, Exento is 2000 and Gravado is
            ' 2500. Below the ceiling, everything is exempt and PGR2 grows by 0.
            If mCONCEPTOS("30").Total > mTotalSalarioMinimoSinAguinaldoActual Then
                mCONCEPTOS("EX30").Total = mTotalSalarioMinimoSinAguinaldoActual
                ' PGR2 is accumulated with +=, so it keeps whatever other concepts have already
                ' added to it.
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mTotalSalarioMinimoSinAguinaldoActual
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If

            Exit Function
        Catch ex As Exception
            ' The exception is swallowed after the message, so the caller keeps running with
            ' whatever totals were written before the failure.
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 31, taking its exemption from 15 daily base units. The ceiling does not
    ''' subtract any annual accumulation, unlike concept 30. The taxable excess goes into PGR3.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When not captured, Total is left as it already was, and only the exempt/taxable
                ' split below is recalculated.
                If .Item("31").Capturado Then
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
                ' Example: a base of 100 gives a ceiling of 1500. A Total of 2000 then yields
                ' EX31=1500, PGR3 += 500, Exento=1500 and Gravado=500.
                Dim mTotalSalarioMinimoSinAguinaldoActual As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("31").Total > mTotalSalarioMinimoSinAguinaldoActual Then
                    .Item("EX31").Total = mTotalSalarioMinimoSinAguinaldoActual
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = mTotalSalarioMinimoSinAguinaldoActual
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

                End If
            End With

            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 31A as a fully taxable amount and adds all of it into PGR2. A non-captured
    ''' concept keeps its existing Total, which is still added to PGR2.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    ' A captured Cap3 overrides the product. Otherwise the total is Cap1 times
                    ' Cap2; for example, Cap1=10 and Cap2=250 give 2500. If either factor is zero,
                    ' the total is 0.
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                    End If
                End If
                .Item("PGR2").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 32B from a captured Cap1 or Cap2, adds the full amount to PGR2, and marks
    ''' it entirely taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS("32B").Exento = 0
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
            End With
            Exit Function

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the concept 40 premium. If captured, it uses the first nonzero capture. If not
    ''' captured, it uses a fixed parameter amount, but only for qualifying workers. The amount is
    ''' then marked fully taxable.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TOTAL_SMGD As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS("40")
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
                    ' Only a worker whose trimmed CategoriaFactor is "S" and whose DAUS total is
                    ' exactly 0 gets the automatic amount. Any other non-captured worker keeps the
                    ' Total already present.
                    If mTRABAJADOR.CategoriaFactor.Trim() = "S" And mCONCEPTOS("DAUS").Total = 0 Then
                        .Total = gPARAMS02.PremioPuntualidadSc
                    End If
                End If
                ' Trab_p_punt is searched for the worker key wrapped in commas. For a list
                ' ",A1,B2," and key B2, the search text is ",B2,", so the list needs leading and
                ' trailing commas for its first and last keys to match. A nonzero InStr position
                ' counts as True, and the method then returns before Exento and Gravado are
                ' touched.
                If InStr(gPARAMS02.Trab_p_punt, "," & mTRABAJADOR.Clave.Trim & ",") Then Exit Function
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch ex As Exception : MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_40_PremioPuntualidad for concept 41. It uses PremioAsistenciaSc as the automatic
    ''' amount and Trab_p_asis as the list of worker keys whose exempt/taxable split is left
    ''' unchanged.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TOTAL_SMGD As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS("41")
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
                    If mTRABAJADOR.CategoriaFactor.Trim() = "S" And mCONCEPTOS("DAUS").Total = 0 Then
                        .Total = gPARAMS02.PremioAsistenciaSc
                    End If

                End If
                If InStr(gPARAMS02.Trab_p_asis, "," & mTRABAJADOR.Clave.Trim & ",") Then Exit Function
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch ex As Exception : MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the concept 42 contribution when it is not captured. The contribution is a
    ''' percentage of the wage earned for the counted days plus concept 14. It is capped, fully
    ''' exempt, and recorded in EX42 and EXEN. A captured value only sets Total; the split and the
    ''' EX42/EXEN entries are left untouched.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TotalFONDO As Double
        Dim vDiasAusentismo As Double = 0
        Dim vDiasAusentismosNom As Double = 0
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        If mCONCEPTOS("42").Capturado Then
                            If mCONCEPTOS("42").Cap1 <> 0 Then
                                mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                            Else
                                mCONCEPTOS("42").Total = 0
                            End If
                        Else
                            ' The monthly cap comes from the chosen daily base. For a base of 100:
                            ' 100*30.4166*10*0.13 = 3954.158, then halved to 1977.079.
                            Dim UMA_SALDO As Double = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            UMA_SALDO = UMA_SALDO * 30.4166 * 10 * 0.13
                            UMA_SALDO = UMA_SALDO / 2
                            Dim DiasPeriodo As Integer = mPERIODO.Dias
                            Dim DIASTRABNOM As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
                            vDiasAusentismo = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total + .Item("DDESC").Total + .Item("SEPD").Total
                            vDiasAusentismosNom = .Item("DAUS").Total


                            ' This assignment replaces the sum from the earlier line. Counted days
                            ' are DNOM plus the listed absence-type totals minus DAUS. For
                            ' example, DNOM 15, DVAC 2 and DAUS 1 give 16. A negative result is
                            ' floored at 0.
                            DIASTRABNOM = .Item("DNOM").Total + vDiasAusentismo - vDiasAusentismosNom
                            If DIASTRABNOM <= 0 Then
                                DIASTRABNOM = 0
                            End If
                            Dim PORCENTAJE_FAHORRO As Double
                            ' The rate depends only on the first character of the trimmed
                            ' TipoTrabajador: "S" selects FondoAhorroSp, and anything else selects
                            ' FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                PORCENTAJE_FAHORRO = gPARAMS02.FondoAhorroSp
                            Else
                                PORCENTAJE_FAHORRO = gPARAMS02.FondoAhorroCp
                            End If
                            ' Example: SueldoDiario 300, 16 days, concept 14 at 200 and a rate of
                            ' 0.13 give (4800+200)*0.13 = 650. This is under the 1977.079 cap, so
                            ' 650 stands.
                            TotalFONDO = ((mTRABAJADOR.SueldoDiario * DIASTRABNOM + .Item("14").Total) * PORCENTAJE_FAHORRO)

                            If TotalFONDO > UMA_SALDO Then
                                TotalFONDO = UMA_SALDO
                            End If
                            ' Cap1 is overwritten with the counted days, so after this call it
                            ' holds days rather than a captured amount.
                            .Item("42").Cap1 = DIASTRABNOM
                            .Item("42").Total = TotalFONDO
                            .Item("EX42").Total = TotalFONDO
                            ' EXEN is added to, not replaced, so each call adds this period's
                            ' exemption on top of the running total.
                            .Item("EXEN").Total += .Item("EX42").Total
                            .Item("42").Exento = TotalFONDO
                            .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                        End If
                    End With
                End With
            End With

        Catch ex As Exception : MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 42A only from captured values. A non-captured concept keeps its Total. Both
    ''' Exento and Gravado are always reset to 0.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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

        Catch ex As Exception : MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes concept 43 from the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado.
    ''' With all three zero, the previous Total remains. The whole amount is taxable. Concept 43 is
    ''' also written by p_43_LiquidacionFondoAhorroTrabajador, so whichever runs last decides the
    ''' Total.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("43").Cap1 <> 0 Then
                    .Item("43").Total = .Item("43").Cap1
                ElseIf .Item("43").Cap2 <> 0 Then
                    .Item("43").Total = .Item("43").Cap2
                ElseIf .Item("43").Cap3 <> 0 Then
                    .Item("43").Total = .Item("43").Cap3
                End If
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 44 from captured values, or else from the balance stored under saldo key 54.
    ''' Both Exento and Gravado end at 0.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                ElseIf Not mSALDOS("54") Is Nothing Then
                    .Total = mSALDOS("54").Saldo
                End If
                .Exento = 0
                .Gravado = 0
            End With


        Catch ex As Exception : MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as p_44_DevolucionFondoAhorroTrabajador, but for concept 44A and saldo key 54A.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                ElseIf Not mSALDOS("54A") Is Nothing Then
                    .Total = mSALDOS("54A").Saldo
                End If
                .Exento = 0
                .Gravado = 0
            End With


        Catch ex As Exception : MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 43 from captured values or from an annual figure, without touching Exento or
    ''' Gravado.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    ' Example: concept 54 accumulated at 6000 and concept 71 at 800 give 6000 -
                    ' 400 = 5600. A large enough concept 71 makes the result negative; nothing
                    ' clamps it.
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counterpart of p_43_LiquidacionFondoAhorroTrabajador for concept 43A. It reads the annual
    ''' accumulation of 54A and also subtracts half of concept 71.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    .Total = mCONCEPTOS("54A").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Combines concepts 44, 44A and 28 into 44Z and leaves 44Z with zero Exento and Gravado. It
    ''' must run after the methods that fill 44 and 44A; otherwise their amounts are missing from
    ''' the sum and are not zeroed.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' Example: 44 = 3000, 44A = 3000 and 28 = 500 give 44Z = 6500.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The three source totals are zeroed on both the captured and the non-captured
                ' path, so their amounts are reported only through 44Z. A second non-captured call
                ' would therefore produce 0.
                .Item("44").Total = 0 : .Item("44A").Total = 0 : .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45 and records its exempt portion in EX49, EXEN and concept 49. The
    ''' exemption is the lesser of the amount and 30 daily base units, rounded to whole units. When
    ''' the concept is not captured, the amount depends on a value that CLS_TRABAJADORc returns for
    ''' the worker, the exercise year and the accumulation month.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' The returned value is used both as a condition (nonzero means compute)
                        ' and as the day count for the calculation.
                        Dim VIGENTE_ASIST As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        If mCONCEPTOS("45").Capturado Then
                            ' Example: a base of 100.4 gives 3012 after rounding to 0 decimals.
                            Dim VALESDESPENSA_SMGDF As Double = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                            VALESDESPENSA_SMGDF = System.Math.Round(VALESDESPENSA_SMGDF, 0)
                            mCONCEPTOS("45").Total = mCONCEPTOS("45").Cap1
                            ' The exemption is the lower of Total and the ceiling. With the
                            ' ceiling at 3012, a Total of 2500 is fully exempt, while 3500 yields
                            ' 3012.
                            Dim vExen As Double = IIf(mCONCEPTOS("45").Total <= VALESDESPENSA_SMGDF, mCONCEPTOS("45").Total, VALESDESPENSA_SMGDF)
                            .Item("EX49").Total = vExen
                            .Item("EXEN").Total += .Item("EX49").Total
                            .Item("49").Exento = vExen
                            ' Gravado of 49 is taken from concept 49's own Total, not from 45.
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                        ElseIf VIGENTE_ASIST Then
                            ' With Option Strict Off, the Double is converted implicitly to an
                            ' Integer day count.
                            Dim DIASREF As Integer = VIGENTE_ASIST
                            Dim VALESDESPENSA_SMGDF As Double = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                            VALESDESPENSA_SMGDF = System.Math.Round(VALESDESPENSA_SMGDF, 0)


                            Dim TOTAL_ASIST As Double = 0
                            ' Total is reset first, so periods outside the condition below end
                            ' with a concept 45 amount of 0.
                            mCONCEPTOS("45").Total = 0
                            ' Only the first sequence of payroll types 1 or 2 computes an amount.
                            ' Any other type or sequence leaves TOTAL_ASIST at 0.
                            If (mPERIODO.TipoNomina = 1 And mPERIODO.SecuenciaActual = 1) Or
                                (mPERIODO.TipoNomina = 2 And mPERIODO.SecuenciaActual = 1) Then
                                Dim PORCNET As Double
                                If mCONCEPTOS("45").Capturado Then
                                    TOTAL_ASIST = mCONCEPTOS("45").Cap1
                                Else
                                    PORCNET = 0
                                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                        PORCNET = gPARAMS02.ValesDespensaSp
                                    Else
                                        PORCNET = gPARAMS02.ValesDespensaCp
                                    End If
                                    ' Example: SueldoDiario 300 for 30 days plus a concept 14 of
                                    ' 0, at a rate of 0.1, gives 900.
                                    TOTAL_ASIST = (mTRABAJADOR.SueldoDiario * DIASREF + .Item("14").Total) * PORCNET
                                End If
                            End If
                            If TOTAL_ASIST > VALESDESPENSA_SMGDF Then
                                TOTAL_ASIST = VALESDESPENSA_SMGDF
                            End If
                            ' Rounds only when the fraction is above one half: 123.7 becomes 124,
                            ' while 123.5 and 123.2 become 123. The cap is applied first, so it is
                            ' already a whole number.
                            If TOTAL_ASIST - Decimal.Truncate(CDec(TOTAL_ASIST)) > 0.5 Then
                                TOTAL_ASIST = Decimal.Truncate(CDec(TOTAL_ASIST)) + 1
                            Else
                                TOTAL_ASIST = Decimal.Truncate(CDec(TOTAL_ASIST))
                            End If

                            mCONCEPTOS("45").Total = TOTAL_ASIST
                            Dim vExen As Double = IIf(mCONCEPTOS("45").Total <= VALESDESPENSA_SMGDF, mCONCEPTOS("45").Total, VALESDESPENSA_SMGDF)
                            .Item("EX49").Total = vExen
                            .Item("EXEN").Total += .Item("EX49").Total
                            .Item("49").Exento = vExen
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                        End If
                    End With
                End With
            End With


        Catch ex As Exception : MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 46 only when Subsidio_Incap is nonzero. Cap1 days are paid at 40% of the
    ''' daily wage, Cap2 days at the full wage, and Cap3 is a direct amount. The Subsidio_Incap
    ''' value then decides whether the amount is exempt or taxable.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gPARAMS02.Subsidio_Incap <> 0 Then
                    If .Item("46").Cap1 <> 0 Then
                        ' Example: SueldoDiario 300 and Cap1 = 3 give 120 * 3 = 360.
                        .Item("46").Total = (mTRABAJADOR.SueldoDiario * 0.4) * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If
                    ' Mode 1 makes the whole amount taxable and mode 2 makes it all exempt. Any
                    ' other nonzero mode computes Total but leaves Exento and Gravado as they
                    ' were.
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        .Item("46").Exento = 0
                        .Item("46").Gravado = .Item("46").Total
                    End If
                    If gPARAMS02.Subsidio_Incap = 2 Then
                        .Item("46").Exento = .Item("46").Total
                        .Item("46").Gravado = 0
                    End If
                End If
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
#End Region

End Class
