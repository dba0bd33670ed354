' Computes one worker's payroll deductions for a period by writing the Total of each deduction
' concept in the shared concept collection. Most routines follow one pattern: when the concept is
' marked as captured, its Total is taken from the captured amounts (Cap1, or the first nonzero of
' Cap1, Cap2 and Cap3); otherwise a rule applies or the Total keeps its previous value. Some
' routines read results that others must fill first. The pension routine reads the totals of PERC,
' 51, 51A, 52 and NOGR, and the housing credit reads the day-count concepts. The housing insurance
' charges only when concept 56 already has a nonzero Total, so it must run after the credit
' routine. Only the pension and credit routines pass errors on after showing them; all the others
' show the message and swallow the error.
Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets the Total of concept 55, either from the captured amount or from the shared pension
    ''' calculation over totals that earlier routines computed for this run.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' A captured amount wins outright: Cap1 is copied and the kardex is not
                        ' loaded.
                        If mCONCEPTOS.Item("55").Capturado = True Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            'Se carga información kardex basico 111020
                            mTRABAJADOR.LoadKardexBasico()
                            ' Inside the nested With blocks a leading dot resolves to the
                            ' innermost one, mPERIODO, so .TipoNomina and .Clave here are the
                            ' period's values, not the worker's. The PERC, 51, 51A, 52 and NOGR
                            ' totals must already be final. The skipped optional arguments take
                            ' their declared defaults.
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, .TipoNomina, .Clave, mCONCEPTOS.Item("PERC").Total, mCONCEPTOS.Item("51").Total, mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total, , , , , , , mCONCEPTOS.Item("NOGR").Total)
                        End If
                    End With
                End With
            End With
        Catch Err As Exception
            ' Errors are shown in a message box and then passed on to the caller. The concept keeps
            ' whatever Total it had, and these functions return nothing.
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & Err.Message)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Sets the Total of concept 56 for the housing credit discount. It uses the captured amounts
    ''' if any. Otherwise it picks the worker's credit days and applies one of three formulas chosen
    ''' by TipoCredito.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Percentage applied for credit types 1 and 4. It stays 0 when the discount table has no
        ' matching band, which makes the Total 0.
        Dim mPCJE As Double = 0
        Try
            With mPERIODO
                Dim mSueldoInfo As Double
                Dim mDiasMes As Double
                ' Calendar days in the month where the period starts (31 for a 31-day month). Only
                ' the type 2 formula uses it.
                mDiasMes = System.DateTime.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month)
                With mCONCEPTOS.Item("56")
                    ' A captured concept takes the first nonzero of Cap1, Cap2 and Cap3 in that
                    ' order, and becomes 0 when all three are zero.
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            Else
                                If .Cap3 <> 0 Then
                                    .Total = .Cap3
                                Else
                                    .Total = 0
                                End If
                            End If
                        End If
                    ElseIf mTRABAJADOR.Tipo_mov_infonavit <> 1 Then 'Si no se trata de una suspensión
                        ' Only credit types 1 to 4 are calculated. Any other type leaves Total at
                        ' whatever value it already had instead of resetting it.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                            Dim mDiasTrabajador As Double = Nothing
                            ' In proportional mode the days start from the worker's credit-start
                            ' days, minus every absence and incapacity recorded from the credit
                            ' start date to the period's end date.
                            If mTRABAJADOR.InfonavitProporcional = True Then 'Proporcional a partir de la fecha de inicio de credito
                                mDiasTrabajador = mTRABAJADOR.DiasCalculoInfonavit 'Dias laborados a partir de la fecha de inicio de credito

                                Dim mst_con As String, mst_Faltas As Integer
                                'Faltas
                                mst_con = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                                          "(fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "')" &
                                          " and (tipo IN ('F','O','P','R','S'))"
                                ' Each matching absence row counts as one day. The filter is built
                                ' as text with dd/MM/yyyy dates, so the key and dates must match
                                ' the table's format exactly.
                                Dim drFALTAS() As DataRow = gdtFALTAS.Select(mst_con)
                                mst_Faltas = drFALTAS.Length
                                'Incapacidades
                                mst_con = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " &
                                          "(FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "')" &
                                          " and (tipo in ('I','M','T'))"
                                ' Incapacity rows of types I, M and T over the same date range are
                                ' added to the absence count.
                                Dim dr_INCAPACIDADES() As DataRow = gdtINCAPACIDADES.Select(mst_con)
                                mst_Faltas = mst_Faltas + dr_INCAPACIDADES.Length
                                mDiasTrabajador = mDiasTrabajador - mst_Faltas
                                ' Clamping keeps the deduction from going negative. For example,
                                ' 20 credit days less 3 absences and 2 incapacities gives 15,
                                ' while 4 days less 6 absences gives 0.
                                If mDiasTrabajador <= 0 Then
                                    mDiasTrabajador = 0
                                End If

                            Else
                                ' Otherwise the days are the sum of seven day-count concepts,
                                ' which must already be computed for this run.
                                mDiasTrabajador = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DVAA").Total + mCONCEPTOS.Item("SEPVA").Total
                            End If
                            ' Types 1 and 4 charge a percentage of the integrated daily salary for
                            ' each credit day.
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                ' For credits granted on or before the cut-off, the percentage
                                ' comes from a banded table keyed by salary multiples. For later
                                ' credits ValorCredito is the percentage itself.
                                If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                    ' The daily reference is the UMA when the concept's AplicaUma
                                    ' flag is exactly "SI", and the minimum wage otherwise.
                                    Dim mValorSalarioMinimo As Double = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                                    ' Salary expressed in multiples of the reference, e.g. 300 /
                                    ' 100 = 3.
                                    Dim mNumeroSalariosMinimos As Double = mTRABAJADOR.SueldoIntegrado / mValorSalarioMinimo
                                    ' Bands are open at the bottom and closed at the top, so a
                                    ' value exactly on a boundary falls in the lower band. Only
                                    ' the first matching row is used.
                                    Dim drDESCUENTOsINFONAVIT() As DataRow = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior" & " < " & mNumeroSalariosMinimos & " AND " & " Rango_superior >= " & mNumeroSalariosMinimos)
                                    If drDESCUENTOsINFONAVIT.Length > 0 Then
                                        ' A ValorCredito of 20, 25 or 30 selects that table
                                        ' column. Any other value is used directly as the
                                        ' percentage.
                                        If mTRABAJADOR.ValorCredito = 20 Then
                                            mPCJE = drDESCUENTOsINFONAVIT(0)("20%")
                                        ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                            mPCJE = drDESCUENTOsINFONAVIT(0)("25%")
                                        ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                            mPCJE = drDESCUENTOsINFONAVIT(0)("30%")
                                        Else
                                            mPCJE = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    mPCJE = mTRABAJADOR.ValorCredito
                                End If
                                ' Percentage of salary times days, e.g. 20 × (300 × 15) / 100 =
                                ' 900.
                                .Total = ((mPCJE * (mTRABAJADOR.SueldoIntegrado * mDiasTrabajador)) / 100)
                                mSueldoInfo = mTRABAJADOR.SueldoIntegrado
                                mSueldoInfo = mPCJE / 100
                            ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                ' Type 2 spreads a fixed monthly amount over the calendar month,
                                ' e.g. 3100 / 31 × 15 days = 1500.
                                .Total = (mTRABAJADOR.ValorCredito / mDiasMes) * mDiasTrabajador
                                mSueldoInfo = mTRABAJADOR.ValorCredito / 30
                            ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                ' Type 3 takes twice factor × ValorCredito over the bimester's
                                ' days, times the worker's days. For example, (2 × 100 × 2) / 60 ×
                                ' 15 = 100. A zero factor gives 0.
                                If MOD_GLOBAL.gPARAMS02.FactorSubcidio > 0 Then
                                    Dim mFactor As Double = MOD_GLOBAL.gPARAMS02.FactorSubcidio
                                    .Total = ((mFactor * mTRABAJADOR.ValorCredito * 2) / mPERIODO.Dias_Bim) * mDiasTrabajador
                                    mSueldoInfo = mFactor * mTRABAJADOR.ValorCredito / 30
                                Else
                                    Dim mFactor As Double = MOD_GLOBAL.gPARAMS02.FactorSubcidio
                                    .Total = ((mFactor * mTRABAJADOR.ValorCredito * 2) / mPERIODO.Dias_Bim) * mDiasTrabajador
                                    mSueldoInfo = mFactor * mTRABAJADOR.ValorCredito / 30
                                End If
                            End If
                        End If
                    Else
                        ' A suspension movement (Tipo_mov_infonavit = 1) forces the discount to 0
                        ' even when the worker has a credit.
                        .Total = 0
                    End If
                End With
            End With

        Catch Err As Exception
            ' A failure partway through can leave Total at an earlier value. The error is shown to
            ' the user and then passed on to the caller.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & Err.Message)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Concept 56B is only ever taken from Cap1 when captured; uncaptured, its Total keeps its
    ''' previous value. Errors are shown but not passed on.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("56B").Capturado = True Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
            End With

        Catch Err As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & Err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 56A ignores the Capturado flag and takes the first nonzero of Cap1, Cap2 and Cap3.
    ''' When all are zero, Total is left unchanged rather than set to 0 as concept 56 does.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                Else

                    If .Item("56A").Cap2 <> 0 Then
                        .Item("56A").Total = .Item("56A").Cap2
                    Else
                        If .Item("56A").Cap3 <> 0 Then
                            .Item("56A").Total = .Item("56A").Cap3
                        End If
                    End If

                End If
            End With

        Catch Err As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & Err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 56C follows the same first-nonzero order over Cap1, Cap2 and Cap3 without checking
    ''' Capturado. When all are zero, Total is left unchanged.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                Else
                    If .Item("56C").Cap2 <> 0 Then
                        .Item("56C").Total = .Item("56C").Cap2
                    Else
                        If .Item("56C").Cap3 <> 0 Then
                            .Item("56C").Total = .Item("56C").Cap3
                        End If
                    End If
                End If
            End With
        Catch Err As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & Err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 58 takes Cap1 when captured. Otherwise it charges the configured flat union fee, but
    ''' only for category "S" workers and only when that fee is nonzero. Anyone else keeps the
    ''' previous Total.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    Dim mValorSalarioMinimo As Double = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                    If mCONCEPTOS.Item("58").Capturado = True Then
                        mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                    Else
                        ' Trim lets a category stored with trailing spaces still match "S". And
                        ' evaluates both sides, so CategoriaFactor must not be Nothing.
                        If .CategoriaFactor.Trim = "S" And MOD_GLOBAL.gPARAMS02.CuotaSindicalMonto <> 0 Then
                            mCONCEPTOS.Item("58").Total = MOD_GLOBAL.gPARAMS02.CuotaSindicalMonto
                        End If
                    End If
                End With
            End With

        Catch Err As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & Err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 58A is charged only when both conditions hold. The category is tested first, so a
    ''' captured amount for a worker outside category "S" is ignored.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If .Item("58A").Capturado = True Then
                        .Item("58A").Total = .Item("58A").Cap1
                    End If
                End If
            End With

        Catch Err As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & Err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 58B applies the same rule as 58A: category "S" and captured, otherwise the Total is
    ''' untouched.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If .Item("58B").Capturado = True Then
                        .Item("58B").Total = .Item("58B").Cap1
                    End If
                End If
            End With

        Catch Err As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & Err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 59 is reset to 0 first, so an uncaptured concept ends at 0 instead of keeping a
    ''' stale value.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mValorSalarioMinimo As Double = IIf(.Item("59").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                .Item("59").Total = 0
                If .Item("59").Capturado = True Then
                    ' Cap1 is taken as a final amount. Failing that, Cap2 is a quantity priced at
                    ' the Alimentos parameter, e.g. 5 × 20 = 100.
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        If .Item("59").Cap2 <> 0 Then
                            .Item("59").Total = .Item("59").Cap2 * MOD_GLOBAL.gPARAMS02.Alimentos '14.26
                        Else
                            .Item("59").Total = 0
                        End If
                    End If
                End If
            End With

        Catch Err As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & Err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 60A is reset to 0, then takes Cap1 when captured. Otherwise category "S" workers are
    ''' charged the configured union life-insurance amount and others stay at 0.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("60A").Total = 0
                    If mCONCEPTOS.Item("60A").Capturado = True Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    Else
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            mCONCEPTOS.Item("60A").Total = MOD_GLOBAL.gPARAMS02.SeguroVidaSindicato
                        End If
                    End If
                End With
            End With

        Catch Err As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & Err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 61 copies Cap1 with no Capturado check, so whatever Cap1 holds, zero included,
    ''' becomes the Total.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                .Item("61").Total = .Item("61").Cap1
            End With

        Catch Err As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & Err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 65 takes Cap1 only when captured; otherwise its Total keeps its previous value.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("65").Capturado = True Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With

        Catch Err As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & Err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 65A copies Cap1 only when captured; the balances collection passed in is not read
    ''' here.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("65A").Capturado = True Then
                    .Item("65A").Total = .Item("65A").Cap1
                End If
            End With

        Catch Err As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & Err.Message)
        End Try

    End Function


    ''' <summary>
    ''' Concept 65B copies Cap1 when captured; uncaptured, the Total is untouched.
    ''' </summary>
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("65B").Capturado = True Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With

        Catch Err As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & Err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 65C copies Cap1 when captured and otherwise leaves the Total as it was.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("65C").Capturado = True Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With

        Catch Err As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & Err.Message)
        End Try

    End Function


    ''' <summary>
    ''' Concept 65F copies Cap1 when captured and otherwise leaves the Total as it was.
    ''' </summary>
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("65F").Capturado = True Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With

        Catch Err As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & Err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 66, charged only to workers whose concept 56 Total is nonzero. A captured
    ''' amount is used as-is. Otherwise the configured insurance premium is spread over the periods
    ''' of the bimester.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mPERIODO
                With mCONCEPTOS
                    With mANUALES
                        If mCONCEPTOS.Item("56").Total <> 0 Then
                            If mCONCEPTOS.Item("66").Capturado = True Then
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                            Else
                                ' Once the bimester's accumulated charge reaches the premium,
                                ' nothing more is charged.
                                If mANUALES.Item("66").AcumuladoBimestral < MOD_GLOBAL.gPARAMS02.PolizaSeguroInfonavit Then
                                    ' The bimester's last period charges the remainder, e.g.
                                    ' premium 120 with 90 accumulated gives 30. This makes the
                                    ' bimester total equal the premium even if earlier shares
                                    ' differed.
                                    If mPERIODO.IsBimestreFin = True Then
                                        mCONCEPTOS.Item("66").Total = MOD_GLOBAL.gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                    Else
                                        ' Earlier periods take an even share, e.g. 120 / 4 periods
                                        ' = 30.
                                        mCONCEPTOS.Item("66").Total = MOD_GLOBAL.gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                    End If
                                Else
                                    mCONCEPTOS.Item("66").Total = 0
                                End If
                            End If
                        Else
                            mCONCEPTOS.Item("66").Total = 0
                        End If
                    End With
                End With
            End With

        Catch Err As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & Err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 67 copies Cap1 when captured; otherwise the Total is untouched.
    ''' </summary>
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("67").Capturado = True Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With

        Catch Err As Exception
            MessageBox.Show("d_67_HABITACION_ : " & Err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 68 copies Cap1 when captured; otherwise the Total is untouched.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("68").Capturado = True Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With

        Catch Err As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & Err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 68A copies Cap1 when captured; otherwise the Total is untouched.
    ''' </summary>
    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("68A").Capturado = True Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With

        Catch Err As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & Err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 69 copies Cap1 when captured; otherwise the Total is untouched.
    ''' </summary>
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("69").Capturado = True Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With

        Catch Err As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & Err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 70 copies Cap1 when captured; otherwise the Total is untouched.
    ''' </summary>
    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("70").Capturado = True Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With

        Catch Err As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & Err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 71D copies Cap1 when captured; otherwise the Total is untouched.
    ''' </summary>
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("71D").Capturado = True Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With


        Catch Err As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & Err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 72 copies Cap1 when captured; otherwise the Total is untouched.
    ''' </summary>
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("72").Capturado = True Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With

        Catch Err As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & Err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 73 copies Cap1 when captured; otherwise the Total is untouched.
    ''' </summary>
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("73").Capturado = True Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With

        Catch Err As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & Err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 74 copies Cap1 when captured; otherwise the Total is untouched. Errors are shown and
    ''' swallowed like the other simple concepts.
    ''' </summary>
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("74").Capturado = True Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With

        Catch Err As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & Err.Message)
        End Try

    End Function

End Class
