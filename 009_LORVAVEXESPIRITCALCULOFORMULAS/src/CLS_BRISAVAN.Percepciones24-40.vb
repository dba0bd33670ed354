' Computes the earnings concepts 24 to 40 of one payroll period for one worker. Each method reads
' captured inputs from the concept collection, writes that concept's Total, Exento and Gravado,
' and adds the Total into a group accumulator: PGR1, PGR2 or PGR3, plus PERC for concept 40. The
' methods share state only through mCONCEPTOS, so the accumulators grow with every call, and
' calling a method twice on the same collection adds its Total twice. They are declared without a
' return type and never assign a result, so all output lives in the collection. Errors are shown
' in a message box and not rethrown, so a failing item can leave the collection partly updated.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.Tablas
Imports LORVAVEX.ESPIRIT.CalculoPeriodo
Imports LORVAVEX.ESPIRIT.CalculoPeriodo.Conceptos

Partial Public Class CLS_BRISAVAN
    Implements I_FORMULARIO


    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the Total. If all three are zero, Total
    ''' keeps whatever value it already had and that value is still accumulated.
    ''' </summary>
    Function p_24_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                   , ByVal mPERIODO As CLS_PERIODO _
                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                'CAPTURADO
                If .Item("24").Cap1 <> 0 Then
                    ' Only Cap1 is scaled, by 9: Cap1 = 3 gives Total 27. Cap2 and Cap3 are taken
                    ' as entered.
                    .Item("24").Total = .Item("24").Cap1 * 9
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If

                ' Adds to the running group total. This assumes PGR1 was reset before the period's
                ' concepts are calculated.
                .Item("PGR1").Total += .Item("24").Total

                'SETEO LAS PROPIEDADES
                .Item("24").Exento = 0
                ' With Exento forced to 0, the whole Total is taxable.
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_24_AYUDA_TRANSPORTE_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads Cap1, Cap2 and Cap3 only when the concept is flagged as captured; otherwise Total is
    ''' left as found. Its Total goes into PGR2, not PGR1.
    ''' </summary>
    Function p_25_GARANTIA_COMPENSAT_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                   , ByVal mPERIODO As CLS_PERIODO _
                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                'CAPTURADO
                If .Item("25").Capturado Then

                    If .Item("25").Cap1 <> 0 Then
                        .Item("25").Total = .Item("25").Cap1
                    ElseIf .Item("25").Cap2 <> 0 Then
                        .Item("25").Total = .Item("25").Cap2
                    ElseIf .Item("25").Cap3 <> 0 Then
                        .Item("25").Total = .Item("25").Cap3
                    End If

                End If


                .Item("PGR2").Total += .Item("25").Total


                'SETEO LAS PROPIEDADES
                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_25_GARANTIA_COMPENSAT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same first-nonzero-capture rule as concept 24, but with no multiplier, and
    ''' accumulates into PGR1.
    ''' </summary>
    Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                   , ByVal mPERIODO As CLS_PERIODO _
                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                'CAPTURADO
                If .Item("27").Cap1 <> 0 Then
                    .Item("27").Total = .Item("27").Cap1
                ElseIf .Item("27").Cap2 <> 0 Then
                    .Item("27").Total = .Item("27").Cap2
                ElseIf .Item("27").Cap3 <> 0 Then
                    .Item("27").Total = .Item("27").Cap3
                End If


                .Item("PGR1").Total += .Item("27").Total


                'SETEO LAS PROPIEDADES
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero-capture rule, fully taxable, and accumulates into PGR1.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO _
                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                'CAPTURADO
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If


                .Item("PGR1").Total += .Item("29").Total


                'SETEO LAS PROPIEDADES
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Derives the amount as Cap1 days times the worker's daily salary. It then splits that amount
    ''' into an exempt part, capped at 30 minimum wages less the exemption already used this year
    ''' (EX30's AcumuladoAnual in mANUALES), and a taxable part that goes into PGR2.
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                   , ByVal mPERIODO As CLS_PERIODO _
                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                   , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            ' Both branches end with Cap1 × SueldoDiario, which is zero when Cap1 is zero. For
            ' example, 15 days at 400 gives 6000.
            If mCONCEPTOS.Item("30").Capturado Then

                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If

            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If


            'VALIDO SI PASA DE LOS SMG
            Dim nSMdf As Double = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30)
            ' Remaining yearly exemption. With a minimum wage of 200 the cap is 6000; if 4500 was
            ' already exempted this year, 1500 remains.
            nSMdf -= mANUALES.Item("EX30").AcumuladoAnual
            ' Clamps the remainder at zero once the yearly cap is used up, so the exempt part can
            ' never be negative.
            nSMdf = IIf(nSMdf < 0, 0, nSMdf)

            'PAGA DIRECTO
            If mCONCEPTOS.Item("30").Total > nSMdf Then
                ' Over the cap: with 2000 paid and 1500 remaining, EX30 and Exento become 1500 and
                ' Gravado becomes 500. That 500 is what PGR2 receives.
                mCONCEPTOS.Item("EX30").Total = nSMdf
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = nSMdf
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' Within the cap, the whole payment is exempt, so PGR2 gets 0 and Gravado is 0.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uses the first-nonzero-capture rule. This is the only concept here that accumulates into
    ''' PGR3.
    ''' </summary>
    Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO _
                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                'CAPTURADO
                If .Item("31").Cap1 <> 0 Then
                    .Item("31").Total = .Item("31").Cap1
                ElseIf .Item("31").Cap2 <> 0 Then
                    .Item("31").Total = .Item("31").Cap2
                ElseIf .Item("31").Cap3 <> 0 Then
                    .Item("31").Total = .Item("31").Cap3
                End If

                .Item("PGR3").Total += .Item("31").Total

                'SETEO LAS PROPIEDADES
                .Item("31").Exento = 0
                .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-nonzero-capture rule, fully taxable, and accumulates into PGR1.
    ''' </summary>
    Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO _
                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                'CAPTURADO
                If .Item("31A").Cap1 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap1
                ElseIf .Item("31A").Cap2 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap2
                ElseIf .Item("31A").Cap3 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap3
                End If


                .Item("PGR1").Total += .Item("31A").Total


                'SETEO LAS PROPIEDADES
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only Cap1 is used here; Cap2 and Cap3 are ignored. When captured with Cap1 = 0 the Total is
    ''' zeroed, and when not captured it is left as found.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO _
                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                'CAPTURADO
                If mCONCEPTOS.Item("32B").Capturado Then

                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If

                End If


                .Item("PGR2").Total += .Item("32B").Total


                'SETEO LAS PROPIEDADES
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When captured, takes Cap1 as the bonus. Otherwise computes it from the worker type, the
    ''' minimum wage, absences, incapacities and days worked. Either way it adds the bonus to PGR1
    ''' and PERC and marks it fully taxable.
    ''' </summary>
    Overridable Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                    , ByVal mPERIODO As CLS_PERIODO _
                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim nPremio As Double
        Dim nSALMINGENdf As Double
        Dim nSMdf As Double
        Dim nFLTS As Integer = 0
        Dim nFLTSREP As Integer = 0
        Dim nINCAPS As Integer = 0
        Dim nDIASTRAB As Integer = 0
        ' Set when the C-type formula has already prorated by days worked, so the later absence
        ' proration is not applied a second time.
        Dim bCalculoDiasReducidosPremioPuntualidad As Boolean = False

        Try

            With mCONCEPTOS

                '***** OBTENGO EL SM SEGUN EL PERIODO
                nSALMINGENdf = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                '***** OBTENGO EL SALARIO MINIMO DEFINIDO
                nSMdf = gPARAMS02.SalarioMinimoDf

                '----***** 2009 - 02 - 18 *****---- DETECTAR CUANDO UN TRABAJADOR  *****
                '----***** NO APLICA PREMIO DE PUNTUALIDAD ALGUIN PERIODO *****
                If .Item("40").Capturado Then

                    ' A captured value skips every rule below and is accumulated here, because the
                    ' accumulation at the end sits inside the Else branch.
                    .Item("40").Total = .Item("40").Cap1
                    .Item("PGR1").Total += .Item("40").Total
                    .Item("PERC").Total += .Item("40").Total

                Else

                    ' Gives the bonus factor per type. Types not listed leave nPremio at 0.
                    Select Case mTRABAJADOR.TipoTrabajador.Trim()
                        Case "SA", "SAA", "SAB"
                            nPremio = 0.1
                        Case "SB", "SBB", "SBF"
                            nPremio = 0
                        Case "SBA", "SBG"
                            nPremio = 7.5
                        Case "SBD", "SBE"
                            nPremio = 15.0
                    End Select


                    Select Case mTRABAJADOR.TipoTrabajador.Trim
                        ' Only these four types are checked for absences, incapacities and
                        ' re-entry in the period.
                        Case "SBA", "SBD", "SBE", "SBG"

                            '----------------------------------
                            ' FALTAS NO REPOSICION 
                            '----------------------------------
                            Dim sTMPFLTS As String = "(cve146='" & mTRABAJADOR.Clave & "') and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") _
                                                   & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S')"
                            ' Counts rows of type F or S for this worker between the period's cut
                            ' dates. Any such row later cancels the bonus.
                            nFLTS = gdtFALTAS.Select(sTMPFLTS).Length

                            '----------------------------------
                            ' FALTAS REPOSICION
                            '----------------------------------
                            sTMPFLTS = "(cve146='" & mTRABAJADOR.Clave & "') and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") _
                                                  & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='P')"
                            ' Counts rows of type P, which reduce the bonus day by day instead of
                            ' cancelling it.
                            nFLTSREP = gdtFALTAS.Select(sTMPFLTS).Length

                            '----------------------------------
                            ' INCAPACIDADES
                            '----------------------------------
                            sTMPFLTS = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "') and (fecha>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") _
                                                     & "' and fecha<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')"
                            ' Counts incapacity rows in the same date range. Each row reduces the
                            ' days paid by one.
                            nINCAPS = gdtINCAPACIDADES.Select(sTMPFLTS).Length

                            '----------------------------------
                            ' SI HUBO REINGRESO O BAJA
                            '----------------------------------
                            If (mTRABAJADOR.UltimoMovimiento = "A" Or _
                                mTRABAJADOR.UltimoMovimiento = "R") And _
                               (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And _
                                mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Then

                                ' Counts days from the hire or re-entry date to the period end,
                                ' inclusive. A move on day 10 of a period ending on day 15 gives 6
                                ' days.
                                nDIASTRAB = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaFinal) + 1

                                ' Caps the count at the 15 days of a half-month.
                                nDIASTRAB = IIf(nDIASTRAB <= 15, nDIASTRAB, 15)

                            End If


                    End Select

                    Select Case mTRABAJADOR.TipoTrabajador.Trim
                        ' C types use the configured minimum wage and the PremioPuntualidadCp
                        ' factor over a half-month (30 / 2). With 200 and 0.1 the full bonus is
                        ' 300.
                        Case "CA", "CB", "CC", "CE", "CEA", "CEB", "CEC", "CAA", "CAB"

                            If (mTRABAJADOR.UltimoMovimiento = "A" Or _
                                mTRABAJADOR.UltimoMovimiento = "R") And _
                               (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And _
                                mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Then

                                ' Days actually worked come from the DVIG, DIAS and DPEND totals,
                                ' so those must already be calculated. With 10 days, 300 / 15 × 10
                                ' = 200.
                                nDIASTRAB = .Item("DVIG").Total + .Item("DIAS").Total() + .Item("DPEND").Total
                                .Item("40").Total = nSMdf * gPARAMS02.PremioPuntualidadCp * 30 / 2 / 15 * nDIASTRAB
                                bCalculoDiasReducidosPremioPuntualidad = True
                            Else
                                .Item("40").Total = nSMdf * gPARAMS02.PremioPuntualidadCp * 30 / 2

                            End If

                        ' CD workers get no bonus.
                        Case "CD"
                            .Item("40").Total = 0

                        Case "SA", "SAA", "SAB", "SB", "SBB", "SBF"


                            ' Half-month amount from the configured minimum wage. SB, SBB and SBF
                            ' have a factor of 0, so their result is 0.
                            .Item("40").Total = nSMdf * nPremio * 30 / 2

                        Case "SBA", "SBD", "SBE", "SBG"

                            ' Any F or S absence cancels the bonus outright.
                            If nFLTS > 0 Then
                                .Item("40").Total = 0
                            Else
                                If nFLTSREP > 0 Or nINCAPS > 0 Then

                                    ' Without a re-entry in the period, a full 15-day half-month
                                    ' is assumed before deductions.
                                    If nDIASTRAB = 0 Then
                                        nDIASTRAB = 15
                                    End If

                                    ' Daily rate times the remaining days. With 200 and 7.5 the
                                    ' rate is 50, and 15 days less 2 P absences and 1 incapacity
                                    ' gives 12 × 50 = 600. Math.Max keeps the result from going
                                    ' negative.
                                    .Item("40").Total = nSALMINGENdf * nPremio / 2 / 15 * Math.Max(0, nDIASTRAB - (nFLTSREP + nINCAPS))

                                Else

                                    If nDIASTRAB = 0 Then
                                        ' No deductions and no re-entry, so the full half-month is
                                        ' paid: 200 × 7.5 / 2 = 750.
                                        .Item("40").Total = nSALMINGENdf * nPremio / 2
                                    Else
                                        .Item("40").Total = nSALMINGENdf * nPremio / 2 / 15 * nDIASTRAB
                                    End If
                                End If
                            End If

                    End Select


                    ' PERIODO REDUCCIONES (QUINCENAL)
                    If Mid(mTRABAJADOR.TipoTrabajador, 1, 1) = "C" And mTRABAJADOR.DiasAusentismo > 0 And Not bCalculoDiasReducidosPremioPuntualidad Then
                        ' C types with absences, not already prorated above, are scaled by the
                        ' days worked out of 15. The first letter is checked on the untrimmed
                        ' type.
                        .Item("40").Total = .Item("40").Total / 15 * (.Item("DVIG").Total + .Item("DIAS").Total() + .Item("DPEND").Total)

                    Else
                        '***** SEMANAL *****
                        Select Case mTRABAJADOR.TipoTrabajador.Trim
                            ' Weekly prorating by days worked over the period's days, which
                            ' assumes mPERIODO.Dias is not zero. C types with no absences reach
                            ' this Select, match no case and stay unchanged.
                            Case "SA", "SAA", "SAB", "SB", "SBB", "SBF"
                                .Item("40").Total = .Item("40").Total / mPERIODO.Dias * (.Item("DVIG").Total + .Item("DIAS").Total() + .Item("DPEND").Total)
                            Case "SBA", "SBD", "SBE", "SBG"
                                ' Only the untouched full amount is prorated. Amounts already
                                ' computed per day or zeroed by absences are left as they are.
                                If nFLTS = 0 And nFLTSREP = 0 And nINCAPS = 0 And nDIASTRAB = 0 Then
                                    .Item("40").Total = .Item("40").Total / mPERIODO.Dias * (.Item("DVIG").Total + .Item("DIAS").Total() + .Item("DPEND").Total)
                                End If
                        End Select

                    End If

                    '----------------------------------------
                    '----***** 2009 - 02 - 18 *****---- 
                    'asignar valor a conceptos de percepciones 
                    .Item("PGR1").Total += .Item("40").Total
                    ' Concept 40 is the only one in these methods that also feeds PERC.
                    .Item("PERC").Total += .Item("40").Total

                    '----------------------------------------

                End If

                'SETEO LAS PROPIEDADES
                .Item("40").Exento = 0
                ' The bonus is fully taxable whether it was captured or calculated.
                .Item("40").Gravado = .Item("40").Total - .Item("40").Exento

            End With

        Catch ex As Exception
            ' The message box is the only error report. Whatever was already added to PGR1 or PERC
            ' before the failure stays in place.
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try
    End Function


End Class
