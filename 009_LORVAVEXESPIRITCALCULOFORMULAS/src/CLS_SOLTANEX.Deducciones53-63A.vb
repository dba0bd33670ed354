' Computes payroll deduction concepts for one worker and period, one function per concept key.
' Each function writes Total, and for some concepts Exento and Gravado, into items of the shared
' mCONCEPTOS collection instead of returning a value. Most functions follow one pattern: a
' captured value (Capturado with Cap1, sometimes Cap2 or Cap3) overrides the rule; otherwise the
' amount comes from other concepts' totals, worker fields, the global gPARAMS02 parameters or the
' global data tables. Several functions read totals such as 42, 45, PERC, 51, 52, DVIG or 46A, so
' those must already be computed and the order of calls matters. Every function catches its own
' exception and shows it in a message box, so a failing concept does not stop the others.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.MOD_TABLAS

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_SOLTANEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Keeps 53 and 45 equal. A captured Cap1 is written to both concepts, overwriting whatever 45
    ''' held. Otherwise 53 copies 45's Total, so 45 must be calculated before this runs.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then

                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The amount is the captured Cap1 or the Total already present. It is added to PGR1 and
    ''' treated as fully taxable.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                ' PGR1 is accumulated with += rather than assigned, so running this function twice
                ' in one calculation adds the amount twice.
                .Item("PGR1").Total += .Item("53A").Total
                ' With Exento forced to 0, Gravado always equals Total.
                .Item("53A").Exento = 0
                .Item("53A").Gravado = .Item("53A").Total - .Item("53A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same shape as 53A: an optional captured override, accumulation into PGR1, and the whole
    ''' amount taxable.
    ''' </summary>
    Function d_53B_C_SINDICAL_ORDINARIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try
            With mCONCEPTOS
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1

                End If
                ' Accumulates rather than assigns, like 53A and 55A, so the three deductions sum
                ' into PGR1.
                .Item("PGR1").Total += .Item("53B").Total
                .Item("53B").Exento = 0
                .Item("53B").Gravado = .Item("53B").Total - .Item("53B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_C_SINDICAL_ORDINARIA : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only a captured Cap1 sets the Total. When not captured, the Total keeps whatever value it
    ''' already had.
    ''' </summary>
    Function d_53C_CUOTASINDPRODEFUNCION(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_CUOTASINDPRODEFUNCION : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors 54 into 54A. When captured with Cap1 = 0, neither Total is touched, so both keep
    ''' their previous values. When not captured, both copy 42's Total, so 42 must be computed
    ''' first.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 wins. Otherwise the amount is delegated to
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia, using the totals of PERC, 51, 51A, 52 and NOGR,
    ''' which must already be final.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR

                With mCONCEPTOS
                    If .Item("55").Capturado Then
                        .Item("55").Total = .Item("55").Cap1
                    Else
                        ' The worker's kardex is loaded right before the shared calculation, which
                        ' receives the worker and company keys.
                        mTRABAJADOR.LoadKardexBasico()
                        ' The six zero arguments are passed as literals, so only the listed
                        ' concept totals vary between workers.
                        .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave,
                       .Item("PERC").Total, .Item("51").Total, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 53A and 53B: an optional captured Cap1, accumulation into PGR1, Exento 0 and
    ''' Gravado equal to Total.
    ''' </summary>
    Function d_55A_PENSION_ALIMENTICIA2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("55A").Capturado Then
                    .Item("55A").Total = .Item("55A").Cap1
                End If
                .Item("PGR1").Total += .Item("55A").Total
                .Item("55A").Exento = 0
                .Item("55A").Gravado = .Item("55A").Total - .Item("55A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("d_55A_PENSION_ALIMENTICIA2 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the 56 deduction. A captured value takes the first non-zero of Cap1, Cap2 and Cap3.
    ''' Otherwise the amount depends on TipoCredito. Types 1 and 4 apply a percentage of
    ''' SueldoIntegrado per day. Type 2 applies a fixed ValorCredito spread over the bimester. Type
    ''' 3 applies ValorCredito times a factor, spread the same way. In every formula, d2 is the day
    ''' count. mConstante holds the per-day equivalent and is a local only.
    ''' </summary>
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim x56 As CLS_CONCEPTO

        Dim mVidaLaboral As Double
        Dim mSDI As Double
        Dim mFactor As Double
        Dim mDiasMes As Double
        Dim mDiasPeriodo As Double
        Dim mDifeMax As Double
        Dim salario As Double
        Dim umaMesFr As Double
        Dim mConstante As Double
        Dim factor As Double

        Dim mVigentes As Double
        Dim mDiasBimestre As Integer
        Dim mValorCredito As Double
        Dim mVSM As Double
        Dim mMonto As Double
        Dim mInfonavitOrigen As Double
        Dim mInfonavitDestino As Double

        Dim dtRender() As DataRow
        Dim mProporción As Double
        Dim sqls As String
        Dim drsT() As DataRow
        Dim intc As Integer

        Try
            mInfonavitDestino = 0
            mInfonavitOrigen = 0

            With mPERIODO
                ' mDiasMes is the number of days in the month in which the period starts, e.g. 28
                ' or 29 for a period starting in February.
                mDiasMes = DateTime.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month)


                mDiasPeriodo = .Dias

                x56 = mCONCEPTOS.Item("56") 'INFONAVIT descuento
                'Obtencion del factor de descuento
                With mTRABAJADOR
                    Dim umaMes As Double
                    Dim DiasMes As Double
                    Dim d2 As Double

                    If x56.Capturado Then

                        ' Cap1 has priority over Cap2, and Cap2 over Cap3. If all three are zero,
                        ' the Total is 0.
                        If x56.Cap1 <> 0 Then
                            x56.Total = x56.Cap1
                        ElseIf x56.Cap2 <> 0 Then
                            x56.Total = x56.Cap2
                        ElseIf x56.Cap3 <> 0 Then
                            x56.Total = x56.Cap3
                        Else
                            x56.Total = 0
                        End If


                    Else
                        ' When Tipo_mov_infonavit is 1, the Total is set to 0 further down. A
                        ' TipoCredito outside 1 to 4 leaves the Total unchanged.
                        If .Tipo_mov_infonavit <> 1 Then


                            If (.TipoCredito = 1) Or (.TipoCredito = 2) Or (.TipoCredito = 3) Or (.TipoCredito = 4) Then

                                If .InfonavitProporcional Then

                                    ' In proportional mode the day count comes from the worker's
                                    ' DiasCalculoInfonavit plus DFXV, clamped below at 0.
                                    d2 = mTRABAJADOR.DiasCalculoInfonavit + mCONCEPTOS.Item("DFXV").Total


                                    ' Counts absence rows of types F, O, P, R and S for this
                                    ' worker, from the credit start date through the period end,
                                    ' into intc. The worker key has its quotes doubled so the
                                    ' filter string stays valid.
                                    sqls = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "')" &
                                    " and (tipo IN ('F','O','P','R','S'))"
                                    drsT = gdtFALTAS.Select(sqls)
                                    intc = drsT.Length


                                    ' Adds the worker's incapacity rows of types I, M and T in the
                                    ' same date range to intc.
                                    sqls = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "')" &
                                    " and (tipo in ('I','M','T'))"

                                    drsT = gdtINCAPACIDADES.Select(sqls)

                                    intc += drsT.Length


                                    If d2 <= 0 Then d2 = 0

                                Else
                                    ' Otherwise the day count is the sum of the day concepts,
                                    ' capped at the period length. For example, DVIG 14 + DVAC 2
                                    ' gives 16, which becomes 15 in a 15-day period.
                                    d2 = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DFXV").Total + mCONCEPTOS.Item("DIASZ").Total
                                    d2 = IIf(d2 > mDiasPeriodo, mDiasPeriodo, d2)
                                End If

                                'FASE 1 Y 4
                                If (.TipoCredito = 1) Or (.TipoCredito = 4) Then

                                    ' For older credits, the percentage comes from the
                                    ' gdtDESCUENTOsINFONAVIT table. The row is chosen by the
                                    ' salary expressed in multiples of the daily UMA or the
                                    ' minimum wage, depending on the concept's AplicaUma flag.
                                    If .FechaOtorgamiento <= CDate("30/1/1998") Then
                                        mFactor = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                        mVidaLaboral = 0

                                        ' For example, SueldoIntegrado 500 with a factor of 100
                                        ' gives mSDI 5. The selected row is the one with
                                        ' Rango_inferior < 5 <= Rango_superior.
                                        mSDI = .SueldoIntegrado / mFactor


                                        dtRender = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & mSDI & " AND Rango_superior >= " & mSDI)
                                        ' ValorCredito 20, 25 or 30 picks the matching column; any
                                        ' other value is used directly as the percentage. If no
                                        ' row matches, mProporción stays 0 and the Total becomes
                                        ' 0.
                                        If dtRender.Length > 0 Then
                                            If .ValorCredito = 20 Then
                                                mProporción = dtRender(0).Item("20%")
                                            ElseIf .ValorCredito = 25 Then
                                                mProporción = dtRender(0).Item("25%")
                                            ElseIf .ValorCredito = 30 Then
                                                mProporción = dtRender(0).Item("30%")
                                            Else
                                                mProporción = .ValorCredito
                                            End If

                                        End If
                                    Else
                                        mProporción = .ValorCredito

                                    End If
                                    ' Example: a percentage of 25, SueldoIntegrado 500 and d2 7
                                    ' give 25 * 500 * 7 / 100 = 875.
                                    x56.Total = mProporción * (.SueldoIntegrado * d2) / 100
                                    mConstante = .SueldoIntegrado * (mProporción / 100)
                                    'FASE 2
                                ElseIf .TipoCredito = 2 Then
                                    ' For type 2, ValorCredito is a monthly amount. Doubling it
                                    ' gives a bimester amount, which is then prorated by Dias_Bim.
                                    umaMes = .ValorCredito
                                    ' When the credit starts inside this period, only the days
                                    ' from the start date to the period end are deducted.
                                    ' DateDiff does not count the start day itself.
                                    If (.FechaIniciaCredito >= mPERIODO.FechaInicial) And (.FechaIniciaCredito <= mPERIODO.FechaFinal) Then
                                        ' Example: a credit starting on the 10th with a period
                                        ' ending on the 15th gives 5 days. This replaces the day
                                        ' count computed above.
                                        DiasMes = DateDiff(DateInterval.Day, .FechaIniciaCredito, mPERIODO.FechaFinal)
                                        d2 = DiasMes
                                    End If

                                    ' Example: ValorCredito 1000, Dias_Bim 60 and d2 15 give 1000
                                    ' * 2 / 60 * 15 = 500.
                                    x56.Total = umaMes * 2 / mPERIODO.Dias_Bim * d2

                                    mConstante = .ValorCredito / 30

                                    'FASE 3
                                ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                    ' A positive FactorSubcidio takes precedence. Only when it is
                                    ' zero or negative is the daily UMA or minimum wage used as
                                    ' the multiplier.
                                    If gPARAMS02.FactorSubcidio > 0 Then

                                        factor = gPARAMS02.FactorSubcidio
                                        ' Example: factor 1.1, ValorCredito 30, Dias_Bim 60 and d2
                                        ' 15 give 1.1 * 30 * 2 / 60 * 15 = 16.5.
                                        x56.Total = factor * .ValorCredito * 2 / mPERIODO.Dias_Bim * d2
                                        mConstante = factor * .ValorCredito / 30

                                    Else
                                        salario = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                        x56.Total = salario * .ValorCredito * 2 / mPERIODO.Dias_Bim * d2
                                        mConstante = salario * .ValorCredito / 30
                                    End If

                                End If
                                If mPERIODO.IsBimestreFin Then

                                End If

                            End If
                        Else
                            x56.Total = 0
                        End If
                    End If

                End With


            End With

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' There is no Capturado check: the first non-zero of Cap1, Cap2 and Cap3 becomes the Total. If
    ''' all three are zero, the Total keeps its previous value.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same selection as 56A: the first non-zero capture wins, and all zeros leave the Total
    ''' untouched.
    ''' </summary>
    Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Unlike 53A, 53B and 55A, this amount is treated as fully exempt: Exento equals Total and
    ''' Gravado is 0.
    ''' </summary>
    Function d_57A_FONACOT2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("57A").Capturado Then

                    .Item("57A").Total = .Item("57A").Cap1

                End If

                .Item("57A").Exento = .Item("57A").Total
                .Item("57A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_57A_FONACOT2 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The Total is reset to 0 first, so every path that sets nothing yields 0 rather than a
    ''' leftover value.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                .Item("58").Total = 0
                If .Item("58").Capturado Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                Else
                    ' Applies only when the period's Categoria starts with S and the worker's
                    ' CategoriaFactor is S. It is also skipped whenever any of 46A to 46D is
                    ' non-zero in this period.
                    If (Mid(mPERIODO.Categoria, 1, 1) = "S") AndAlso (mTRABAJADOR.CategoriaFactor.Trim = "S") Then
                        If .Item("46A").Total + .Item("46B").Total + .Item("46C").Total + .Item("46D").Total = 0 Then

                            Dim percepciones As Double
                            ' With a per-position rate, the rate multiplies the sum of 01, 02, 20
                            ' and 02A to 02K. For example, 5000 * 0.01 = 50. Otherwise a flat
                            ' CuotaSindicalMonto is used.
                            If mTRABAJADOR.CuotaSindPuesto <> 0 Then
                                percepciones = .Item("01").Total + .Item("02").Total + .Item("20").Total
                                percepciones += .Item("02A").Total + .Item("02B").Total + .Item("02C").Total
                                percepciones += .Item("02D").Total + .Item("02E").Total + .Item("02F").Total
                                percepciones += .Item("02G").Total + .Item("02H").Total + .Item("02I").Total
                                percepciones += .Item("02J").Total + .Item("02K").Total
                                .Item("58").Total = percepciones * mTRABAJADOR.CuotaSindPuesto
                            Else
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                            End If
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture, the registration fee is charged only to S-category workers with no PERC
    ''' accumulated in the year. Otherwise the Total is not reset and keeps its previous value.
    ''' </summary>
    Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If

                Else
                    ' VB's And evaluates both operands, so mANUALES must contain PERC even for
                    ' workers whose category is not S.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES.Item("PERC").AcumuladoAnual = 0 Then
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reset to 0 first, so only a captured Cap1 produces a non-zero amount.
    ''' </summary>
    Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                .Item("58B").Total = 0
                If .Item("58B").Capturado Then

                    .Item("58B").Total = .Item("58B").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Without a capture, the amount is charged only to S-category workers in a period flagged as
    ''' month end. It is 2% of SueldoDiario times the DVIG + DVAC days. Example: 200 * 30 * 0.02 =
    ''' 120.
    ''' </summary>
    Function d_58C_CUOTA_POR_PORCENTAJE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim mdias As Double
                Dim mdiasAcumulados As Double
                .Item("58C").Total = 0
                If .Item("58C").Capturado Then
                    .Item("58C").Total = .Item("58C").Cap1
                Else
                    If (mTRABAJADOR.CategoriaFactor.Trim = "S") Then
                        If mPERIODO.IsMesFin = True Then
                            mdias = .Item("DVIG").Total + .Item("DVAC").Total
                            ' mdiasAcumulados is read from the monthly accumulation of DVIG but
                            ' does not enter the formula.
                            mdiasAcumulados = mANUALES.Item("DVIG").AcumuladoMensual
                            .Item("58C").Total = mTRABAJADOR.SueldoDiario * mdias * 0.02
                        End If

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58C_CUOTA_POR_PORCENTAJE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The daily rate is the UMA or the minimum wage, chosen by the concept's AplicaUma flag.
    ''' </summary>
    Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim salario As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)



                Dim uso_comedor As String
                Dim InfoTrab() As DataRow
                Dim DiasDescontar As Integer
                Dim DiasMes As Integer = mPERIODO.Dias
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    .Item("59").Total = .Item("59").Cap1
                Else

                    ' Because Option Strict is Off, the Double sum is converted to Integer with
                    ' banker's rounding, e.g. 2.5 becomes 2.
                    DiasDescontar = .Item("DVIG").Total + .Item("DIASC").Total + .Item("DIASZ").Total + .Item("DVAC").Total

                    ' Caps worked and vacation days at the period length, then adds DPEND on top
                    ' and floors the result at 0. Example: 16 capped to 15, plus DPEND 2, gives
                    ' 17. The result is stored in Cap2 so the day count can be seen with the
                    ' amount.
                    DiasDescontar = IIf(DiasDescontar > DiasMes, DiasMes, DiasDescontar)

                    DiasDescontar += mCONCEPTOS.Item("DPEND").Total

                    DiasDescontar = IIf(DiasDescontar < 0, 0, DiasDescontar)
                    .Item("59").Cap2 = DiasDescontar

                    uso_comedor = ""

                    ' A worker with no row in gdtDATOsEXTRAS, or with a null uso_comedor, gets an
                    ' empty string. That counts as using the canteen.
                    InfoTrab = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                    If InfoTrab.Length > 0 Then
                        uso_comedor = IIf(Not IsDBNull(InfoTrab(0).Item("uso_comedor")), InfoTrab(0).Item("uso_comedor"), "")
                    End If


                    ' Only a uso_comedor starting with N, in any case, excludes the worker. The
                    ' global DescuentoComedor switch must also be on.
                    If (gPARAMS02.DescuentoComedor) And (Mid(uso_comedor.Trim.ToUpper, 1, 1) <> "N") Then
                        .Item("59").Total = gPARAMS02.Alimentos * DiasDescontar
                    End If
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture, the amount is charged only when the hire date falls inside the period, as
    ''' three days' salary capped at 350. Example: SueldoDiario 100 gives 300; 150 gives 450, which
    ''' is capped at 350.
    ''' </summary>
    Function d_60_UNIFORME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("60").Capturado Then
                    .Item("60").Total = .Item("60").Cap1
                ElseIf (mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial) And (mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal) Then
                    .Item("60").Total = IIf(mTRABAJADOR.SueldoDiario * 3 < 350, mTRABAJADOR.SueldoDiario * 3, 350)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_60_UNIFORME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets the Total; otherwise the previous value stays.
    ''' </summary>
    Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Ignores Capturado: Cap1 is read as a number of days at SueldoDiario, plus Cap2 as a fixed
    ''' amount. Example: 200 * 3 + 100 = 700. Empty captures give 0.
    ''' </summary>
    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets the Total; without a capture, the Total keeps its prior value.
    ''' </summary>
    Function d_63A_PRESTAMO_PERSONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("63A").Capturado Then
                    .Item("63A").Total = .Item("63A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63A_PRESTAMO_PERSONAL_ : " & ex.Message)
        End Try
    End Function

End Class
End Namespace
