' Computes the deduction concepts numbered 53 through 63A for one worker and one payroll period,
' as part of a partial class that implements I_FORMULARIO. Every method reads and writes
' CLS_CONCEPTO entries in the shared mCONCEPTOS collection, looked up by concept code. When a
' concept is flagged Capturado, its captured amounts (Cap1, Cap2, Cap3) usually replace the
' calculated value. Some methods also write into other concepts (45, 54A, PGR1) or read totals
' that earlier formulas must already have filled, so the order of calls matters. Each method
' catches its own exceptions, shows the message prefixed with its name, and returns without a
' value.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.PROCESOS.MOD_TABLAS

Partial Public Class CLS_PELBENEX
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

    ''' <summary>
    ''' Keeps concepts 53 and 45 in step. A captured amount is written to both, and an uncaptured 53
    ''' copies the total of 45, so 45 must already be computed when this runs.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mANU1 As CLS_CONCEPTO

            With mCONCEPTOS
                mANU1 = .Item("53")
                If mANU1.Capturado Then
                    mANU1.Total = mANU1.Cap1
                    .Item("45").Total = mANU1.Cap1
                Else
                    ' Not captured: 53 takes whatever total 45 holds at this moment, including
                    ' zero if 45 was not calculated.
                    mANU1.Total = .Item("45").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the captured Cap1 when flagged, otherwise keeps the total already held, and adds the
    ''' result into the running PGR1 total. The whole amount is treated as taxable.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' ************************************************************************************
            ' CUOTA SINDICAL(EXTRAORDINARIA) ************************************
            ' ************************************************************************************
            Dim pc As CLS_CONCEPTO
            With mCONCEPTOS
                pc = .Item("53A")
                If pc.Capturado Then pc.Total = pc.Cap1
                ' Uses += rather than assignment, so PGR1 must start from its own base before this
                ' runs, and a second call in the same pass would add the amount twice.
                .Item("PGR1").Total += pc.Total

                ' Nothing is exempt, so Gravado equals Total. For example, Total 120 gives Exento
                ' 0 and Gravado 120.
                pc.Exento = 0
                pc.Gravado = pc.Total - pc.Exento
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern as 53A for the ordinary dues concept: a captured Cap1 overrides the
    ''' total, the total is added into PGR1, and all of it is taxable.
    ''' </summary>
    Public Function d_53B_C_SINDICAL_ORDINARIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' ************************************************************************************
            ' CUOTA SINDICAL(ORDINARIA) ****************************************
            ' ************************************************************************************
            Dim pc As CLS_CONCEPTO
            With mCONCEPTOS
                pc = .Item("53B")
                If pc.Capturado Then pc.Total = pc.Cap1
                ' Adds onto PGR1, so 53A, 53B and 55A together accumulate into the same total.
                .Item("PGR1").Total += pc.Total

                pc.Exento = 0
                pc.Gravado = pc.Total - pc.Exento
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_C_SINDICAL_ORDINARIA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only applies a captured Cap1. An uncaptured 53C keeps whatever total it already had, and
    ''' nothing else is touched.
    ''' </summary>
    Public Function d_53C_CUOTASINDPRODEFUNCION(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pc1 As CLS_CONCEPTO
            With mCONCEPTOS
                pc1 = .Item("53C")
                If pc1.Capturado Then pc1.Total = pc1.Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_CUOTASINDPRODEFUNCION : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors concept 42 into both 54 and 54A unless a nonzero amount was captured, in which case
    ''' that amount goes to both.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mANU1 As CLS_CONCEPTO

            With mCONCEPTOS
                mANU1 = .Item("54")
                If mANU1.Capturado Then
                    ' A captured concept with Cap1 = 0 falls through without changing anything, so
                    ' 54 and 54A keep their previous totals instead of being zeroed.
                    If mANU1.Cap1 <> 0 Then
                        mANU1.Total = mANU1.Cap1
                        .Item("54A").Total = mANU1.Cap1
                    End If
                Else
                    ' Concept 42 must already be calculated. Its total is copied unchanged into
                    ' both concepts.
                    mANU1.Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total

                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the captured Cap1 when flagged. Otherwise it delegates the amount to
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia, using the worker and period keys together with
    ''' totals from other concepts.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        If .Item("55").Capturado Then
                            .Item("55").Total = .Item("55").Cap1
                        Else
                            ' Loads the worker's basic kardex right before the shared calculation,
                            ' and only on the uncaptured path.
                            mTRABAJADOR.LoadKardexBasico()
                            ' Passes the PERC, 51, 51A, 52 and NOGR totals, with six zero
                            ' arguments between them, so those concepts must be computed before
                            ' 55. The result replaces the total outright.
                            .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, .Item("PERC").Total, .Item("51").Total, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Second alimony concept. It works like 53A and 53B: a captured Cap1 overrides the total, the
    ''' total is added into PGR1, and all of it is taxable.
    ''' </summary>
    Public Function d_55A_PENSION_ALIMENTICIA2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim pc As CLS_CONCEPTO
            With mCONCEPTOS
                pc = .Item("55A")
                If pc.Capturado Then pc.Total = pc.Cap1
                .Item("PGR1").Total += pc.Total

                pc.Exento = 0
                pc.Gravado = pc.Total - pc.Exento
            End With
        Catch ex As Exception
            MessageBox.Show("d_55A_PENSION_ALIMENTICIA2 : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Calculates the housing-credit discount for concept 56. A captured concept takes its first
    ''' nonzero captured amount. Otherwise the discount depends on the worker's TipoCredito, built
    ''' from a count of days and either a percentage of the integrated salary or a fixed amount
    ''' spread over the bimester.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mSalMin As Double
            Dim mDiasNoPagados As Double
            Dim mDiasMes As Double
            Dim mUMA As Double
            Dim mSDI_UMA As Double
            Dim mANU1 As CLS_CONCEPTO
            Dim mTrab As CLS_TRABAJADORc
            Dim mPer As CLS_PERIODO

            'variables usadas para el calculo del descuento proporcional
            Dim faltas As Double = 0
            Dim faltas2 As Double = 0
            Dim IncapaciadesGozadas As Double = 0
            Dim Suspensiones As Double = 0
            Dim mStr As String
            Dim Incaps() As System.Data.DataRow

            'variables usadas para el calculo por cuota fija
            Dim valorCredito As Double = 0
            Dim diferenciaPeriodos As Double
            Dim porcCuotaFija As Double

            Dim RowsSub() As System.Data.DataRow
            ' Holds the ratio of the integrated salary to the base daily amount. It selects the
            ' discount row for older type 1 and type 4 credits.
            Dim sdiUMA_Solo As Double 'Variable auxiliar que contera el salario integrado entre el UMA

            With mCONCEPTOS
                mPer = mPERIODO
                mTrab = mTRABAJADOR
                ' mDiasMes is the calendar length of the month where the period starts, for
                ' example 28 for a period beginning in February.
                mDiasMes = System.DateTime.DaysInMonth(mPer.FechaInicial.Year, mPer.FechaInicial.Month)
                ' Despite its name, mDiasNoPagados holds the number of days in the period. It is
                ' the upper limit for the days charged on the non-proportional path.
                mDiasNoPagados = mPer.Dias
                mANU1 = .Item("56")

                With mTrab
                    ' Captured amounts are tried in order Cap1, Cap2, Cap3, and the first nonzero
                    ' one wins. If all three are zero, the total becomes 0.
                    If mANU1.Capturado Then
                        If mANU1.Cap1 <> 0 Then
                            mANU1.Total = mANU1.Cap1
                        ElseIf mANU1.Cap2 <> 0 Then
                            mANU1.Total = mANU1.Cap2
                        ElseIf mANU1.Cap3 <> 0 Then
                            mANU1.Total = mANU1.Cap3
                        Else
                            mANU1.Total = 0
                        End If
                    Else
                        'CALCULO DE INFONAVIT
                        If .Tipo_mov_infonavit <> 1 Then
                            ' Only credit types 1 to 4 are calculated. Any other type leaves the
                            ' total of 56 as it was on the uncaptured path.
                            If .TipoCredito = 1 Or .TipoCredito = 2 Or .TipoCredito = 3 Or .TipoCredito = 4 Then
                                If .InfonavitProporcional = True Then
                                    ' Proportional mode: the days charged are the worker's
                                    ' DiasCalculoInfonavit plus the DFXV total. A negative sum is
                                    ' raised to zero further down.
                                    faltas = .DiasCalculoInfonavit + mCONCEPTOS.Item("DFXV").Total

                                    ' Counts absence rows of types F, O, P, R and S for this
                                    ' worker, from the credit start up to the end of the period.
                                    ' The dates are compared as dd/MM/yyyy text inside the
                                    ' DataTable filter.
                                    mStr = "(cve146='" & .Clave.Trim & "') and " &
                                           "(fha194>='" & Format(.FechaIniciaCredito, "dd/MM/yyyy") & "' and " &
                                           "fha194<='" & Format(mPer.FechaFinal, "dd/MM/yyyy") & "') and " &
                                           "(tipo IN ('F','O','P','R','S'))"
                                    Incaps = gdtFALTAS.Select(mStr)
                                    faltas2 = Incaps.Length

                                    mStr = "(CLAVE_TRABAJADOR='" & .Clave.Trim & "') and " &
                                           "(FECHA>='" & Format(.FechaIniciaCredito, "dd/MM/yyyy") & "' and " &
                                           "FECHA<='" & Format(mPer.FechaFinal, "dd/MM/yyyy") & "') and " &
                                           "(tipo in ('I','M','T'))"
                                    ' Adds the count of incapacity rows of types I, M and T in the
                                    ' same date window to the absence count in faltas2.
                                    Incaps = gdtINCAPACIDADES.Select(mStr)
                                    IncapaciadesGozadas = Incaps.Length

                                    faltas2 = IncapaciadesGozadas + faltas2

                                    IncapaciadesGozadas = 0
                                    Suspensiones = 0

                                    If faltas <= 0 Then
                                        faltas = 0
                                    End If
                                Else
                                    faltas = 0
                                    IncapaciadesGozadas = 0
                                    Suspensiones = 0
                                    faltas2 = 0

                                    ' Non-proportional mode: the days charged are the sum of seven
                                    ' day concepts, capped at the period length. For example, 10 +
                                    ' 3 + 4 = 17 in a 15-day period gives 15.
                                    faltas = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DFXV").Total + mCONCEPTOS.Item("DIASZ").Total
                                    faltas = IIf(faltas > mDiasNoPagados, mDiasNoPagados, faltas)

                                End If

                                ' Types 1 and 4 charge a percentage of the integrated salary for
                                ' each counted day: Total = valorCredito × SueldoIntegrado ×
                                ' faltas / 100.
                                If .TipoCredito = 1 Or .TipoCredito = 4 Then
                                    ' Credits granted on or before the cutoff date take their
                                    ' percentage from the discount table. Later grants use the
                                    ' worker's ValorCredito directly.
                                    If .FechaOtorgamiento <= New Date(1998, 1, 30) Then
                                        'CALCULO PARA DOS TIPOS DE CREDITOS EXISTENTES
                                        'EL ORIGINAL Y POSTERIOR A 1998

                                        'ALIMENTAMOS EL SALARIO MINIMO
                                        mSalMin = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                        ' The base is UMA_Diario when concept 56 has AplicaUma =
                                        ' "SI", otherwise SalarioMinimoDf. For example,
                                        ' SueldoIntegrado 400 over a base of 100 gives a ratio of
                                        ' 4.
                                        sdiUMA_Solo = .SueldoIntegrado / mSalMin
                                        ' Picks the row whose range holds the ratio, exclusive at
                                        ' the lower limit and inclusive at the upper. If no row
                                        ' matches, valorCredito stays 0 and the discount works out
                                        ' to 0.
                                        RowsSub = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & sdiUMA_Solo & " AND " &
                                                                                "Rango_superior >= " & sdiUMA_Solo)

                                        If RowsSub.Length > 0 Then
                                            ' A ValorCredito of 20, 25 or 30 reads the matching
                                            ' percentage column of the row. Any other value is
                                            ' used as the percentage itself.
                                            If .ValorCredito = 20 Then
                                                valorCredito = RowsSub(0)("20%")
                                            ElseIf .ValorCredito = 25 Then
                                                valorCredito = RowsSub(0)("25%")
                                            ElseIf .ValorCredito = 30 Then
                                                valorCredito = RowsSub(0)("30%")
                                            Else
                                                valorCredito = .ValorCredito
                                            End If
                                        End If
                                    Else 'Aplica para credito original
                                        valorCredito = .ValorCredito
                                    End If
                                    ' For example, a percentage of 25, SueldoIntegrado 400 and 15
                                    ' days give 25 × 400 × 15 / 100 = 1500.
                                    mANU1.Total = valorCredito * (.SueldoIntegrado * faltas) / 100
                                    mUMA = .SueldoIntegrado
                                    mSDI_UMA = valorCredito / 100
                                End If

                                ' Type 2 treats ValorCredito as an amount covering two months. It
                                ' is converted to a daily rate by doubling it and dividing by the
                                ' days in the bimester.
                                If .TipoCredito = 2 Then
                                    'ALIMENTAMOS EL SALARIO MINIMO
                                    mSalMin = .ValorCredito

                                    ' When the credit starts inside this period, the amount is
                                    ' prorated by the days from the start to FechaFinal instead of
                                    ' the counted days.
                                    If .FechaIniciaCredito >= mPer.FechaInicial And
                                       .FechaIniciaCredito <= mPer.FechaFinal Then

                                        'SALARIO MINIMO PROPORCIONAL
                                        diferenciaPeriodos = DateDiff(DateInterval.Day, .FechaIniciaCredito, mPer.FechaFinal)
                                        ' DateDiff counts day boundaries, so a credit starting on
                                        ' FechaFinal gives 0 days. For example, 600 × 2 / 60 × 5 =
                                        ' 100 for a start five days before the end.
                                        mSalMin = (mSalMin * 2) / mPer.Dias_Bim * diferenciaPeriodos
                                    End If

                                    If .FechaIniciaCredito >= mPer.FechaInicial And
                                       .FechaIniciaCredito <= mPer.FechaFinal Then
                                        mANU1.Total = mSalMin
                                    Else
                                        ' Outside the start period: for example, ValorCredito 600
                                        ' with a 60-day bimester and 15 days gives 600 × 2 / 60 ×
                                        ' 15 = 300.
                                        mANU1.Total = (mSalMin * 2) / mPer.Dias_Bim * faltas
                                    End If

                                    mUMA = (60 * .8176) / 100
                                    mSDI_UMA = .ValorCredito / 30
                                End If

                                ' Type 3 multiplies ValorCredito by a factor, either
                                ' FactorSubcidio when it is positive or the same base daily amount
                                ' used for type 1, then spreads it over the bimester per counted
                                ' day.
                                If mTRABAJADOR.TipoCredito = 3 Then
                                    If gPARAMS02.FactorSubcidio > 0 Then
                                        'ALIMENTAMOS EL SALARIO MINIMO
                                        porcCuotaFija = gPARAMS02.FactorSubcidio

                                        ' For example, a factor of 1.5, ValorCredito 20, a 60-day
                                        ' bimester and 15 days give 1.5 × 20 × 2 / 60 × 15 = 15.
                                        mANU1.Total = (porcCuotaFija * .ValorCredito * 2) / mPer.Dias_Bim * faltas
                                        mUMA = porcCuotaFija * .ValorCredito
                                        mSDI_UMA = mUMA / 30
                                    Else
                                        'ALIMENTAMOS EL SALARIO MINIMO
                                        mSalMin = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                        ' For example, a base of 100, ValorCredito 20, a 60-day
                                        ' bimester and 15 days give 100 × 20 × 2 / 60 × 15 = 1000.
                                        mANU1.Total = (mSalMin * .ValorCredito * 2) / mPer.Dias_Bim * faltas

                                        mUMA = mSalMin * .ValorCredito
                                        mSDI_UMA = mUMA / 30
                                    End If
                                End If
                                If mPERIODO.IsBimestreFin Then
                                End If
                            End If
                        Else
                            ' A worker whose Tipo_mov_infonavit is 1 has no discount calculated,
                            ' and the total is set to zero.
                            mANU1.Total = 0
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adjustment concept. It takes the first nonzero of Cap1, Cap2 and Cap3 without checking
    ''' Capturado. When all three are zero, the existing total is kept.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pc1 As CLS_CONCEPTO
            Dim mAju = 0
            With mCONCEPTOS
                pc1 = .Item("56A")
                If pc1.Cap1 <> 0 Then
                    pc1.Total = pc1.Cap1
                ElseIf pc1.Cap2 <> 0 Then
                    pc1.Total = pc1.Cap2
                ElseIf pc1.Cap3 <> 0 Then
                    pc1.Total = pc1.Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Complement concept. It uses the same first-nonzero rule as 56A, and the total is left
    ''' unchanged when no captured amount is set.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim pc1 As CLS_CONCEPTO
            With mCONCEPTOS
                pc1 = .Item("56C")
                If pc1.Cap1 <> 0 Then
                    pc1.Total = pc1.Cap1
                ElseIf pc1.Cap2 <> 0 Then
                    pc1.Total = pc1.Cap2
                ElseIf pc1.Cap3 <> 0 Then
                    pc1.Total = pc1.Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies a captured Cap1 when flagged. Unlike the dues concepts, the entire total is recorded
    ''' as exempt and nothing as taxable.
    ''' </summary>
    Public Function d_57A_FONACOT2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim pc As CLS_CONCEPTO
            With mCONCEPTOS
                pc = .Item("57A")
                If pc.Capturado Then pc.Total = pc.Cap1
            End With
            ' These assignments sit outside the With block but still run inside the Try, because
            ' pc was already resolved from mCONCEPTOS.
            pc.Exento = pc.Total
            pc.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_57A_FONACOT2 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Ordinary union dues. The total is zeroed first, so it stays 0 unless it is captured or every
    ''' eligibility condition below holds.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mIngresos As Double
        Try

            With mPERIODO
                With mCONCEPTOS
                    .Item("58").Total = 0
                    If .Item("58").Capturado Then
                        If .Item("58").Cap1 <> 0 Then
                            .Item("58").Total = .Item("58").Cap1
                        Else
                            .Item("58").Total = 0
                        End If
                    Else
                        ' Requires a period category starting with "S", a worker CategoriaFactor
                        ' of "S", and a combined total of zero for concepts 46A to 46D. If any one
                        ' fails, the dues remain 0.
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" AndAlso mTRABAJADOR.CategoriaFactor.Trim = "S" AndAlso
                       (.Item("46A").Total + .Item("46B").Total + .Item("46C").Total + .Item("46D").Total = 0) Then

                            ' When the worker has CuotaSindPuesto set, the dues are based on the
                            ' earnings summed below. Otherwise the flat CuotaSindicalMonto
                            ' parameter applies.
                            If mTRABAJADOR.CuotaSindPuesto Then
                                mIngresos = .Item("01").Total + .Item("02").Total + .Item("20").Total                     ' Sueldos, salarios, rayas y jornales ( 01 )
                                mIngresos += .Item("02A").Total + .Item("02B").Total + .Item("02C").Total                 ' Horas extras ( 02A 02B 02C )
                                mIngresos += .Item("02D").Total + .Item("02E").Total + .Item("02F").Total                 ' Vacaciones ( 02D 02E 02F )
                                mIngresos += .Item("02G").Total + .Item("02H").Total + .Item("02I").Total                 ' Aguinaldo e Incentivo ( 02G 02H 02I )
                                mIngresos += .Item("02J").Total + .Item("02K").Total                                       ' Prima Dominical y Ajustes Positivos ( 02J 02K )
                                .Item("58").Total = mIngresos * mTRABAJADOR.CuotaSindPuesto
                            Else
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If

                        End If

                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Registration dues. The total is not reset first, so an uncaptured worker who is not eligible
    ''' keeps any earlier total of 58A.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                Else
                    ' Charges the flat InscripcionSindical amount only while the worker's annual
                    ' accumulation of PERC is still zero. Both conditions are always evaluated,
                    ' because And does not short-circuit.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES.Item("PERC").AcumuladoAnual = 0 Then
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    '58B
    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            ' Extraordinary dues come only from a captured Cap1. The total is zeroed first, so an
            ' uncaptured 58B ends at 0.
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
    ''' Percentage dues. The total is reset, then set from a captured Cap1, or calculated at month
    ''' end for "S" workers. In every other case it stays 0.
    ''' </summary>
    Public Function d_58C_CUOTA_POR_PORCENTAJE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mANUALES
                        With mCONCEPTOS
                            .Item("58C").Total = 0
                            If mCONCEPTOS.Item("58C").Capturado Then
                                .Item("58C").Total = .Item("58C").Cap1
                            Else
                                If mTRABAJADOR.CategoriaFactor.Trim = "S" AndAlso mPERIODO.IsMesFin Then
                                    ' Inside the nested With blocks, .Item resolves to mCONCEPTOS,
                                    ' the innermost one. The DVIG and DVAC day totals of this
                                    ' period are the days charged.
                                    Dim mD As Double = .Item("DVIG").Total + .Item("DVAC").Total
                                    Dim mDATOS = mANUALES.Item("DVIG").AcumuladoMensual
                                    ' Charges 2% of the daily salary for each of those days. For
                                    ' example, SueldoDiario 200 and 15 days give 200 × 15 × 0.02 =
                                    ' 60.
                                    .Item("58C").Total = mTRABAJADOR.SueldoDiario * mD * 0.02
                                End If
                            End If
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58C_CUOTA_POR_PORCENTAJE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cafeteria discount. The total starts at zero and is set to the captured Cap1 or to a fixed
    ''' meal cost per counted day.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mBaseCalculo As Double
            Dim mRows() As System.Data.DataRow
            Dim x_Re As Integer
            Dim mDiasNoPagados As Integer
            Dim mDiasMes As Integer
            Dim mStr As String
            Dim mTrab As CLS_TRABAJADORc
            Dim mDatosExtras As String
            Dim mFaltasTotales As Integer

            With mCONCEPTOS
                mTrab = mTRABAJADOR
                mBaseCalculo = IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                mDiasNoPagados = mPERIODO.Dias
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    .Item("59").Total = .Item("59").Cap1
                Else

                    ' The DVIG, DIASC, DIASZ and DVAC totals are capped at the period length
                    ' before DPEND is added, so DPEND can push the count past the period. A
                    ' negative result becomes 0.
                    mFaltasTotales = .Item("DVIG").Total + .Item("DIASC").Total + .Item("DIASZ").Total + .Item("DVAC").Total
                    mFaltasTotales = IIf(mFaltasTotales > mDiasNoPagados, mDiasNoPagados, mFaltasTotales)
                    mFaltasTotales += .Item("DPEND").Total
                    mFaltasTotales = IIf(mFaltasTotales < 0, 0, mFaltasTotales)

                    ' Stores the day count in Cap2 of concept 59, where it is kept next to the
                    ' total.
                    .Item("59").Cap2 = mFaltasTotales

                    mDatosExtras = ""
                    ' Reads the first uso_comedor value for the worker from gdtDATOsEXTRAS. A
                    ' missing row or a null value leaves the flag empty, which still counts as
                    ' using the cafeteria.
                    mRows = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTrab.Clave.Trim & "'")
                    If mRows.Length > 0 Then mDatosExtras = IIf(IsDBNull(mRows(0)("uso_comedor")) = False, mRows(0)("uso_comedor"), "")

                    ' Charged only when the DescuentoComedor parameter is on and the flag does not
                    ' start with "N". For example, Alimentos 50 and 4 days give 200.
                    If gPARAMS02.DescuentoComedor And Mid(mDatosExtras.Trim.ToUpper, 1, 1) <> "N" Then
                        .Item("59").Total = gPARAMS02.Alimentos * mFaltasTotales
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uniform deduction, charged only in the period in which the worker was hired. Outside that
    ''' period, an uncaptured total is left unchanged.
    ''' </summary>
    Public Function d_60_UNIFORME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("60").Capturado Then
                            .Item("60").Total = .Item("60").Cap1
                        Else
                            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                                ' Three days of salary, capped at 350. For example, SueldoDiario
                                ' 100 gives 300, while SueldoDiario 150 gives 450, which is capped
                                ' to 350.
                                .Item("60").Total = IIf((mTRABAJADOR.SueldoDiario * 3) < 350, (mTRABAJADOR.SueldoDiario * 3), 350)
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_60_UNIFORME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets this concept. Otherwise the total already held is kept.
    ''' </summary>
    Public Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mANU1 As CLS_CONCEPTO
            With mCONCEPTOS
                mANU1 = .Item("60A")
                If mANU1.Capturado Then
                    mANU1.Total = mANU1.Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Recomputes the total on every call, whether or not the concept is flagged as captured. Cap1
    ''' is treated as a number of days of salary and Cap2 as an extra fixed amount.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mTrab As CLS_TRABAJADORc
            Dim pc1 As CLS_CONCEPTO

            With mTRABAJADOR
                mTrab = mTRABAJADOR

                With mCONCEPTOS
                    pc1 = .Item("61")
                    ' For example, SueldoDiario 300 with Cap1 = 2 and Cap2 = 50 gives 300 × 2 + 50
                    ' = 650. With no captured values, the total becomes 0.
                    pc1.Total = (mTrab.SueldoDiario * pc1.Cap1) + pc1.Cap2
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A personal loan is deducted only when captured, using Cap1. Otherwise the total of 63A is
    ''' left as it was.
    ''' </summary>
    Public Function d_63A_PRESTAMO_PERSONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("63A").Capturado Then .Item("63A").Total = .Item("63A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_63A_PRESTAMO_PERSONAL_ : " & ex.Message)
        End Try
    End Function
End Class
