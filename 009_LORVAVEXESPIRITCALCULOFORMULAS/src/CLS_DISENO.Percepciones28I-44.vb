' Works out, for one worker and one period, the Total, exempt (Exento) and taxed (Gravado) parts
' of each perception concept, writing them into the mCONCEPTOS collection that all methods share.
' Each concept item carries a Capturado flag with captured values Cap1 to Cap3. A captured value
' takes precedence; otherwise a formula, or the Total already present, is used. Several methods
' cap the exempt part against amounts accumulated in mANUALES, store that exempt part in an
' EX-prefixed companion item, and add any taxed excess with += to running totals such as PGR2,
' PSGR or EXEN, so each should run once per calculation. Some formulas read totals of other
' concepts (30, 21, 02G, 02R, 02Q) and day counters, so those must be filled first. An exception
' is shown in a message box, and anything written before it is kept.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULAR
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_DISENO
    Implements I_FORMULARIO


    Public Function p_28I_INTERESESFA(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'modificado 19 nov 2016
        Try


            ' When 28I is not captured, its Total keeps whatever value it already holds. Whatever
            ' that Total is, all of it becomes exempt and nothing is taxed.
            With mCONCEPTOS
                If .Item("28I").Capturado Then
                    .Item("28I").Total = .Item("28I").Cap1
                End If

                .Item("28I").Exento = .Item("28I").Total
                .Item("28I").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_28I_INTERESESFA() : " & ex.Message)
        End Try
    End Function
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'modificado 19 nov 2016
        Try


            ' Uses the same capture rule as 28I but the opposite split: Exento is forced to 0, so
            ' Gravado always equals Total.
            With mCONCEPTOS
                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Overridable, so a derived class can replace this year-end bonus calculation. It uses
    ''' mANUALES to limit the exemption to what remains of the yearly cap.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'modificado 17 agost 2016
        Try


            ' In captured mode, Cap1 is a number of days multiplied by the daily salary, and Cap2
            ' is a fixed amount used only when Cap1 is zero. If both are zero, Total is 0.
            ' Example: Cap1 15 with SueldoDiario 400 gives 6000.
            If mCONCEPTOS.Item("30").Capturado = True Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = (mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario)
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = (mCONCEPTOS.Item("30").Cap2)
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                ' When not captured, the same Cap1 times SueldoDiario formula applies. A Cap1 of
                ' zero therefore gives a Total of zero.
                mCONCEPTOS.Item("30").Total = (mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario)
            End If

            ' The yearly exempt cap is 30 daily UMA values when the concept's Exento_UMA flag is
            ' set, otherwise 30 daily SalarioMinimoDf values. The exempt amount already
            ' accumulated this year in EX30 is subtracted, and the result is floored at 0.
            ' Example: UMA_Diario 100 gives 3000; with 1200 already exempt, 1800 remains.
            Dim xEXENTO As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30.0#, gPARAMS02.SalarioMinimoDf * 30.0#)
            xEXENTO = xEXENTO - mANUALES.Item("EX30").AcumuladoAnual

            xEXENTO = IIf(xEXENTO < 0, 0, xEXENTO)
            If xEXENTO = 0 Then xEXENTO = 0
            ' A Total above the remaining cap is split: the cap becomes exempt and the rest is
            ' taxed and added to PGR2. Example: Total 6000 with 1800 remaining gives EX30 1800,
            ' Gravado 4200 and PGR2 increased by 4200.
            If mCONCEPTOS.Item("30").Total > xEXENTO Then
                mCONCEPTOS.Item("EX30").Total = xEXENTO
                ' PGR2 is accumulated with +=, so calling this method twice in one calculation
                ' adds the taxed excess twice.
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                'modificado unicamente cuando el agui se salio (para que no se pague en la ultima nomina)
                mCONCEPTOS.Item("30").Exento = xEXENTO
                mCONCEPTOS.Item("30").Gravado = (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento)
            Else
                ' When the Total fits within the remaining cap, it is wholly exempt. The PGR2
                ' addition on the next line is then zero, because EX30 equals Total.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = (mCONCEPTOS.Item("30").Total)
                mCONCEPTOS.Item("30").Gravado = (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento)
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    '31   PTU pagada

    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'modificado 17 agost 2016
        'nota cuando se acumula PGROP  y se saca aqui tambien la ptu no se graba por q en ptu todo es grabado sin exento 
        Try

            With mCONCEPTOS
                ' In captured mode, the first nonzero value among Cap1, Cap2 and Cap3 becomes
                ' Total, and 0 is used if all three are zero. When not captured, Total is left as
                ' it was.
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

                'cuando es aplcaUma se pone un parametro TRUE
                If .Item("31").Total > 0 Then

                    ' The yearly cap for this concept is 15 daily UMA or SalarioMinimoDf values,
                    ' chosen by Exento_UMA. The exemption already accumulated this year in EX31 is
                    ' subtracted, and the result is floored at 0.
                    Dim xEXENTO As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15.0#, gPARAMS02.SalarioMinimoDf * 15.0#)
                    xEXENTO = xEXENTO - mANUALES.Item("EX31").AcumuladoAnual

                    xEXENTO = IIf(xEXENTO < 0, 0, xEXENTO)
                    Dim xDIFE As Double
                    ' This period's amount is split against the remaining yearly cap, so Exento
                    ' plus Gravado equals this period's Total.
                    ' Example: cap 1500 with 1000 already exempt and 800 now leaves 500, so
                    ' Exento 500, Gravado 300, and 300 added to PGR2.
                    xDIFE = .Item("31").Total
                    If xDIFE > xEXENTO Then
                        .Item("EX31").Total = xEXENTO
                        .Item("PGR2").Total += (xDIFE - .Item("EX31").Total)
                        'modificado unicamente cuando el agui se salio (para que no se pague en la ultima nomina)
                        .Item("31").Exento = xEXENTO
                        .Item("31").Gravado = (xDIFE - .Item("31").Exento)
                    Else
                        ' When the Total fits within the remaining cap, it is all exempt, and PGR2
                        ' receives a zero addition.
                        .Item("EX31").Total = xDIFE
                        .Item("PGR2").Total += (xDIFE - .Item("EX31").Total)
                        .Item("31").Exento = xDIFE
                        .Item("31").Gravado = (xDIFE - .Item("31").Exento)
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' There is no Capturado check, so the captured values always decide. The first
                ' nonzero of Cap1, Cap2 and Cap3 wins; if all are zero, Total keeps its previous
                ' value because there is no Else branch.
                If .Item("31A").Cap1 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap1
                ElseIf .Item("31A").Cap2 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap2
                ElseIf .Item("31A").Cap3 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap3
                End If

                ' Exento is reset to 0 on every call, so the whole Total is taxed.
                .Item("31A").Exento = 0 'mod 11 agosto 2014 le cambie este porque se mantenia el calculo sin cambios
                .Item("31A").Gravado = (.Item("31A").Total - .Item("31A").Exento)

            End With

        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try

    End Function

    '34   CANASTA NAvIDEÑA
    Public Function p_34_CANASTANAVIDELNIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'modificado 17 agost 2016 sin uso anterior y posterior
        Try
            With mTRABAJADOR


                With mCONCEPTOS
                    ' In captured mode, the first nonzero of Cap1, Cap2 and Cap3 is used, or 0 if
                    ' all are zero.
                    If .Item("34").Capturado = True Then
                        If .Item("34").Cap1 <> 0 Then
                            .Item("34").Total = .Item("34").Cap1
                        ElseIf .Item("34").Cap2 <> 0 Then
                            .Item("34").Total = .Item("34").Cap2
                        ElseIf .Item("34").Cap3 <> 0 Then
                            .Item("34").Total = .Item("34").Cap3
                        Else
                            .Item("34").Total = 0
                        End If
                    Else
                        ' When not captured, the amount is 40% of concept 30's Total, so
                        ' p_30_AGUINALDO_ must run first. Example: a 30 Total of 6000 gives 2400.
                        Dim xVALOR As Double = .Item("30").Total * 40 / 100
                        .Item("34").Total = xVALOR
                    End If

                    ' Workers whose trimmed TipoTrabajador is CAD or CAV always get 0, even if a
                    ' value was captured.
                    If mTRABAJADOR.TipoTrabajador.Trim = "CAD" Or mTRABAJADOR.TipoTrabajador.Trim = "CAV" Then .Item("34").Total = 0


                    ' The amount is fully exempt: EX34 mirrors Total and is added to the EXEN
                    ' running total. The PGR2 addition is always zero here because EX34 equals
                    ' Total.
                    .Item("EX34").Total = .Item("34").Total
                    .Item("EXEN").Total += .Item("EX34").Total
                    .Item("PGR2").Total += (.Item("34").Total) - .Item("EX34").Total
                    .Item("34").Exento = .Item("34").Total
                    .Item("34").Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_34_CANASTANAVIDELNIA : " & ex.Message)
        End Try


    End Function

    '34A   CANASTA NAvIDEÑA 2020
    Public Function p_34A_CANASTANAVIDENA2020(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Cap1 replaces Total only in captured mode; otherwise Total is kept. The concept
                ' is entirely taxed, with no exempt part.
                If .Item("34A").Capturado = True Then
                    .Item("34A").Total = .Item("34A").Cap1
                End If

                .Item("34A").Exento = 0
                .Item("34A").Gravado = (.Item("34A").Total)
            End With

        Catch ex As Exception
            MessageBox.Show("p_34A_CANASTANAVIDENA2020 : " & ex.Message)
        End Try


    End Function


    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR
                Dim xValorSMSUF As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim xVarSM As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                Dim xTotDT As Double


                ' These incapacity and related day counters are added to the paid days used by the
                ' formula below.
                xTotDT = mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIAST").Total + mCONCEPTOS.Item("DIASM").Total
                Dim xDF As Double = mCONCEPTOS.Item("DIASF").Total
                Dim xDS As Double = mCONCEPTOS.Item("DIASO").Total
                Dim xDV As Double = mCONCEPTOS.Item("DIASP").Total
                Dim xDR As Double = mCONCEPTOS.Item("DIASR").Total 'd_prima_faltas
                Dim xDP As Double = mCONCEPTOS.Item("DIASS").Total

                Dim xTDias As Double = (mCONCEPTOS.Item("DNOM").Total + xTotDT)

                With mCONCEPTOS.Item("40")
                    ' A captured bonus takes Cap1 as is, and skips the exclusion list and the
                    ' formula.
                    If .Capturado Then
                        .Total = .Cap1
                    Else
                        ' Trab_p_punt is searched for the trimmed worker key wrapped in commas, so
                        ' only whole entries match, and the first and last entries match only if
                        ' the list also begins and ends with a comma. A match exits before Exento,
                        ' Gravado and EX40 are set, leaving their earlier values.
                        If InStr(gPARAMS02.Trab_p_punt, "," & mTRABAJADOR.Clave.Trim & ",") Then Exit Function
                        Dim xDIASPAGO As Double
                        ' When PagoVigencia is "NO", the absence days in DAUS are subtracted from
                        ' the paid days; any other value keeps them. Example: DVIG 15 and DAUS 2
                        ' give 13 days under "NO", and 15 otherwise.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            xDIASPAGO = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + xTotDT - mCONCEPTOS.Item("DAUS").Total

                        Else
                            xDIASPAGO = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + xTotDT

                        End If

                        Dim xDIAS_REAL_PERIODO As Double

                        ' Categories starting with Q (15 days) or S (7 days) use a fixed divisor.
                        ' Any other category divides by the period's own days.
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                            xDIAS_REAL_PERIODO = 15.0#
                        ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                            xDIAS_REAL_PERIODO = 7.0#
                        Else
                            xDIAS_REAL_PERIODO = mPERIODO.Dias
                        End If

                        Dim xBASE As Double

                        ' The base is the daily salary times paid days plus the totals of concepts
                        ' 21, 02G, 02R and 02Q, which must already be computed.
                        xBASE = (mTRABAJADOR.SueldoDiario * xDIASPAGO) + mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("02G").Total + mCONCEPTOS.Item("02R").Total + mCONCEPTOS.Item("02Q").Total

                        ' CategoriaFactor "C" reads the Cp and Cc parameters, and every other
                        ' value reads Sp and Sc. A positive percentage parameter (p) multiplies
                        ' the base. Otherwise a positive fixed parameter (c) is prorated by paid
                        ' days over period days. Example: Sc 700, a weekly divisor of 7 and 6 paid
                        ' days give 600. If both parameters are zero, Total is unchanged.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                .Total = xBASE * gPARAMS02.PremioPuntualidadCp
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc / xDIAS_REAL_PERIODO * xDIASPAGO
                            End If
                        Else
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = xBASE * gPARAMS02.PremioPuntualidadSp
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadSc / xDIAS_REAL_PERIODO * xDIASPAGO
                            End If
                        End If

                    End If

                    ' The bonus is always fully taxed, and EX40 receives a zero exempt amount.
                    .Exento = 0
                    .Gravado = .Total
                    mCONCEPTOS.Item("EX40").Total = .Exento

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function


    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR
                Dim xValorSMSUF As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim xVarSM As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                Dim xTotDT As Double


                xTotDT = mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIAST").Total + mCONCEPTOS.Item("DIASM").Total
                Dim xDF As Double = mCONCEPTOS.Item("DIASF").Total
                Dim xDS As Double = mCONCEPTOS.Item("DIASO").Total
                Dim xDV As Double = mCONCEPTOS.Item("DIASP").Total
                Dim xDR As Double = mCONCEPTOS.Item("DIASR").Total 'd_prima_faltas
                Dim xDP As Double = mCONCEPTOS.Item("DIASS").Total

                Dim xTDias As Double = (mCONCEPTOS.Item("DNOM").Total + xTotDT)

                ' Follows the same steps as p_40_PremioPuntualidad, but uses the Trab_p_asis
                ' exclusion list and the PremioAsistencia parameters.
                With mCONCEPTOS.Item("41")
                    If .Capturado Then
                        .Total = .Cap1
                    Else
                        If InStr(gPARAMS02.Trab_p_asis, "," & mTRABAJADOR.Clave.Trim & ",") Then Exit Function
                        Dim xDIASPAGO As Double
                        If gPARAMS02.PagoVigencia = "NO" Then
                            xDIASPAGO = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + xTotDT - mCONCEPTOS.Item("DAUS").Total

                        Else
                            xDIASPAGO = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + xTotDT

                        End If

                        Dim xDIAS_REAL_PERIODO As Double

                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                            xDIAS_REAL_PERIODO = 15.0#
                        ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                            xDIAS_REAL_PERIODO = 7.0#
                        Else
                            xDIAS_REAL_PERIODO = mPERIODO.Dias
                        End If

                        Dim xBASE As Double

                        xBASE = (mTRABAJADOR.SueldoDiario * xDIASPAGO) + mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("02G").Total + mCONCEPTOS.Item("02R").Total + mCONCEPTOS.Item("02Q").Total

                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = xBASE * gPARAMS02.PremioAsistenciaCp
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc / xDIAS_REAL_PERIODO * xDIASPAGO
                            End If
                        Else
                            ' Unlike p_40_PremioPuntualidad, for categories other than "C" the
                            ' fixed amount Sc is checked before the percentage Sp. So when both
                            ' are positive, the prorated fixed amount wins.
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaSc / xDIAS_REAL_PERIODO * xDIASPAGO
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = xBASE * gPARAMS02.PremioAsistenciaSp
                            End If
                        End If

                        ' A trimmed ClaveTipoNomina of "5" zeroes the computed bonus. This check
                        ' sits only in the formula branch, so a captured value is kept.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "5" Then
                            .Total = 0
                        End If

                    End If

                    .Exento = 0
                    .Gravado = .Total
                    mCONCEPTOS.Item("EX41").Total = .Exento

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    'aqui en este presupuesto se calcula fondo de ahorro
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, MOD_CALCULO As String)
        Dim xDIAT_PERIODO As Double
        Dim xDIAT_FONDO_ES As Double = 0
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mANUALES
                        With mCONCEPTOS
                            Dim xVSA As Double
                            ' Two separate switches are used: AplicaUma ("SI") picks the daily
                            ' value for the period ceiling xZSA, and the Exento_UMA flag picks the
                            ' daily value for the exempt cap.
                            Dim xVSElegido As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            Dim xVSElegidoUma As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            Dim xDTEx As Double = mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIAST").Total + mCONCEPTOS.Item("DIASM").Total
                            Dim xDVEX As Double

                            ' Vacation days from DVAC count toward the ceiling and the fund days,
                            ' except in MOD_CALCULO "F", where they are zeroed.
                            xDVEX = .Item("DVAC").Total

                            If MOD_CALCULO = "F" Then xDVEX = 0


                            xVSA = xVSElegido


                            Dim xZSA As Double

                            ' The monthly ceiling is the daily value times 30 times 10 times 0.13.
                            ' xZSA prorates it over 30 days by the worked, vacation, SEPD, DPEND
                            ' and DIASO days. Example: daily 100 gives 3900; over 15 days, xZSA is
                            ' 1950.
                            Dim xYSA As Double = xVSA * 30 * 10 * 0.13
                            xZSA = (xYSA / 30) * (.Item("DNOM").Total + xDVEX + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                            '**************************
                            'RESTO EXENTO
                            Dim XSGR_RESTO_EXENTO As Double = (xVSElegidoUma * 30 * 10 * 0.13) - mANUALES.Item("EX42").AcumuladoMensual

                            'se compara a ver si ay resto
                            XSGR_RESTO_EXENTO = IIf(XSGR_RESTO_EXENTO <= 0, 0, XSGR_RESTO_EXENTO)


                            Dim xDIAT_PROMEDIO As Double = mPERIODO.Dias


                            Dim xCALC As Double

                            ' The exempt cap below uses the same formula on the Exento_UMA value,
                            ' less EX42's AcumuladoMensual, which is a monthly accumulation rather
                            ' than the annual one used by 30 and 31. A captured Cap1 is not
                            ' limited by xZSA; only its exempt split is capped.
                            If .Item("42").Capturado Then
                                .Item("42").Total = .Item("42").Cap1
                                xCALC = .Item("42").Total



                                If xCALC > XSGR_RESTO_EXENTO Then
                                    .Item("42").Exento = XSGR_RESTO_EXENTO
                                Else
                                    .Item("42").Exento = xCALC
                                End If


                                ' In "F" mode, unless the concept is marked IsFiniquito, the
                                ' captured data is wiped: caps, Total and Exento become 0 and
                                ' Capturado is cleared, so a later run takes the formula path.
                                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                    xCALC = 0
                                    .Item("42").Exento = xCALC
                                    .Item("42").Cap1 = xCALC
                                    .Item("42").Cap2 = xCALC
                                    .Item("42").Cap3 = xCALC
                                    .Item("42").Total = xCALC
                                    .Item("42").Capturado = False
                                End If

                            Else

                                ' Exclusion by department and then by position uses the same
                                ' comma-wrapped matching. Exiting here leaves 42, EX42 and PSGR
                                ' untouched.
                                If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function

                                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function


                                ' Fund days combine vacation days (zero in "F" mode), DIASC,
                                ' DPEND, SEPD and the incapacity-type counters.
                                xDIAT_PERIODO = xDVEX + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total + xDTEx

                                ' DIASO days are removed from the absence count before absences
                                ' are subtracted. The resulting fund days are floored at 0.
                                Dim xDAUSENCIA As Double = .Item("DAUS").Total - .Item("DIASO").Total
                                xDIAT_FONDO_ES = .Item("DVIG").Total + xDIAT_PERIODO - xDAUSENCIA

                                If xDIAT_FONDO_ES <= 0 Then
                                    xDIAT_FONDO_ES = 0
                                End If
                                Dim xPORC_FONDO As Double

                                ' A trimmed TipoTrabajador starting with "S" uses FondoAhorroSp,
                                ' and anything else uses FondoAhorroCp. Payroll type "5" then
                                ' forces a rate of 0.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    xPORC_FONDO = gPARAMS02.FondoAhorroSp
                                Else
                                    xPORC_FONDO = gPARAMS02.FondoAhorroCp
                                End If

                                If mTRABAJADOR.ClaveTipoNomina.Trim = "5" Then
                                    xPORC_FONDO = 0
                                End If

                                ' The contribution is the daily salary times fund days, plus the
                                ' totals of 21 and 02R, times the rate. Example: 400 times 15 days
                                ' is 6000; at a rate of 0.1, the contribution is 600.
                                xCALC = (mTRABAJADOR.SueldoDiario * xDIAT_FONDO_ES + mCONCEPTOS("21").Total + mCONCEPTOS.Item("02R").Total) * xPORC_FONDO


                                ' Cap1 records the computed fund days without setting Capturado,
                                ' so in this branch it holds a result rather than an input.
                                .Item("42").Cap1 = xDIAT_FONDO_ES

                                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                    xCALC = 0
                                    .Item("42").Cap1 = xCALC
                                    .Item("42").Cap2 = xCALC
                                    .Item("42").Cap3 = xCALC
                                    .Item("42").Total = xCALC
                                    .Item("42").Capturado = False
                                End If


                                ' The formula amount is clamped to the period ceiling xZSA first,
                                ' and then split against the remaining exempt cap.
                                If xCALC > xZSA Then
                                    xCALC = xZSA
                                End If

                                If xCALC > XSGR_RESTO_EXENTO Then
                                    .Item("42").Exento = XSGR_RESTO_EXENTO
                                Else
                                    .Item("42").Exento = xCALC
                                End If
                            End If

                            ' Total is written from xCALC in both branches. In the captured branch
                            ' it equals Cap1, or 0 after an "F"-mode wipe.
                            .Item("42").Total = xCALC

                            .Item("EX42").Total = .Item("42").Exento
                            ' The taxed excess is added to PSGR rather than PGR2, using +=, so
                            ' repeated calls accumulate it again.
                            .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    '44 Devolucion Fondo Ahorro Trabajador
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("44")
                ' In captured mode, the first nonzero of Cap1, Cap2 and Cap3 is used, or 0 if all
                ' are zero.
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
                    ' When not captured, Total comes from the "54" balance in mSALDOS; if that
                    ' balance is absent, Total keeps its previous value.
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                    End If
                End If

                ' The refund is fully exempt: EX44 mirrors Total and Gravado is 0.
                mCONCEPTOS.Item("EX44").Total = .Total

                .Exento = .Total
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

End Class
