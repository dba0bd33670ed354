' Computes payroll deduction concepts for one worker and one period. Each function writes the
' Total of entries looked up by code in the mCONCEPTOS collection, and the savings-fund pair also
' gets a Saldo. Most functions follow one pattern: a captured amount (the Capturado flag or the
' Cap1–Cap3 fields) wins, and otherwise a formula runs on worker data, gPARAMS02 parameters, or
' the totals of other concepts such as 42, PERC, 01, DVIG and DVAC. Those other concepts must
' already hold this period's values before these functions run. Results are written into the
' collection entries rather than returned. Each function catches any exception, shows its own name
' and the message in a message box, and returns, so anything assigned before the failure stays in
' place.
Option Explicit On
Imports LORVAVEX.ESPIRIT.SALARIOS
Imports System.Math
Imports System.Data.SqlClient
Imports MinetraLogic.LibraryX

Partial Public Class CLS_SOLVER
    Implements I_FORMULARIO


    ''' <summary>
    ''' Sets savings-fund concept 54 and its twin 54A to the same amount. That amount is either the
    ''' captured Cap1 or the Total already computed for concept 42, so 42 must be evaluated first.
    ''' In the computed case the yearly running balance is also carried into Saldo.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    ' A captured entry whose Cap1 is zero changes nothing, so both Totals keep
                    ' their prior values. The captured path never updates Saldo.
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    ' Only the presence of 54 in the annual collection is checked; 54A is then
                    ' read from it as well. Example: AcumuladoAnual 1200 plus this period's Total
                    ' 100 gives Saldo 1300. With no annual record, the balance starts at this
                    ' period's Total.
                    If mANUALES.Item("54") IsNot Nothing Then
                        .Item("54").Saldo = mANUALES.Item("54").AcumuladoAnual + .Item("54").Total
                        .Item("54A").Saldo = mANUALES.Item("54A").AcumuladoAnual + .Item("54A").Total
                    Else
                        .Item("54").Saldo = .Item("54").Total
                        .Item("54A").Saldo = .Item("54A").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Food-pension deduction 55. A captured entry takes Cap1 as-is, including zero. Otherwise the
    ''' amount comes from the shared CLS_CONCEPTO.CalculaPensionAlimenticia routine.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If (.Item("55").Capturado = True) Then 'Cuando solamente se quiere calcular laflecha se captura en este concepto
                        .Item("55").Total = .Item("55").Cap1
                    Else
                        ' The worker's basic kardex is loaded on every non-captured run,
                        ' immediately before the shared calculation.
                        mTRABAJADOR.LoadKardexBasico()

                        ' Passes company, worker, payroll-type and period keys plus the current
                        ' totals of PERC, 51, 51A, 52 and NOGR, so those concepts must be computed
                        ' before this one. The six zero arguments are fixed at this call.
                        .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, .Item("PERC").Total, .Item("51").Total, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Housing-credit deduction 56. Captured entries take the first nonzero of Cap1, Cap2 and Cap3,
    ''' or zero when all are zero. Uncaptured entries use a formula chosen by the worker's
    ''' TipoCredito.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("56")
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
                    Dim dblPeriodo As Double = mCONCEPTOS.Item("DVIG").Total
                    ' Types 1 and 4 treat ValorCredito as a percentage of integrated salary times
                    ' the paid days DVIG plus DVAC. Example: 25 × (400 × (15 + 0)) / 100 = 1500.
                    If (mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4) Then 'Pago en porcentaje
                        .Total = ((mTRABAJADOR.ValorCredito * (mTRABAJADOR.SueldoIntegrado * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total))) / 100)
                    ElseIf mTRABAJADOR.TipoCredito = 2 Then
                        ' Type 2 prorates a monthly amount over the period's DVIG days. Example:
                        ' ValorCredito 600 with DVIG 15 gives 600 / (30 / 15) = 300. With DVIG 0
                        ' the Double division 30/0 gives infinity, and the result becomes 0.
                        .Total = mTRABAJADOR.ValorCredito / (30 / dblPeriodo) 'Pago en días/mes
                    ElseIf mTRABAJADOR.TipoCredito = 3 Then 'Pago en veces Salario Mínimo
                        Dim dblSalarioMinimoDf As Double = gPARAMS02.SalarioMinimoDf
                        ' Type 3 multiplies the minimum wage by ValorCredito, divides by 30.4166
                        ' and scales by DVIG. Example: 100 × 3 / 30.4166 × 15 ≈ 147.95. Any
                        ' TipoCredito other than 1 to 4 leaves Total unchanged.
                        .Total = dblSalarioMinimoDf * mTRABAJADOR.ValorCredito / 30.4166 * dblPeriodo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adjustment 56A takes the first nonzero of Cap1, Cap2 and Cap3, without consulting Capturado.
    ''' When all three are zero, Total keeps its previous value rather than being reset. The same
    ''' cascade is used for 60A, 60B, 65B, 65D through 65H, and 66A through 66C.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' FONACOT-coded concept 57 uses the Cap1/Cap2/Cap3 cascade with one difference, explained at
    ''' its condition below.
    ''' </summary>
    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capturado is ORed with the nonzero test, so a captured zero Cap1 sets Total to 0
                ' and stops the fall-through to Cap2 and Cap3. Or evaluates both operands.
                If .Item("57").Cap1 <> 0 Or .Item("57").Capturado = True Then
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
    ''' <summary>
    ''' Union dues 58. Captured entries take Cap1, or zero when Cap1 is zero. Otherwise the fixed
    ''' amount CuotaSindicalMonto from the global parameters may be charged.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58").Capturado = True Then 'cuando solo se quiere calcular la flecha se captura en este concepto
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                Else
                    ' Charged only in month-end periods, to workers whose trimmed type is "SA" and
                    ' whose concept 01 Total is positive, so 01 must already be computed. If any
                    ' condition fails, Total keeps its prior value.
                    If mPERIODO.IsMesFin AndAlso mTRABAJADOR.TipoTrabajador.Trim = "SA" And .Item("01").Total > 0 Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Registration fee 58A uses the same captured branch as 58. Otherwise it charges
    ''' InscripcionSindical once, based on the annual totals.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58A").Capturado = True Then ' Cuando solamente se quiere calcular la flecha se recupera en este concepto
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                Else
                    ' The fee applies only to "SA" workers whose annual PERC Total is still zero,
                    ' meaning nothing has been accumulated for them in the annual collection yet.
                    ' Other workers keep their prior Total.
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" And mANUALES.Item("PERC").Total = 0 Then 'Cuota de inscripción al sindicato 
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Canteen deduction 59. Captured entries take Cap1 or zero. When the DescuentoComedor
    ''' parameter is on, it charges 20% of the minimum wage per paid day. When the parameter is off,
    ''' Total keeps its prior value.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim intPeriodoPago As Integer
            Dim dblSalarioMinimoDf As Double = gPARAMS02.SalarioMinimoDf
            With mCONCEPTOS
                If .Item("59").Capturado = True Then ' Cuando solamente se quiere calcular la flecha se recupera en este concepto
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    If gPARAMS02.DescuentoComedor Then
                        ' CInt rounds the day count to the nearest integer, with halves going to
                        ' the even neighbour. For example, 14.5 becomes 14 and 15.5 becomes 16.
                        intPeriodoPago = CInt(.Item("DVIG").Total + .Item("DVAC").Total)
                        ' Example: minimum wage 100 with 15 paid days gives 100 × 0.2 × 15 = 300.
                        .Item("59").Total = (dblSalarioMinimoDf * 0.2) * intPeriodoPago
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Life-insurance deduction 60. Captured entries take Cap1 or zero. Otherwise only "SA" workers
    ''' with exactly 15 DVIG days are charged 2 per day of DVIG plus DVAC, for example 2 × (15 + 0)
    ''' = 30. Any other period length leaves Total unchanged.
    ''' </summary>
    Public Function d_60_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("60").Capturado = True Then ' Cuando solamente se quiere calcular la flecha se recupera en este concepto
                    If .Item("60").Cap1 <> 0 Then
                        .Item("60").Total = .Item("60").Cap1
                    Else
                        .Item("60").Total = 0
                    End If
                Else
                    'seguro de vida empleados sindicalizados
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" And .Item("DVIG").Total = 15 Then 'seguro de vida empleados sindicalizados
                        .Item("60").Total = 2 * (.Item("DVIG").Total + .Item("DVAC").Total)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 60A uses the first-nonzero Cap1/Cap2/Cap3 cascade. All-zero captures leave the
    ''' existing Total untouched.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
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

    ''' <summary>
    ''' Concept 60B uses the same first-nonzero cascade, with Capturado ignored.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Salary advance 61. Cap1 is a number of days priced at SueldoDiario, and Cap2 is an amount
    ''' added on top. Example: SueldoDiario 300, Cap1 2 and Cap2 50 give 2 × 300 + 50 = 650.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1
                    End If
                    ' The addition builds on the Total already held. With Cap1 zero, the prior
                    ' Total is kept and Cap2 is added to it.
                    .Item("61").Total += .Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 62 ignores Capturado. Every run sets Total to Cap1, or resets it to zero when Cap1
    ''' is zero.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            If mCONCEPTOS.Item("62").Cap1 <> 0 Then
                mCONCEPTOS.Item("62").Total = mCONCEPTOS.Item("62").Cap1
            Else
                mCONCEPTOS.Item("62").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 64A acts only on captured entries, setting Cap1 or zero. Uncaptured entries keep
    ''' whatever Total they already had.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("64A").Capturado = True Then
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
    ''' <summary>
    ''' Housing deduction 65. Captured entries take Cap1 or zero. Otherwise the charge depends on
    ''' the worker having a reference value.
    ''' </summary>
    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("65").Capturado Then
                    If .Item("65").Cap1 <> 0 Then
                        .Item("65").Total = .Item("65").Cap1
                    Else
                        .Item("65").Total = 0
                    End If
                Else
                    Dim dblSalarioMinimoDf As Double = gPARAMS02.SalarioMinimoDf
                    ' Workers with a non-blank Referencia pay 20% of the minimum wage per period
                    ' day, using mPERIODO.Dias rather than the DVIG/DVAC days used by 59. Example:
                    ' 100 × 0.2 × 15 = 300. Blank references leave Total unchanged.
                    If mTRABAJADOR.Referencia.Trim <> "" Then
                        .Item("65").Total = (dblSalarioMinimoDf * 0.2) * mPERIODO.Dias
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 65A follows the captured-only pattern of 64A. Uncaptured entries are left as they
    ''' are.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("65A").Capturado = True Then
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 65B uses the first-nonzero Cap1/Cap2/Cap3 cascade.
    ''' </summary>
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 65C prices Cap1 days at SueldoDiario and adds Cap2, like 61. For example, 3 days at
    ''' 200 plus 40 gives 640. With Cap1 zero, Cap2 is added onto the existing Total.
    ''' </summary>
    Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65C").Cap1 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                .Item("65C").Total += .Item("65C").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 65D uses the first-nonzero cascade; all-zero captures leave Total unchanged.
    ''' </summary>
    Public Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("d_65D_CLASES_INGLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 65E uses the same first-nonzero cascade.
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
    ''' Concept 65F uses the same first-nonzero cascade.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 65G uses the same first-nonzero cascade.
    ''' </summary>
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 65H uses the same first-nonzero cascade.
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
    ''' Concept 65I follows the captured-only pattern: Cap1 or zero when Capturado is set, otherwise
    ''' no change.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("65I").Capturado = True Then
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
    ''' Concept 65J follows the same captured-only pattern as 65I.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("65J").Capturado = True Then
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
    ''' Concept 66A uses the first-nonzero Cap1/Cap2/Cap3 cascade, ignoring Capturado.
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
    ''' Concept 66B uses the same first-nonzero cascade.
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
    ''' Concept 66C uses the same first-nonzero cascade; all-zero captures keep the prior Total.
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("66C").Cap1 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap1
                ElseIf .Item("66C").Cap2 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap2
                ElseIf .Item("66C").Cap3 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
        End Try
    End Function

End Class
