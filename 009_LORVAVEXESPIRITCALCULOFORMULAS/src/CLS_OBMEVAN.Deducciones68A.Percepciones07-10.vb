' Computes payroll concepts for a worker by reading and writing entries of a shared concepts
' collection keyed by concept code. Each method sets an entry's Total, Exento and Gravado and adds
' amounts into accumulator entries such as PGR1, PGR2, HRSEX, HRSTR and EXEN. The first methods
' handle single concepts (68A, 07, 08, 08A) from captured values or from other concepts' values.
' p_10_HORAS_EXTRAS_ merges overtime rows by week, splits hours into double and triple, and prices
' them through helper functions that return arrays holding the amount, the exempt part, the
' taxable part and a running exempt figure. Accumulators are incremented rather than assigned, so
' running a method twice adds its amount twice.
#Region "Imports"

Imports LORVAVEX.ESPIRIT.DALC.Datos
Imports RHProcnasa.Tools
#End Region
Partial Public Class CLS_OBMEVAN : Implements I_FORMULARIO

#Region "Conceptos"
    ''' <summary>
    ''' Takes the captured Cap1 of 68A when the concept was captured, otherwise copies Cap1 of
    ''' concept 27H. A negative result is floored to zero, the whole amount is taxable, and nothing
    ''' is added to an accumulator.
    ''' </summary>
    Function d_68A_PrestamoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("68A").Capturado = True Then
                    .Item("68A").Total = .Item("68A").Cap1
                Else
                    .Item("68A").Total = .Item("27H").Cap1
                End If

                ' Example: a 27H Cap1 of -50 gives a Total of 0 and a Gravado of 0.
                If .Item("68A").Total <= 0 Then .Item("68A").Total = 0
                .Item("68A").Exento = 0
                .Item("68A").Gravado = .Item("68A").Total - .Item("68A").Exento
            End With

        Catch ex As Exception
            ' Errors are shown to the user and not rethrown; the function returns no value, so the
            ' caller cannot tell that it failed.
            MessageBox.Show("d_68A_PrestamoEspecial : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When 07 is not captured, the entry keeps whatever Total it already holds. Either way that
    ''' Total is added into PGR1 and treated as fully taxable.
    ''' </summary>
    Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                '---------------------------------------------------------------------------------------------
                '07	    Compensación hojas RET
                '---------------------------------------------------------------------------------------------

                If .Item("07").Capturado = True Then .Item("07").Total = .Item("07").Cap1

                ' PGR1 is incremented, so a second call in the same calculation would add 07
                ' twice.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as p_07_CompensacionRET, for concept 08: a captured Cap1 replaces the
    ''' Total, the Total is added into PGR1, and all of it is taxable.
    ''' </summary>
    Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                '---------------------------------------------------------------------------------------------
                '08	    Compensación hojas EXT
                '---------------------------------------------------------------------------------------------

                If .Item("08").Capturado = True Then .Item("08").Total = .Item("08").Cap1

                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Unlike 07 and 08, the Total is zeroed first, so an uncaptured 08A starts from zero instead
    ''' of a prior value, and the result goes to PGR2.
    ''' </summary>
    Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                '---------------------------------------------------------------------------------------------
                '08A	    Compensación CCT
                '---------------------------------------------------------------------------------------------
                .Item("08A").Total = 0
                mTRABAJADOR.LoadKardexBasico()
                Dim Salario As Double

                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else

                    ' Without a capture, the amount is 16 days of either UMA_Diario or
                    ' SalarioMinimoDf, minus the Total of concept 31. UMA is used only when
                    ' AplicaUma is exactly "SI".
                    Salario = CDbl(IIf(.Item("08A").AplicaUma = "SI",
                                gPARAMS02.UMA_Diario,
                                gPARAMS02.SalarioMinimoDf)) * 16

                    ' Example: a daily value of 100 gives a Salario of 1600; with 31 at 1200 the
                    ' Total is 400. When 31 is zero the Total stays 0. When 31 exceeds Salario,
                    ' the Total is negative.
                    If .Item("31").Total <> 0 Then .Item("08A").Total = Salario - .Item("31").Total

                End If

                ' The amount is added into PGR2, not PGR1 as in 07 and 08.
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when a time-extra collection is passed; with Nothing it leaves every concept
    ''' untouched. Otherwise it zeroes the overtime concepts and merges the rows per week. Each week
    ''' is then priced in a fixed order (double hours, triple hours, holiday, rest day, fixed
    ''' hours), and these draw on one exempt cap per week.
    ''' </summary>
    Overridable Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If Not mCONCEPTOSHrs Is Nothing Then
            Try
                Dim mXPERIODO As CLS_PERIODO = mPERIODO
                With mCONCEPTOS

                    ' Only Cap1 and Total are zeroed here, plus the EX and HRS totals. Exento of
                    ' these concepts and the EXEN accumulator are added to later without being
                    ' cleared here.
                    .Item("10").Cap1 = 0
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0

                    .Item("10C").Cap1 = 0
                    .Item("10C").Total = 0

                    .Item("11").Cap1 = 0
                    .Item("11").Total = 0

                    .Item("15").Cap1 = 0
                    .Item("15").Total = 0

                    .Item("17").Cap1 = 0
                    .Item("17").Total = 0
                    .Item("EX17").Total = 0

                    .Item("18").Cap1 = 0
                    .Item("18").Total = 0
                    .Item("EX18").Total = 0


                    '-----------------------------------------------------------------------------
                    '------------------HORAS EXTRAS DOBLES
                    '-----------------------------------------------------------------------------
                    Dim nDOBLES_ANTES As Double = 0.0#

                    Dim mHORASEXTRAS As CLS_TIEMPoEXTRA
                    ' Holds one merged CLS_TIEMPoEXTRA per week, keyed by the week number as text.
                    Dim mCONCEPTOSHORASEXTRAS As New CLS_TIEMPoEXTRA_COLLECTION

                    .Item("HRSEX").Total = 0
                    .Item("HRSTR").Total = 0

                    ' NSEMANA starts at 0 and holds the week of the previous row, so the first row
                    ' opens a new weekly entry whenever its Semana is not 0.
                    Dim NSEMANA As Integer
                    Dim NSEMANAS As Integer = 0
                    Dim NEXENTOS As Double
                    Dim TOPE As Integer
                    Dim SALARIOMINIMOSUELDO As Double
                    '-----------
                    Dim IE() As Double
                    Dim MES As CLS_TIEMPoEXTRA
                    Dim Aplica As Double
                    For Each MES In mCONCEPTOSHrs
                        ' NSEMANAS counts input rows, not distinct weeks. It is passed on as the
                        ' exempt multiplier that SUB_DESCANSO_ applies to its cap.
                        NSEMANAS += 1
                        ' Only adjacent rows with the same Semana are merged. A row starts a new
                        ' entry whenever its week differs from the row before, so the input is
                        ' expected in week order.
                        If MES.Semana <> NSEMANA Then
                            mHORASEXTRAS = New CLS_TIEMPoEXTRA
                            mHORASEXTRAS.ClaveConcepto = MES.Semana.ToString
                        Else
                            mHORASEXTRAS = mCONCEPTOSHORASEXTRAS.Item(MES.Semana.ToString)
                        End If

                        'Descanso

                        mHORASEXTRAS.DescansoActuales += MES.DescansoActuales
                        mHORASEXTRAS.DescansoAnteriores += MES.DescansoAnteriores
                        mHORASEXTRAS.DescansoTotal += MES.DescansoTotal

                        'Festivo
                        mHORASEXTRAS.FestivoActual += MES.FestivoActual
                        mHORASEXTRAS.FestivoAnteriores += MES.FestivoAnteriores
                        mHORASEXTRAS.FestivoTotal += MES.FestivoTotal

                        'Hrs.Extras
                        mHORASEXTRAS.HorasExtraActuales += MES.HorasExtraActuales
                        mHORASEXTRAS.HorasExtraAnteriores += MES.HorasExtraAnteriores
                        mHORASEXTRAS.HorasExtraTotales += MES.HorasExtraTotales
                        mHORASEXTRAS.HorasExtra_fijas += MES.HorasExtra_fijas

                        mHORASEXTRAS.ClavePeriodo = MES.ClavePeriodo
                        mHORASEXTRAS.Semana = MES.Semana
                        ' A merged week is truncated if any of its rows is.
                        mHORASEXTRAS.IsSemanaTrunca = mHORASEXTRAS.IsSemanaTrunca Or MES.IsSemanaTrunca

                        ' The new entry is added after its fields are summed. Later rows of the
                        ' same week are summed into the entry fetched by key above.
                        If MES.Semana <> NSEMANA Then mCONCEPTOSHORASEXTRAS.Add(mHORASEXTRAS)

                        NSEMANA = MES.Semana
                    Next
                    ' Reset so the pricing loop below treats its first week as a new week.
                    NSEMANA = 0

                    ' One daily base for the whole run, chosen by the Exento_UMA flag of concept
                    ' 10. The helpers pick their own base from their concept's flag.
                    SALARIOMINIMOSUELDO = IIf(.Item("10").Exento_UMA,
                                            gPARAMS02.UMA_Diario,
                                            gPARAMS02.SalarioMinimoDf)

                    For Each MES In mCONCEPTOSHORASEXTRAS

                        'calculo del salario Minimo
                        Dim FactorDias As Integer = IIf(Mid(mXPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        Dim SALARIOMINIMOEXENTO As Double = SALARIOMINIMOSUELDO * FactorDias

                        ' nDOBLES_ANTES is the exempt amount already used within the week; it is
                        ' reset when the week changes.
                        If MES.Semana <> NSEMANA Then
                            nDOBLES_ANTES = 0
                        End If


                        NEXENTOS = NSEMANAS
                        ' Double hours are capped at 18 per week for Q categories and 9 otherwise,
                        ' and any excess becomes triple hours. Example: 12 actual hours in a non-Q
                        ' period give 9 double and 3 triple; in a Q period all 12 stay double.
                        TOPE = IIf(Mid(mXPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                        ' Only HorasExtraActuales is split here. HorasExtraAnteriores and
                        ' HorasExtraTotales are summed per week but not priced in this method.
                        MES.HorasExtraDobles += IIf(MES.HorasExtraActuales >= TOPE, TOPE, MES.HorasExtraActuales)
                        MES.HorasExtraTriples += IIf(MES.HorasExtraActuales >= TOPE, MES.HorasExtraActuales - TOPE, 0)

                        '-----------------------------------------------------------------
                        'HORAS-EXTRAS-DOBLES
                        '------------------------------------------------------------------
                        If MES.IsSemanaTrunca = False Then
                            ' Double hours are priced only for weeks not marked truncated. Triple
                            ' hours, holidays, rest days and fixed hours below are priced either
                            ' way.
                            IE = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR,
                                                     mPERIODO,
                                                     MES.HorasExtraDobles,
                                                     0,
                                                     NEXENTOS,
                                                     nDOBLES_ANTES,
                                                     .Item("10").Exento_UMA)


                            .Item("10").Cap1 += MES.HorasExtraDobles
                            .Item("10").Total += IE(0)

                            ' The running exempt figure in slot 3 feeds AcumEx of the following
                            ' helper calls in this week.
                            nDOBLES_ANTES += IE(3)

                            Aplica = IE(1)

                            .Item("HRSEX").Total += MES.HorasExtraDobles

                            ' If the helper's exempt part reaches what is left of the weekly cap,
                            ' only that remainder is exempt and the cap is used up. Otherwise the
                            ' helper's exempt part is taken, its taxable part goes into PGR1, and
                            ' the cap shrinks by that amount, never below zero.
                            If Aplica >= SALARIOMINIMOEXENTO Then

                                .Item("EX10").Total += SALARIOMINIMOEXENTO
                                .Item("10").Exento += SALARIOMINIMOEXENTO
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                SALARIOMINIMOEXENTO = 0
                            Else
                                .Item("EX10").Total += IE(1)
                                ' PGR1 receives the double-hour taxable part only on this branch.
                                .Item("PGR1").Total += IE(2)


                                .Item("10").Exento += IE(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                SALARIOMINIMOEXENTO -= IE(1)
                                SALARIOMINIMOEXENTO = IIf(SALARIOMINIMOEXENTO <= 0, 0, SALARIOMINIMOEXENTO)

                            End If

                        End If


                        '----------HORAS-EXTRAS-TRIPLES--------------------------------------------
                        'REVISADO IMSS
                        IE = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR,
                                                      MES.HorasExtraTriples)

                        SUB_HORAS_EXTRAS_DOBLES_01_(mTRABAJADOR,
                                                      MES.HorasExtraTriples)

                        .Item("HRSTR").Total += MES.HorasExtraTriples
                        ' For a TipoNomina other than "3", only the triple hours are stored in
                        ' concept 15, which is flagged as captured; no amount is computed for it
                        ' here. For TipoNomina "3", concept 11 gets the triple-pay amount, all of
                        ' it taxable and added to PGR1.
                        If Not mXPERIODO.TipoNomina = "3" Then
                            .Item("15").Cap1 += MES.HorasExtraTriples
                            .Item("15").Capturado = True
                        Else
                            .Item("11").Cap1 += MES.HorasExtraTriples
                            .Item("11").Total += IE(0)
                            .Item("PGR1").Total += IE(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                        End If

                        '-------FESTIVO -------------------------------------------

                        IE = SUB_FESTIVO_(mTRABAJADOR,
                                          mPERIODO,
                                          MES.FestivoActual,
                                          0,
                                          NEXENTOS,
                                          nDOBLES_ANTES,
                                          .Item("17").Exento_UMA)

                        ' The SUB_FESTIVO_ result is read with the same slot layout as the
                        ' double-hour helper: the amount in slot 0, the exempt part in slot 1 and
                        ' the running exempt figure in slot 3.
                        .Item("17").Cap1 += MES.FestivoActual
                        .Item("17").Total += IE(0)
                        nDOBLES_ANTES += IE(3)

                        Aplica = IE(1)
                        ' The holiday exemption takes what is left of the weekly cap after double
                        ' hours. When the cap is already used up, a nonzero Total becomes fully
                        ' taxable through Gravado = Total - Exento. Example: with 200 of cap left
                        ' and an Aplica of 300, 200 is exempt; with 500 left, 300 is exempt and
                        ' 200 stays for rest days.
                        If Aplica >= SALARIOMINIMOEXENTO Then
                            If SALARIOMINIMOEXENTO > 0 Then
                                .Item("EX17").Total += SALARIOMINIMOEXENTO
                                .Item("17").Exento += SALARIOMINIMOEXENTO
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                SALARIOMINIMOEXENTO = 0
                            ElseIf .Item("17").Total <> 0 Then
                                .Item("EX17").Total += 0
                                .Item("17").Exento += 0
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                SALARIOMINIMOEXENTO = 0
                            End If
                        ElseIf Aplica <> 0 Then
                            .Item("EX17").Total += Aplica
                            .Item("17").Exento += Aplica
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            SALARIOMINIMOEXENTO -= Aplica
                            SALARIOMINIMOEXENTO = IIf(SALARIOMINIMOEXENTO <= 0, 0, SALARIOMINIMOEXENTO)
                        ElseIf .Item("17").Total <> 0 And Aplica > 0 Then
                            .Item("EX17").Total += 0
                            .Item("17").Exento += 0
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            SALARIOMINIMOEXENTO = 0
                        End If

                        '-------------------------------------------------------------
                        'DESCANSOINTRABAJADO
                        '-------------------------------------------------------------
                        IE = SUB_DESCANSO_(mTRABAJADOR,
                                          mPERIODO,
                                          MES.DescansoActuales,
                                          0,
                                          NEXENTOS,
                                          nDOBLES_ANTES,
                                          .Item("18").Exento_UMA)

                        .Item("18").Cap1 += MES.DescansoActuales
                        .Item("18").Total += IE(0)
                        nDOBLES_ANTES += IE(3)

                        Aplica = IE(1)
                        ' Rest days follow the same rule as holidays, against the cap that remains
                        ' after double hours and holidays.
                        If Aplica >= SALARIOMINIMOEXENTO Then
                            If SALARIOMINIMOEXENTO > 0 Then
                                .Item("EX18").Total += SALARIOMINIMOEXENTO
                                .Item("18").Exento += SALARIOMINIMOEXENTO
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                SALARIOMINIMOEXENTO = 0
                            ElseIf .Item("18").Total <> 0 And Aplica > 0 Then
                                .Item("EX18").Total += 0
                                .Item("18").Exento += 0
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                SALARIOMINIMOEXENTO = 0
                            End If
                        ElseIf Aplica <> 0 Then
                            .Item("EX18").Total += Aplica
                            .Item("18").Exento += Aplica
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            SALARIOMINIMOEXENTO -= Aplica
                            SALARIOMINIMOEXENTO = IIf(SALARIOMINIMOEXENTO <= 0, 0, SALARIOMINIMOEXENTO)
                        ElseIf .Item("18").Total <> 0 And Aplica >= 0 Then
                            .Item("EX18").Total += 0
                            .Item("18").Exento += 0
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            SALARIOMINIMOEXENTO = 0
                        End If

                        NSEMANA = MES.Semana

                        ' Fixed hours are priced last in each week, and their exemption is counted
                        ' in EX10 together with the double hours.
                        IE = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR,
                                           mPERIODO,
                                           MES.HorasExtra_fijas,
                                           0,
                                           NEXENTOS,
                                           nDOBLES_ANTES,
                                           .Item("10C").Exento_UMA)

                        .Item("10C").Cap1 += MES.HorasExtra_fijas
                        .Item("10C").Total += IE(0)

                        ' Unlike the other blocks, slot 1 (this call's exempt part) is what gets
                        ' added to nDOBLES_ANTES here.
                        nDOBLES_ANTES += IE(1)


                        Aplica = IE(1)

                        ' The exempt amount is the lesser of Aplica and the remaining cap. Once
                        ' the cap is zero, a nonzero Total is left fully taxable.
                        If Aplica >= SALARIOMINIMOEXENTO And SALARIOMINIMOEXENTO > 0 Then
                            .Item("EX10").Total += SALARIOMINIMOEXENTO
                            .Item("10C").Exento += SALARIOMINIMOEXENTO
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            SALARIOMINIMOEXENTO = 0

                        ElseIf Aplica > 0 And SALARIOMINIMOEXENTO > 0 And Aplica < SALARIOMINIMOEXENTO Then
                            .Item("EX10").Total += IE(1)
                            .Item("10C").Exento += IE(1)
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                            SALARIOMINIMOEXENTO -= IE(1)
                            SALARIOMINIMOEXENTO = IIf(SALARIOMINIMOEXENTO <= 0, 0, SALARIOMINIMOEXENTO)
                        ElseIf .Item("10C").Total <> 0 And Aplica >= 0 Then
                            .Item("EX10").Total += 0
                            .Item("10C").Exento += 0
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            SALARIOMINIMOEXENTO = 0

                        End If
                        NSEMANA = MES.Semana
                    Next
                    ' The exempt totals are added into EXEN once, after all weeks: EX10 (double
                    ' and fixed hours), EX17 and EX18.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With

            Catch ex As Exception
                ' Errors are reported and swallowed, so concepts updated before the failure keep
                ' their partial values.
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Prices hours at twice an hourly rate of SueldoDiario / 8 and marks all of it taxable in slot
    ''' 2; slot 1 stays 0. Example: a SueldoDiario of 400 gives 50 an hour, so 3 hours give 300.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim nValue(3) As Double

        Try
            'REVISADO IMSS
            With mTRABAJADOR
                If Horas > 0 Then
                    nValue(0) = ((.SueldoDiario / 8) * 2) * Horas
                    nValue(2) = nValue(0)
                    nValue(2) = nValue(0)
                End If
            End With
            Return nValue
        Catch ex As Exception
            ' On an exception, the message is shown and the function ends without a Return, so the
            ' caller receives Nothing.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like the double helper but at three times the hourly rate. Example: a SueldoDiario of
    ''' 400 and 2 hours give 50 × 3 × 2 = 300, all taxable. Zero or negative hours return an
    ''' all-zero array.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim nValue(3) As Double

        Try
            'REVISADO IMSS
            With mTRABAJADOR
                If Horas > 0 Then
                    nValue(0) = ((.SueldoDiario / 8) * 3) * Horas
                    nValue(2) = nValue(0)
                    nValue(2) = nValue(0)
                End If
            End With
            Return nValue
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns five slots, of which slots 0 to 3 are filled: 0 holds the amount, 1 the exempt part,
    ''' 2 the taxable part, and 3 the running exempt figure after this call.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal Horas As Double,
                                   ByVal MontoAnterior As Double,
                                   ByVal nExentos As Integer,
                                   ByVal AcumEx As Double,
                                   ByVal ExentoUMA As Boolean) As Double()

        Dim nValue(4) As Double


        Try

            'REVISADO IMSS
            With mTRABAJADOR

                If Horas > 0 Then

                    Dim SALARIOMINIMOSUELDO As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The cap is rebuilt from ExentoUMA and the period category in the same way as
                    ' the caller's weekly cap.
                    Dim FACTORDIAS As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                    Dim SALARIOMINIMOEXENTO As Double = SALARIOMINIMOSUELDO * FACTORDIAS

                    nValue(0) = ((.SueldoDiario / 8) * 2) * Horas
                    ' A daily salary at or below SalarioMinimoDf makes the whole amount exempt,
                    ' even when the cap base is UMA, though the cap check below can still cut it.
                    ' Otherwise, half the amount is exempt, up to the cap.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        nValue(1) = nValue(0)
                        nValue(3) = nValue(0)
                    Else
                        If nValue(0) / 2 <= SALARIOMINIMOEXENTO Then
                            nValue(1) = nValue(0) / 2
                            nValue(2) = nValue(0) / 2
                            nValue(3) = nValue(0) / 2
                        Else
                            nValue(1) = SALARIOMINIMOEXENTO
                            nValue(2) = nValue(0) - SALARIOMINIMOEXENTO
                            nValue(3) = SALARIOMINIMOEXENTO
                        End If
                    End If

                    ' Limits this call's exemption so that AcumEx plus it never passes the cap.
                    ' Example: with a cap of 500, an amount of 900 (SueldoDiario 400, 9 hours)
                    ' gives 450 exempt and slot 3 of 450. With an AcumEx of 100, the sum 550
                    ' exceeds 500, so the exempt part becomes 400, the taxable part 500, and slot
                    ' 3 500.
                    If AcumEx + nValue(3) > SALARIOMINIMOEXENTO Then
                        nValue(1) = SALARIOMINIMOEXENTO - AcumEx
                        If nValue(1) < 0 Then nValue(1) = 0
                        nValue(2) = nValue(0) - nValue(1)
                        nValue(3) = SALARIOMINIMOEXENTO

                    Else
                        nValue(3) = AcumEx + nValue(3)
                    End If
                End If
            End With

            Return nValue
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices fixed overtime at twice SueldoDiario / 7 per hour, with a cap of 5 daily bases
    ''' whatever the period category; slot 3 is only this call's exempt part. Example: a
    ''' SueldoDiario of 350, above SalarioMinimoDf, and 4 hours give 50 × 2 × 4 = 400; with a cap of
    ''' 500, 200 is exempt and 200 taxable.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal Horas As Double,
                                     ByVal MontoAnterior As Double,
                                     ByVal nExentos As Integer,
                                     ByVal AcumEx As Double,
                                     ByVal ExentoUMA As Boolean) As Double()

        Dim nValue(4) As Double

        Dim SALARIOMINIMOEXENTO As Double

        Try

            'REVISADO IMSS
            With mTRABAJADOR
                If Horas > 0 Then

                    SALARIOMINIMOEXENTO = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5

                    nValue(0) = ((.SueldoDiario / 7) * 2) * Horas

                    ' Uses the same low-wage rule as the double-hour helper: at or below
                    ' SalarioMinimoDf the whole amount is exempt and slot 2 stays 0.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        nValue(1) = nValue(0)
                        nValue(3) = nValue(0)
                    Else
                        If nValue(0) / 2 <= SALARIOMINIMOEXENTO Then
                            nValue(1) = nValue(0) / 2
                            nValue(2) = nValue(0) / 2
                            nValue(3) = nValue(0) / 2
                        Else
                            nValue(1) = SALARIOMINIMOEXENTO
                            nValue(2) = nValue(0) - SALARIOMINIMOEXENTO
                            nValue(3) = SALARIOMINIMOEXENTO
                        End If
                    End If
                End If
            End With

            Return nValue
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices rest days at twice SueldoDiario per day. The cap is 5 daily bases times nExentos,
    ''' which the caller passes as the count of input rows. Example: a base of 100 and 3 rows give a
    ''' cap of 1500; a SueldoDiario of 300 and 1 day give 600, so 300 is exempt and 300 taxable.
    ''' </summary>
    Private Function SUB_DESCANSO_(mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal Dias As Double,
                                   ByVal MontoAnterior As Double,
                                   ByVal nExentos As Double,
                                   ByVal AcumEx As Double,
                                   ByVal ExentoUMA As Boolean) As Double()

        Dim nValue(4) As Double

        Dim SALARIOMINIMOEXENTO As Double

        Try

            With mTRABAJADOR
                If Dias > 0 Then

                    SALARIOMINIMOEXENTO = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos

                    nValue(0) = (.SueldoDiario * 2) * Dias

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        nValue(1) = nValue(0)
                        nValue(3) = nValue(0)
                    Else
                        If nValue(0) / 2 <= SALARIOMINIMOEXENTO Then
                            nValue(1) = nValue(0) / 2
                            nValue(2) = nValue(0) / 2
                            nValue(3) = nValue(0) / 2
                        Else
                            nValue(1) = SALARIOMINIMOEXENTO
                            nValue(2) = nValue(0) - SALARIOMINIMOEXENTO
                            nValue(3) = SALARIOMINIMOEXENTO
                        End If
                    End If

                    ' Applies the same AcumEx limit as the double-hour helper, but against this
                    ' row-scaled cap.
                    If AcumEx + nValue(3) > SALARIOMINIMOEXENTO Then
                        nValue(1) = SALARIOMINIMOEXENTO - AcumEx
                        If nValue(1) < 0 Then nValue(1) = 0
                        nValue(2) = nValue(0) - nValue(1)
                        nValue(3) = SALARIOMINIMOEXENTO
                    Else
                        nValue(3) = AcumEx + nValue(3)
                    End If

                End If
            End With

            Return nValue
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
