' Computes payroll deductions and a few day counts. Each function sets the Total of one concept in
' the concept collection, which is keyed by concept code. When a concept is marked Capturado, a
' captured value (Cap1, Cap2 or Cap3) usually wins. Otherwise the total comes from other concepts'
' totals, worker and period data, the global parameters in gPARAMS02, and global DataTables of
' absences, incapacities and Infonavit discount ranges. Concepts are changed in place, so call
' order matters: d_54 reads 42, d_55 reads 51B and 51C (set by d_51x_REGLAMENTO_86_PTU_ and
' d_51xx_REGLAMENTO_79_), and d_66 reads 56 (set by d_56_CreditoInfonavit).
Imports System.Data.SqlClient
Imports System.Data.OleDb

Partial Public Class CLS_CBMAESTROS : Implements I_FORMULARIO

#Region " DECLARACION DE VARIABLES PARA FORMULAS DE CONCEPTOS"

    ''' <summary>
    ''' Uses Cap1 only when the concept is captured; otherwise Total keeps whatever value it already
    ''' had. Exento and Gravado are zeroed on every call, captured or not, so this deduction never
    ''' carries an exempt or taxable part.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With
        Catch ex As Exception
            ' Any exception is shown to the user and swallowed, so the payroll run goes on with
            ' whatever totals were already set. Every function below follows this pattern.
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured with a zero Cap1, both 54 and 54A are left untouched. In every other path 54
    ''' and 54A get the same amount, so they stay in step.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    If .Item("54").Capturado Then
                        '''si se capturo
                        If .Item("54").Cap1 <> 0 Then
                            .Item("54").Total = .Item("54").Cap1
                            .Item("54A").Total = .Item("54").Cap1
                        End If
                    Else
                        ' Copies the total of concept 42, so 42 must be calculated before this
                        ' function runs.
                        .Item("54").Total = .Item("42").Total
                        .Item("54A").Total = .Item("42").Total
                        ''Si es Semana de Liquidacion no Acumula Fondo De Ahorro
                        If mPERIODO.TipoNomina = 6 Then
                            ' TipoNomina 6 overrides the copied amount with zero for both
                            ' concepts.
                            .Item("54").Total = 0
                            .Item("54A").Total = 0
                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When the concept is not captured, the amount comes from the shared
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia routine; when captured, Cap1 is used as is.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("55").Capturado Then
                            '''si se capturo
                            .Item("55").Total = .Item("55").Cap1
                        Else
                            Dim vBasePension As Double
                            ' The pension base is the sum of 51, 51B and 51C, so those three
                            ' totals must already be computed. For example, 1000 + 200 + 50 gives
                            ' a base of 250 more than 51 alone.
                            vBasePension = (.Item("51").Total + .Item("51B").Total + .Item("51C").Total)
                            ' The worker's kardex is loaded right before the shared calculation,
                            ' which receives the worker's company and key.
                            mTRABAJADOR.LoadKardexBasico()
                            ' Besides the worker and period keys, the call passes the PERC total,
                            ' the base, the 51A and 52 totals, six literal zeros and the NOGR
                            ' total.
                            .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania,
                                                                         mTRABAJADOR.Clave, mPERIODO.TipoNomina,
                                                                         mPERIODO.Clave,
                                                                         .Item("PERC").Total,
                                                                         vBasePension,
                                                                         .Item("51A").Total,
                                                                         .Item("52").Total,
                                                                         0,
                                                                         0, 0, 0,
                                                                         0, 0,
                                                                         .Item("NOGR").Total)

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 56. When captured, Total is the first non-zero of Cap1, Cap2, Cap3, or 0. When
    ''' not captured, Tipo_mov_infonavit 1 forces zero. TipoCredito 1 to 4 first builds a day count
    ''' in FALTAS, then applies the formula for that credit type. Any other TipoCredito leaves Total
    ''' untouched.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim MdsDesc_infonavit() As DataRow
        Dim mK As CLS_CONCEPTO
        Dim mP As CLS_PERIODO
        Dim mT As CLS_TRABAJADORc
        Dim s_tp_fm As String
        Dim FALTAS As Double
        Dim vSDI As Double
        Dim mI As Double
        Dim mDiasMes As Double
        Dim vSDIC As Double
        Dim vSDImw As Double
        Dim TopeDelimitado As Double
        Dim Tasa As Double = 0
        Dim a As Double
        Dim mFaltas As Integer
        Dim vRowsFaltas() As DataRow
        Dim vRowsIncapa() As DataRow
        Dim vComplemento30confianza As Integer = 0
        Try
            mP = mPERIODO
            mT = mTRABAJADOR
            ' Days in the month of the period's start date, e.g. 31 for a period starting in
            ' March. The type 2 formula uses this value, and it also drives the extra day rule
            ' below.
            mDiasMes = DateTime.DaysInMonth(mP.FechaInicial.Year, mP.FechaInicial.Month)
            ' One extra day is added only when all of these hold: a 31-day month, a category
            ' starting with Q or M, the last period of the month, a worker CategoriaFactor of "C",
            ' and PagoConfianza switched on. It is used only in the non-proportional branch. For
            ' example, 15 paid days in such a quincena become 16.
            If mDiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mT.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                vComplemento30confianza = 1
            End If
            mK = mCONCEPTOS.Item("56")
            If mK.Capturado Then
                ''si se capturo
                If (mK.Cap1 <> 0) Then
                    mK.Total = mK.Cap1
                ElseIf (mK.Cap2 <> 0) Then
                    mK.Total = mK.Cap2
                ElseIf (mK.Cap3 <> 0) Then
                    mK.Total = mK.Cap3
                Else
                    mK.Total = 0
                End If
            Else
                If (mTRABAJADOR.Tipo_mov_infonavit <> 1) Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        ' Proportional mode starts from DiasCalculoInfonavit and subtracts one day
                        ' for each absence row and each incapacity row dated from the credit start
                        ' up to the period's end date. For example, 30 days minus 2 absences and 1
                        ' incapacity gives 27. Results below zero become 0.
                        If mTRABAJADOR.InfonavitProporcional Then
                            FALTAS = mTRABAJADOR.DiasCalculoInfonavit
                            ' Only absence types F, O, P, R and S count here. Each matching row
                            ' counts as one day, whatever it records.
                            s_tp_fm = "(cve146='" & mT.Clave.Trim & "') and (fha194>='" & Format(mT.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mP.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            vRowsFaltas = gdtFALTAS.Select(s_tp_fm)
                            mFaltas = vRowsFaltas.Length
                            ' Incapacities of types I, M and T are counted the same way, from the
                            ' separate incapacities table.
                            s_tp_fm = "(CLAVE_TRABAJADOR='" & mT.Clave.Trim & "') and (FECHA>='" & Format(mT.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mP.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            vRowsIncapa = gdtINCAPACIDADES.Select(s_tp_fm)
                            mFaltas = mFaltas + vRowsIncapa.Length
                            FALTAS = FALTAS - mFaltas
                            If (FALTAS <= 0) Then
                                FALTAS = 0
                            End If
                        Else
                            ' Non-proportional mode sums the day concepts DNOM, DVAC, DIASC, DPEND
                            ' and SEPD, so those must be calculated before 56.
                            FALTAS = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                            FALTAS = FALTAS + vComplemento30confianza
                        End If
                        '''descuento de infonavit
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' Credits granted on or before the cutoff in this comparison take
                            ' their rate from the discount range table. Later credits use
                            ' ValorCredito directly as the percentage.
                            If (mTRABAJADOR.FechaOtorgamiento <= "30/1/1998") Then
                                vSDImw = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' Expresses the integrated salary as a multiple of the daily UMA
                                ' or the minimum wage, depending on the concept's AplicaUma. For
                                ' example, 500 / 100 = 5 selects the row where Rango_inferior < 5
                                ' <= Rango_superior.
                                vSDIC = mTRABAJADOR.SueldoIntegrado / vSDImw
                                MdsDesc_infonavit = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & vSDIC & " AND Rango_superior >= " & vSDIC)
                                If MdsDesc_infonavit.Length > 0 Then
                                    ' ValorCredito 20, 25 or 30 selects the matching percentage
                                    ' column; any other value is used as the rate itself. If no
                                    ' range row matches, Tasa stays 0 and the deduction becomes 0.
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        Tasa = MdsDesc_infonavit(0)("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        Tasa = MdsDesc_infonavit(0)("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        Tasa = MdsDesc_infonavit(0)("30%")
                                    Else
                                        Tasa = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                Tasa = mTRABAJADOR.ValorCredito
                            End If

                            ' For example, Tasa 20, integrated salary 500 and 15 days give 20 *
                            ' 7500 / 100 = 1500.
                            mK.Total = Tasa * (mTRABAJADOR.SueldoIntegrado * FALTAS) / 100
                            vSDI = mTRABAJADOR.SueldoIntegrado
                            TopeDelimitado = Tasa / 100
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 prorates a fixed monthly amount by calendar days. For
                            ' example, 3100 / 31 * 15 = 1500.
                            mK.Total = mTRABAJADOR.ValorCredito / mDiasMes * FALTAS
                            a = mTRABAJADOR.ValorCredito / 30
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' Type 3 works in multiples of the daily UMA or minimum wage, chosen
                            ' by AplicaUma like the type 1 lookup.
                            mI = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The value is doubled and spread over the bimester's days. For
                            ' example, 100 * 15 * 2 / 61 * 15 days is about 737.70.
                            mK.Total = mI * mTRABAJADOR.ValorCredito * 2 / mP.Dias_Bim * FALTAS
                            a = mI * mTRABAJADOR.ValorCredito / 30
                        End If
                    End If
                Else
                    mK.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Does not check Capturado. It takes the first non-zero of Cap1, Cap2, Cap3, and when all
    ''' three are zero, Total keeps its previous value.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("56A").Cap1 <> 0) Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf (.Item("56A").Cap2 <> 0) Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf (.Item("56A").Cap3 <> 0) Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces the flat CuotaSindicalMonto parameter, which otherwise applies in
    ''' full each period whatever the worker's salary.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vSDImw As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                '''SI SE CAPTURO...
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is reset first, so an uncaptured concept always ends at 0.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vSDImw As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    '''Comedores - Administrativo - Capturado
                    If (.Item("59").Cap1 <> 0) Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf (.Item("59").Cap2 <> 0) Then
                        ' Cap2 is treated as a count multiplied by the Alimentos parameter. For
                        ' example, 3 * 40 = 120. Cap1 takes precedence whenever it is non-zero.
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
    Public Function d_60_COSTO_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Resetting first means an uncaptured concept yields 0 rather than a leftover
                ' value.
                .Item("60").Total = 0
                If .Item("60").Capturado Then
                    .Item("60").Total = .Item("60").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60_COSTO_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Both branches below overwrite this reset. An uncaptured concept charges the
                ' SeguroVidaSindicato parameter in full.
                .Item("60A").Total = 0
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is a number of days at the daily salary and Cap2 a fixed amount, applied whether or not
    ''' the concept is captured. For example, 300 * 2 + 50 = 650, and both caps at zero give 0.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mC As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR
                mC = mCONCEPTOS
                mC.Item("61").Total = .SueldoDiario * mC.Item("61").Cap1 + mC.Item("61").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Like the other purely captured deductions below (65, 68, 75, 84, 85, 86), Cap1 is used only
    ''' when captured; otherwise Total is left unchanged.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges the Infonavit housing insurance only while concept 56 has a non-zero total, so
    ''' d_56_CreditoInfonavit must run first. A captured value uses the first non-zero cap; with all
    ''' three caps at zero the result is Cap1, i.e. 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim mC As CLS_COLLECTION_CONCEPTOS = mANUALES
                    If .Item("56").Total <> 0 Then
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
                            ' si no se capturo el seguro de vivienda (infonavit)
                            If mC.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                If (mPERIODO.IsBimestreFin) Then
                                    '''si es el ultimo periodo de bimestre... ajuste
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mC.Item("66").AcumuladoBimestral
                                Else
                                    ' Other periods charge an equal share, e.g. 30 / 4 periods =
                                    ' 7.5 each.
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                End If
                            Else
                                '''ajuste a cero
                                .Item("66").Total = 0
                            End If

                        End If
                    Else
                        .Item("66").Total = 0
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets 51B, the tax share of concepts 08A, 31 and 31A that are flagged Reglamento 86, unless
    ''' 51B is captured. Each amount is turned into a monthly equivalent and added to a 30-day
    ''' salary base. Tax is recomputed on that sum, and the increase divided by the monthly
    ''' equivalent gives an effective rate applied to the full amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mC As CLS_COLLECTION_CONCEPTOS, mI1 As CLS_IMPUESTOS, mI2 As CLS_IMPUESTOS, mI3 As CLS_IMPUESTOS
        Dim sdp As Double, mPextendida As Double, vIMP As Double
        Dim mD As Double
        mI1 = New CLS_IMPUESTOS()
        mI2 = New CLS_IMPUESTOS()
        mI3 = New CLS_IMPUESTOS()
        Try
            mC = mCONCEPTOS
            mD = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            sdp = mTRABAJADOR.SueldoDiario * 30
            Dim vGravadoPTU As Double = 0
            Dim mGravExt As Double
            mGravExt = 0
            Dim vEXT As Double
            Dim vDIAS As Double
            ' Tax on the plain 30-day base. Every difference below subtracts this from the tax on
            ' an extended base.
            mI1.CalculoReglamento113SinSubsEmp_(sdp)

            With mC
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    If .Item("08A").Reglamento = 86 Then
                        vIMP = .Item("08A").Total
                        ' The monthly equivalent spreads the yearly amount over 30.4 days. For
                        ' example, 3650 / 365 * 30.4 = 304.
                        vDIAS = vIMP / 365 * 30.4
                        mPextendida = sdp + vDIAS
                        mI2.CalculoReglamento113SinSubsEmp_(mPextendida)
                        vEXT = mI2.ISPT - mI1.ISPT
                        If (vDIAS <> 0) Then
                            ' For example, a tax increase of 30.4 on 304 gives a rate of 0.1, so
                            ' 3650 * 0.1 = 365 of tax falls on this amount. A zero amount skips
                            ' the division and adds nothing.
                            mD = vEXT / vDIAS
                            mGravExt = vIMP * mD
                        Else
                            mGravExt = 0
                        End If
                    Else
                        mGravExt = 0
                    End If
                    If .Item("31").Reglamento = 86 Then
                        ' Only the part of concept 31 above its exempt amount EX31 is taxed.
                        vIMP = .Item("31").Total - .Item("EX31").Total
                        vDIAS = vIMP / 365 * 30.4
                        mPextendida = sdp + vDIAS
                        mI2.CalculoReglamento113SinSubsEmp_(mPextendida)
                        vEXT = mI2.ISPT - mI1.ISPT
                        If (vDIAS <> 0) Then
                            mD = vEXT / vDIAS
                            vGravadoPTU = vGravadoPTU + (vIMP * mD)
                        Else
                            vGravadoPTU = vGravadoPTU + 0
                        End If
                    Else
                        vGravadoPTU = vGravadoPTU + 0
                    End If
                    If .Item("31A").Reglamento = 86 Then
                        vIMP = .Item("31A").Total
                        vDIAS = vIMP / 365 * 30.4
                        mPextendida = sdp + vDIAS
                        ' mI2 is reused, and its ISPT is read right after each call, so each
                        ' difference reflects only the amount just added.
                        mI2.CalculoReglamento113SinSubsEmp_(mPextendida)
                        vEXT = mI2.ISPT - mI1.ISPT
                        If (vDIAS <> 0) Then
                            mD = vEXT / vDIAS
                            vGravadoPTU = vGravadoPTU + (vIMP * mD)
                        Else
                            vGravadoPTU = vGravadoPTU + 0
                        End If
                    Else
                        vGravadoPTU = vGravadoPTU + 0
                    End If
                    ' The result is 08A's share plus the shares of 31 and 31A, floored at zero
                    ' below.
                    .Item("51B").Total = vGravadoPTU + mGravExt
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C. When captured, it takes the first non-zero cap or 0. Otherwise the effective tax
    ''' rate of the monthly salary is applied to the PGR3 total. The month here has its real length,
    ''' unlike the fixed 30 days of d_51x_REGLAMENTO_86_PTU_.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mDias As Integer
        Dim sdp As Double
        Dim mP As Double = 0
        Dim mI As CLS_IMPUESTOS = New CLS_IMPUESTOS()
        Dim mConcepto As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                mConcepto = .Item("51C")

                If mConcepto.Capturado Then
                    If (mConcepto.Cap1 <> 0) Then
                        mConcepto.Total = mConcepto.Cap1
                    ElseIf (mConcepto.Cap2 <> 0) Then
                        mConcepto.Total = mConcepto.Cap2
                    ElseIf (mConcepto.Cap3 <> 0) Then
                        mConcepto.Total = mConcepto.Cap3
                    Else
                        mConcepto.Total = 0
                    End If
                Else
                    mDias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    ' For example, a daily salary of 500 in a 31-day month gives 15500. A tax of
                    ' 1550 gives a rate of 0.1, so a PGR3 total of 2000 yields 200.
                    sdp = mTRABAJADOR.SueldoDiario * mDias
                    mI.CalculoReglamento113_(sdp)
                    mP = mI.ISPT / sdp
                    Dim PGR3 As Double = .Item("PGR3").Total * mP
                    mConcepto.Total = PGR3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " CASOS DE APLICACION ESPECIFICOS PARA UN CONCEPTO..."
    ''' <summary>
    ''' The days concepts DAGU and DPTU take Cap1 only when captured; otherwise their Total stays as
    ''' already set.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
