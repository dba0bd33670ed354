' Computes deduction concepts 54 through 65G for one worker in one payroll period by writing
' Total, and for concept 54 also Saldo, onto items of the shared mCONCEPTOS collection. Each
' method reads the worker, the period and, in some cases, totals that earlier calculations already
' placed in the same collection (42, PERC, 51, 51A, 52, NOGR, DVIG, DPEND), so those must be set
' before these run. Most methods give priority to the amounts captured on the concept (Capturado,
' Cap1, Cap2, Cap3) and only fall back to a formula when nothing usable was captured. Formulas
' draw on global parameters (gPARAMS02) and global data tables for minimum wage, union fees and
' the housing-credit discount table. Every method catches its own exceptions and reports them in a
' message box under its name, so a failure leaves the collection partly updated and the caller is
' not told.
Imports System.Math
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_RALMEDOR
    Implements I_FORMULARIO


    ''' <summary>
    ''' Savings-fund deduction: when not captured, 54 and its companion 54A both copy the current
    ''' total of concept 42, and their Saldo adds the year's accumulated amount when annual data for
    ''' 54 exists.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'SOlo se estima si no fue capturado
                If .Item("54").Capturado Then
                    ' A captured concept with Cap1 equal to zero keeps whatever Total and Saldo 54
                    ' and 54A already hold, and the captured branch never recomputes Saldo.
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    ' Example: 42 Total of 200 gives 54 and 54A a Total of 200 each.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    If Not mANUALES.Item("54") Is Nothing Then
                        ' With an annual accumulation of 1000, Saldo becomes 1000 + 200 = 1200;
                        ' without annual data, Saldo equals the period Total alone.
                        .Item("54").Saldo = mANUALES.Item("54").AcumuladoAnual + .Item("54").Total
                        .Item("54A").Saldo = mANUALES.Item("54A").AcumuladoAnual + .Item("54A").Total
                    Else
                        .Item("54").Saldo = .Item("54").Total
                        .Item("54A").Saldo = .Item("54A").Total
                    End If
                End If
            End With
        Catch ex As Exception
            ' The exception is shown rather than rethrown, so the payroll run continues with
            ' whatever values were written before the failure.
            MessageBox.Show("d_54_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Alimony deduction: a captured Cap1 is used as is, otherwise the shared
    ''' CalculaPensionAlimenticia computes the amount from the worker, period and several totals
    ''' already in the collection.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            ' The worker's basic kardex data is loaded right before the
                            ' calculation whenever the captured branch is skipped.
                            mTRABAJADOR.LoadKardexBasico()
                            ' The keys come from the worker, while CStr(.TipoNomina) and .Clave
                            ' resolve to mPERIODO because it is the innermost With block; PERC,
                            ' 51, 51A, 52 and NOGR must already hold their period totals, and the
                            ' six literal zeros are passed positionally.
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania,
                                                                                        mTRABAJADOR.Clave, CStr(.TipoNomina), .Clave,
                                                                                        mCONCEPTOS.Item("PERC").Total, mCONCEPTOS.Item("51").Total,
                                                                                        mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total, 0, 0,
                                                                                        0, 0, 0, 0, mCONCEPTOS.Item("NOGR").Total)
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Always zeroes concept 56, whatever the captured values or worker data are.
    ''' </summary>
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            mCONCEPTOS.Item("56").Total = 0

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Housing-credit deduction for concept 56, chosen by captured amounts first and then by the
    ''' worker's credit type: types 1 and 4 are a percentage of the integrated wage, type 2 a
    ''' monthly amount prorated by day, type 3 a number of minimum wages prorated by day.
    ''' </summary>
    Function d_56_CreditoInfonavitAjuste(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DiasMes As Double
        Dim DiasPeriodo As Double
        Dim DiasDescuento As Integer
        Dim Sm As Double
        Dim Concepto As CLS_CONCEPTO
        Dim wherestring As String
        Dim Porcentaje As Double = 0
        Dim vSM As Double
        Dim vSMInfonavit As Double
        Dim SueldoIntegrado As Double
        Dim ImporteInfonavit As Double
        Dim draQuery() As System.Data.DataRow

        Try
            With mPERIODO
                With mTRABAJADOR
                    DiasMes = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)

                    Concepto = mCONCEPTOS.Item("56")
                    With Concepto
                        ' Captured amounts are tried in order Cap1, Cap2, Cap3, and the first
                        ' nonzero one wins; if all are zero the Total is set to 0.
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
                            ' A movement type of 1 forces a zero deduction before any credit data
                            ' is read.
                            If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                                Concepto.Total = 0
                            Else
                                ' When AplicaInfonavit is False, and for a credit type outside 1
                                ' to 4, no branch assigns Total, so it keeps its previous value.
                                If mTRABAJADOR.AplicaInfonavit = True Then
                                    If mTRABAJADOR.InfonavitProporcional Then
                                        ' In proportional mode the day count comes from the
                                        ' worker's own DiasCalculoInfonavit instead of the period
                                        ' category.
                                        DiasPeriodo = mTRABAJADOR.DiasCalculoInfonavit
                                        'Checa si hay faltas en el periodo
                                        wherestring = "(cve146='" + mTRABAJADOR.Clave.Trim() + "') and (fha194>='" + Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") + "' and fha194<='" + Format(mPERIODO.FechaFinal, "dd/MM/yyyy") + "') " +
                                                "and (tipo IN ('F','O','P','R','S'))"
                                        ' The absence and disability filters span from the credit
                                        ' start date to the period end, both formatted as
                                        ' dd/MM/yyyy text inside the filter expression.
                                        gdtFALTAS.Select(wherestring)
                                        DiasDescuento = 0
                                        wherestring = "(CLAVE_TRABAJADOR='" + mTRABAJADOR.Clave.Trim() + "') and (FECHA>='" + Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") + "' and FECHA<='" + Format(mPERIODO.FechaFinal, "dd/MM/yyyy") + "') " +
                                                "and (tipo in ('I','M','T'))"
                                        gdtINCAPACIDADES.Select(wherestring)
                                        DiasDescuento = 0
                                        ' DiasDescuento is zero at this point, so the day count is
                                        ' reduced by nothing.
                                        DiasPeriodo -= DiasDescuento
                                        ' The clamp keeps a negative day count from producing a
                                        ' negative deduction.
                                        If DiasPeriodo <= 0 Then
                                            DiasPeriodo = 0
                                        End If
                                    ElseIf mPERIODO.Categoria = "SEMANAL" Then
                                        DiasPeriodo = 7
                                    ElseIf mPERIODO.Categoria = "QUINCENAL" Then
                                        DiasPeriodo = 15
                                    Else
                                        DiasPeriodo = mPERIODO.Dias
                                    End If
                                    ' Types 1 and 4 yield a percentage; credits granted on or
                                    ' before the cutoff date look it up in the discount table,
                                    ' later ones use ValorCredito directly as the percentage.
                                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                        If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                            vSM = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO))
                                            ' The lookup key is the integrated wage in multiples
                                            ' of the minimum wage, e.g. 450 / 150 = 3.0, which
                                            ' selects the table row whose Rango_inferior to
                                            ' Rango_superior range contains 3.0.
                                            vSMInfonavit = mTRABAJADOR.SueldoIntegrado / vSM
                                            draQuery = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior <= " + CStr(vSMInfonavit) + " AND Rango_superior >= " + CStr(vSMInfonavit))
                                            ' When no row matches, Porcentaje stays at its initial
                                            ' 0 and the computed deduction is 0; only the first
                                            ' matching row is read.
                                            If draQuery.Length > 0 Then
                                                ' ValorCredito of 20, 25 or 30 picks the matching
                                                ' percentage column of the row; any other value is
                                                ' taken as the percentage itself.
                                                If mTRABAJADOR.ValorCredito = 20 Then
                                                    Porcentaje = CDbl(draQuery(0).Item("20%"))
                                                ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                                    Porcentaje = CDbl(draQuery(0).Item("25%"))
                                                ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                                    Porcentaje = CDbl(draQuery(0).Item("30%"))
                                                Else
                                                    Porcentaje = mTRABAJADOR.ValorCredito
                                                End If
                                            End If
                                        Else
                                            Porcentaje = mTRABAJADOR.ValorCredito
                                        End If

                                        ' Example: Porcentaje 20, integrated wage 300 and 7 days
                                        ' give 20 * (300 * 7) / 100 = 420.
                                        Concepto.Total = (Porcentaje * (mTRABAJADOR.SueldoIntegrado * DiasPeriodo)) / 100
                                        SueldoIntegrado = mTRABAJADOR.SueldoIntegrado
                                        ImporteInfonavit = Porcentaje / 100

                                    ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                        ' ValorCredito is a monthly amount spread over 30 days:
                                        ' 900 / 30 * 15 days = 450.
                                        Concepto.Total = (mTRABAJADOR.ValorCredito / 30) * DiasPeriodo
                                        ImporteInfonavit = mTRABAJADOR.ValorCredito / 30
                                    ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                        ' ValorCredito counts minimum wages per month: with
                                        ' SalarioMinimoDf 100, ValorCredito 15 and 7 days, 100 *
                                        ' 15 / 30 * 7 = 350.
                                        Sm = gPARAMS02.SalarioMinimoDf
                                        Concepto.Total = (Sm * mTRABAJADOR.ValorCredito / 30) * DiasPeriodo
                                        ImporteInfonavit = Sm * mTRABAJADOR.ValorCredito / 30
                                    End If
                                End If
                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavitAjuste : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Housing-credit adjustment taken from the first nonzero of Cap1, Cap2, Cap3; when all three
    ''' are zero the Total is left unchanged rather than reset.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " + ex.Message)
        End Try
    End Function

    Function d_56B_INFONAVIT_PENDIENTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                'Concepto de solo ingreso
                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_INFONAVIT_PENDIENTE_ : " + ex.Message)
        End Try
    End Function

    Function d_56C_CREDITO_INFONAVIT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Same rule as 56B: captured means Total = Cap1, otherwise nothing is written.
                If .Item("56C").Capturado Then
                    .Item("56C").Total = .Item("56C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56C_CREDITO_INFONAVIT : " + ex.Message)
        End Try
    End Function

    Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Being captured forces Cap1 even when it is zero, so Cap2 and Cap3 only matter
                ' for a concept that is not captured and has Cap1 = 0.
                If (.Item("57").Cap1 <> 0) Or (.Item("57").Capturado) Then
                    .Item("57").Total = .Item("57").Cap1
                ElseIf .Item("57").Cap2 <> 0 Then
                    .Item("57").Total = .Item("57").Cap2
                ElseIf .Item("57").Cap3 <> 0 Then
                    .Item("57").Total = .Item("57").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " + ex.Message)
        End Try
    End Function

    Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Concepto de solo ingreso
                If .Item("58").Capturado Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                ElseIf ((mTRABAJADOR.TipoTrabajador.Trim() = "SA") Or (mTRABAJADOR.TipoTrabajador.Trim() = "SB")) Then
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union registration fee: charged once for SA or SB workers whose last movement is an entry,
    ''' either dated inside the period or with pending days (DPEND) to pay.
    ''' </summary>
    Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' A captured Cap1 overrides the rule, and a captured zero clears the Total.
                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                ElseIf ((mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper() = "A") And
                    ((mTRABAJADOR.TipoTrabajador.Trim() = "SA") Or (mTRABAJADOR.TipoTrabajador.Trim() = "SB")) And
                    ((mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Or (.Item("DPEND").Total > 0))) Then
                    .Item("58A").Total = gPARAMS02.InscripcionSindical
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Meal deduction: unless captured, charged only to workers whose daily wage is above a
    ''' threshold derived from the minimum wage and only when the DescuentoComedor parameter is
    ''' enabled.
    ''' </summary>
    Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Sm As Double
        Dim ZOC As Double
        Dim VIGI As Integer

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    Sm = gPARAMS02.SalarioMinimoDf
                    ' Example: SalarioMinimoDf 100 gives a threshold of 100 * 2 * 1.2 = 240.
                    ZOC = Sm * 2 * 1.2

                    'Concepto de solo ingreso
                    If mCONCEPTOS.Item("59").Capturado Then
                        If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                            mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                        Else
                            mCONCEPTOS.Item("59").Total = 0
                        End If
                    Else
                        ' A worker with a daily wage of 240 or less, or a disabled parameter,
                        ' keeps the existing Total.
                        If .SueldoDiario > ZOC AndAlso gPARAMS02.DescuentoComedor Then
                            ' Days charged are DVIG plus DPEND, so both must be computed before
                            ' this runs; CInt rounds to the nearest integer, halves to even, e.g.
                            ' 5.5 becomes 6.
                            VIGI = CInt(mCONCEPTOS("DVIG").Total + mCONCEPTOS("DPEND").Total)
                            ' Example: minimum wage 100 and 6 days give 100 * 0.2 * 6 = 120.
                            mCONCEPTOS.Item("59").Total = (Sm * 0.2) * VIGI
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First nonzero of Cap1, Cap2, Cap3 becomes the Total; all zeros leave the previous Total in
    ''' place, and Capturado is not consulted.
    ''' </summary>
    Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Concepto de solo ingreso
                If .Item("60A").Cap1 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap1
                ElseIf .Item("60A").Cap2 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap2
                ElseIf .Item("60A").Cap3 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same Cap1, Cap2, Cap3 priority as 60A, with no formula fallback.
    ''' </summary>
    Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60B").Cap1 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap1
                ElseIf .Item("60B").Cap2 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap2
                ElseIf .Item("60B").Cap3 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same Cap1, Cap2, Cap3 priority as 60A, with no formula fallback.
    ''' </summary>
    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("61").Cap1 <> 0 Then
                    .Item("61").Total = .Item("61").Cap1
                ElseIf .Item("61").Cap2 <> 0 Then
                    .Item("61").Total = .Item("61").Cap2
                ElseIf .Item("61").Cap3 <> 0 Then
                    .Item("61").Total = .Item("61").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only Cap1 counts: nonzero becomes the Total, zero resets it to 0; Cap2, Cap3 and Capturado
    ''' are ignored.
    ''' </summary>
    Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            'Concepto de solo ingreso
            If mCONCEPTOS.Item("62").Cap1 <> 0 Then
                mCONCEPTOS.Item("62").Total = mCONCEPTOS.Item("62").Cap1
            Else
                mCONCEPTOS.Item("62").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to a captured concept: Cap1 becomes the Total, or 0 when Cap1 is zero; an
    ''' uncaptured concept is not touched.
    ''' </summary>
    Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("64A").Capturado Then
                    If .Item("64A").Cap1 <> 0 Then
                        .Item("64A").Total = .Item("64A").Cap1
                    Else
                        .Item("64A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Housing deduction: captured Cap1 wins; otherwise workers with a non-blank Referencia are
    ''' charged a share of the minimum wage for each day of the period.
    ''' </summary>
    Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim SM As Double
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS.Item("65").Capturado Then
                            If mCONCEPTOS.Item("65").Cap1 <> 0 Then
                                mCONCEPTOS.Item("65").Total = mCONCEPTOS.Item("65").Cap1
                            Else
                                mCONCEPTOS.Item("65").Total = 0
                            End If
                        Else
                            SM = gPARAMS02.SalarioMinimoDf
                            If Not mTRABAJADOR.Referencia.Trim() = "" Then
                                ' .Dias resolves to mPERIODO.Dias, the innermost With; example:
                                ' minimum wage 100 and 15 days give 100 * 0.2 * 15 = 300, and a
                                ' blank Referencia leaves the Total unchanged.
                                mCONCEPTOS.Item("65").Total = SM * 0.2 * .Dias
                            End If

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured-only rule as 64A: Cap1 or 0 when captured, nothing written otherwise.
    ''' </summary>
    Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First nonzero of Cap1, Cap2, Cap3 becomes the Total; all zeros keep the previous value.
    ''' </summary>
    Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65B").Cap1 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap1
                ElseIf .Item("65B").Cap2 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap2
                ElseIf .Item("65B").Cap3 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other cascades, Cap1 is a day count multiplied by the daily wage, while Cap2 and
    ''' Cap3 are used as amounts.
    ''' </summary>
    Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("65C").Cap1 <> 0 Then
                        ' Example: Cap1 = 3 days with SueldoDiario 250 gives 750.
                        mCONCEPTOS.Item("65C").Total = mCONCEPTOS.Item("65C").Cap1 * .SueldoDiario
                    ElseIf mCONCEPTOS.Item("65C").Cap2 <> 0 Then
                        mCONCEPTOS.Item("65C").Total = mCONCEPTOS.Item("65C").Cap2
                    ElseIf mCONCEPTOS.Item("65C").Cap3 <> 0 Then
                        mCONCEPTOS.Item("65C").Total = mCONCEPTOS.Item("65C").Cap3
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First nonzero of Cap1, Cap2, Cap3 becomes the Total; all zeros keep the previous value.
    ''' </summary>
    Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("d_65D_CLASES_INGLES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First nonzero of Cap1, Cap2, Cap3 becomes the Total; all zeros keep the previous value.
    ''' </summary>
    Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' First nonzero of Cap1, Cap2, Cap3 becomes the Total; all zeros keep the previous value.
    ''' </summary>
    Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65F").Cap1 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap1
                ElseIf .Item("65F").Cap2 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap2
                ElseIf .Item("65F").Cap3 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' First nonzero of Cap1, Cap2, Cap3 becomes the Total; all zeros keep the previous value, and
    ''' like its siblings it returns no value, so results are read only from the collection.
    ''' </summary>
    Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65G").Cap1 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap1
                ElseIf .Item("65G").Cap2 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap2
                ElseIf .Item("65G").Cap3 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65G_UNIFORMES_() : " + ex.Message)
        End Try
    End Function

End Class
