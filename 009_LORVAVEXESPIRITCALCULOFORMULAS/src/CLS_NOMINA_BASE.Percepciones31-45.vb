' Computes several payroll perceptions for one worker and period: concept 31 (PTU), bonuses 40 and
' 41, fund contribution 42, payouts 44 and 44A, their combination 44Z, and vouchers 45. Each is
' stored in the shared concept collection under a string key. The methods follow one pattern. A
' captured amount (Capturado with Cap1–Cap3) overrides the formula. Otherwise the amount comes
' from day counts and earnings already held in other concepts, such as 01, 02, DNOM, DVIG and
' DAUS, and from the global parameter object gPARAMS02, and is then capped and split into exempt
' and taxable parts. Several methods depend on values written by others: 44 and 44A read 42's
' Total, 44A adds to the EX44 value 44 sets, and 44Z sums and then clears 44, 44A and 28, so call
' order matters. Each method catches its own errors and shows them in a message box, keeping
' whatever was written up to that point; none assigns a return value.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.DALC
Imports LORVAVEX.Data
Imports LORVAVEX.ESPIRIT.CONCEPTOS.CLS_CONCEPTO

Partial Public Class CLS_NOMINA_BASE : Implements I_FORMULARIO

    ''' <summary>
    ''' When captured, the first nonzero of Cap1, Cap2 and Cap3 becomes Total. When not captured,
    ''' Total keeps whatever it already held and only the exempt/taxable split is recalculated.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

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

                ' The exempt ceiling is 15 times either the daily UMA or the minimum wage, chosen
                ' by the concept's Exento_UMA flag; for example, a daily value of 100 gives a
                ' ceiling of 1500.
                Dim TopeExento As Double = CDbl(IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))
                ' Example: with a ceiling of 1500 and Total 2000, EX31 becomes 1500, PGR2 grows by
                ' 500, Exento is 1500 and Gravado is 500.
                If .Item("31").Total > TopeExento Then

                    .Item("EX31").Total = TopeExento
                    ' PGR2 is added to rather than set, so it holds this excess on top of anything
                    ' already placed there.
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = TopeExento
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

                Else

                    ' Under the ceiling the whole amount is exempt, so the PGR2 addition is zero
                    ' and Gravado ends at 0.
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured amount uses only Cap1. Otherwise the bonus is either a percentage of concepts 01
    ''' plus 02 or a monthly amount prorated over bonus days, then capped at one daily UMA or
    ''' minimum wage per DNOM day. Exento is always forced to 0, so Gravado equals Total.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR
                With mPERIODO
                    ' AplicaUma must be exactly "SI" to use the UMA; any other text falls back to
                    ' the minimum wage.
                    Dim bonoTope As Double = CDbl(IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    Dim topeExento As Double = CDbl(IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    Dim dias_x_mes As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                    Dim dias_pagados As Double = mCONCEPTOS("DNOM").Total
                    ' Example: a daily base of 100 and 15 DNOM days give a cap of 1500.
                    Dim bonoTopeEx As Double = bonoTope * dias_pagados

                    Dim factor As Double = 0
                    Dim dias_pago_bono As Double = 0
                    Dim prima_util_cp As Double = 0
                    With mCONCEPTOS("40")
                        If .Capturado = True Then
                            .Total = .Cap1
                        Else
                            ' Workers in Trab_p_punt are skipped and the concept's fields stay
                            ' untouched. The key is searched wrapped in commas, so an entry
                            ' matches only if the parameter string has a comma on both sides of
                            ' it, including the first and last entries.
                            If InStr(gPARAMS02.Trab_p_punt, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then Exit Function
                            ' Bonus days are DVIG plus SEPD and DPEND; DAUS is subtracted only
                            ' when PagoVigencia is "NO".
                            If gPARAMS02.PagoVigencia = "NO" Then
                                dias_pago_bono = (mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total) - mCONCEPTOS("DAUS").Total
                            Else
                                dias_pago_bono = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                            End If
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                            ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                            End If
                            prima_util_cp = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total
                            ' Category "C" uses the Cp/Cc parameters, and any other category uses
                            ' Sp/Sc. The percentage rule fires only when its rate is positive and
                            ' the fixed amount is zero, and the reverse for the fixed rule. If
                            ' both are set or both are zero, Total is not reassigned and keeps its
                            ' previous value.
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                If gPARAMS02.PremioPuntualidadCp > 0 And gPARAMS02.PremioPuntualidadCc = 0 Then
                                    .Total = prima_util_cp * gPARAMS02.PremioPuntualidadCp
                                ElseIf gPARAMS02.PremioPuntualidadCp = 0 And gPARAMS02.PremioPuntualidadCc > 0 Then
                                    ' Example: a monthly amount of 1500 in a 30-day month with 15
                                    ' bonus days gives 1500 / 30 * 15 = 750.
                                    .Total = gPARAMS02.PremioPuntualidadCc / dias_x_mes * dias_pago_bono
                                End If
                            Else
                                If gPARAMS02.PremioPuntualidadSp > 0 And gPARAMS02.PremioPuntualidadSc = 0 Then
                                    .Total = prima_util_cp * gPARAMS02.PremioPuntualidadSp
                                ElseIf gPARAMS02.PremioPuntualidadSp = 0 And gPARAMS02.PremioPuntualidadSc > 0 Then
                                    .Total = gPARAMS02.PremioPuntualidadSc / dias_x_mes * dias_pago_bono
                                End If
                            End If
                            ' The cap applies only to the calculated bonus, never to a captured
                            ' one.
                            If .Total >= bonoTopeEx Then
                                .Total = bonoTopeEx
                            End If
                            'Revision de Topes
                        End If

                        .Exento = 0
                        .Gravado = .Total - .Exento
                    End With

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computed exactly like concept 40, but with concept 41, the exclusion list Trab_p_asis and
    ''' the PremioAsistencia parameters.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR
                With mPERIODO

                    Dim bonoTope As Double = CDbl(IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    Dim topeExento As Double = CDbl(IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    Dim dias_x_mes As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                    Dim dias_pagados As Double = mCONCEPTOS("DNOM").Total
                    Dim bonoTopeEx As Double = bonoTope * dias_pagados

                    Dim factor As Double = 0
                    Dim dias_pago_bono As Double = 0
                    Dim prima_util_cp As Double = 0
                    With mCONCEPTOS("41")
                        If .Capturado = True Then
                            .Total = .Cap1
                        Else
                            ' This uses the same comma-wrapped lookup as concept 40; a listed
                            ' worker exits with concept 41 unchanged.
                            If InStr(gPARAMS02.Trab_p_asis, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then Exit Function
                            If gPARAMS02.PagoVigencia = "NO" Then
                                dias_pago_bono = (mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total) - mCONCEPTOS("DAUS").Total
                            Else
                                dias_pago_bono = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                            End If
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                            ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                            End If
                            prima_util_cp = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total
                            ' As in concept 40, when both parameters of the pair are set or both
                            ' are zero, no rule fires and Total keeps its prior value before the
                            ' cap below.
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                If gPARAMS02.PremioAsistenciaCp > 0 And gPARAMS02.PremioAsistenciaCc = 0 Then
                                    .Total = prima_util_cp * gPARAMS02.PremioAsistenciaCp
                                ElseIf gPARAMS02.PremioAsistenciaCp = 0 And gPARAMS02.PremioAsistenciaCc > 0 Then
                                    .Total = gPARAMS02.PremioAsistenciaCc / dias_x_mes * dias_pago_bono
                                End If
                            Else
                                If gPARAMS02.PremioAsistenciaSp > 0 And gPARAMS02.PremioAsistenciaSc = 0 Then
                                    .Total = prima_util_cp * gPARAMS02.PremioAsistenciaSp
                                ElseIf gPARAMS02.PremioAsistenciaSp = 0 And gPARAMS02.PremioAsistenciaSc > 0 Then
                                    .Total = gPARAMS02.PremioAsistenciaSc / dias_x_mes * dias_pago_bono
                                End If
                            End If
                            If .Total >= bonoTopeEx Then
                                .Total = bonoTopeEx
                            End If
                            'Revision de Topes
                        End If

                        ' Exento is zeroed even for captured amounts, so the whole amount always
                        ' lands in Gravado.
                        .Exento = 0
                        .Gravado = .Total - .Exento
                    End With

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When MOD_CALCULO is "F", the DVAC, DVAA and SEPVA days are dropped from the day counts. In
    ''' that mode, unless IsFiniquito is set, the concept is also zeroed and its captured flag is
    ''' cleared.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)

        Dim capturado As Double
        Try

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' base_sbc picks the UMA or the minimum wage by the AplicaUma text, while
                        ' base_uma picks it by the Exento_UMA flag. The first feeds the cap on the
                        ' amount, the second feeds the exempt ceiling.
                        Dim base_sbc As Double = CDbl(IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        Dim base_uma As Double = CDbl(IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                        Dim dias_pagados As Double = .Item("DVAC").Total + .Item("DVAA").Total + .Item("SEPVA").Total
                        Dim dias_x_mes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        If MOD_CALCULO = "F" Then dias_pagados = 0

                        ' The cap is 13% of ten times a 30.4-day month, prorated by 30 over the
                        ' counted days. For example, a base of 100 gives 3952 per month, about
                        ' 131.73 per day, so 15 days cap the amount at about 1976.
                        Dim base_TopeGravado As Double = base_sbc * 30.4 * 10 * 0.13
                        base_TopeGravado = (base_TopeGravado / 30) * (.Item("DNOM").Total + dias_pagados + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                        ' The exempt ceiling uses 30-day months. A base of 100 gives 3900, less
                        ' the EX42 already accumulated for the month in mANUALES, and never below
                        ' zero; for example, 1000 already exempt leaves 2900.
                        Dim topeExento As Double = base_uma * 30 * 10 * 0.13
                        topeExento = topeExento - mANUALES("EX42").AcumuladoMensual
                        topeExento = CDbl(IIf(topeExento <= 0, 0, topeExento))
                        Dim dias_x_periodo As Double = mPERIODO.Dias

                        ' A captured amount is split against the exempt ceiling but is not limited
                        ' by base_TopeGravado.
                        If mCONCEPTOS("42").Capturado = True Then

                            mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                            capturado = mCONCEPTOS("42").Total
                            ' Clearing Cap1–Cap3 and Capturado here also leaves capturado at 0, so
                            ' Exento and the final Total become 0.
                            If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                                capturado = 0
                                mCONCEPTOS("42").Cap1 = capturado
                                mCONCEPTOS("42").Cap2 = capturado
                                mCONCEPTOS("42").Cap3 = capturado
                                mCONCEPTOS("42").Total = capturado
                                mCONCEPTOS("42").Capturado = False
                            End If

                            If capturado > topeExento Then
                                mCONCEPTOS("42").Exento = topeExento
                            Else
                                mCONCEPTOS("42").Exento = capturado
                            End If
                        Else
                            ' Departments in NoPagaFondoDepto and positions in NoPagaFondoPuesto
                            ' get no calculated amount: the function returns with concept 42 and
                            ' PSGR untouched. Both lists use the same comma-wrapped match.
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                Exit Function
                            End If
                            Dim total_x_mes As Double = .Item("DVIG").Total + dias_pagados + .Item("SEPD").Total + .Item("DPEND").Total
                            Dim tot_24_pagados As Double = dias_pagados + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                            Dim total_24_inca As Double = .Item("DAUS").Total - .Item("DIASO").Total
                            ' This replaces the value from the line above. The result is DVIG plus
                            ' DVAC-type days, DIASC, DPEND and SEPD, minus the DAUS days not
                            ' offset by DIASO, and it is floored at zero.
                            total_x_mes = .Item("DVIG").Total + tot_24_pagados - total_24_inca
                            If total_x_mes <= 0 Then total_x_mes = 0
                            Dim tot_mes_base As Double = .Item("01").Total + .Item("02").Total
                            ' The rate pair is chosen here by the first letter of TipoTrabajador,
                            ' not by CategoriaFactor: "S" uses Sp/Sc and anything else uses Cp/Cc.
                            ' If neither rule fires, capturado stays at its default 0.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                If gPARAMS02.FondoAhorroSp > 0 And gPARAMS02.FondoAhorroSc = 0 Then
                                    capturado = tot_mes_base * gPARAMS02.FondoAhorroSp
                                ElseIf gPARAMS02.FondoAhorroSp = 0 And gPARAMS02.FondoAhorroSc > 0 Then
                                    capturado = gPARAMS02.FondoAhorroSc / dias_x_mes * total_x_mes
                                End If
                            Else
                                If gPARAMS02.FondoAhorroCp > 0 And gPARAMS02.FondoAhorroCc = 0 Then
                                    capturado = tot_mes_base * gPARAMS02.FondoAhorroCp
                                ElseIf gPARAMS02.FondoAhorroCp = 0 And gPARAMS02.FondoAhorroCc > 0 Then
                                    capturado = gPARAMS02.FondoAhorroCc / dias_x_mes * total_x_mes
                                End If
                            End If

                            ' Cap1 stores the day count used for proration, not an amount.
                            mCONCEPTOS("42").Cap1 = total_x_mes
                            mCONCEPTOS("42").Total = capturado

                            If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                                capturado = 0
                                mCONCEPTOS("42").Cap1 = capturado
                                mCONCEPTOS("42").Cap2 = capturado
                                mCONCEPTOS("42").Cap3 = capturado
                                mCONCEPTOS("42").Total = capturado
                                mCONCEPTOS("42").Capturado = False
                            End If

                            ' The cap is applied to capturado after Total was set above; the
                            ' assignment after both branches writes the capped value back into
                            ' Total.
                            If capturado > base_TopeGravado Then
                                capturado = base_TopeGravado
                            End If
                            If capturado > topeExento Then
                                mCONCEPTOS("42").Exento = topeExento
                            Else
                                mCONCEPTOS("42").Exento = capturado
                            End If
                        End If


                        mCONCEPTOS("42").Total = capturado
                        ' PSGR's Gravado is overwritten, not accumulated, with the taxable part of
                        ' concept 42.
                        mCONCEPTOS("PSGR").Gravado = mCONCEPTOS("42").Total - mCONCEPTOS("42").Exento

                    End With

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured amount takes the first nonzero Cap and is fully exempt. Otherwise the amount is
    ''' the balance under key 54 plus concept 42's Total, also fully exempt, so p_42 must already
    ''' have run for the period.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("44")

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
                    mCONCEPTOS("EX44").Total = .Exento
                Else
                    ' If no balance 54 exists, Total and Exento are not reset and keep their prior
                    ' values before 42 is added.
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    ' EX44 is set here, replacing any earlier value, whereas p_44A adds to it.
                    mCONCEPTOS("EX44").Total = .Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This mirrors p_44 but reads balance 54A. It also adds concept 42's Total, the same
    ''' contribution p_44 adds.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("44A")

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
                    ' Without a 54A balance, the prior Total and Exento are kept and only 42 is
                    ' added.
                    If mSALDOS("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    ' This adds to EX44 instead of replacing it, so p_44 must run first. The
                    ' captured branch above also adds to EX44, keeping what p_44 stored.
                    mCONCEPTOS("EX44").Total += .Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Combines 44, 44A and 28 into 44Z, then zeroes those three Totals so the amounts appear only
    ''' once. It must run after them; a second run without capture would sum the zeros and leave 44Z
    ''' at 0.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("44Z").Capturado = True Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    Else
                        .Item("44Z").Total = 0
                    End If
                Else
                    ' Example: 44 = 3000, 44A = 3000 and 28 = 200 give 44Z = 6200.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The source Totals are cleared even when 44Z was captured, so the captured amount
                ' stands in for them rather than adding to them.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                ' 44Z carries no exempt or taxable split; the exempt amounts written by p_44 and
                ' p_44A stay in EX44.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 or a rate-based amount is split against a monthly exempt ceiling. The exempt
    ''' part is written to both 45 and 49, and the taxable part is added to PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        ' The day count is DVIG, DVAC, SEPD, DPEND, DVAA and SEPVA, minus the DAUS
                        ' days not offset by DIASO.
                        Dim dias_pagados As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAA").Total + .Item("SEPVA").Total
                        dias_pagados = dias_pagados - (.Item("DAUS").Total - .Item("DIASO").Total)

                        Dim fecha_ingreso As Date = mTRABAJADOR.FechaIngreso
                        ' A worker whose FechaIngreso falls inside the period gets the days from
                        ' that date through FechaFinal inclusive instead; for example, starting on
                        ' the 10th with the period ending on the 15th gives 6 days.
                        If (fecha_ingreso >= mPERIODO.FechaInicial And fecha_ingreso <= mPERIODO.FechaFinal) Then
                            dias_pagados = DateDiff(DateInterval.Day, CType(mTRABAJADOR.FechaIngreso, Date), CType(mPERIODO.FechaFinal, Date)) + 1
                        End If
                        Dim dias_x_mes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        Dim base_uma As Double = CDbl(IIf(mCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                        ' The exempt ceiling is 30 daily UMA or minimum wages, chosen by
                        ' Exento_UMA, less the EX49 already accumulated this month and floored at
                        ' zero; for example, 100 daily with 1000 used leaves 2000.
                        Dim topeExento As Double = CDbl(IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                        topeExento = topeExento - mANUALES("EX49").AcumuladoMensual
                        topeExento = CDbl(IIf(topeExento <= 0, 0, topeExento))

                        Dim base_sbc = base_uma * 30.4
                        ' The cap uses a 30.4-day month divided by the actual days in the month.
                        ' For example, 100 daily in a 30-day month with 15 counted days gives 3040
                        ' / 30 * 15 = 1520.
                        Dim topeGravado As Double = (base_sbc / dias_x_mes) * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total + .Item("DVAA").Total + .Item("SEPVA").Total)

                        Dim capturado As Double = 0
                        Dim Exento As Double = 0

                        Dim base_bono As Double = .Item("01").Total + .Item("02").Total

                        ' Captured vouchers skip the topeGravado limit and are only split against
                        ' the exempt ceiling.
                        If mCONCEPTOS("45").Capturado = True Then
                            capturado = mCONCEPTOS("45").Cap1
                            If capturado > topeExento Then
                                Exento = topeExento
                            Else
                                Exento = capturado
                            End If
                        Else

                            ' Rates are chosen by CategoriaFactor "C" as in concepts 40 and 41,
                            ' and again nothing is calculated when both or neither of the pair are
                            ' set.
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                If gPARAMS02.ValesDespensaCp > 0 And gPARAMS02.ValesDespensaCc = 0 Then
                                    capturado = base_bono * gPARAMS02.ValesDespensaCp
                                ElseIf gPARAMS02.ValesDespensaCp = 0 And gPARAMS02.ValesDespensaCc > 0 Then
                                    capturado = (gPARAMS02.ValesDespensaCc / dias_x_mes) * dias_pagados
                                End If
                            Else
                                If gPARAMS02.ValesDespensaSp > 0 And gPARAMS02.ValesDespensaSc = 0 Then
                                    capturado = base_bono * gPARAMS02.ValesDespensaSp
                                ElseIf gPARAMS02.ValesDespensaSp = 0 And gPARAMS02.ValesDespensaSc > 0 Then
                                    capturado = (gPARAMS02.ValesDespensaSc / dias_x_mes) * dias_pagados
                                End If
                            End If

                            If capturado > topeGravado Then
                                capturado = topeGravado
                            End If
                            If capturado > topeExento Then
                                Exento = topeExento
                            Else
                                Exento = capturado
                            End If

                        End If
                        ' Nothing is written when the amount is zero, so 45, 49 and PSGR keep
                        ' their earlier values. The Gravado of 45 is never set here, and
                        ' PSGR.Total is accumulated rather than replaced.
                        If capturado > 0 Then
                            .Item("45").Total = capturado
                            .Item("49").Total = Exento
                            .Item("45").Exento = Exento
                            .Item("PSGR").Total += .Item("45").Total - .Item("45").Exento
                        End If

                    End With

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


End Class
