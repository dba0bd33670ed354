' Computes payroll deductions, each method writing into one concept of the shared mCONCEPTOS
' collection, looked up by its code. Most methods follow one shape: when the concept is marked
' Capturado, its entered Cap1 (or the first nonzero Cap field) becomes Total. Otherwise Total is
' derived from worker fields, the period, gPARAMS02 parameters, global DataTables or other
' concepts' totals. Several formulas read totals such as 53, 42, 51, PERC, DNOM, 40 or 41, so
' those concepts must already be computed when these run. None of the Functions assigns a return
' value, so callers get Nothing and the result lives only in the concept objects. Any exception is
' shown in a message box tagged with the method name, and the concept keeps whatever it held when
' the error occurred.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_TORMEVIO
    Implements I_FORMULARIO

#Region "Deducciones"
    ''' <summary>
    ''' Total is set only when the concept is captured; otherwise it keeps whatever value it had on
    ''' entry.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                ' Exento and Gravado are cleared on every call, captured or not, so this deduction
                ' never leaves this method with an exempt or taxable portion.
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With
        Catch exc As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same captured-only rule as 53A, but Exento and Gravado are left untouched.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & exc.Message)
        End Try
    End Function
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' With three nested With blocks, the bare .IsMesFin below resolves to mPERIODO, the innermost
    ''' target; every other member is qualified explicitly.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS.Item("53D").Capturado Then
                            mCONCEPTOS.Item("53D").Total = mCONCEPTOS.Item("53D").Cap1
                        Else
                            ' The automatic amount applies only to company 002, in the period that
                            ' closes the month, for factor types SPA, SNA or SMB. And and Or do
                            ' not short-circuit, so every comparison is evaluated even when the
                            ' company does not match.
                            If mTRABAJADOR.ClaveCompania.Trim = "002" And .IsMesFin And _
                            (mTRABAJADOR.TipoFactor.Trim = "SPA" Or mTRABAJADOR.TipoFactor.Trim = "SNA" Or mTRABAJADOR.TipoFactor.Trim = "SMB") Then
                                ' Takes 0.1% of concept 53's Total, which must be computed before
                                ' this runs; for example, 53 = 2,500 gives 2.5. Outside the
                                ' condition, Total is left as it was.
                                mCONCEPTOS.Item("53D").Total = mCONCEPTOS.Item("53").Total * 0.001
                            End If
                        End If
                    End With
                End With
            End With
        Catch exc As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Both 54 and 54A always receive the same amount, taken either from the capture or from
    ''' concept 42.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    If mCONCEPTOS.Item("54").Capturado Then
                        ' A captured concept with Cap1 equal to zero changes nothing: both totals
                        ' keep their previous values and 42 is not copied.
                        If mCONCEPTOS.Item("54").Cap1 <> 0 Then
                            mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("54").Cap1
                            mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("54").Cap1
                        End If
                    Else
                        ' When not captured, both totals mirror concept 42's Total, so 42 must be
                        ' calculated earlier in the run.
                        mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("42").Total
                        mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("42").Total
                        ' TipoNomina here belongs to mPERIODO; payroll type 6 overrides the copy
                        ' and zeroes both concepts.
                        If .TipoNomina = 6 Then
                            mCONCEPTOS.Item("54").Total = 0
                            mCONCEPTOS.Item("54A").Total = 0
                        End If
                    End If
                End With
            End With
        Catch exc As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured Cap1 sets Total; an uncaptured 54D is not recalculated here.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & exc.Message)
        End Try
    End Function
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Inside this innermost With, the bare .TipoNomina and .Clave used below
                    ' belong to mPERIODO, while the company and worker keys are taken explicitly
                    ' from mTRABAJADOR.
                    With mPERIODO
                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            ' Loan deductions 51, 51B and 51C are summed into one argument, while
                            ' 51A and 52 are passed separately. All of them, plus PERC and NOGR,
                            ' must already hold their totals for this period.
                            Dim mPRESTAMOS_INFONAVIT As Double = mCONCEPTOS.Item("51").Total + mCONCEPTOS.Item("51B").Total + mCONCEPTOS.Item("51C").Total
                            ' LoadKardexBasico is called on every uncaptured pass, right before
                            ' the shared pension calculation; the captured path skips it.
                            mTRABAJADOR.LoadKardexBasico()
                            'Monto de la pensión
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, .TipoNomina, .Clave, mCONCEPTOS.Item("PERC").Total, mPRESTAMOS_INFONAVIT, mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total, 0, 0, 0, 0, 0, 0, mCONCEPTOS.Item("NOGR").Total)
                        End If
                    End With
                End With
            End With
        Catch exc As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 56 from the worker's credit type and credit value. The day count is either
    ''' a proportional count from the credit start date or the days paid in this period.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCONCEPTO As CLS_CONCEPTO
        ' MontoDescuentos stays 0 when the discount table has no matching row, which makes a type
        ' 1 or 4 credit compute to zero.
        Dim MontoDescuentos As Double = 0

        Try
            With mPERIODO
                With mTRABAJADOR
                    ' Divisor used by credit type 2. Category C workers always use 30; others use
                    ' the actual length of the month in which the period starts, for example 28 in
                    ' a non-leap February. IIf evaluates both branches, so DaysInMonth runs either
                    ' way.
                    Dim DiasBim As Double = IIf(.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month))
                    Dim mAplicaSubsidioConfianza As Integer = 0
                    ' One extra day is added to the non-proportional count only when all of these
                    ' hold: the worker is category C, PagoConfianza is on, the period starts in a
                    ' 31-day month, its category begins with Q or M, and it is the month-closing
                    ' period.
                    If DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And .CategoriaFactor.Trim = "C" And gPARAMS02.PagoConfianza Then
                        mAplicaSubsidioConfianza = 1
                    End If
                    ' Inside the following With, bare .Total, .Capturado and .Cap fields all refer
                    ' to concept 56.
                    mCONCEPTO = mCONCEPTOS.Item("56")
                    With mCONCEPTO
                        ' A captured value comes from the first nonzero of Cap1, Cap2 and Cap3; if
                        ' all three are zero, Total is 0.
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
                            ' Tipo_mov_infonavit equal to 1 forces Total to zero. Credit types
                            ' outside 1 to 4 leave Total untouched.
                            If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                                    Dim DiasCalculoInfo As Double
                                    ' Proportional mode starts from DiasCalculoInfonavit and
                                    ' subtracts one day for each matching row in the global
                                    ' absence and incapacity tables, counted from the credit start
                                    ' date through the period's end. For example, 30 days with 2
                                    ' absences and 1 incapacity gives 27.
                                    If mTRABAJADOR.InfonavitProporcional Then
                                        DiasCalculoInfo = mTRABAJADOR.DiasCalculoInfonavit
                                        ' The DataTable.Select filter embeds the dates as
                                        ' dd/MM/yyyy text and counts only absence types F, O, P, R
                                        ' and S for this worker.
                                        Dim mFILTRO_FALTAS As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                        'MONTO DE FALTAS
                                        Dim gRowFALTAS() As DataRow = gdtFALTAS.Select(mFILTRO_FALTAS)
                                        Dim mDIAS_FALTAS_INAS As Integer = gRowFALTAS.Length
                                        'INCAPACIDADES
                                        Dim mFILTRO_INCAPACIDADES As String = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                        ' Incapacity types I, M and T are counted the same way
                                        ' over the same date range and added to the absences.
                                        Dim gRowINCAPACIDADES() As DataRow = gdtINCAPACIDADES.Select(mFILTRO_INCAPACIDADES)
                                        mDIAS_FALTAS_INAS = mDIAS_FALTAS_INAS + gRowINCAPACIDADES.Length
                                        DiasCalculoInfo = DiasCalculoInfo - mDIAS_FALTAS_INAS
                                        ' Clamps the count at zero, so more absences than days
                                        ' never produce a negative deduction.
                                        If DiasCalculoInfo <= 0 Then DiasCalculoInfo = 0
                                    Else
                                        ' Otherwise the day count is the sum of five day concepts,
                                        ' which must already be calculated, plus the 0/1
                                        ' adjustment from above.
                                        DiasCalculoInfo = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                                        DiasCalculoInfo = DiasCalculoInfo + mAplicaSubsidioConfianza
                                    End If

                                    ' Types 1 and 4 treat the credit as a percentage applied to
                                    ' the integrated daily wage times the day count.
                                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                        'CALCULO PORCENTAJES DESCUENTOS
                                        If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                            ' For credits granted on or before the fixed cutoff
                                            ' date, the percentage is looked up by wage band. The
                                            ' integrated wage is expressed as a multiple of the
                                            ' daily UMA when concept 56 has AplicaUma set to SI,
                                            ' and of the DF minimum wage otherwise.
                                            Dim SalDiaInfo As Double = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                            Dim SM As Double = mTRABAJADOR.SueldoIntegrado / SalDiaInfo
                                            ' Selects bands whose lower bound is strictly below
                                            ' that multiple and whose upper bound is at or above
                                            ' it; only the first returned row is used.
                                            Dim mROW() As DataRow = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SM & " AND Rango_superior >= " & SM)
                                            ' ValorCredito values of 20, 25 and 30 pick the
                                            ' matching table column; any other ValorCredito is
                                            ' used directly as the percentage.
                                            If mROW.Length > 0 Then
                                                'MONTO DE CREDITO INFONAVIT
                                                If mTRABAJADOR.ValorCredito = 20 Then
                                                    MontoDescuentos = mROW(0).Item("20%")
                                                ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                                    MontoDescuentos = mROW(0).Item("25%")
                                                ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                                    MontoDescuentos = mROW(0).Item("30%")
                                                Else
                                                    MontoDescuentos = mTRABAJADOR.ValorCredito
                                                End If
                                            End If
                                        Else
                                            ' Credits granted after the cutoff skip the table and
                                            ' use ValorCredito as the percentage.
                                            MontoDescuentos = mTRABAJADOR.ValorCredito
                                        End If
                                        ' For example, a percentage of 25, an integrated wage of
                                        ' 400 and 14 days give 25 * 400 * 14 / 100 = 1,400.
                                        .Total = MontoDescuentos * (mTRABAJADOR.SueldoIntegrado * DiasCalculoInfo) / 100
                                        Dim SDiarioInt As Double = mTRABAJADOR.SueldoIntegrado
                                        Dim mPromCredito As Double = MontoDescuentos / 100
                                    ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                        ' Type 2 spreads the fixed ValorCredito over DiasBim days.
                                        ' For example, 3,000 over 30 days, charged for 15 days,
                                        ' gives 1,500.
                                        .Total = (mTRABAJADOR.ValorCredito / DiasBim) * DiasCalculoInfo
                                        Dim mPromCredito As Double = mTRABAJADOR.ValorCredito / 30
                                    ElseIf mTRABAJADOR.TipoCredito = 3 Then 'VSM
                                        ' Type 3 multiplies ValorCredito by FactorSubcidio when
                                        ' that parameter is positive. Otherwise it uses the daily
                                        ' UMA or the DF minimum wage, chosen by AplicaUma. The
                                        ' product is then doubled and prorated over the period's
                                        ' Dias_Bim.
                                        If gPARAMS02.FactorSubcidio > 0 Then
                                            Dim FactorSubcidio As Double = gPARAMS02.FactorSubcidio
                                            .Total = (FactorSubcidio * mTRABAJADOR.ValorCredito) * 2 / mPERIODO.Dias_Bim * DiasCalculoInfo
                                            Dim mPromCred As Double = (FactorSubcidio * mTRABAJADOR.ValorCredito) / 30
                                        Else
                                            Dim mVSM As Double = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                            ' For example, a wage of 100, ValorCredito 20,
                                            ' Dias_Bim 61 and 15 days give 100 * 20 * 2 / 61 * 15
                                            ' ≈ 983.61. A zero Dias_Bim yields an infinite Double
                                            ' rather than an exception.
                                            .Total = ((mVSM * mTRABAJADOR.ValorCredito) * 2 / mPERIODO.Dias_Bim) * DiasCalculoInfo
                                            Dim mPromCred As Double = (mVSM * mTRABAJADOR.ValorCredito) / 30
                                        End If
                                    End If
                                End If
                            Else
                                .Total = 0
                            End If
                        End If
                    End With
                End With
            End With
        Catch exc As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured Cap1 sets Total; otherwise the reimbursement keeps its previous value.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike the captured-only concepts, 56A ignores Capturado and takes the first nonzero of
    ''' Cap1, Cap2 and Cap3, leaving through Exit Function once found. If all three are zero, Total
    ''' is unchanged.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1 : Exit Function
                End If
                If .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2 : Exit Function
                End If
                If .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3 : Exit Function
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the same first-nonzero rule over Cap1 to Cap3 as 56A, written with ElseIf instead of
    ''' early exits. Capturado is not consulted, and all-zero captures keep the previous Total.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & exc.Message)
        End Try
    End Function
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    Dim SalDiaInfo As Double = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If mCONCEPTOS.Item("58").Capturado Then
                        mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                    Else
                        ' When not captured, only TipoTrabajador SAO is charged: 3% of the daily
                        ' wage for each day in DNOM, DVAC and DPEND. For example, 300 daily for 15
                        ' days gives 9 * 15 = 135. Other types keep their previous Total.
                        If .TipoTrabajador.Trim = "SAO" Then
                            mCONCEPTOS.Item("58").Total = (.SueldoDiario * 0.03) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total)
                        End If
                    End If
                End With
            End With
        Catch exc As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & exc.Message)
        End Try
    End Function
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("58A").Capturado Then
                        mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                    Else
                        ' InStr returns the position of the trimmed type inside "SAK". Any
                        ' substring of it, such as "S", "A" or "SA", and an empty type all get the
                        ' fixed 34.5; other types keep the prior Total.
                        If InStr("SAK", .TipoTrabajador.Trim) Then mCONCEPTOS.Item("58A").Total = 34.5
                    End If
                End With
            End With
        Catch exc As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & exc.Message)
        End Try
    End Function
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            ' Applies only to companies 009 and 012 with category S; for anyone
                            ' else, 58B is not touched at all, even when captured.
                            If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso .CategoriaFactor.Trim = "S" Then
                                If mCONCEPTOS.Item("58B").Capturado Then
                                    mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                Else
                                    ' In the month-closing period, the charge tops the month's
                                    ' accumulated amount up to 5: accumulated 2.5 gives 2.5, and
                                    ' accumulated 1 gives 4. Any other period, or a month already
                                    ' at 5 or more, is charged 2.5.
                                    If mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                        mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                                    Else
                                        mCONCEPTOS.Item("58B").Total = 2.5
                                    End If
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch exc As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & exc.Message)
        End Try
    End Function
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    Dim SalDiaInfo As Double = IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Total is reset first, so any path below that assigns nothing leaves 0 rather
                    ' than a stale value.
                    mCONCEPTOS.Item("59").Total = 0
                    If mCONCEPTOS.Item("59").Capturado Then
                        If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                            mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                        ElseIf mCONCEPTOS.Item("59").Cap2 <> 0 Then
                            ' A second captured value is multiplied by the global Alimentos
                            ' amount; for example, Cap2 = 10 with Alimentos = 25 gives 250.
                            mCONCEPTOS.Item("59").Total = (mCONCEPTOS.Item("59").Cap2 * gPARAMS02.Alimentos)
                        Else
                            mCONCEPTOS.Item("59").Total = 0
                        End If
                    Else
                        ' InStr searches for the type inside "CER, CJL, CAQ", so the three codes
                        ' match, but so does any fragment of that text, such as "CE", and an empty
                        ' type. Matching types take the sum of concepts 40 and 41, which must be
                        ' calculated first.
                        If Not InStr("CER, CJL, CAQ", .TipoTrabajador.Trim) = 0 Then
                            mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total
                        End If
                    End If
                End With
            End With
        Catch exc As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & exc.Message)
        End Try
    End Function
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Total is reset to 0, so workers outside the condition end with no charge
                    ' rather than a previous value.
                    mCONCEPTOS.Item("60A").Total = 0
                    If mCONCEPTOS.Item("60A").Capturado Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    Else
                        If .CategoriaFactor.Trim = "S" Then
                            ' Only category S workers of company 005, branch 005 receive the
                            ' global SeguroVidaSindicato amount.
                            If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End If
                End With
            End With
        Catch exc As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & exc.Message)
        End Try
    End Function
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Total is computed on every call regardless of Capturado: Cap1 multiplies the
                    ' daily wage and Cap2 is added as a flat amount, for example 400 * 3 + 150 =
                    ' 1,350. If both captures are zero, Total becomes 0.
                    .Item("61").Total = (mTRABAJADOR.SueldoDiario * .Item("61").Cap1) + .Item("61").Cap2
                End With
            End With
        Catch exc As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured Cap1 sets Total; an uncaptured loan keeps whatever Total it already had.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & exc.Message)
        End Try
    End Function
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & exc.Message)
        End Try
    End Function
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        'Tiene la periodicidad que quieran... Si la nomina es semanal, descontar cada semana; si es quincenal,cada quince dias
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("65A").Capturado Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    Else
                        ' When not captured, a flat 5.0 is charged to category S workers of
                        ' company 001, except type SMA. All other workers keep their previous
                        ' Total.
                        If .CategoriaFactor.Trim = "S" And .ClaveCompania.Trim = "001" And Not .TipoTrabajador.Trim = "SMA" Then mCONCEPTOS.Item("65A").Total = 5.0
                    End If
                End With
            End With
        Catch exc As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total changes only through a captured Cap1; an uncaptured 65B is not recalculated here.
    ''' </summary>
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & exc.Message)
        End Try
    End Function
#End Region
End Class
