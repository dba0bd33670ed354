' Computes payroll deduction concepts 53 through 65F for one worker and one period by writing
' Total, and for concept 54 also Saldo, into entries of the concept collection passed in. Nearly
' every function follows the same rule: a captured or nonzero Cap1/Cap2/Cap3 value takes priority,
' and only otherwise is a formula applied. The formulas read other concepts' totals, worker
' fields, period dates, the global parameters in MOD_GLOBAL.gPARAMS02, and the shared tables
' gdtFALTAS, gdtINCAPACIDADES and gdtDESCUENTOsINFONAVIT. Concepts such as 45, 42, PERC, 51, 52,
' NOGR, DVIG and DPEND must therefore be totaled before these functions run. Each function catches
' its own errors and shows them in a message box.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT
Imports CoreNOM.v5._2._5._8

Partial Public Class CLS_GARDARIO : Implements I_FORMULARIO

#Region " DEDUCCIONES "

    'manuales  - 
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' A captured 53 with a nonzero Cap1 overwrites both 53 and 45 with that amount. A
                ' captured 53 whose Cap1 is zero leaves both totals as they were.
                If .Item("53").Capturado Then
                    If .Item("53").Cap1 <> 0 Then
                        .Item("53").Total = .Item("53").Cap1
                        .Item("45").Total = .Item("53").Cap1
                    End If

                Else
                    ' When 53 is not captured, it mirrors concept 45, so 45 must already hold its
                    ' final total.
                    .Item("53").Total = .Item("45").Total

                End If
            End With

        Catch ex As Exception
            ' The exception is shown with the function name and is not rethrown. Any totals
            ' written before the failure stay in place, and the function ends normally.
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''manuales  - saldo - por fuera mes
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same capture rule as 53, but the captured amount is written to 54 and its
                ' companion 54A. Saldo is updated only in the computed branch below.
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    ' Both 54 and 54A copy concept 42's total, so 42 has to be computed first.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    ' Only the annual entry for 54 is tested. The annual 54A entry is then read in
                    ' the same branch. Saldo is the annual accumulation plus this period. For
                    ' example, an accumulation of 1,000 and a period total of 200 give a saldo of
                    ' 1,200.
                    If mANUALES.Item("54") IsNot Nothing Then
                        .Item("54").Saldo = mANUALES.Item("54").AcumuladoAnual + .Item("54").Total 'Saldo
                        .Item("54A").Saldo = mANUALES.Item("54A").AcumuladoAnual + .Item("54A").Total 'Saldo
                    Else
                        ' With no annual record, the running saldo starts at this period's total.
                        .Item("54").Saldo = .Item("54").Total 'Saldo
                        .Item("54A").Saldo = .Item("54A").Total 'Saldo
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    'manuales
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            With mCPTS
                ' Unlike 53, a captured 55 takes Cap1 even when it is zero, which clears the
                ' total.
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else

                    ' The worker's basic kardex is loaded immediately before the pension
                    ' calculation runs.
                    mTRAB.LoadKardexBasico()

                    ' The pension is derived from the company, worker, payroll type and period
                    ' keys, plus the current totals of PERC, 51, 51A, 52 and NOGR. Six literal
                    ' zeros are passed between those arguments. All of those concepts must be
                    ' totaled before this call.
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRAB.ClaveCompania, _
                    mTRAB.Clave, _
                    mPER.TipoNomina, _
                    mPER.Clave, _
                    .Item("PERC").Total, _
                    .Item("51").Total, _
                    .Item("51A").Total, _
                    .Item("52").Total, _
                    0, 0, 0, 0, 0, 0, .Item("NOGR").Total)

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

#Region "INFONAVIT"
    'NO SE PROCESA
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            ' Concept 56 is cleared unconditionally, whatever the worker, period or captured
            ' values.
            mCONCEPTOS.Item("56").Total = 0

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''manuales 
    Function d_56_CreditoInfonavitAjuste(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mINCAP As System.Data.DataRow()
        Dim mFALTAS As System.Data.DataRow()

        Dim mSUELDO_DIARIO As Double

        Dim mPORCENTAJE_DESC As Double = 0
        Dim mAdeudoCredito As Double

        Try

            Dim mPERIOD As CLS_PERIODO = mPERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mDIASPERIOC As Double
            Dim mDIASPERIOCM As Double

            ' Number of days in the calendar month containing the period's start date.
            mDIASPERIOCM = Date.DaysInMonth(mPERIOD.FechaInicial.Year, mPERIOD.FechaInicial.Month)

            With mCONCEPTOS

                Dim mINFONA As CLS_CONCEPTO = .Item("56")

                ' Precedence is as follows. If captured, the total is the first nonzero of Cap1,
                ' Cap2 or Cap3, or else 0. Otherwise, movement type 1 forces 0. Otherwise, a
                ' computation runs only when AplicaInfonavit is set. If none of these branches
                ' applies, Total keeps its previous value.
                If mINFONA.Capturado Then

                    If mINFONA.Cap1 <> 0 Then
                        mINFONA.Total = mINFONA.Cap1
                    ElseIf mINFONA.Cap2 <> 0 Then
                        mINFONA.Total = mINFONA.Cap2
                    ElseIf mINFONA.Cap3 <> 0 Then
                        mINFONA.Total = mINFONA.Cap3
                    Else
                        mINFONA.Total = 0
                    End If

                ElseIf mTRABAJADOR.Tipo_mov_infonavit = 1 Then 'suspension de descuento

                    mINFONA.Total = 0

                ElseIf mTRABAJADOR.AplicaInfonavit Then

                    ' The day count is chosen here. The proportional case uses the worker's own
                    ' day count minus absences. Otherwise it is 7 for SEMANAL, 15 for QUINCENAL,
                    ' and the period's Dias for any other category.
                    If mTRABAJADOR.InfonavitProporcional Then

                        mDIASPERIOC = mTRABAJADOR.DiasCalculoInfonavit

                        Dim mBuscar As String

                        ' Selects the worker's absence rows of types F, O, P, R and S dated from
                        ' the credit start through the period end. Dates are formatted dd/MM/yyyy
                        ' inside the filter text. Each matching row counts as one day.
                        mBuscar = "(cve146='" & mTRAB.Clave.Trim & "') and (fha194>='" & Format(mTRAB.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIOD.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"

                        mFALTAS = gdtFALTAS.Select(mBuscar)
                        Dim mFALT As Integer = mFALTAS.Length

                        ' Incapacity rows of types I, M and T over the same date span are added to
                        ' the absence count.
                        mBuscar = "(CLAVE_TRABAJADOR='" & mTRAB.Clave.Trim & "') and (FECHA>='" & Format(mTRAB.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIOD.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"

                        mINCAP = gdtINCAPACIDADES.Select(mBuscar)
                        mFALT += mINCAP.Length

                        ' For example, 15 calculation days with 2 absences and 1 incapacity leave
                        ' 12. More absences than days are clamped to 0 instead of going negative.
                        mDIASPERIOC -= mFALT
                        If mDIASPERIOC <= 0 Then mDIASPERIOC = 0

                    ElseIf mPERIOD.Categoria = "SEMANAL" Then
                        mDIASPERIOC = 7

                    ElseIf mPERIOD.Categoria = "QUINCENAL" Then

                        mDIASPERIOC = 15

                    Else
                        mDIASPERIOC = mPERIOD.Dias

                    End If

                    ' Credit types 1 and 4 deduct a percentage of the integrated daily salary over
                    ' the chosen days.
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                        'Sólo se tomarán estos descuentos para CU anterior a 30/1/1998
                        If DateTime.Compare(mTRAB.FechaOtorgamiento, New Date(1998, 1, 30)) <= 0 Then
                            Dim mSALMIN As Double = GetSalarioMinimo_(mTRAB, mPERIOD)
                            ' Integrated salary expressed as a multiple of the minimum wage. For
                            ' example, 600 with a minimum of 200 gives 3.
                            Dim mNUMSM As Double = mTRAB.SueldoIntegrado / mSALMIN

                            ' The multiple is concatenated into the filter and matches rows whose
                            ' inclusive lower and upper bounds contain it.
                            Dim dataRows() As DataRow = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior <= " & mNUMSM & " AND Rango_superior >= " & mNUMSM)

                            ' If no row matches, the percentage stays 0 and the deduction becomes
                            ' 0. A ValorCredito of 20, 25 or 30 picks the matching column. Any
                            ' other value is used as the percentage itself.
                            If dataRows.Length > 0 Then
                                If mTRAB.ValorCredito = 20 Then
                                    mPORCENTAJE_DESC = dataRows(0).Item("20%")
                                ElseIf mTRAB.ValorCredito = 25 Then
                                    mPORCENTAJE_DESC = dataRows(0).Item("25%")
                                ElseIf mTRAB.ValorCredito = 30 Then
                                    mPORCENTAJE_DESC = dataRows(0).Item("30%")
                                Else
                                    mPORCENTAJE_DESC = mTRABAJADOR.ValorCredito
                                End If
                            End If
                        Else
                            mPORCENTAJE_DESC = mTRABAJADOR.ValorCredito
                        End If

                        ' For example, 20 percent with an integrated salary of 500 over 15 days
                        ' gives 20 * 7,500 / 100 = 1,500.
                        mINFONA.Total = mPORCENTAJE_DESC * (mTRABAJADOR.SueldoIntegrado * mDIASPERIOC) / 100

                        ' Keeps the daily base and the percentage as a fraction, so 20 becomes
                        ' 0.2.
                        mSUELDO_DIARIO = mTRABAJADOR.SueldoIntegrado
                        mAdeudoCredito = mPORCENTAJE_DESC / 100

                    ElseIf mTRABAJADOR.TipoCredito = 2 Then

                        ' Type 2 treats ValorCredito as a monthly amount spread over 30 days. For
                        ' example, 900 over 15 days gives 450.
                        mINFONA.Total = mTRABAJADOR.ValorCredito / 30 * mDIASPERIOC
                        mSUELDO_DIARIO = mTRABAJADOR.ValorCredito / 30

                    ElseIf mTRABAJADOR.TipoCredito = 3 Then
                        Dim mSMDF As Double = MOD_GLOBAL.gPARAMS02.SalarioMinimoDf
                        ' Type 3 treats ValorCredito as minimum wages per 30-day month. For
                        ' example, a minimum of 200, a value of 15 and 7 days give 200 * 15 / 30 *
                        ' 7 = 700. Any other credit type leaves Total unchanged.
                        mINFONA.Total = mSMDF * mTRABAJADOR.ValorCredito / 30 * mDIASPERIOC
                        mSUELDO_DIARIO = mSMDF * mTRABAJADOR.ValorCredito / 30

                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavitAjuste : " & ex.Message)
        End Try

    End Function

    ''manuales
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' The first nonzero of Cap1, Cap2 and Cap3 wins, regardless of Capturado. If all
                ' three are zero, the existing total is kept.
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

    ''manuales - 
    Function d_56B_INFONAVIT_PENDIENTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' 56B changes only when captured, and then takes Cap1 even if zero. Otherwise its
                ' total is left untouched.
                If .Item("56B").Capturado Then

                    .Item("56B").Total = .Item("56B").Cap1

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_56B_INFONAVIT_PENDIENTE_ : " & ex.Message)
        End Try
    End Function

    ''manuales - saldo
    Function d_56C_CREDITO_INFONAVIT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Same rule as 56B: only a captured 56C is assigned, always from Cap1.
                If .Item("56C").Capturado Then

                    .Item("56C").Total = .Item("56C").Cap1

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_56C_CREDITO_INFONAVIT : " & ex.Message)
        End Try
    End Function
#End Region

    ''manuales
    Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' Capturado forces Cap1 even when it is zero. Cap2 and Cap3 are consulted only for
                ' an uncaptured 57 with a zero Cap1.
                If .Item("57").Cap1 <> 0 Or .Item("57").Capturado Then

                    .Item("57").Total = .Item("57").Cap1

                ElseIf .Item("57").Cap2 <> 0 Then

                    .Item("57").Total = .Item("57").Cap2

                ElseIf .Item("57").Cap3 <> 0 Then

                    .Item("57").Total = .Item("57").Cap3

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''manuales
    Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' A captured 58 takes Cap1, or 0 when Cap1 is zero. Otherwise the fixed
                ' CuotaSindicalMonto applies to workers whose trimmed CategoriaFactor is "S",
                ' provided that amount is nonzero.
                If .Item("58").Capturado Then

                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If

                ElseIf ((mTRABAJADOR.CategoriaFactor.Trim = "S") And (MOD_GLOBAL.gPARAMS02.CuotaSindicalMonto <> 0)) Then

                    .Item("58").Total = MOD_GLOBAL.gPARAMS02.CuotaSindicalMonto

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''manuales - saldo
    Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' Captured handling matches 58. The computed branch needs all of these: a last
                ' movement of "A", a worker type of SA or SB, and either a last-movement date
                ' inside the period (inclusive) or a positive DPEND total.
                If .Item("58A").Capturado Then

                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If 'capturado

                ElseIf (mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A") And (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") And ((mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Or (.Item("DPEND").Total > 0)) Then

                    ' The enrollment fee is the flat InscripcionSindical parameter, not prorated
                    ' by days.
                    .Item("58A").Total = MOD_GLOBAL.gPARAMS02.InscripcionSindical

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try

    End Function

    ''manuales - saldo - pasivo - no considerado 
    Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mDIAS_TOTAL As System.Int32
            Dim mSUELDO_MINIMO As Double = MOD_GLOBAL.gPARAMS02.SalarioMinimoDf
            ' The threshold is twice the minimum wage plus 20 percent. For example, a minimum of
            ' 200 gives 480.
            Dim mMAXIMO As Double = (mSUELDO_MINIMO * 2) * 1.2

            With mCONCEPTOS

                ' A captured 59 takes Cap1 or 0. The computed branch runs only for a daily wage
                ' above the threshold while DescuentoComedor is enabled. In every other case the
                ' total is left unchanged.
                If .Item("59").Capturado Then

                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        .Item("59").Total = 0
                    End If
                ElseIf mTRABAJADOR.SueldoDiario > mMAXIMO AndAlso MOD_GLOBAL.gPARAMS02.DescuentoComedor Then

                    ' Current and pending day totals are summed into an Int32, so a fractional sum
                    ' is rounded on conversion.
                    mDIAS_TOTAL = .Item("DVIG").Total + .Item("DPEND").Total
                    ' Charges 20 percent of the minimum wage per day. For example, a minimum of
                    ' 200 and 12 days give 40 * 12 = 480.
                    .Item("59").Total = (mSUELDO_MINIMO * 0.2) * mDIAS_TOTAL

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function

#Region "seguros"

    ''manuales - 
    Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' The first nonzero captured field wins, without checking Capturado. If all three
                ' are zero, the prior total is kept.
                If .Item("60A").Cap1 <> 0 Then

                    .Item("60A").Total = .Item("60A").Cap1

                ElseIf .Item("60A").Cap2 <> 0 Then

                    .Item("60A").Total = .Item("60A").Cap2

                ElseIf .Item("60A").Cap3 <> 0 Then

                    .Item("60A").Total = .Item("60A").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function

    ''manuales   saldo 
    Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' Same first-nonzero rule as 60A: Cap1, then Cap2, then Cap3.
                If .Item("60B").Cap1 <> 0 Then

                    .Item("60B").Total = .Item("60B").Cap1

                ElseIf .Item("60B").Cap2 <> 0 Then

                    .Item("60B").Total = .Item("60B").Cap2

                ElseIf .Item("60B").Cap3 <> 0 Then

                    .Item("60B").Total = .Item("60B").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function

#End Region

    ''manuales 
    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' Same first-nonzero rule. An all-zero capture leaves the advance's previous total
                ' in place.
                If .Item("61").Cap1 <> 0 Then

                    .Item("61").Total = .Item("61").Cap1

                ElseIf .Item("61").Cap2 <> 0 Then

                    .Item("61").Total = .Item("61").Cap2

                ElseIf .Item("61").Cap3 <> 0 Then

                    .Item("61").Total = .Item("61").Cap3

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''manuales - saldo - pasivo
    Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' Concept 62 ignores Capturado. A zero Cap1 always resets the total to 0, and Cap2 and
        ' Cap3 are never read.
        Try

            'Se tomara de la captura

            If mCONCEPTOS.Item("62").Cap1 <> 0 Then

                mCONCEPTOS.Item("62").Total = mCONCEPTOS.Item("62").Cap1

            Else

                mCONCEPTOS.Item("62").Total = 0

            End If

        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

#End Region

    Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS

                ' Only a captured 64A is changed, to Cap1 or 0. Otherwise its total stays as
                ' previously set.
                If .Item("64A").Capturado Then

                    If .Item("64A").Cap1 <> 0 Then

                        .Item("64A").Total = .Item("64A").Cap1

                    Else

                        .Item("64A").Total = 0

                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try
    End Function

    Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPER As CLS_PERIODO = mPERIODO

                ' A captured 65 takes Cap1, or 0 when Cap1 is zero.
                If .Item("65").Capturado Then

                    If .Item("65").Cap1 <> 0 Then

                        .Item("65").Total = .Item("65").Cap1

                    Else

                        .Item("65").Total = 0

                    End If

                Else
                    Dim mSUELDO_MINIMO As Double
                    mSUELDO_MINIMO = MOD_GLOBAL.gPARAMS02.SalarioMinimoDf
                    ' Housing applies only to workers with a non-blank Referencia. It charges 20
                    ' percent of the minimum wage per period day. For example, 200 * 0.2 * 15 =
                    ' 600. A blank Referencia leaves the total unchanged.
                    If mTRAB.Referencia.Trim <> "" Then
                        .Item("65").Total = (mSUELDO_MINIMO * (0.2)) * mPER.Dias

                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function

    Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS

                ' Only a captured 65A is assigned, from Cap1 or 0. Otherwise its total keeps its
                ' prior value.
                If .Item("65A").Capturado Then

                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If 'cap

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

#Region "NO CONSIDERADOS"

    Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' First nonzero of Cap1, Cap2 and Cap3, with Capturado not consulted.
                If .Item("65B").Cap1 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap1

                ElseIf .Item("65B").Cap2 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap2

                ElseIf .Item("65B").Cap3 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function

    Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                ' Cap1 here is a day count multiplied by the daily wage. For example, 3 days at
                ' 250 give 750. Cap2 and Cap3 are taken as plain amounts.
                If .Item("65C").Cap1 <> 0 Then

                    .Item("65C").Total = .Item("65C").Cap1 * mTRAB.SueldoDiario

                ElseIf .Item("65C").Cap2 <> 0 Then

                    .Item("65C").Total = .Item("65C").Cap2

                ElseIf .Item("65C").Cap3 <> 0 Then

                    .Item("65C").Total = .Item("65C").Cap3

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try
    End Function

    Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' Same first-nonzero rule. If all three capture fields are zero, the total is
                ' untouched.
                If .Item("65D").Cap1 <> 0 Then

                    .Item("65D").Total = .Item("65D").Cap1

                ElseIf .Item("65D").Cap2 <> 0 Then

                    .Item("65D").Total = .Item("65D").Cap2

                ElseIf .Item("65D").Cap3 <> 0 Then

                    .Item("65D").Total = .Item("65D").Cap3

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65D_CLASES_INGLES_() : " & ex.Message)
        End Try
    End Function

    Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' First nonzero of Cap1, Cap2 and Cap3 becomes the total. Otherwise the prior
                ' value stays.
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

    Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' Same first-nonzero precedence as the other uncaptured concepts in this region.
                If .Item("65F").Cap1 <> 0 Then

                    .Item("65F").Total = .Item("65F").Cap1

                ElseIf .Item("65F").Cap2 <> 0 Then

                    .Item("65F").Total = .Item("65F").Cap2

                ElseIf .Item("65F").Cap3 <> 0 Then

                    .Item("65F").Total = .Item("65F").Cap3

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function

#End Region


End Class
