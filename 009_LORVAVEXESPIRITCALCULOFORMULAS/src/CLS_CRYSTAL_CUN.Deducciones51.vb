' Computes the withholding, subsidy and adjustment concepts in the 51 family for one worker's
' payroll period, reading and writing CLS_CONCEPTO entries of the period's concept collection by
' key. Most methods either take a captured value (the Capturado flag and Cap1 to Cap3) or derive a
' Total from other concepts, and several then replace the derived Total with the first nonzero
' capture. The salary-tax methods read rows from GetTablaImpuestos113, 114 and 115 and apply lower
' limit, fixed fee and marginal percent, while the regulation 86 and 79 methods compare
' CLS_IMPUESTOS results for two incomes. Some methods read Totals that others write (PGR1, IMP1
' and CRED feed 51 and 51A, 51J feeds 51F), so the calling order matters. Every method catches its
' own exceptions and shows them in a message box without rethrowing, so totals written before the
' failure stay in place.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_CRYSTAL_CUN
    Implements I_FORMULARIO

#Region "Impuestos a la Renta Nonm por Metodos"
#Region " Sueldos y Salarios Reglamento 113 Proyectando Ingreso "

    ''' <summary>
    ''' Projects the month's taxable income from the current PGR1 and the month-to-date accumulation
    ''' in mANUALES, taxes that projection with the table rows, subtracts what was already withheld
    ''' or credited this month, and spreads the rest evenly over the sequences still left. The net
    ''' of IMP1 minus CRED then lands in 51 when positive or in 51A when negative, and captures on
    ''' 51 or 51A can override either one.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim cLimiteInferior As Double
                        Dim cCuotaFija As Double
                        Dim cExcedente As Double

                        Dim cIsptTabla As Double
                        Dim cSubsidoMenTabla As Double
                        Dim iSecuencias As Integer
                        Dim tImpuestoEmp As CLS_TABLAS_IMPUESTOS
                        Dim tImpuestoEmpsub As CLS_TABLAS_IMPUESTOS
                        Dim tImpuestoEmpCred As CLS_TABLAS_IMPUESTOS
                        Dim ValorFinal As Double
                        Dim ValorFinalSubsEmpleo As Double
                        ' Counts the current sequence and the ones after it in the month. With
                        ' SecuenciasMes 2 and SecuenciaActual 1 this gives 2. Clamping to 1 keeps
                        ' the later divisions from using zero or a negative divisor when
                        ' SecuenciaActual runs past the month's count.
                        iSecuencias = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                        If iSecuencias <= 0 Then iSecuencias = 1

                        ' A captured PGR1 is taken as the full value to tax, with no
                        ' multiplication by the remaining sequences and no accumulated amount
                        ' added.
                        If mCONCEPTOS("PGR1").Capturado Then
                            mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap1
                            ValorFinal = mCONCEPTOS("PGR1").Total

                        Else
                            ' Example: PGR1 of 5,000 with 2 sequences left and 3,000 already
                            ' accumulated projects 13,000 for the month.
                            ValorFinal = mCONCEPTOS("PGR1").Total * iSecuencias + mANUALES("PGR1").AcumuladoMensual
                        End If

                        ' The branch depends on the current PGR1 Total, not on the projection. A
                        ' zero or negative PGR1 zeroes IMP1, CRED and SUBS even when accumulated
                        ' income exists.
                        If mCONCEPTOS("PGR1").Total > 0 Then
                            tImpuestoEmp = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ValorFinal)
                            tImpuestoEmpsub = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ValorFinal)
                            tImpuestoEmpCred = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ValorFinal)

                            If mCONCEPTOS("IMP1").Capturado Then
                                mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap1
                            Else
                                cLimiteInferior = tImpuestoEmp.LimiteInferior
                                cCuotaFija = tImpuestoEmp.CuotaFija
                                cExcedente = tImpuestoEmp.Excedente / 100
                                ' Example: a projection of 10,000 on a row with lower limit 6,000,
                                ' 10 percent and fixed fee 300 gives 4,000 × 0.10 + 300 = 700 for
                                ' the month, before the amount already withheld is subtracted.
                                cIsptTabla = (ValorFinal - cLimiteInferior) * cExcedente + cCuotaFija
                                mCONCEPTOS("IMP1").Total = cIsptTabla - mANUALES("IMP1").AcumuladoMensual

                            End If

                            ' The CRED amount is only the fixed fee of the table-115 row; that
                            ' table has no marginal part here.
                            If mCONCEPTOS("CRED").Capturado Then
                                mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap1
                            Else
                                cSubsidoMenTabla = tImpuestoEmpCred.CuotaFija

                                mCONCEPTOS("CRED").Total = cSubsidoMenTabla - mANUALES("CRED").AcumuladoMensual

                            End If

                            ' The division also applies to a captured IMP1 or CRED set above. A
                            ' captured IMP1 of 400 with 2 sequences left becomes 200. Continuing
                            ' the earlier example, 700 with nothing accumulated and 2 sequences
                            ' left gives 350 in this period.
                            mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Total / iSecuencias
                            mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Total / iSecuencias


                        Else
                            mCONCEPTOS("IMP1").Total = 0
                            mCONCEPTOS("CRED").Total = 0
                            mCONCEPTOS("SUBS").Total = 0
                        End If

                        ' When the net is exactly zero neither branch runs, so 51 and 51A keep the
                        ' Totals they already had.
                        ValorFinalSubsEmpleo = mCONCEPTOS("IMP1").Total - mCONCEPTOS("CRED").Total
                        If ValorFinalSubsEmpleo > 0 Then
                            mCONCEPTOS("51").Total = ValorFinalSubsEmpleo
                            mCONCEPTOS("51A").Total = 0
                        ElseIf ValorFinalSubsEmpleo < 0 Then
                            mCONCEPTOS("51").Total = 0
                            mCONCEPTOS("51A").Total = ValorFinalSubsEmpleo
                        End If


                        ' A captured 51 takes its first nonzero Cap in order Cap1, Cap2, Cap3, and
                        ' 51A is cleared even when all three are zero, in which case 51 keeps the
                        ' computed amount.
                        If mCONCEPTOS("51").Capturado Then
                            If mCONCEPTOS("51").Cap1 <> 0 Then
                                mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1

                            ElseIf mCONCEPTOS("51").Cap2 <> 0 Then
                                mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap2

                            ElseIf mCONCEPTOS("51").Cap3 <> 0 Then
                                mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap3


                            End If
                            mCONCEPTOS("51A").Total = 0
                        End If

                        ' This check runs after the 51 check, so when both are captured 51A wins
                        ' and 51 ends at zero.
                        If mCONCEPTOS("51A").Capturado Then
                            If mCONCEPTOS("51A").Cap1 <> 0 Then
                                mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1

                            ElseIf mCONCEPTOS("51A").Cap2 <> 0 Then
                                mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap2

                            ElseIf mCONCEPTOS("51A").Cap3 <> 0 Then
                                mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap3


                            End If
                            mCONCEPTOS("51").Total = 0
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' The worker's key in the message identifies which employee failed. Concepts written
            ' before the exception keep their new Totals.
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
#End Region

#Region " Sueldos y Salarios Reglamento 113 Proyectando Ingreso con Subsidio al Empeo Mensual"

    ''' <summary>
    ''' Hands all inputs, including the Operacion string, to CalculaISRNominaIncisoCMixto, which
    ''' does the whole calculation. Any exception it raises is only shown here, and the message
    ''' carries no worker key.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
            ByVal Operacion As String)

        Try

            CalculaISRNominaIncisoCMixto(mTRABAJADOR, _
                  mPERIODO, _
                  mCONCEPTOS, _
                  mANUALES, _
                  Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)

        End Try

    End Function
#End Region
#Region " Sueldos y Salarios Reglamento 113"

    ''' <summary>
    ''' Taxes the period's PGR1 by converting it to a monthly base, applying the table-113, 114 and
    ''' 115 rows to that base, and scaling each monthly result back to the period by the same day
    ''' ratio. It then sets IMP1, SUBS, SUBN and CRED, nets them into 51 or 51A, and applies
    ''' captured overrides along the way.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim cLimiteInferior As Double
                    Dim cCuotaFija As Double
                    Dim cExcedente As Double

                    Dim cLimiteInferiorsub As Double
                    Dim cCuotaFijasub As Double
                    Dim cExcedentesub As Double
                    Dim cSubsidoTabla As Double

                    Dim cIsptTabla As Double
                    Dim cSubsidoMenTabla As Double
                    Dim cValorGravado As Double
                    Dim gDias As Double = gPARAMS02.DiasProyecta
                    Dim cValorGravadoQuin As Double
                    Dim Ingreso As Double
                    ' The fixed 30.4166 is the value every later division and multiplication in
                    ' this method uses.
                    gDias = 30.4166

                    ' Ingreso is the period length used in the day ratio, taken as the sum of the
                    ' DNOM and DPEND totals.
                    Ingreso = (.Item("DNOM").Total + .Item("DPEND").Total)
                    ' Example: PGR1 1,500 with Ingreso 15 gives 100 × 30.4166 = 3,041.66. An
                    ' Ingreso of zero gives Infinity or NaN rather than an exception, so the base
                    ' is set to zero before the tables are read.
                    cValorGravadoQuin = .Item("PGR1").Total / Ingreso * gDias

                    ' The first nonzero Cap of PGR1 replaces its Total and the monthly base is
                    ' recomputed from it. Unlike IMP1, this does not check Capturado.
                    If mCONCEPTOS("PGR1").Cap1 <> 0 Then
                        mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap1
                        cValorGravadoQuin = .Item("PGR1").Total / Ingreso * gDias
                    ElseIf mCONCEPTOS("PGR1").Cap2 <> 0 Then
                        mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap2
                        cValorGravadoQuin = .Item("PGR1").Total / Ingreso * gDias
                    ElseIf mCONCEPTOS("PGR1").Cap3 <> 0 Then
                        mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap3
                        cValorGravadoQuin = .Item("PGR1").Total / Ingreso * gDias
                    End If
                    ' A zero Ingreso forces the base to zero so the table lookups receive a finite
                    ' amount. The later scaling multiplies by Ingreso, so IMP1, SUBS, SUBN and
                    ' CRED then also compute to zero.
                    If Ingreso = 0 Then cValorGravadoQuin = 0

                    Dim tImpuesto As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(cValorGravadoQuin)
                    Dim tImpuestosub As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(cValorGravadoQuin)
                    Dim tImpuestoCred As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(cValorGravadoQuin)

                    cLimiteInferior = tImpuesto.LimiteInferior
                    cCuotaFija = tImpuesto.CuotaFija
                    cExcedente = tImpuesto.Excedente / 100

                    ' Example: a base of 3,041.66 on a row with lower limit 2,000, 10 percent and
                    ' fee 100 gives 204.17 for the month. Dividing by 30.4166 and multiplying by
                    ' an Ingreso of 15 gives about 100.7 for the period.
                    cIsptTabla = (cValorGravadoQuin - cLimiteInferior) * cExcedente + cCuotaFija
                    mCONCEPTOS("IMP1").Total = cIsptTabla / gDias * Ingreso

                    ' Only a captured IMP1 is overridden, by its first nonzero Cap. With all Caps
                    ' zero the table result stays.
                    If mCONCEPTOS("IMP1").Capturado Then
                        If mCONCEPTOS("IMP1").Cap1 <> 0 Then
                            mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap1
                        ElseIf mCONCEPTOS("IMP1").Cap2 <> 0 Then
                            mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap2
                        ElseIf mCONCEPTOS("IMP1").Cap3 <> 0 Then
                            mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap3
                        End If
                    End If

                    cLimiteInferiorsub = tImpuestosub.LimiteInferior
                    cCuotaFijasub = tImpuestosub.CuotaFija
                    cExcedentesub = tImpuestosub.Excedente / 100
                    ' The table-114 amount is multiplied by FactorSubcidio before scaling. With an
                    ' amount of 50 and a factor of 0.8, the month's SUBS is 40.
                    cSubsidoTabla = ((cValorGravadoQuin - cLimiteInferiorsub) * cExcedente * cExcedentesub + cCuotaFijasub) * gPARAMS02.FactorSubcidio
                    mCONCEPTOS("SUBS").Total = cSubsidoTabla / gDias * Ingreso
                    ' SUBN is the same table-114 amount minus the factored part, so SUBS plus SUBN
                    ' always equals the unfactored amount scaled to the period. In the example
                    ' above SUBN gets 10 for the month.
                    mCONCEPTOS("SUBN").Total = ((cValorGravadoQuin - cLimiteInferiorsub) * cExcedente * cExcedentesub + cCuotaFijasub - cSubsidoTabla) / gDias * Ingreso


                    cSubsidoMenTabla = tImpuestoCred.CuotaFija
                    mCONCEPTOS("CRED").Total = cSubsidoMenTabla / gDias * Ingreso

                    ' The first nonzero Cap of CRED replaces the table value whether or not CRED
                    ' is marked captured.
                    If mCONCEPTOS("CRED").Cap1 <> 0 Then
                        mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap1
                    ElseIf mCONCEPTOS("CRED").Cap2 <> 0 Then
                        mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap2
                    ElseIf mCONCEPTOS("CRED").Cap3 <> 0 Then
                        mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap3
                    End If


                    ' Both SUBS and CRED are subtracted from IMP1. Example: IMP1 100, SUBS 30 and
                    ' CRED 90 give -20, which goes to 51A.
                    cValorGravado = mCONCEPTOS("IMP1").Total - (mCONCEPTOS("SUBS").Total + mCONCEPTOS("CRED").Total)

                    ' A net of exactly zero takes the Else branch and sets both 51 and 51A to
                    ' zero.
                    If cValorGravado > 0 Then
                        mCONCEPTOS("51").Total = cValorGravado
                        mCONCEPTOS("51A").Total = 0
                    Else
                        mCONCEPTOS("51").Total = 0
                        mCONCEPTOS("51A").Total = cValorGravado
                    End If


                    If mCONCEPTOS("51").Capturado Then
                        If mCONCEPTOS("51").Cap1 <> 0 Then
                            mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1

                        ElseIf mCONCEPTOS("51").Cap2 <> 0 Then
                            mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap2

                        ElseIf mCONCEPTOS("51").Cap3 <> 0 Then
                            mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap3

                        End If

                    End If


                    ' 51A's overrides run without checking Capturado and leave 51 as it is, so a
                    ' nonzero Cap on 51A can sit alongside a positive 51.
                    If mCONCEPTOS("51A").Cap1 <> 0 Then
                        mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1

                    ElseIf mCONCEPTOS("51A").Cap2 <> 0 Then
                        mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap2

                    ElseIf mCONCEPTOS("51A").Cap3 <> 0 Then
                        mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap3

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region
#Region " Sueldos y Salarios R86"

    ''' <summary>
    ''' Computes 51B as extra tax on concepts 30, 21 and 29 when each is marked Reglamento 86. For
    ''' each one it takes that concept's monthly share, finds how much it raises the tax on a 30-day
    ''' wage, converts that increase to a rate and applies the rate to the concept's full amount.
    ''' Special periods that are not also special type 2 then clear 51, 51A, IMP1 and CRED.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim ingresos As Double
            Dim dias As Double
            Dim iSecuencias As Integer
            Dim ispt2 As Double
            Dim pp As Double

            Dim spp As Double
            Dim sppinsub As Double
            Dim sppsubs As Double
            Dim impsueldo As Double
            Dim CalculoSinSalariosCaidos As New CLS_IMPUESTOS
            Dim tpp As Double
            Dim fd As Double
            Dim percepciongravabletot As Double
            Dim Calculoisr As New CLS_IMPUESTOS
            Dim Calculoisrsubs As New CLS_IMPUESTOS

            With mCONCEPTOS
                percepciongravabletot = 0
                pp = 0
                tpp = 0
                fd = 0

                ' The month is fixed at 30 days here, so the base income is the daily wage times
                ' 30.
                iSecuencias = 30

                ingresos = mTRABAJADOR.SueldoDiario * iSecuencias


                ' The tax on the wage alone is computed once and serves as the reference that each
                ' concept's tax is compared against.
                CalculoSinSalariosCaidos.CalculoReglamento113SinSubsEmp_(ingresos)
                If mCONCEPTOS("30").Reglamento = 86 Then

                    ' A captured 51B supplies this part directly from Cap1, and concept 30's own
                    ' amounts are not read.
                    If mCONCEPTOS("51B").Capturado Then
                        pp = mCONCEPTOS("51B").Cap1

                    Else

                        ' Only the taxable part of concept 30 is used, its Total minus the exempt
                        ' amount held in EX30.
                        impsueldo = mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total

                        ' The concept's monthly share is its yearly amount spread over 365 days
                        ' and multiplied by 30.
                        dias = impsueldo / 365 * iSecuencias

                        Dim gravabletot As Double = ingresos + dias


                        ' Example: daily wage 300 gives 9,000. A taxable 36,500 adds 3,000, for
                        ' 12,000. If the tax is 1,500 on 12,000 and 900 on 9,000, the increase is
                        ' 600 and the rate is 600 / 3,000 = 0.2, so pp is 36,500 × 0.2 = 7,300.
                        Calculoisr.CalculoReglamento113SinSubsEmp_(gravabletot)

                        ispt2 = Calculoisr.ISPT - CalculoSinSalariosCaidos.ISPT
                        ' A zero share, as when the taxable part is zero, skips the division and
                        ' yields zero.
                        If dias <> 0 Then
                            spp = ispt2 / dias
                            pp = impsueldo * spp
                        Else
                            pp = 0
                        End If

                        ' When either 890Z or 590Z is captured and either has a nonzero Cap1, the
                        ' computed part for concept 30 is dropped.
                        If (mCONCEPTOS("890Z").Capturado Or mCONCEPTOS("590Z").Capturado) And (mCONCEPTOS("890Z").Cap1 <> 0 Or mCONCEPTOS("590Z").Cap1 <> 0) Then
                            pp = 0
                        End If



                    End If
                Else
                    pp = 0

                End If

                ' Concept 21 follows the same steps as concept 30 with EX21 as its exempt amount,
                ' but it has no capture shortcut.
                If mCONCEPTOS("21").Reglamento = 86 Then


                    impsueldo = mCONCEPTOS("21").Total - mCONCEPTOS("EX21").Total
                    dias = impsueldo / 365 * iSecuencias
                    Dim gravabletot As Double = ingresos + dias
                    Calculoisrsubs.CalculoReglamento113SinSubsEmp_(gravabletot)

                    ispt2 = Calculoisrsubs.ISPT - CalculoSinSalariosCaidos.ISPT
                    If dias <> 0 Then
                        sppsubs = ispt2 / dias
                        tpp = impsueldo * sppsubs
                    Else
                        tpp = 0
                    End If
                Else
                    tpp = 0

                End If

                ' Concept 29 uses its whole Total with no exempt part subtracted. It reuses the
                ' same CLS_IMPUESTOS object as concept 21, which is safe for the result here
                ' because the object is recalculated before ISPT is read.
                If mCONCEPTOS("29").Reglamento = 86 Then
                    impsueldo = mCONCEPTOS("29").Total
                    dias = impsueldo / 365 * iSecuencias
                    Dim gravabletot As Double = ingresos + dias
                    Calculoisrsubs.CalculoReglamento113SinSubsEmp_(gravabletot)

                    ispt2 = Calculoisrsubs.ISPT - CalculoSinSalariosCaidos.ISPT
                    If dias <> 0 Then
                        sppinsub = ispt2 / dias
                        percepciongravabletot = impsueldo * sppinsub
                    Else
                        percepciongravabletot = 0
                    End If
                Else
                    percepciongravabletot = 0

                End If

                ' With 51B captured, Cap1 is the final Total and the three computed parts are not
                ' added.
                If mCONCEPTOS("51B").Capturado Then
                    mCONCEPTOS("51B").Total = mCONCEPTOS("51B").Cap1
                Else
                    mCONCEPTOS("51B").Total = pp + tpp + percepciongravabletot + fd
                    ' The sum is floored at zero. fd is never changed after its zero start, so it
                    ' adds nothing.
                    If mCONCEPTOS("51B").Total < 0 Then mCONCEPTOS("51B").Total = 0

                End If

                ' The order matters: this runs after 51B is set and zeroes the regular salary-tax
                ' concepts only in this kind of period.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    mCONCEPTOS("51A").Total = 0
                    mCONCEPTOS("51").Total = 0
                    mCONCEPTOS("IMP1").Total = 0
                    mCONCEPTOS("CRED").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_CUN.d__REGLAMENTO_86_ : " & ex.Message)
        End Try


    End Function
#End Region
#Region " Sueldos y Salarios R79"

    ''' <summary>
    ''' Derives 51C by applying the worker's average tax rate on a month of wages to the PGR3 total.
    ''' A captured 51C takes its first nonzero Cap, or zero when none is set.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim temp As CLS_CONCEPTO

            ' temp is the collection's entry for 51C, and the assignments through it below set
            ' that concept's Total.
            temp = mCONCEPTOS("51C")

            ' Unlike the other override blocks, a capture with all Caps zero sets the Total to
            ' zero instead of leaving the computed value.
            If temp.Capturado Then
                If temp.Cap1 <> 0 Then
                    temp.Total = temp.Cap1
                ElseIf temp.Cap2 <> 0 Then
                    temp.Total = temp.Cap2
                ElseIf temp.Cap3 <> 0 Then
                    temp.Total = temp.Cap3
                Else
                    temp.Total = 0
                End If
            Else
                ' The month length comes from the period's start date, so a 31-day month with a
                ' daily wage of 300 gives 9,300.
                Dim iSecuencias As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim tasapromDias As Double = 0
                Dim IngresosMensuales As Double = mTRABAJADOR.SueldoDiario * iSecuencias

                Dim impManual3 As Double
                Dim CalculoSinCaidos As New CLS_IMPUESTOS

                CalculoSinCaidos.CalculoReglamento113SinSubsEmp_(IngresosMensuales)
                ' Example: tax of 900 on 9,000 gives 0.1, so PGR3 of 2,000 gives 200. A daily wage
                ' of zero leaves the rate at zero.
                If IngresosMensuales <> 0 Then tasapromDias = CalculoSinCaidos.ISPT / IngresosMensuales
                ' The average rate from the wage-only tax is applied to PGR3 as a flat proportion,
                ' with no new table lookup for PGR3.
                impManual3 = mCONCEPTOS("PGR3").Total * tasapromDias

                ' A negative result is moved to concept 800 as a positive amount and 51C is
                ' zeroed. For example, -150 puts 150 in 800.
                If impManual3 < 0 Then
                    mCONCEPTOS("800").Total = impManual3 * -1
                    temp.Total = 0
                Else
                    temp.Total = impManual3
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try


    End Function
#End Region
#End Region

#Region "51 Ajuste Anual de ISR"
    ''' <summary>
    ''' Moves a captured 51D amount into 890Z or 590Z by sign and then clears 51D entirely,
    ''' including its Capturado flag, so calling it a second time does nothing.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim temp As CLS_CONCEPTO
            temp = mCONCEPTOS("51D")
            If temp.Capturado Then
                If Not temp.Cap1 = 0 Then
                    ' Example: Cap1 of -1,200 sets 890Z to 1,200, while 800 sets 590Z to 800. The
                    ' target Total is assigned rather than added, so any previous value in it is
                    ' replaced.
                    If temp.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = temp.Cap1 * -1
                    ElseIf temp.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = temp.Cap1
                    End If
                End If
                ' Clearing every field and the flag makes the transfer happen once, and later
                ' methods that check whether 51D is captured see it as not captured.
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
#End Region

#Region "51B Ajuste de ISR por Baja"
    ''' <summary>
    ''' Replaces 51B's Total with its first nonzero Cap. The Capturado flag is not checked, and with
    ''' all Caps zero the Total is left as it was.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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
#End Region

#Region "51C Ajuste de Credito al salario por baja"
    ''' <summary>
    ''' Sets 51C either from its captured Cap1 or from pending balances for 51C in mSALDOS. Each
    ''' matching balance gives up at most its installment in this period.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim temp As CLS_SALDOS
            Dim Saldo As Double

            ' A captured 51C with a zero Cap1 sets the Total to zero instead of reading balances.
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' With no balance collection nothing is added and 51C keeps its current Total.
                If Not mSALDOS Is Nothing Then

                    For Each temp In mSALDOS
                        If temp.ClaveConcepto = "51C" Then

                            ' Saldo is what would remain after this period's installment, and its
                            ' sign picks between paying the installment and paying the whole
                            ' balance.
                            Saldo = temp.Saldo - temp.Descuento

                            ' Example: balance 1,000 with installment 300 adds 300 and leaves 700;
                            ' balance 200 with installment 300 adds 200 and leaves 0. Total
                            ' accumulates across matching rows, while the Saldo field keeps only
                            ' the last row's remainder.
                            mCONCEPTOS("51C").Total += IIf(Saldo > 0, temp.Descuento, temp.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(Saldo > 0, Saldo, 0)
                        End If
                    Next

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "51E Complemento al Subsidio de Empleo"
    ''' <summary>
    ''' Replaces 51E's Total with its first nonzero Cap regardless of the Capturado flag. With all
    ''' Caps zero the Total is left unchanged.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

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
#End Region

#Region "51B ISR por Reparto de Utilidades Art. 142 LRLISR"
    ''' <summary>
    ''' A captured 51B takes Cap1 as its Total. Exento and Gravado are cleared in every case, so 51B
    ''' never carries an exempt or taxable split. Other methods also write 51B, so the one that runs
    ''' last decides its Total.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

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
#End Region

#Region "51C Ajuste ISR por Indemnizacionnes"
    ''' <summary>
    ''' A captured 51C takes Cap1, and Exento and Gravado are always zeroed. d_51C_AJUSTE_CREDITO_
    ''' and d_51xx_REGLAMENTO_79_ write the same concept, so call order decides which Total remains.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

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
#End Region

#Region "51D ISR Ajuste Anual de ISR"
    ''' <summary>
    ''' A captured 51D takes Cap1, and Exento and Gravado are always zeroed. If
    ''' d_51D_AjusteAnualIspt runs first it clears the flag, and this assignment is then skipped.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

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
#End Region

#Region "51E Ajuste Mes Anterior Subsidio al Empleo"
    ''' <summary>
    ''' A captured 51E takes Cap1, and Exento and Gravado are always zeroed. Otherwise the Total is
    ''' left as earlier steps set it.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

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
#End Region

#Region "51G ISR HONORARIOS"
    ''' <summary>
    ''' Sets 51G to a flat 10 percent of 01A's Total with no capture check. For example, 10,000
    ''' gives 1,000.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim ispt_hon As Double
                ispt_hon = .Item("01A").Total * 0.1
                .Item("51G").Total = ispt_hon
            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "51H Retencion de ISR Honorarios"
    ''' <summary>
    ''' A captured 51H takes Cap1, and Exento and Gravado are always zeroed. An uncaptured 51H keeps
    ''' its current Total.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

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
#End Region

#Region "51I Ajuste Mensual de Subsidio al Empleo"
    ''' <summary>
    ''' A captured 51I takes Cap1, and Exento and Gravado are always zeroed. An uncaptured 51I keeps
    ''' its current Total.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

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
#End Region

#Region "51J IVA Causado Honorarios"
    ''' <summary>
    ''' Sets 51J from Cap1 when captured, otherwise from 01A at 16 percent, and clears its exempt
    ''' and taxable amounts.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    ' The result is stored as a negative amount. For example, 01A of 10,000 gives
                    ' -1,600.
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If

                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "51F IVA Retenido"
    ''' <summary>
    ''' Derives 51F from 51J's Total, so 51J has to be computed earlier in the same pass or a stale
    ''' value is used.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    ' Two thirds of 51J with the sign flipped, so 51J of -1,600 gives 1,066.67.
                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
                End If

                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
