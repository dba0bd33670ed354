' Computes one worker's payroll deductions for a period by writing Total, and sometimes Saldo,
' Cap3, Exento or Gravado, on entries of the concept collection keyed by codes such as "65", "66",
' "67" and "68". Most methods copy a hand-captured amount into Total, taking the first nonzero of
' Cap1, Cap2 and Cap3. A few derive the amount instead: 65 from a credit type and day counts, 66
' from a policy parameter in gPARAMS02, 67 from concept 42, 68 from concept 45 while lowering
' SUNE, 71 from annual accumulations, and 72 from a daily rate times days. Because several methods
' read Totals that other methods write, call order matters: 65 must be set before 66, and 42 and
' 45 before 67 and 68. Several methods also write the same key, so the last one to run decides
' that entry's Total.
Imports Espirit_INVERT
Imports MinetraCore.v5._2._5._2
Imports Procnasa.v5._2._5._2
Imports System.Math
Imports System.Windows.Forms

Partial Public Class CLS_PELDADOR
    Implements I_FORMULARIO
    ''' <summary>
    ''' Builds the concept 65 deduction in three steps. It first counts credit days from the
    ''' period's day concepts, then replaces that count when the credit starts inside the period,
    ''' and finally applies a formula chosen by TipoCredito. A hand-captured amount or a
    ''' Tipo_mov_infonavit of 1 skips the formula.
    ''' </summary>
    Public Function d_65_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
             With mCONCEPTOS
                With mPERIODO
                    Dim mDiasInfonavit As Integer
                    ' CInt rounds each Total to the nearest integer and sends halves to the even
                    ' number, so a day total of 2.5 counts as 2 and 3.5 counts as 4.
                    Dim vDVIG As Integer = CInt(mCONCEPTOS.Item("DVIG").Total)
                    Dim vDVAC As Integer = CInt(mCONCEPTOS.Item("DVAC").Total)
                    Dim vDAUS As Integer = CInt(mCONCEPTOS.Item("DAUS").Total)
                    Dim vDICG As Integer = CInt(mCONCEPTOS.Item("DICG").Total)
                    Dim vDIPE As Integer = CInt(mCONCEPTOS.Item("DIPE").Total)
                    Dim vDPEND As Integer = CInt(mCONCEPTOS.Item("DPEND").Total)
                    Dim vDINCAP As Integer = CInt(mCONCEPTOS.Item("DINCAP").Total)
                    Dim vDIASM As Integer = CInt(mCONCEPTOS.Item("DIASM").Total)
                    Dim vDIAST As Integer = CInt(mCONCEPTOS.Item("DIAST").Total)

                    ' Vigent, vacation, pending and DICG days add, while incapacity, absence and
                    ' the other day concepts subtract. For example, DVIG 15 with DINCAP 2 and DAUS
                    ' 1, and all others 0, gives 12 days.
                    mDiasInfonavit = vDVIG + vDVAC + vDPEND + vDICG - (vDINCAP + vDIASM + vDIAST + vDAUS + vDIPE)

                    ' When the credit starts after the period's first day, the count is replaced
                    ' rather than adjusted, so the absences subtracted above no longer apply. The
                    ' +1 makes both ends inclusive: a credit starting on the 10th in a period
                    ' ending on the 15th gives 6 days.
                    If mTRABAJADOR.FechaIniciaCredito > mPERIODO.FechaInicial Then
                        mDiasInfonavit = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIniciaCredito,
                                        mPERIODO.FechaFinal) + 1
                        ' A worker who leaves during the period is counted from the credit start
                        ' to FechaBaja instead. This override is reached only when the credit also
                        ' started inside the period.
                        If mTRABAJADOR.BajaEnPeriodo Then
                            mDiasInfonavit = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIniciaCredito,
                                        mTRABAJADOR.FechaBaja) + 1
                        End If

                    End If
                    ' A captured 65 takes Cap1 as it is, zero included, and in that branch Saldo
                    ' is not refreshed.
                    If mCONCEPTOS.Item("65").Capturado Then
                        mCONCEPTOS.Item("65").Total = mCONCEPTOS.Item("65").Cap1
                    Else

                        Dim mSalarioMaximoUSAR As Double
                        ' A Tipo_mov_infonavit of 1 forces the deduction to zero. Any other value
                        ' picks a formula by TipoCredito, and a TipoCredito outside 1 to 4 leaves
                        ' Total as it was while Saldo is still updated.
                        If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                ' Types 1 and 4 treat ValorCredito as a percent of integrated pay
                                ' over the days. ValorCredito 20, SueldoIntegrado 500 and 12 days
                                ' give 20 * 500 * 12 / 100 = 1200.
                                mCONCEPTOS.Item("65").Total = (mTRABAJADOR.ValorCredito * (mTRABAJADOR.SueldoIntegrado * mDiasInfonavit)) / 100
                            ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                ' Type 2 prorates a monthly amount by the share of the month
                                ' worked. ValorCredito 3000 in a 30-day month with 15 days gives
                                ' 3000 / (30 / 15) = 1500. The month length comes from
                                ' FechaInicial, so a period crossing two months uses the first
                                ' month's length.
                                mCONCEPTOS.Item("65").Total = mTRABAJADOR.ValorCredito / (System.DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month) / mDiasInfonavit)
                            ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                ' Type 3 counts ValorCredito in daily base amounts. AplicaUma
                                ' equal to "SI" selects the daily UMA from gPARAMS02, and any
                                ' other value selects the minimum wage.
                                mSalarioMaximoUSAR = IIf(mCONCEPTOS.Item("65").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' A base of 100, ValorCredito 30, a 30-day month and 15 days give
                                ' (100 * 30 / 30) * 15 = 1500. Cap3 keeps the factor that was
                                ' used.
                                mCONCEPTOS.Item("65").Total = (mSalarioMaximoUSAR * mTRABAJADOR.ValorCredito / DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)) * mDiasInfonavit
                                mCONCEPTOS.Item("65").Cap3 = mTRABAJADOR.ValorCredito
                            End If
                            ' Saldo copies 65's annual accumulation from mANUALES without adding
                            ' this period's Total.
                            mCONCEPTOS.Item("65").Saldo = mANUALES.Item("65").AcumuladoAnual
                        Else
                            mCONCEPTOS.Item("65").Total = 0
                        End If
                    End If
                End With
            End With
            End With
        Catch ex As Exception
            ' Any exception is shown in a message box and swallowed, so Totals already written
            ' before the failure stay in place and the method returns normally.
            MessageBox.Show("d_65_CreditoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 66 only while concept 65 holds a nonzero Total, so d_65_CreditoInfonavit has to
    ''' run first in the same pass. A zero 65 forces 66 to zero.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
             With mCONCEPTOS
                If mCONCEPTOS.Item("65").Total <> 0 Then
                    ' A captured entry takes the first nonzero of Cap1, Cap2 and Cap3. When all
                    ' three are zero, the fallback to Cap1 sets Total to zero.
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            .Item("66").Total = .Item("66").Cap1
                        End If

                    Else
                        ' The first period of a bimester charges the full PolizaSeguroInfonavit.
                        If mPERIODO.IsBimestreInicio Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                        Else
                        ' Later periods charge the policy amount minus what 66 has already
                        ' accumulated in the bimester, so a policy of 15 with 10 accumulated
                        ' charges 5. With nothing accumulated, the full policy amount is charged.
                        If mANUALES.Item("66").AcumuladoBimestral = 0 Then
                           mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                        Else
                           mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                        End If
                        End If
                    End If
                Else
                    .Item("66").Total = 0
                End If
             End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_MANTENIMIENTO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first nonzero of Cap1, Cap2 and Cap3 into 66A without checking Capturado. When
    ''' all three are zero, Total keeps its previous value.
    ''' </summary>
    Public Function d_66A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66A").Cap1 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap1
                ElseIf .Item("66A").Cap2 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap2
                ElseIf .Item("66A").Cap3 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the savings fund pair 67 and 67A. A captured 67 with a nonzero Cap1 sets both to Cap1.
    ''' Otherwise 67 follows concept 42's Total, and 67A does too unless 67A was captured.
    ''' </summary>
    Public Function d_67_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("67").Capturado Then
                    If .Item("67").Cap1 <> 0 Then
                        .Item("67").Total = .Item("67").Cap1
                        ' 67A is set to 67's own Cap1, so the two stay equal in this branch.
                        .Item("67A").Total = .Item("67").Cap1
                    End If
                Else
                    ' When only 67A is captured, 67 still copies concept 42 and 67A takes its own
                    ' Cap1. A captured entry whose Cap1 is zero leaves both Totals unchanged.
                    If .Item("67A").Capturado Then
                        If .Item("67A").Cap1 <> 0 Then
                            .Item("67").Total = .Item("42").Total
                            .Item("67A").Total = .Item("67A").Cap1
                        End If
                    Else
                        .Item("67").Total = .Item("42").Total
                        .Item("67A").Total = .Item("42").Total
                        'Saldo
                        If mANUALES.Item("67") IsNot Nothing Then
                            .Item("67").Saldo = mANUALES.Item("67").AcumuladoAnual + .Item("67").Total
                            .Item("67A").Saldo = mANUALES.Item("67A").AcumuladoAnual + .Item("67A").Total
                        Else
                            .Item("67").Saldo = .Item("67").Total
                            .Item("67A").Saldo = .Item("67A").Total
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For a captured 65A, Total becomes the first nonzero Cap, or 0 when all three are zero. An
    ''' uncaptured 65A keeps its Total.
    ''' </summary>
    Public Function d_65A_TarjetaSalud(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("65A")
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
                ' Exento and Gravado are reset whether or not the entry was captured.
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_TarjetaSalud : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works exactly like d_65A_TarjetaSalud but on key 65B.
    ''' </summary>
    Public Function d_65B_AnticipoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("65B")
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
            MessageBox.Show("d_65B_AnticipoNomina : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes key 66A, the same entry as d_66A_AJUSTE_INFONAVIT_ and d_66A_CURSO_INGLES_, so
    ''' whichever runs last sets its Total. Unlike those two, this method acts only on a captured
    ''' entry, zeroes Total when all Caps are zero, and resets Exento and Gravado.
    ''' </summary>
    Public Function d_66A_Uniformes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("66A")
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
            MessageBox.Show("d_66A_Uniformes : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first nonzero Cap on 65D whether or not the entry is captured. With all Caps at
    ''' zero, Total keeps its earlier value.
    ''' </summary>
    Public Function d_65D_LIBROS_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65D").Cap1 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap1
                ElseIf .Item("65D").Cap2 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap2
                ElseIf .Item("65D").Cap3 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65D_LIBROS_INGLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same first-nonzero-Cap rule on 65E. All-zero Caps leave Total as it was.
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65E").Cap1 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap1
                ElseIf .Item("65E").Cap2 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap2
                ElseIf .Item("65E").Cap3 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero-Cap rule on 65H. All-zero Caps leave Total as it was.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65H").Cap1 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap1
                ElseIf .Item("65H").Cap2 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap2
                ElseIf .Item("65H").Cap3 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Considers only Cap1, and only for a captured entry, where a zero Cap1 forces Total to 0.
    ''' Cap2, Cap3 and mSALDOS are not read.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65I").Capturado Then
                    If .Item("65I").Cap1 <> 0 Then
                        .Item("65I").Total = .Item("65I").Cap1
                    Else
                        .Item("65I").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same Cap1-only rule as d_65I_CxC_HERRAMIENTAS_TRAB_, here on key 65J.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65J").Capturado Then
                    If .Item("65J").Cap1 <> 0 Then
                        .Item("65J").Total = .Item("65J").Cap1
                    Else
                        .Item("65J").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes key 66, the same entry d_66_SEGURO_VIVIENDA_ computes. A captured entry takes Cap1 or
    ''' 0, and an uncaptured one keeps whatever Total an earlier method left.
    ''' </summary>
    Public Function d_66_FUNCIONARIOS_Y_EMPLEADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66").Capturado Then
                    If .Item("66").Cap1 <> 0 Then
                        .Item("66").Total = .Item("66").Cap1
                    Else
                        .Item("66").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_FUNCIONARIOS_Y_EMPLEADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the first-nonzero-Cap rule to key 66A, which is shared with d_66A_Uniformes and
    ''' d_66A_AJUSTE_INFONAVIT_.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66A").Cap1 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap1
                ElseIf .Item("66A").Cap2 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap2
                ElseIf .Item("66A").Cap3 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the first-nonzero-Cap rule to 66B without checking Capturado. All-zero Caps leave
    ''' Total unchanged.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66B").Cap1 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap1
                ElseIf .Item("66B").Cap2 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap2
                ElseIf .Item("66B").Cap3 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes key 67, which d_67_FONDO_AHORRO_ also sets. Any nonzero Cap here overrides that Total
    ''' when this method runs afterwards, and all-zero Caps leave it alone.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("67").Cap1 <> 0 Then
                    .Item("67").Total = .Item("67").Cap1
                ElseIf .Item("67").Cap2 <> 0 Then
                    .Item("67").Total = .Item("67").Cap2
                ElseIf .Item("67").Cap3 <> 0 Then
                    .Item("67").Total = .Item("67").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 68 takes the first nonzero Cap, or 0 when all Caps are zero. An uncaptured 68
    ''' copies a positive concept 45 Total and subtracts the same amount from SUNE.
    ''' </summary>
    Public Function d_68_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("68")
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
                    ' When 45 is zero or negative, neither 68 nor SUNE changes.
                    If mCONCEPTOS.Item("45").Total > 0 Then
                        .Total = mCONCEPTOS.Item("45").Total
                        With mCONCEPTOS.Item("SUNE")
                            .Total -= mCONCEPTOS.Item("45").Total
                        End With
                        ' SUNE is floored at zero. SUNE 1000 with 45 at 300 leaves 700, while SUNE
                        ' 200 with 45 at 300 becomes 0 instead of -100.
                        mCONCEPTOS.Item("SUNE").Total = IIf(mCONCEPTOS.Item("SUNE").Total < 0, 0, mCONCEPTOS.Item("SUNE").Total)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_ValesDespensa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes key 68, the same entry as d_68_ValesDespensa, using the first nonzero Cap. All-zero
    ''' Caps leave Total unchanged.
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Cap1 <> 0 Then
                    .Item("68").Total = .Item("68").Cap1
                ElseIf .Item("68").Cap2 <> 0 Then
                    .Item("68").Total = .Item("68").Cap2
                ElseIf .Item("68").Cap3 <> 0 Then
                    .Item("68").Total = .Item("68").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the first-nonzero-Cap rule to 69. All-zero Caps leave Total unchanged.
    ''' </summary>
    Public Function d_69_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Cap1 <> 0 Then
                    .Item("69").Total = .Item("69").Cap1
                ElseIf .Item("69").Cap2 <> 0 Then
                    .Item("69").Total = .Item("69").Cap2
                ElseIf .Item("69").Cap3 <> 0 Then
                    .Item("69").Total = .Item("69").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same captured-only pattern as d_65A_TarjetaSalud on key 70, including the reset
    ''' of Exento and Gravado.
    ''' </summary>
    Public Function d_70_CXC_EMPLEADOS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("70")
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
            MessageBox.Show("d_70_CXC_EMPLEADOS : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 wins when it is nonzero or when the entry is captured, so a captured zero Cap1 gives 0
    ''' and Cap2 and Cap3 are ignored. Only an uncaptured entry with all Caps at zero is derived
    ''' from the accumulations.
    ''' </summary>
    Public Function d_71_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mACUMULADOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mACUMULADOS
                    If mCONCEPTOS.Item("71").Cap1 <> 0 Or mCONCEPTOS.Item("71").Capturado Then
                        mCONCEPTOS.Item("71").Total = mCONCEPTOS.Item("71").Cap1
                    ElseIf mCONCEPTOS.Item("71").Cap2 <> 0 Then
                        mCONCEPTOS.Item("71").Total = mCONCEPTOS.Item("71").Cap2
                    ElseIf mCONCEPTOS.Item("71").Cap3 <> 0 Then
                        mCONCEPTOS.Item("71").Total = mCONCEPTOS.Item("71").Cap3
                    Else
                        ' Inside the inner With, the dotted Items refer to mACUMULADOS. Annual 54
                        ' of 6000 doubles to 12000, and subtracting annual 71 of 0, 44 of 500 and
                        ' 44A of 200 gives 11300.
                        mCONCEPTOS.Item("71").Total = (.Item("54").AcumuladoAnual * 2) - .Item("71").AcumuladoAnual - .Item("44").AcumuladoAnual - .Item("44A").AcumuladoAnual
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_72_TRANSPORTE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        ' A captured 72 takes Cap1 even when it is zero. Otherwise only workers
                        ' whose CategoriaFactor is "S" and who have positive DVIG days get an
                        ' amount, and everyone else gets 0. The dotted CategoriaFactor resolves to
                        ' mTRABAJADOR, the innermost With.
                        If mCONCEPTOS.Item("72").Capturado Then
                            '12/Julio/2018
                            mCONCEPTOS.Item("72").Total = mCONCEPTOS.Item("72").Cap1
                        ElseIf (.CategoriaFactor = "S") And (mCONCEPTOS.Item("DVIG").Total > 0) Then
                            ' The daily transport rate is fixed in code rather than taken from
                            ' parameters.
                            Dim ValorDiario As Double = 22.4
                            Dim DiasEmpleado As Double
                            Dim DiasAusencias As Double
                            ' Each day figure adds this period's Total to the month's accumulation
                            ' from mANUALES, so the result covers the month to date: 7 DVIG days
                            ' plus 8 accumulated gives 15.
                            DiasEmpleado = mCONCEPTOS.Item("DVIG").Total + mANUALES.Item("DVIG").AcumuladoMensual
                            DiasAusencias = 0
                            DiasAusencias += mCONCEPTOS.Item("DAUS").Total + mANUALES.Item("DAUS").AcumuladoMensual
                            DiasAusencias += mCONCEPTOS.Item("DIPE").Total + mANUALES.Item("DIPE").AcumuladoMensual
                            DiasAusencias += mCONCEPTOS.Item("DIAST").Total + mANUALES.Item("DIAST").AcumuladoMensual
                            DiasAusencias += mCONCEPTOS.Item("DINCAP").Total + mANUALES.Item("DINCAP").AcumuladoMensual

                            ' With 15 days and 2 days of absences, Total is 22.4 * 13 = 291.2.
                            mCONCEPTOS.Item("72").Total = ValorDiario * (DiasEmpleado - DiasAusencias)
                        Else
                            mCONCEPTOS.Item("72").Total = 0
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_TRANSPORTE() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads only the worker's SueldoDiario for day-based entries. mPERIODO and mANUALES are passed
    ''' in but never read.
    ''' </summary>
    Public Function d_73_SUELDOPAGADODEMAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' This writes concept 73. Cap1 counts days: 2 days at a SueldoDiario of
                    ' 400 give 800. Cap2 is an amount. An entry that is uncaptured or all zero
                    ' leaves Total unchanged.
                    If mCONCEPTOS.Item("73").Capturado Then
                        If mCONCEPTOS.Item("73").Cap1 <> 0 Then
                            mCONCEPTOS.Item("73").Total = mCONCEPTOS.Item("73").Cap1 * mTRABAJADOR.SueldoDiario
                        ElseIf mCONCEPTOS.Item("73").Cap2 <> 0 Then
                            mCONCEPTOS.Item("73").Total = mCONCEPTOS.Item("73").Cap2
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_SUELDOPAGADODEMAS : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the first-nonzero-Cap rule to 81 without checking Capturado. All-zero Caps leave
    ''' Total unchanged.
    ''' </summary>
    Public Function d_81_DESCUENTO_GAFFETE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("81").Cap1 <> 0 Then
                    .Item("81").Total = .Item("81").Cap1
                ElseIf .Item("81").Cap2 <> 0 Then
                    .Item("81").Total = .Item("81").Cap2
                ElseIf .Item("81").Cap3 <> 0 Then
                    .Item("81").Total = .Item("81").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_DESCUENTO_GAFFETE() : " & ex.Message)
        End Try
    End Function
End Class
