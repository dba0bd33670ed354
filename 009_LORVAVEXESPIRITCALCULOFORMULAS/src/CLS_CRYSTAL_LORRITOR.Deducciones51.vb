' Computes income-tax withholding concepts for one worker record in a payroll period by reading
' and writing entries of the concept collection, keyed by codes such as PGR1, IMP1, CRED, SUBS,
' 51, 51A and 51B through 51J. Each routine is a Function with no return value, so its only output
' is the Total, Saldo, Exento, Gravado or capture fields it sets on those entries. Later routines
' read what earlier ones wrote, so call order matters: 51F reads the 51J total, and several
' routines write 51C or 51D. The tax routines pick a row of the 113, 114 and 115 tables by income
' and apply its lower limit, fixed fee and excess percentage. Captured values override calculated
' ones, sometimes as the first non-zero of Cap1, Cap2 and Cap3 and sometimes as Cap1 alone. Errors
' are shown in a message box; d_51_ISPT_Proyecta and d_51_ISPT_SA_ then rethrow them, while the
' other routines swallow them.
Imports LORVAVEX.ESPIRIT.CLS_TRABAJADOR
Imports LORVAVEX.ESPIRIT.CLS_PERIODO
Imports LORVAVEX.ESPIRIT.CLS_ANUAL_COLLECTION
Imports LORVAVEX.ESPIRIT.CLS_Measure_COLLECTION
Imports LORVAVEX.ESPIRIT.Espirit_System

Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_CALCULO
Imports LORVAVEX.ESPIRIT.MOD_SAT

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CONSTANTES
Imports LORVAVEX.ESPIRIT.MOD_FIXED
Imports LORVAVEX.ESPIRIT.MOD_DECLARACIONES

Partial Public Class CLS_CRYSTAL_LORRITOR : Implements I_FORMULARIO

    ''' <summary>
    ''' Projects tax over the remaining sequences of the month. The total income expected for the
    ''' month is built from PGR1 and the amounts accumulated so far. Tax and credit for that total
    ''' are found, what was already withheld is subtracted, and the remainder is split evenly over
    ''' the sequences still to run. The net result goes to 51 when it is a charge and to 51A when it
    ''' is negative.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim LI As Double
                    Dim CF As Double
                    Dim PE As Double

                    Dim IBG As Double

                    Dim cuota As Double
                    Dim subsidio As Double

                    Dim TIS As CLS_TABLAS_IMPUESTOS

                    Dim TSU As CLS_TABLAS_IMPUESTOS
                    Dim TCS As CLS_TABLAS_IMPUESTOS

                    ' resto counts the current sequence and the ones after it, e.g. with 4
                    ' sequences in the month and the current one being 3, resto = 4 - 3 + 1 = 2.
                    Dim resto As Integer = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                    ' Keeps resto at least 1, so the later divisions by resto never divide by zero
                    ' or flip sign when the current sequence is past the month's count.
                    If resto <= 0 Then resto = 1
                    Dim PGR1rest As Double

                    ' ENCONTRAR EL VALOR PGR1
                    If .Item("PGR1").Capturado Then

                        ' A captured PGR1 is used as the whole month figure as it stands; it is
                        ' neither multiplied by resto nor added to the accumulated amount.
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        PGR1rest = .Item("PGR1").Total

                    Else

                        ' Example: Total 1000 with resto 2 and 500 already accumulated gives 1000
                        ' * 2 + 500 = 2500 as the month's expected income.
                        PGR1rest = .Item("PGR1").Total * resto + mANUALES.Item("PGR1").AcumuladoMensual

                    End If

                    ' The test is on this period's PGR1 total, not on the projected amount, so a
                    ' zero or negative current total clears IMP1, CRED and SUBS even if earlier
                    ' periods had income.
                    If .Item("PGR1").Total > 0 Then

                        ' ENCONTRAR EL 51
                        TIS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1rest)
                        TSU = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1rest)
                        TCS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1rest)


                        If .Item("IMP1").Capturado Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            LI = TIS.LimiteInferior
                            CF = TIS.CuotaFija
                            PE = TIS.Excedente / 100
                            ' Progressive tax on the projected income. Example with a hypothetical
                            ' row: LI 2000, CF 100 and Excedente 10 give (2500 - 2000) * 0.10 +
                            ' 100 = 150.
                            IBG = (PGR1rest - LI) * PE + CF
                            ' Subtracting the IMP1 already accumulated leaves only the tax still
                            ' owed for the rest of the month.
                            .Item("IMP1").Total = IBG - mANUALES.Item("IMP1").AcumuladoMensual

                        End If

                        If .Item("CRED").Capturado Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        Else
                            subsidio = TCS.CuotaFija
                            ' The credit is the 115 row's fixed fee for the projected income,
                            ' minus the credit already accumulated this month.
                            .Item("CRED").Total = subsidio - mANUALES.Item("CRED").AcumuladoMensual

                        End If

                        '------ proyeccion
                        .Item("IMP1").Total = .Item("IMP1").Total / resto
                        ' The division by resto also applies to captured IMP1 and CRED values, so
                        ' a capture is treated as a remaining-month amount. Example: 150 owed with
                        ' resto 2 gives 75 this period.
                        .Item("CRED").Total = .Item("CRED").Total / resto

                    Else
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("SUBS").Total = 0

                    End If

                    'ENCONTRAR IMPUESTO A RETENER 51
                    Dim impuesto As Double

                    ' When impuesto is exactly zero, neither branch below runs, so 51 and 51A keep
                    ' whatever totals they already held.
                    impuesto = .Item("IMP1").Total - .Item("CRED").Total

                    If impuesto > 0 Then
                        .Item("51").Total = impuesto
                        .Item("51A").Total = 0

                    ElseIf impuesto < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = impuesto

                    End If



                    ' ESTOS SON CAPTURAS MANUALES
                    If .Item("51").Capturado Then

                        ' With 51 flagged as captured but all three captures zero, the computed 51
                        ' stays, yet 51A is still cleared on the line after.
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                        .Item("51A").Total = 0
                    End If

                    ' This block runs after the 51 block, so when both concepts are captured 51A
                    ' keeps its capture and 51 ends at zero.
                    If .Item("51A").Capturado Then

                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                        .Item("51").Total = 0
                    End If

                End With

            End With

        Catch ex As Exception
            ' Errors show a message and are then rethrown. Any totals set before the
            ' failure stay as they are.
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            ' Throw without an argument rethrows the same exception with its original stack trace
            ' to the caller.
            Throw
        End Try
    End Function

    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try

            ' All work is delegated. Exceptions are shown and not rethrown, so the caller
            ' continues with whatever totals were set before the failure.
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes ISR for the days paid by converting the period's PGR1 into a monthly equivalent.
    ''' The 113, 114 and 115 table rows are applied to that figure, and the results are scaled back
    ''' to the days paid. Subsidy (SUBS), unpaid subsidy (SUBN) and credit (CRED) are subtracted
    ''' from IMP1 to give 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mCONCEPTOS

                    Dim LI As Double
                    Dim CF As Double
                    Dim PE As Double
                    Dim IBG As Double

                    Dim LIS As Double
                    Dim CFS As Double
                    Dim PES As Double

                    Dim cuota As Double
                    Dim subsidio As Double

                    Dim SUBSIDIO_AUX As Double
                    Dim RESULTADO_SUBSIDIO As Double

                    Dim IMSS As Double

                    ' 18.- SE REALIZA BAJO EL 113, 114 y 115
                    Dim TIS As CLS_TABLAS_IMPUESTOS

                    Dim TSU As CLS_TABLAS_IMPUESTOS
                    Dim TCS As CLS_TABLAS_IMPUESTOS

                    Dim PGR1rest As Double

                    '/--------------------

                    Dim diasmes As Double

                    diasmes = gPARAMS02.DiasProyecta
                    ' Every monthly conversion below uses 30.4166 as the number of days in a
                    ' month.
                    diasmes = 30.4166

                    ' botopago is the days paid in this run, regular (DNOM) plus pending (DPEND).
                    ' If it is zero, the Double divisions below give Infinity or NaN rather than
                    ' an exception.
                    Dim botopago = .Item("DNOM").Total + .Item("DPEND").Total
                    ' determinar las veces
                    Dim veces As Double
                    ' Monthly equivalent income, e.g. 1500 earned over 15 paid days gives 1500 /
                    ' 15 * 30.4166 = 3041.66.
                    veces = .Item("PGR1").Total / botopago * diasmes

                    ' A non-zero capture replaces PGR1 and recomputes veces whether or not PGR1 is
                    ' flagged as captured; the first non-zero of Cap1, Cap2, Cap3 wins.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        veces = .Item("PGR1").Total / botopago * diasmes
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        veces = .Item("PGR1").Total / botopago * diasmes
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        veces = .Item("PGR1").Total / botopago * diasmes
                    End If
                    ' determinar la tabla vigente
                    TIS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(veces)
                    TSU = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(veces)
                    TCS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(veces)

                    ' aplicar la operacion
                    LI = TIS.LimiteInferior
                    ' The table row is chosen by the monthly figure veces, so the brackets match
                    ' monthly amounts even in shorter runs.
                    CF = TIS.CuotaFija
                    PE = TIS.Excedente / 100
                    IBG = (veces - LI) * PE + CF
                    ' Converts the monthly tax back to the days paid, e.g. a monthly IBG of 304.17
                    ' over 15 days gives 304.17 / 30.4166 * 15 = 150.
                    .Item("IMP1").Total = IBG / diasmes * botopago

                    ' PERO A VECES SE CAPTURA EL IMPUESTO
                    If .Item("IMP1").Capturado Then
                        ' Unlike PGR1, the IMP1 capture takes effect only when the concept is
                        ' flagged as captured.
                        If .Item("IMP1").Cap1 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        ElseIf .Item("IMP1").Cap2 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap2
                        ElseIf .Item("IMP1").Cap3 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap3
                        End If
                    End If

                    ' ENCONTRAR EL SUBSIDIO A RETENER 50 subsidio 
                    LIS = TSU.LimiteInferior
                    ' The subsidy formula below multiplies by gPARAMS02.FactorSubcidio. SUBS
                    ' receives the factored share and SUBN the remainder of the same unfactored
                    ' amount, both scaled to days paid. With a factor of 0.5, SUBS and SUBN each
                    ' get half.
                    CFS = TSU.CuotaFija
                    PES = TSU.Excedente / 100

                    ' IMPUESTO GRAVADO COMPLETO
                    RESULTADO_SUBSIDIO = ((veces - LIS) * PE * PES + CFS) * gPARAMS02.FactorSubcidio

                    '-------------------------------------------------------------
                    ' DETERMINANDO EL SUBSIDIO SOBRE EL GRAVADO
                    '-------------------------------------------------------------
                    .Item("SUBS").Total = RESULTADO_SUBSIDIO / diasmes * botopago

                    ' DETERMINANDO EL SUBSIDIO NO PAGADO
                    .Item("SUBN").Total = (((veces - LIS) * PE * PES + CFS) - RESULTADO_SUBSIDIO) / diasmes * botopago

                    ' ENCONTRAR EL CREDITO AL SALARIO - CS
                    Dim credito As Double

                    credito = TCS.CuotaFija
                    ' The credit is the 115 row's fixed fee scaled from a month to the days paid.
                    ' The captures that follow override it without checking the Capturado flag.
                    .Item("CRED").Total = credito / diasmes * botopago

                    ' LO ANTERIOR MAS LO CAPTURADO
                    If .Item("CRED").Cap1 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    ElseIf .Item("CRED").Cap2 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap2
                    ElseIf .Item("CRED").Cap3 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap3
                    End If

                    'ENCONTRAR IMPUESTO A RETENER 51
                    '==============================================================

                    Dim impuesto As Double

                    ' Both subsidy and credit reduce the tax. E.g. IMP1 150 with SUBS 20 and CRED
                    ' 40 gives 90, which goes to 51.
                    impuesto = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                    ' Here a zero result goes to the else branch, so 51 and 51A are both set to 0.
                    If impuesto > 0 Then
                        .Item("51").Total = impuesto
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = impuesto
                    End If

                    ' PERO A VECES SE CAPTURA EL IMPUESTO
                    If .Item("51").Capturado Then

                        ' A captured 51 does not clear 51A in this routine.
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If

                    End If

                    ' The 51A capture is applied without checking Capturado and does not clear 51,
                    ' so both totals can end up non-zero.
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If

                    '==============================================================

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            ' Rethrown after the message so the caller sees the failure; totals written before it
            ' remain.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Computes the ISR that falls on gratuity-type concepts 30, 21 and 29 when their Reglamento is
    ''' 86 and stores the sum in 51B. For each concept, the taxable amount is spread as a 30-day
    ''' share of a year. Tax is computed on a 30-day salary with and without that share, and the
    ''' extra tax per peso of share is applied to the whole taxable amount. In a special period that
    ''' is not special2, ordinary ISR concepts are cleared.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim objSinAguinaldo As New CLS_IMPUESTOS
        Dim objSoloAguinaldo As New CLS_IMPUESTOS
        Dim objConAguinaldo As New CLS_IMPUESTOS

        Try
            With mCONCEPTOS
                Dim mAguinaldo As Double = 0
                Dim mPrimaVacacional As Double = 0
                Dim mPrimaDominical As Double = 0

                Dim baseAguinaldo As Double
                Dim taxAguinaldo As Double
                Dim especial30Aguinaldo As Double

                Dim dblAguinaldoConGravado As Double
                Dim dblAguinaldoSoloGravado As Double
                Dim dblAguinaldoSoloISR As Double

                Dim impuestoExtraConAguinaldo As Double

                Dim dias As Integer
                dias = 30

                ' Reference base: 30 days of the daily wage. Its tax, in objSinAguinaldo, is the
                ' baseline each concept's extra tax is measured against.
                baseAguinaldo = mTRABAJADOR.SueldoDiario * dias
                objSinAguinaldo.CalculoReglamento113SinSubsEmp_(baseAguinaldo)

                With mCONCEPTOS
                    If .Item("30").Reglamento = 86 Then

                        If .Item("51B").Capturado Then
                            mAguinaldo = .Item("51B").Cap1
                        Else
                            dblAguinaldoSoloGravado = .Item("30").Total - .Item("EX30").Total
                            ' The 30-day share of the yearly taxable amount, e.g. 3650 taxable
                            ' gives 3650 / 365 * 30 = 300.
                            especial30Aguinaldo = dblAguinaldoSoloGravado / 365 * dias
                            taxAguinaldo = baseAguinaldo + especial30Aguinaldo
                            objSoloAguinaldo.CalculoReglamento113SinSubsEmp_(taxAguinaldo)

                            ' obtener la proporcion del concepto especial 30
                            Dim diferencia = objSoloAguinaldo.ISPT - objSinAguinaldo.ISPT
                            Dim proporcioncalculada As Double
                            If especial30Aguinaldo <> 0 Then
                                ' Effective rate on the extra income. E.g. if the share of 300
                                ' raises ISPT by 30, the rate is 0.1 and the aguinaldo tax is 3650
                                ' * 0.1 = 365.
                                proporcioncalculada = diferencia / especial30Aguinaldo
                                mAguinaldo = dblAguinaldoSoloGravado * proporcioncalculada
                            Else
                                mAguinaldo = 0
                            End If

                            ' Either concept being flagged as captured, together with either
                            ' having a non-zero Cap1, zeroes this part. The two need not hold for
                            ' the same concept.
                            If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then
                                mAguinaldo = 0
                            End If
                        End If
                    Else
                        mAguinaldo = 0
                    End If

                    ' Concept 21 repeats the calculation with its own exempt part (EX21) removed;
                    ' its result goes to mPrimaVacacional.
                    If .Item("21").Reglamento = 86 Then
                        dblAguinaldoSoloGravado = .Item("21").Total - .Item("EX21").Total
                        especial30Aguinaldo = dblAguinaldoSoloGravado / 365 * dias
                        taxAguinaldo = baseAguinaldo + especial30Aguinaldo
                        objConAguinaldo.CalculoReglamento113SinSubsEmp_(taxAguinaldo)

                        ' obtener la proporcion del concepto especial 21
                        Dim diferencia = objConAguinaldo.ISPT - objSinAguinaldo.ISPT
                        Dim proporcioncalculada As Double
                        If especial30Aguinaldo <> 0 Then
                            proporcioncalculada = diferencia / especial30Aguinaldo
                            mPrimaVacacional = dblAguinaldoSoloGravado * proporcioncalculada
                        Else
                            mPrimaVacacional = 0
                        End If
                    Else
                        mPrimaVacacional = 0
                    End If

                    If .Item("29").Reglamento = 86 Then
                        ' Concept 29 uses its full Total as taxable; no exempt amount is
                        ' subtracted, unlike 30 and 21.
                        dblAguinaldoSoloGravado = .Item("29").Total
                        especial30Aguinaldo = dblAguinaldoSoloGravado / 365 * dias
                        taxAguinaldo = baseAguinaldo + especial30Aguinaldo
                        objConAguinaldo.CalculoReglamento113SinSubsEmp_(taxAguinaldo)

                        ' obtener la proporcion del concepto especial 29
                        Dim diferencia = objConAguinaldo.ISPT - objSinAguinaldo.ISPT
                        Dim proporcioncalculada As Double
                        If especial30Aguinaldo <> 0 Then
                            proporcioncalculada = diferencia / especial30Aguinaldo
                            mPrimaDominical = dblAguinaldoSoloGravado * proporcioncalculada
                        Else
                            mPrimaDominical = 0
                        End If
                    Else
                        mPrimaDominical = 0
                    End If

                    ' When 51B is captured, its Cap1 replaces the whole sum, so the amounts
                    ' computed for 21 and 29 are not used.
                    If .Item("51B").Capturado Then
                        .Item("51B").Total = .Item("51B").Cap1
                    Else
                        .Item("51B").Total = mAguinaldo + mPrimaVacacional + mPrimaDominical
                        ' A negative sum is clamped to zero, so 51B is never negative when
                        ' calculated.
                        If .Item("51B").Total < 0 Then
                            .Item("51B").Total = 0
                        End If
                    End If
                    ' In this kind of special period, 51, 51A, IMP1 and CRED are cleared, leaving
                    ' 51B as the withholding this routine sets.
                    If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                        .Item("51A").Total = 0
                        .Item("51").Total = 0
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                    End If

                End With

            End With

        Catch ex As System.Exception
            MessageBox.Show("CLS_IXLEDOR.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 51C from its capture or, if not captured, from the worker's effective monthly tax rate
    ''' applied to PGR3. A negative result is moved to concept 800 as a positive amount.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim ISRdias As Integer 'obtiene los días del mes
        Dim SueldoDiario As Double 'obtiene el sueldo diario
        Dim DIFERENCIASNG As Double = 0
        Dim ISRDiferencias As Double
        Dim mObjImpuestos As New CLS_IMPUESTOS  ' instancia de objeto impuesto

        Try
            'obtiene el valor del ISR
            With mCONCEPTOS.Item("51C")

                ' With the flag set but all captures zero, 51C is forced to 0 rather than
                ' calculated.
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

                    ' Uses the real length of the month of FechaInicial, e.g. 31 for a 31-day
                    ' month, so the local SueldoDiario here holds a monthly wage.
                    ISRdias = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    SueldoDiario = mTRABAJADOR.SueldoDiario * ISRdias
                    mObjImpuestos.CalculoReglamento113SinSubsEmp_(SueldoDiario)
                    ' Effective rate = monthly tax / monthly wage, e.g. 1500 / 15000 = 0.1. A zero
                    ' daily wage gives 0 / 0, which is NaN for Doubles.
                    DIFERENCIASNG = mObjImpuestos.ISPT / SueldoDiario


                    ' Example: PGR3 of 2000 at rate 0.1 gives 200 in 51C.
                    ISRDiferencias = mCONCEPTOS.Item("PGR3").Total * DIFERENCIASNG
                    If ISRDiferencias < 0 Then
                        ' A negative PGR3 turns into a positive 800 total, e.g. -2000 at 0.1 puts
                        ' 200 in 800 and 0 in 51C.
                        mCONCEPTOS.Item("800").Total = ISRDiferencias * -1
                        .Total = 0
                    Else
                        .Total = ISRDiferencias
                    End If


                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ' SI CAPTURARON EL CONCEPTO 51D Y ES DIFERENTE DE CERO SE PASA AL 890Z O AL 590Z Y FIN
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("51D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Negative captures go to 890Z as positive amounts; positive ones go to
                        ' 590Z. Only their Total is set, not their Capturado or Cap1, which
                        ' d_51x_REGLAMENTO_86_ tests.
                        If .Cap1 < 0 Then
                            mCONCEPTOS.Item("890Z").Total = .Cap1 * (-1)
                        ElseIf .Cap1 > 0 Then
                            mCONCEPTOS.Item("590Z").Total = .Cap1
                        End If
                    End If
                    ' Clearing the capture makes it take effect once. A later call, including
                    ' d_51D_ISR_AJUSTE_ANUAL_, finds 51D uncaptured and leaves its Total at 0.
                    mCONCEPTOS.Item("51D").Cap1 = 0
                    mCONCEPTOS.Item("51D").Cap2 = 0
                    mCONCEPTOS.Item("51D").Cap3 = 0
                    mCONCEPTOS.Item("51D").Total = 0
                    mCONCEPTOS.Item("51D").Exento = 0
                    mCONCEPTOS.Item("51D").Capturado = False
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ' ISR SOBRE GRATIFICACION ANUAL---51B AJUSTE A ISPT                                                                          
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' prepara colecciones
            '---------------------------------------------------------
            Dim mCD As CLS_COLLECTION_CONCEPTOS
            mCD = mCONCEPTOS

            With mCD
                ' The first non-zero capture wins even if 51B is not flagged as captured. If all
                ' three are zero, the existing total, such as one set by d_51x_REGLAMENTO_86_, is
                ' kept.
                If .Item("51B").Cap1 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf .Item("51B").Cap2 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf .Item("51B").Cap3 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mSaldo As CLS_SALDOS
        Dim tempAux As Double

        Try
            ' A captured 51C with Cap1 zero is forced to 0, and the saldos are then not consulted.
            If mCONCEPTOS.Item("51C").Capturado = True Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                If mSALDOS IsNot Nothing Then
                    For Each mSaldo In mSALDOS
                        If mSaldo.ClaveConcepto = "51C" Then
                            ' tempAux is the balance left after this period's discount.
                            tempAux = (mSaldo.Saldo - mSaldo.Descuento)
                            ' Totals add onto whatever 51C already holds, so matching balance rows
                            ' accumulate. E.g. Saldo 1000 and Descuento 300 add 300 and leave 700;
                            ' Saldo 200 and Descuento 300 add only 200 and leave 0.
                            mCONCEPTOS.Item("51C").Total += IIf(tempAux > 0, mSaldo.Descuento, mSaldo.Saldo)
                            ' Saldo is overwritten for each matching row, so with several rows the
                            ' last one's remainder is kept.
                            mCONCEPTOS.Item("51C").Saldo = IIf(tempAux > 0, tempAux, 0)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            ' prepara colecciones
            '---------------------------------------------------------
            Dim mCD As CLS_COLLECTION_CONCEPTOS
            mCD = mCONCEPTOS

            With mCD
                ' Same precedence as 51B: the first non-zero capture wins regardless of the
                ' Capturado flag, and all zeros leave the total unchanged.
                If .Item("51E").Cap1 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    '//Formulas para las nuevas retenciones 2016

    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            ' prepara colecciones
            '---------------------------------------------------------
            Dim mCD As CLS_COLLECTION_CONCEPTOS
            mCD = mCONCEPTOS

            With mCD
                ' A captured 51B takes Cap1 even when it is zero; Exento and Gravado are cleared
                ' on every call, captured or not.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                End If
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCD As CLS_COLLECTION_CONCEPTOS
            mCD = mCONCEPTOS

            With mCD
                ' Same pattern for 51C. This overwrites any 51C total set by d_51xx_REGLAMENTO_79_
                ' or d_51C_AJUSTE_CREDITO_ when 51C is captured.
                If .Item("51C").Capturado Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCD As CLS_COLLECTION_CONCEPTOS
            mCD = mCONCEPTOS

            With mCD
                ' Same pattern for 51D. If d_51D_AjusteAnualIspt has already run, the flag is
                ' cleared and the total stays 0.
                If .Item("51D").Capturado Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCD As CLS_COLLECTION_CONCEPTOS
            mCD = mCONCEPTOS

            With mCD
                ' Same pattern for 51E: Cap1 when captured, and Exento and Gravado always cleared.
                If .Item("51E").Capturado Then
                    .Item("51E").Total = .Item("51E").Cap1
                End If
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' 10% of 01A with no capture override, e.g. 01A 10000 gives 1000.
                Dim Total As Double = .Item("01A").Total * 0.1
                .Item("51G").Total = Total
            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCD As CLS_COLLECTION_CONCEPTOS
            mCD = mCONCEPTOS

            With mCD
                ' Same pattern for 51H: Cap1 when captured, and Exento and Gravado always cleared.
                If .Item("51H").Capturado Then
                    .Item("51H").Total = .Item("51H").Cap1
                End If
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCD As CLS_COLLECTION_CONCEPTOS
            mCD = mCONCEPTOS

            With mCD
                ' Same pattern for 51I: Cap1 when captured, and Exento and Gravado always cleared.
                If .Item("51I").Capturado Then
                    .Item("51I").Total = .Item("51I").Cap1
                End If
                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCD As CLS_COLLECTION_CONCEPTOS
            mCD = mCONCEPTOS

            With mCD
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    ' Stored as a negative 16% of 01A, e.g. 01A 10000 gives -1600.
                    .Item("51J").Total = .Item("01A").Total * 0.16 * (-1)
                End If
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCD As CLS_COLLECTION_CONCEPTOS
            mCD = mCONCEPTOS

            With mCD
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    ' Reads the 51J total, so 51J must be computed first. Two thirds of 51J with
                    ' the sign flipped, e.g. -1600 gives 1066.67.
                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * (-1)
                End If

                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function


End Class
