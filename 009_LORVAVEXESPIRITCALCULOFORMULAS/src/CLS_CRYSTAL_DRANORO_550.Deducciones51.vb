' Computes the tax and withholding concepts of one worker's payroll run by reading and writing
' entries of a concept collection keyed by code, such as PGR1, IMP1, CRED, SUBS, 51, 51A and 51B
' through 51J. The projection methods turn a period's taxable base into a monthly figure and look
' up brackets with CLS_TABLAS_IMPUESTOS. They then scale the tax and credit back to the period and
' split the net into 51 when positive or 51A when negative. Other methods prorate extra income
' over a year against a baseline monthly tax, move a captured annual adjustment into 890Z or 590Z,
' draw down saved balances, or take fixed percentages of 01A, and several read totals that an
' earlier step must already have set, such as 51F reading 51J. In most methods a captured value
' overrides the computed Total, and every method traps its own exceptions and shows them in a
' message box instead of raising them.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System, System.IO, System.Text.RegularExpressions
Imports VB = Microsoft.VisualBasic
Imports CONSTANTES = LORVAVEX.ESPIRIT.CONSTANTES
Imports CAPTURA = LORVAVEX.ESPIRIT.CAPTURA
Imports FUNCIONES = LORVAVEX.ESPIRIT.FUNCIONES
Imports System.Text
Imports System.Collections.ObjectModel

Imports LORVAVEX.ESPIRIT.CALCULO.ANALISIS_NOMINA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_DRANORO_550
    Implements I_FORMULARIO

    ''' <summary>
    ''' Projects the period's base to the month, taxes that monthly figure, takes off what was
    ''' already withheld this month (mANUALES AcumuladoMensual) and spreads the remainder over the
    ''' sequences left in the month. Example: SecuenciasMes 4 and SecuenciaActual 2 give 3
    ''' sequences; PGR1 of 1000 with 2000 accumulated gives a monthly base of 5000, and the
    ''' remaining tax and credit for the month are each divided by 3.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    '_____________________________________________________________

                    Dim fSecuencias As Integer = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                    ' The count includes the current sequence; when SecuenciaActual is past
                    ' SecuenciasMes it drops to zero or below and is forced to 1, so the later
                    ' divisions never divide by zero.
                    If fSecuencias <= 0 Then
                        fSecuencias = 1
                    End If
                    'ISPT
                    Dim fLI As Double
                    Dim fCF As Double
                    Dim fPCEX As Double
                    Dim fIMP As Double
                    Dim fCRED As Double
                    Dim fISR As Double
                    Dim fSueldoNegativo As Double

                    ' A captured PGR1 is taken as the whole monthly base as is, without
                    ' multiplying by the remaining sequences or adding the accumulated amount.
                    If .Item("PGR1").Capturado Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        fISR = .Item("PGR1").Total
                    Else
                        fISR = .Item("PGR1").Total * fSecuencias + mANUALES.Item("PGR1").AcumuladoMensual
                    End If

                    ' Tests the period Total, not the projected fISR, so a zero or negative PGR1
                    ' in this period clears IMP1, CRED and SUBS even when earlier periods of the
                    ' month accumulated income.
                    If .Item("PGR1").Total > 0 Then
                        Dim objTablaISPT As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(fISR)
                        Dim objTablaSubEmp As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(fISR)
                        Dim objTablaCredito As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(fISR)

                        If .Item("IMP1").Capturado Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            ' Bracket tax: the amount over the lower limit times the excess rate
                            ' (stored as a percentage, hence the division by 100), plus the fixed
                            ' fee; the tax already accumulated this month is then subtracted.
                            fLI = objTablaISPT.LimiteInferior
                            fCF = objTablaISPT.CuotaFija
                            fPCEX = objTablaISPT.Excedente / 100
                            fIMP = (fISR - fLI) * fPCEX + fCF
                            .Item("IMP1").Total = fIMP - mANUALES.Item("IMP1").AcumuladoMensual
                        End If
                        If .Item("CRED").Capturado Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        Else
                            ' Only the credit table's fixed fee is used; that bracket's limit and
                            ' rate play no part.
                            fCRED = objTablaCredito.CuotaFija
                            .Item("CRED").Total = fCRED - mANUALES.Item("CRED").AcumuladoMensual
                        End If
                        ' The division also applies when IMP1 or CRED was captured, so a captured
                        ' value is treated as a monthly amount and spread over the remaining
                        ' sequences like a computed one.
                        .Item("IMP1").Total = .Item("IMP1").Total / fSecuencias
                        .Item("CRED").Total = .Item("CRED").Total / fSecuencias
                    Else
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("SUBS").Total = 0
                    End If

                    ' A positive net goes to 51 and a negative one to 51A, with the other set to
                    ' zero; an exact zero updates neither, so both keep whatever Total they held
                    ' before the call.
                    fSueldoNegativo = .Item("IMP1").Total - .Item("CRED").Total
                    If fSueldoNegativo > 0 Then
                        .Item("51").Total = fSueldoNegativo
                        .Item("51A").Total = 0
                    ElseIf fSueldoNegativo < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = fSueldoNegativo
                    End If

                    ' The first nonzero of Cap1, Cap2, Cap3 replaces the computed 51; if all three
                    ' are zero the computed 51 stays, yet 51A is still cleared.
                    If .Item("51").Capturado Then
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                        'Elimina si tiene puesto 51A
                        .Item("51A").Total = 0
                    End If
                    ' Runs after the 51 block, so when both 51 and 51A are captured, 51A wins and
                    ' 51 ends at zero.
                    If .Item("51A").Capturado Then
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                        'Elimina si tiene puesto 51
                        .Item("51").Total = 0
                    End If
                    'END: GET TOTAL 51 / Si se capturo
                    '_____________________________________________________________
                End With
            End With
        Catch ex As Exception
            ' The error is shown with the worker's key and then swallowed; concepts written before
            ' the failure keep their new values.
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            ' The whole calculation, including the Operacion text, is handed to
            ' MOD_FUNCIONES.CalculaISRNominaIncisoCMixto; this method only reports its errors.
            Call MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Scales the period's PGR1 to a month by days, applies the tax, subsidy and credit tables to
    ''' that monthly figure, and scales each result back to the period's days. Example: PGR1 of 1500
    ''' over 14 DNOM plus 1 DPEND days is 100 a day, or 3041.66 for the month at 30.4166; a monthly
    ''' tax T then becomes T / 30.4166 * 15 for the period.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim fLI As Double
                    Dim fCF As Double
                    Dim fPCEX As Double
                    Dim fSueldoNegativo As Double

                    Dim fDiasProy As Double = MOD_GLOBAL.gPARAMS02.DiasProyecta
                    ' Every scaling in this method uses 30.4166; the value read from
                    ' gPARAMS02.DiasProyecta is replaced before any use.
                    fDiasProy = 30.4166

                    ' Paid days plus pending days. If their sum is zero, the monthly amount is taken
                    ' as zero, so the table lookups get a number and the period amounts come out zero.
                    Dim fDivisor As Double = .Item("DNOM").Total + .Item("DPEND").Total
                    Dim fISR As Double = .Item("PGR1").Total / fDivisor * fDiasProy
                    ' A nonzero Cap1, Cap2 or Cap3 of PGR1, checked in that order, replaces the
                    ' period base even when Capturado is not set, and the monthly figure is
                    ' recomputed from it.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        fISR = .Item("PGR1").Total / fDivisor * fDiasProy
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        fISR = .Item("PGR1").Total / fDivisor * fDiasProy
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        fISR = .Item("PGR1").Total / fDivisor * fDiasProy
                    End If
                    If fDivisor = 0 Then
                        fISR = 0
                    End If

                    Dim objTablaISPT As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(fISR)
                    Dim objTablaSub As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(fISR)
                    Dim objTablaCredito As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(fISR)

                    fLI = objTablaISPT.LimiteInferior
                    fCF = objTablaISPT.CuotaFija
                    fPCEX = objTablaISPT.Excedente / 100
                    ' The monthly bracket tax is scaled back to the period by dividing by the day
                    ' constant and multiplying by the period's days; a captured IMP1 then replaces
                    ' it with its first nonzero Cap value.
                    Dim fIMP As Double = (fISR - fLI) * fPCEX + fCF
                    .Item("IMP1").Total = fIMP / fDiasProy * fDivisor

                    If .Item("IMP1").Capturado Then
                        If .Item("IMP1").Cap1 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        ElseIf .Item("IMP1").Cap2 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap2
                        ElseIf .Item("IMP1").Cap3 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap3
                        End If
                    End If

                    Dim fLISube As Double = objTablaSub.LimiteInferior
                    Dim fCFSube As Double = objTablaSub.CuotaFija
                    Dim fPCEXSube As Double = objTablaSub.Excedente / 100
                    ' The subsidy base multiplies the excess over the subsidy table's lower limit
                    ' by both the tax table's rate and the subsidy table's rate, then adds the
                    ' subsidy fixed fee. gPARAMS02.FactorSubcidio decides the share that goes to
                    ' SUBS and SUBN receives the rest; with a factor of 0.8, SUBS gets 80% and
                    ' SUBN 20% of the base, both scaled to the period.
                    Dim fSUB As Double = ((fISR - fLISube) * fPCEX * fPCEXSube + fCFSube) * MOD_GLOBAL.gPARAMS02.FactorSubcidio
                    .Item("SUBS").Total = fSUB / fDiasProy * fDivisor
                    .Item("SUBN").Total = ((fISR - fLISube) * fPCEX * fPCEXSube + fCFSube - fSUB) / fDiasProy * fDivisor

                    Dim fCREDc As Double = objTablaCredito.CuotaFija
                    ' The credit is the credit table's fixed fee scaled to the period; any nonzero
                    ' Cap1, Cap2 or Cap3 of CRED replaces it whether or not CRED is marked as
                    ' captured.
                    .Item("CRED").Total = fCREDc / fDiasProy * fDivisor

                    If .Item("CRED").Cap1 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    ElseIf .Item("CRED").Cap2 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap2
                    ElseIf .Item("CRED").Cap3 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap3
                    End If

                    ' Net tax after subsidy and credit; unlike d_51_ISPT_Proyecta, a zero net also
                    ' sets 51 and 51A to zero, so neither keeps an earlier value.
                    fSueldoNegativo = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)
                    If fSueldoNegativo > 0 Then
                        .Item("51").Total = fSueldoNegativo
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = fSueldoNegativo ' CERO SUELDO NEGATIVO
                    End If

                    ' Unlike d_51_ISPT_Proyecta, a captured 51 here does not clear 51A, and 51A is
                    ' overridden by any nonzero Cap value without checking Capturado, so both can
                    ' end up nonzero.
                    If .Item("51").Capturado Then
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                    End If
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    'END: GET TOTAL 51 / Si se capturo
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Verifica la Formula de 51B en el MES y Meses ANTERIORES de Arts. 111-148101-149.
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto TRABAJADOR</param> 
    ''' <param name="mPERIODO">Objeto PERIODO</param> 
    ''' <param name="mCONCEPTOS">Objeto COLLECTION de conceptos</param> 
    ''' <remarks>FORMULA OFICIAL</remarks>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Three separate tax objects are kept so the baseline result in objImpuestosInc87 stays
        ' intact while the month income and the other incomes are each run through the same
        ' calculation.
        Dim objImpuestosInc87 As New CLS_IMPUESTOS
        Dim objImpuestos86m As New CLS_IMPUESTOS
        Dim objImpuestos87m As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                Dim fIngresox, fISPTx87x As Double
                Dim fIngreso86m, fISPT86m As Double
                Dim fIngreso86a, fISPT86a As Double
                Dim fIngresoxProp, fIngresoMensualx As Double
                Dim fTotal86 As Double

                Dim fIngresoDiario As Double
                Dim fIngresoMensual As Double
                Dim fISPTCalculo As Double

                fTotal86 = 0
                fISPT86m = 0
                fISPT86a = 0

                ' The daily wage times 30 is taxed once as a baseline, and each extra income is
                ' charged only the tax it adds on top of that baseline.
                Dim fDiasMes = 30
                fIngresoDiario = mTRABAJADOR.SueldoDiario * fDiasMes
                objImpuestosInc87.CalculoReglamento113SinSubsEmp_(fIngresoDiario)

                'MES
                If .Item("30").Reglamento = 86 Then
                    If .Item("51B").Capturado Then
                        fISPT86m = .Item("51B").Cap1
                    Else
                        ' The taxable part of concept 30 (Total less EX30) is prorated as income /
                        ' 365 * 30 and added to the baseline. The extra tax this adds, divided by
                        ' the prorated amount, gives an effective rate that is applied to the
                        ' whole taxable amount. Example: 3650 taxable gives 300 prorated; if the
                        ' tax rises by 30, the rate is 0.1 and the month part is 365.
                        fIngreso86m = .Item("30").Total - .Item("EX30").Total

                        fIngreso86a = fIngreso86m / 365 * fDiasMes
                        fIngresoMensual = fIngresoDiario + fIngreso86a

                        objImpuestos86m.CalculoReglamento113SinSubsEmp_(fIngresoMensual)
                        fISPTCalculo = objImpuestos86m.ISPT - objImpuestosInc87.ISPT
                        ' A zero prorated amount, as when concept 30 is fully exempt, would divide
                        ' by zero, so the month part is set to zero instead.
                        If fIngreso86a <> 0 Then
                            fISPTx87x = fISPTCalculo / fIngreso86a '86 Dias
                            fISPT86m = fIngreso86m * fISPTx87x
                        Else
                            fISPT86m = 0
                        End If


                        'verifica si trae CV o CC
                        If (.Item("890Z").Capturado Or .Item("590Z").Capturado) _
                          And (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then
                            fISPT86m = 0
                        End If
                    End If
                Else
                    fISPT86m = 0
                End If

                'AGUINALDO
                If .Item("21").Reglamento = 86 Then
                    ' Same prorating for concept 21 net of EX21; objImpuestos87m is recalculated
                    ' for this income, so its ISPT reflects this income only.
                    fIngresox = .Item("21").Total - .Item("EX21").Total

                    fIngresoxProp = fIngresox / 365 * fDiasMes
                    fIngresoMensualx = fIngresoDiario + fIngresoxProp

                    objImpuestos87m.CalculoReglamento113SinSubsEmp_(fIngresoMensualx)
                    fISPTCalculo = objImpuestos87m.ISPT - objImpuestosInc87.ISPT
                    If fIngresoxProp <> 0 Then
                        fISPTx87x = fISPTCalculo / fIngresoxProp
                        fISPT86a = fIngresox * fISPTx87x
                    Else
                        fISPT86a = 0
                    End If
                Else
                    fISPT86a = 0
                End If
                'FIN AGUINALDO

                'PTU
                If .Item("29").Reglamento = 86 Then
                    ' Concept 29 uses the same prorating on its full Total with no exempt amount
                    ' subtracted, and it recalculates objImpuestos87m again.
                    fIngresox = .Item("29").Total

                    fIngresoxProp = fIngresox / 365 * fDiasMes
                    fIngresoMensualx = fIngresoDiario + fIngresoxProp

                    objImpuestos87m.CalculoReglamento113SinSubsEmp_(fIngresoMensualx)
                    fISPTCalculo = objImpuestos87m.ISPT - objImpuestosInc87.ISPT
                    If fIngresoxProp <> 0 Then
                        fISPTx87x = fISPTCalculo / fIngresoxProp
                        fTotal86 = fIngresox * fISPTx87x
                    Else
                        fTotal86 = 0
                    End If
                Else
                    fTotal86 = 0
                End If
                'FIN PTU


                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    .Item("51B").Total = fISPT86m + fISPT86a + fTotal86
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If
                End If
                ' In periods flagged IsEspecial but not IsEspecial2, 51A, 51, IMP1 and CRED are
                ' cleared whatever earlier methods computed, leaving 51B as the tax of the period.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_IXLEDOR.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unless 51C is captured, sets it to the PGR3 total times the worker's effective monthly tax
    ''' rate, taken from taxing the daily wage times the days in the month of FechaInicial. Example:
    ''' a wage of 200 in a 31-day month gives 6200; if its tax is 620 the rate is 0.1, and a PGR3 of
    ''' 1000 gives 100.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        'ISPT 86
        Dim fDiasMes As Integer
        Dim fIngresoDiario As Double
        '---------------------------------------------------
        Dim fISPTFactor As Double = 0
        Dim fISPT As Double

        Dim objImpuestos As New CLS_IMPUESTOS
        Try
            Dim objConcepto As CLS_CONCEPTO


            With mCONCEPTOS
                objConcepto = .Item("51C")
                ' A captured 51C takes the first nonzero of Cap1, Cap2, Cap3, or zero if all three
                ' are zero.
                If objConcepto.Capturado Then
                    If objConcepto.Cap1 <> 0 Then
                        objConcepto.Total = objConcepto.Cap1
                    ElseIf objConcepto.Cap2 <> 0 Then
                        objConcepto.Total = objConcepto.Cap2
                    ElseIf objConcepto.Cap3 <> 0 Then
                        objConcepto.Total = objConcepto.Cap3
                    Else
                        objConcepto.Total = 0
                    End If
                Else
                    fDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    fIngresoDiario = mTRABAJADOR.SueldoDiario * fDiasMes
                    'obtiene taza de ISPT medsual del ingreso diario
                    objImpuestos.CalculoReglamento113SinSubsEmp_(fIngresoDiario)
                    fISPTFactor = objImpuestos.ISPT / fIngresoDiario

                    fISPT = .Item("PGR3").Total * fISPTFactor


                    ' A negative result, which with a positive rate comes from a negative PGR3, is
                    ' moved to concept 800 as a positive amount and 51C is set to zero.
                    If fISPT < 0 Then
                        .Item("800").Total = fISPT * -1
                        objConcepto.Total = 0
                    Else
                        objConcepto.Total = fISPT
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function


    '********************************************************************************************
    '*                                      SELTATEC 550                                        *
    '********************************************************************************************
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A negative captured Cap1 of 51D puts its magnitude in 890Z, a positive one goes to 590Z,
        ' and zero writes neither. 51D is then fully reset, Capturado included, so if
        ' d_51D_ISR_AJUSTE_ANUAL_ runs later in the same calculation it finds 51D not captured and
        ' its Total stays zero.
        Try
            With mCONCEPTOS
                If .Item("51D").Capturado Then
                    If .Item("51D").Cap1 <> 0 Then
                        If .Item("51D").Cap1 < 0 Then
                            .Item("890Z").Total = .Item("51D").Cap1 * -1
                        ElseIf .Item("51D").Cap1 > 0 Then
                            .Item("590Z").Total = .Item("51D").Cap1
                        End If
                    End If 'SOLO CRIATERIOS PARA AJUSTE ANUAL
                    .Item("51D").Cap1 = 0
                    .Item("51D").Cap2 = 0
                    .Item("51D").Cap3 = 0
                    .Item("51D").Total = 0
                    .Item("51D").Exento = 0
                    .Item("51D").Capturado = False
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

#Region "TOTALES"
    ''' <summary>
    ''' Any nonzero Cap1, Cap2 or Cap3 of 51B, in that order, overrides its Total without checking
    ''' Capturado; when all are zero the Total it already held is kept.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' A captured 51C uses only Cap1, ignoring Cap2 and Cap3. Otherwise each saved 51C balance is
    ''' drawn down by its installment: Total grows by the installment when the balance covers it, or
    ''' by the whole balance when it does not. Example: a balance of 500 with an installment of 200
    ''' adds 200 and leaves 300; a balance of 150 with an installment of 200 adds 150 and leaves 0.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim fTotal As Double
        Try
            Dim objSaldo As CLS_SALDOS
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                ' With no balance collection nothing is added and 51C keeps its current Total.
                If Not mSALDOS Is Nothing Then
                    For Each objSaldo In mSALDOS
                        If objSaldo.ClaveConcepto = "51C" Then
                            fTotal = objSaldo.Saldo - objSaldo.Descuento
                            With mCONCEPTOS.Item("51C")
                                ' Total is added to, not reset, so it builds on any value it
                                ' already held and sums over several matching balances, while the
                                ' concept's Saldo keeps only the remainder of the last match.
                                .Total += IIf(fTotal > 0, objSaldo.Descuento, objSaldo.Saldo)
                                mCONCEPTOS.Item("51C").Saldo = IIf(fTotal > 0, fTotal, 0)
                            End With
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
            With mCONCEPTOS
                ' The first nonzero Cap of 51E wins regardless of Capturado; otherwise the
                ' existing Total stays.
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

#Region "RETENCIONES POR CONSULTA EXTERNA"
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' A captured 51B takes Cap1 as is, otherwise its Total is left untouched; Exento
                ' and Gravado are always zeroed so the concept carries no exempt or taxable
                ' amount.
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
    ' INDEMINIZACION EN UNA SOLA EXIBICION
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' 51C, and below it 51D, 51E, 51H and 51I, follow the same pattern: Cap1 only when
                ' captured, and Exento and Gravado always zeroed.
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
    '
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    '
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' 51G is always 10% of 01A's Total; there is no capture override, so any captured
                ' value on 51G is replaced. Example: 01A of 10000 gives 1000.
                Dim fIsr As Double = .Item("01A").Total * 0.1
                .Item("51G").Total = fIsr
            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    ' Without capture, 51J is 16% of 01A with the sign flipped; 01A of 10000 gives
                    ' -1600.
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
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
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    ' Reads 51J's Total, so d_51J_IVA_CAUSADO_HONORARIOS_ must run first in the
                    ' same calculation, otherwise whatever value 51J held before is used. Two
                    ' thirds of 51J with the sign flipped: a 51J of -1600 gives 1066.67.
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
