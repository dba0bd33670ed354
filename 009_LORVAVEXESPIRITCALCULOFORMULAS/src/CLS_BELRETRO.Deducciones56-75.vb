' Computes payroll deductions for concepts 56 through 75 for one worker and period, and writes
' each result into the Total of the matching concept in mCONCEPTOS. Most methods follow one
' pattern: when the concept is marked Capturado, a captured value becomes the Total; otherwise the
' Total is left as it was, reset to zero, or taken from a global amount in gPARAMS02. Concept 56
' is the only one derived from the worker's credit data, from day counts in other concepts and
' from rows in the shared MOD_TABLAS tables. Concept 66 reads the Total of 56, so 56 must be
' computed first in the same run. Every method catches its own exceptions and shows them in a
' message box instead of rethrowing, so a failure leaves the concept with whatever Total was set
' before the error.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_BELRETRO
#Region "DEDUCCIONES"

#Region "D58y56"

    ''' <summary>
    ''' Works out the housing-credit discount for concept 56 from the credit type, a base number of
    ''' days and the worker's salary or credit value. The function never assigns a return value, so
    ''' it returns Nothing; callers read the result from the concept's Total.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Number of days the discount covers; it comes either from the proportional absence count
        ' or from the sum of day concepts.
        Dim mDiasbase As Double
        Dim C56 As CLS_CONCEPTO

        Dim mValorFactorInf As Double
        Dim mSalarioMin As Double
        Dim mFilasFON() As DataRow
        Dim DiasMes As Double

        Dim mFACTOR As Double

        Try
            With mPERIODO
                With mTRABAJADOR
                    ' Days in the calendar month of the period's start date; only the fixed-amount
                    ' credit type uses it to turn a monthly amount into a daily rate.
                    DiasMes = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
                    ' C56 is the concept object itself, so assigning C56.Total updates the entry
                    ' held in mCONCEPTOS.
                    C56 = mCONCEPTOS("56")

                    Dim Dias As Integer
                    Dim Filtro As String
                    Dim mFilasFAL() As DataRow

                    If C56.Capturado Then '1La prioridad: CAPTURADO

                        ' Takes the first nonzero captured value in the order Cap1, Cap2, Cap3; if
                        ' all three are zero the Total is zero.
                        If C56.Cap1 Then
                            C56.Total = C56.Cap1
                        ElseIf C56.Cap2 Then
                            C56.Total = C56.Cap2
                        ElseIf C56.Cap3 Then
                            C56.Total = C56.Cap3
                        Else
                            C56.Total = 0
                        End If

                    Else
                        ' A movement type of 1 forces the Total to zero. Credit types outside 1 to
                        ' 4 pass both tests without a match, so they leave the Total as it was.
                        If Not ((mTRABAJADOR.Tipo_mov_infonavit = 1)) Then
                            If ((mTRABAJADOR.TipoCredito = 1) Or (mTRABAJADOR.TipoCredito = 2) Or (mTRABAJADOR.TipoCredito = 3) Or (mTRABAJADOR.TipoCredito = 4)) Then
                                If mTRABAJADOR.InfonavitProporcional Then
                                    ' Proportional mode starts from DiasCalculoInfonavit. It then
                                    ' subtracts one day per absence row and per disability row
                                    ' dated from the later of FechaIniciaCredito and the start of
                                    ' the period through the end of the period.
                                    mDiasbase = mTRABAJADOR.DiasCalculoInfonavit
                                    ' Counting starts at whichever is later, the credit start date
                                    ' or the period start, so absences before the credit began are
                                    ' not subtracted.
                                    Dim mDesde As Date = If(.FechaIniciaCredito > mPERIODO.FechaInicial, .FechaIniciaCredito, mPERIODO.FechaInicial)

                                    'Buscar faltas en ese periodo a partir de la fecha de inicia credito infonavit
                                    Filtro = "(cve146='" + .Clave.Trim.Replace("'", "''") + "') and (fha194>='" + Format(mDesde, "dd/MM/yyyy") + "' and fha194<='" + Format(mPERIODO.FechaFinal, "dd/MM/yyyy") + "') and (tipo IN ('F','O','P','R','S'))"
                                    ' The worker key has its apostrophes doubled so it cannot
                                    ' break the quoted filter literal. Dates go in as dd/MM/yyyy
                                    ' text, and each matching absence row counts as one day.
                                    mFilasFAL = MOD_TABLAS.gdtFALTAS.Select(Filtro)
                                    Dias = mFilasFAL.Length

                                    ' Disability rows of the listed types are added to the same
                                    ' day count before it is subtracted from the base.
                                    Filtro = "(CLAVE_TRABAJADOR='" + .Clave.Trim.Replace("'", "''") + "') and (FECHA>='" + Format(mDesde, "dd/MM/yyyy") + "' and FECHA<='" + Format(mPERIODO.FechaFinal, "dd/MM/yyyy") + "') and (tipo in ('I','M','T'))"
                                    mFilasFAL = MOD_TABLAS.gdtINCAPACIDADES.Select(Filtro)
                                    Dias += mFilasFAL.Length
                                    mDiasbase = mDiasbase - Dias
                                    ' Clamps at zero, so more absences than base days yields no
                                    ' discount instead of a negative one.
                                    If mDiasbase <= 0 Then mDiasbase = 0
                                Else
                                    ' Non-proportional mode adds the Totals of the five day
                                    ' concepts, so those concepts must already be calculated for
                                    ' this run when this method is called.
                                    mDiasbase = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                                End If

                                ' Types 1 and 4 charge a percentage of the integrated daily
                                ' salary.
                                If ((mTRABAJADOR.TipoCredito = 1) Or (mTRABAJADOR.TipoCredito = 4)) Then
                                    ' Credits granted on or before the cutoff date take the
                                    ' percentage from the discount table; later ones use
                                    ' ValorCredito directly as the percentage.
                                    If .FechaOtorgamiento <= CDate("30/1/1998") Then
                                        ' The divisor is the UMA when the concept is flagged
                                        ' AplicaUma = "SI", otherwise the minimum wage parameter.
                                        mSalarioMin = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                        ' Salary expressed in multiples of the base, for example
                                        ' 400 / 100 = 4, which then selects a table band.
                                        mFACTOR = .SueldoIntegrado / mSalarioMin
                                        'Tabla descuento infonavit
                                        mFilasFON = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & mFACTOR & " AND Rango_superior >= " & mFACTOR)
                                        ' A band matches when its lower bound is strictly below
                                        ' the factor and its upper bound is at or above it. If no
                                        ' band matches, mValorFactorInf keeps its initial zero and
                                        ' the Total becomes zero.
                                        If mFilasFON.Length > 0 Then
                                            ' Only the values 20, 25 and 30 pick a table column;
                                            ' any other ValorCredito is used as the percentage
                                            ' itself.
                                            If .ValorCredito = 20 Then
                                                mValorFactorInf = mFilasFON(0)("20%")
                                            ElseIf .ValorCredito = 25 Then
                                                mValorFactorInf = mFilasFON(0)("25%")
                                            ElseIf .ValorCredito = 30 Then
                                                mValorFactorInf = mFilasFON(0)("30%")
                                            Else
                                                mValorFactorInf = mTRABAJADOR.ValorCredito
                                            End If
                                        End If
                                    Else
                                        mValorFactorInf = mTRABAJADOR.ValorCredito
                                    End If
                                    ' Percentage times salary times days, scaled by 100. For
                                    ' example, 20 percent, salary 500 and 15 days gives 20 * 500 *
                                    ' 15 / 100 = 1500.
                                    C56.Total = mValorFactorInf * (mTRABAJADOR.SueldoIntegrado * mDiasbase) / 100

                                    Dim sbc As Double = mTRABAJADOR.SueldoIntegrado
                                    Dim fac As Double = mValorFactorInf / 100

                                ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                    ' A fixed monthly amount prorated by day. For example, 3000 in
                                    ' a 30-day month over 15 days gives 3000 / 30 * 15 = 1500.
                                    C56.Total = mTRABAJADOR.ValorCredito / DiasMes * mDiasbase

                                    Dim fac As Double = mTRABAJADOR.ValorCredito / 30

                                ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                    Dim salari As Double
                                    salari = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    ' Type 3 multiplies the base wage by ValorCredito and doubles
                                    ' it to get a two-month amount, then spreads it over the
                                    ' period's Dias_Bim days and charges the base days plus the
                                    ' DAUS days. For example, 100 * 20 * 2 / 61 * (15 + 0) is
                                    ' about 983.61.
                                    C56.Total = salari * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * (mDiasbase + mCONCEPTOS("DAUS").Total)

                                    Dim fac As Double = salari * mTRABAJADOR.ValorCredito / 30
                                End If
                            End If
                        Else
                            C56.Total = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' Any error, such as a missing concept key or a bad filter value, is only shown to the
            ' user; the Total keeps its last assigned value.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "d56B"

    ''' <summary>
    ''' Reimbursement 56B is only set when captured, and then always from Cap1; otherwise its Total
    ''' is left unchanged.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        ''********************************************************************************************
        Try
            With mCONCEPTOS
                If .Item("56B").Capturado Then '1 La prioridad: CALCULADO
                    .Item("56B").Total = .Item("56B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
        ''********************************************************************************************

    End Function

#End Region

#Region "d56A"
    ''' <summary>
    ''' Adjustment 56A does not check Capturado: the first nonzero of Cap1, Cap2, Cap3 becomes the
    ''' Total. When all three are zero, the previous Total stays.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                'Lo calculamos cuando el usuario lo capture

                If .Item("56A").Cap1 Then
                    ' Cap1 has priority, so a nonzero Cap1 hides any value in Cap2 or Cap3.
                    .Item("56A").Total = .Item("56A").Cap1

                ElseIf .Item("56A").Cap2 Then
                    .Item("56A").Total = .Item("56A").Cap2

                ElseIf .Item("56A").Cap3 Then
                    .Item("56A").Total = .Item("56A").Cap3

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try

    End Function

#End Region

#Region "#56C"
    ''' <summary>
    ''' Complement 56C uses the same first-nonzero rule as 56A, also without checking Capturado, and
    ''' keeps the previous Total when nothing was entered.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                'Lo calculamos cuando el usuario lo capture
                If .Item("56C").Cap1 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try

    End Function

#End Region

#Region "d58"
    ''' <summary>
    ''' Union dues: a captured Cap1 wins; otherwise workers whose category is "S" get the flat
    ''' parameter amount.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim salarioSindi As Double

        Try
            With mCONCEPTOS

                salarioSindi = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                'Lo calculamos cuando el usuario lo capture
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1

                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                    ' Because VB's And evaluates both operands, the category is trimmed and
                    ' compared even when the parameter amount is zero. Other categories, or a zero
                    ' amount, leave the Total unchanged.
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies only to category "S" workers who have the concept captured; the captured Cap1
    ''' becomes the Total.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                '1 La prioridad: CALCULADO
                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If .Item("58A").Capturado Then
                        .Item("58A").Total = .Item("58A").Cap1
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rule as 58A: category "S" plus a capture is required, and Cap1 becomes the Total.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If .Item("58B").Capturado Then
                        .Item("58B").Total = .Item("58B").Cap1

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "d59"
    ''' <summary>
    ''' Canteen deduction: the Total is reset to zero first, so a worker with nothing captured
    ''' always ends at zero instead of keeping an earlier value.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim salarioMin As Double

        Try
            With mCONCEPTOS
                salarioMin = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                'Lo calculamos cuando el usuario lo capture
                .Item("59").Total = 0
                ' With a capture, Cap1 is a direct amount; if Cap1 is zero, Cap2 is treated as a
                ' count priced at the Alimentos parameter.
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 Then
                        ' For example, Cap2 = 10 meals and Alimentos = 25 give a Total of 250.
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try

    End Function

#End Region

#Region "d60"
    ''' <summary>
    ''' Life insurance: the Total is reset to zero, then a captured Cap1 wins. Otherwise category
    ''' "S" workers get the SeguroVidaSindicato parameter, and everyone else stays at zero.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                .Item("60A").Total = 0
                'Lo calculamos cuando el usuario lo capture
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "d61"
    ''' <summary>
    ''' Salary advance: always recomputed, with no Capturado check, as the daily salary times Cap1
    ''' days plus the fixed amount in Cap2.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
            ' For example, daily salary 300, Cap1 = 2 and Cap2 = 100 give 300 * 2 + 100 = 700;
            ' with both captures zero, the Total becomes zero.
            With mTRABAJADOR : mCONCEPTOS1 = mCONCEPTOS

                '1 La prioridad: CALCULADO
                mCONCEPTOS1("61").Total = .SueldoDiario * mCONCEPTOS1("61").Cap1 + mCONCEPTOS1("61").Cap2
            End With

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function

#End Region

#Region "d65"
    ''' <summary>
    ''' Other deductions: only a capture sets the Total, from Cap1; otherwise the previous Total is
    ''' kept.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                'Lo calculamos cuando el usuario lo capture
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Funeral expenses: the captured Cap1 becomes the Total. The mSALDOS parameter is accepted but
    ''' not read here.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS
                'Lo calculamos cuando el usuario lo capture
                If .Item("65A").Capturado Then

                    .Item("65A").Total = .Item("65A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Petty-cash advance: the captured Cap1 becomes the Total; without a capture, the Total is not
    ''' touched.
    ''' </summary>
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                'Lo calculamos cuando el usuario lo capture
                If .Item("65B").Capturado Then

                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Phone-call discount, following the captured-Cap1-or-unchanged rule.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                'Lo calculamos cuando el usuario lo capture
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Card replacement, following the same captured-Cap1-or-unchanged rule.
    ''' </summary>
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                'Lo calculamos cuando el usuario lo capture
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "d66"
    ''' <summary>
    ''' Housing insurance is charged only when the concept 56 Total is nonzero, so
    ''' d_56_CreditoInfonavit must run earlier in the same calculation.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mPERIODO

                Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
                Dim mANUALES1 As CLS_COLLECTION_CONCEPTOS

                mCONCEPTOS1 = mCONCEPTOS
                mANUALES1 = mANUALES

                ' A zero housing-credit discount, including when 56 was skipped or failed, sets
                ' this concept to zero.
                If mCONCEPTOS1("56").Total Then

                    'Lo calculamos cuando el usuario lo capture
                    If mCONCEPTOS1("66").Capturado Then
                        ' The first nonzero capture wins; if none is nonzero, the Else branch
                        ' assigns Cap1, which is then zero.
                        If mCONCEPTOS1("66").Cap1 Then
                            mCONCEPTOS1("66").Total = mCONCEPTOS1("66").Cap1
                        ElseIf mCONCEPTOS1("66").Cap2 Then
                            mCONCEPTOS1("66").Total = mCONCEPTOS1("66").Cap2
                        ElseIf mCONCEPTOS1("66").Cap3 Then
                            mCONCEPTOS1("66").Total = mCONCEPTOS1("66").Cap3
                        Else
                            mCONCEPTOS1("66").Total = mCONCEPTOS1("66").Cap1
                        End If
                    Else
                        ' Without a capture, the policy amount is charged until the annual
                        ' two-month accumulation reaches it; once the accumulation is at or above
                        ' the policy, the Total is zero.
                        If mANUALES1("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            ' At the end of a two-month period only the shortfall is charged. For
                            ' example, policy 100 and accumulated 60 give 40; any other period
                            ' charges the full 100.
                            If .IsBimestreFin Then
                                mCONCEPTOS1("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES1("66").AcumuladoBimestral
                            Else
                                mCONCEPTOS1("66").Total = gPARAMS02.PolizaSeguroInfonavit
                            End If
                        Else
                            mCONCEPTOS1("66").Total = 0
                        End If
                    End If
                Else
                    mCONCEPTOS1("66").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "d67"
    ''' <summary>
    ''' Room deduction: the captured Cap1 becomes the Total; without a capture, the previous Total
    ''' remains.
    ''' </summary>
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                'Lo calculamos cuando el usuario lo capture
                If .Item("67").Capturado Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "d68"

    ''' <summary>
    ''' Liability charges, following the captured-Cap1-or-unchanged rule.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                'Lo calculamos cuando el usuario lo capture
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "d68A"
    ''' <summary>
    ''' Dentist discount: set from Cap1 only when captured.
    ''' </summary>
    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                'Lo calculamos cuando el usuario lo capture
                If .Item("68A").Capturado Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "d69"
    ''' <summary>
    ''' Store discount: set from Cap1 only when captured; otherwise unchanged.
    ''' </summary>
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                'Lo calculamos cuando el usuario lo capture
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "d70"
    ''' <summary>
    ''' Car insurance: set from Cap1 only when captured.
    ''' </summary>
    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                'Lo calculamos cuando el usuario lo capture
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "71"
    ''' <summary>
    ''' Footwear discount, following the captured-Cap1-or-unchanged rule.
    ''' </summary>
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                'Lo calculamos cuando el usuario lo capture
                If .Item("71D").Capturado Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "d72"
    ''' <summary>
    ''' Staff deduction for concept 72: set from Cap1 only when captured.
    ''' </summary>
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                'Lo calculamos cuando el usuario lo capture
                If .Item("72").Capturado Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "d73"
    ''' <summary>
    ''' Equipment replacement fee: set from Cap1 only when captured; otherwise the previous Total
    ''' stays.
    ''' </summary>
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                'Lo calculamos cuando el usuario lo capture
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "d74"

    ''' <summary>
    ''' Uniforms: set from Cap1 only when captured.
    ''' </summary>
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                'Lo calculamos cuando el usuario lo capture
                If .Item("74").Capturado Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "d75"
    ''' <summary>
    ''' Canteen discounts for concept 75. Unlike concept 59, the Total is not reset, so without a
    ''' capture it keeps its previous value.
    ''' </summary>
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                'Lo calculamos cuando el usuario lo capture
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try

    End Function

#End Region

#End Region

End Class
