' Calculates one employee's payroll concepts for a period: food vouchers, savings-fund refunds,
' capture-only adjustments, and the ISR withholding and its variants. Each method takes the
' employee, the period and a collection of concept entries keyed by code, and writes
' Total/Exento/Gravado into those entries instead of returning anything. A concept flagged
' Capturado takes its manual Cap1 (or Cap2/Cap3) value instead of the computed one. Several
' methods read entries that others write, so call order matters: 44A before 44Z, 45 before 53 and
' before the ISR methods, which read the PSGR sum that 45 adds to. Each method catches its own
' exceptions and shows them in a MessageBox, so a failure leaves entries partly updated and the
' caller keeps going.
Option Strict Off
Option Explicit On
Imports System
Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic

Partial Public Class CLS_DISENO
    Implements I_FORMULARIO

    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Concept 44A is all exempt income. Its total is added to the EX44 exempt accumulator.
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            ' A captured entry uses the first non-zero of Cap1, Cap2, Cap3, or 0 when all three
            ' are zero. Otherwise it uses the 54A balance from the balances collection.
            mCONCEPTO = mCONCEPTOS("44A")
            With mCONCEPTO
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
                    ' With no 54A balance the Total keeps whatever value it already held.
                    If mSALDOS("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                    End If
                End If
                'EX44
                mCONCEPTOS("EX44").Total += mCONCEPTO.Total
                ' EX44 was incremented with += just above, so running this method twice in one
                ' calculation counts 44A twice in EX44.
                mCONCEPTO.Exento = mCONCEPTO.Total
                mCONCEPTO.Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 44Z totals the savings-fund liquidation. It must run after 44, 44A and 28I have
    ''' their totals.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado Then
                    ' Unlike 44A, a captured entry whose three Cap values are all zero keeps its
                    ' previous Total rather than being reset to 0.
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' For example, 44 = 1000, 44A = 500 and 28I = 50 give 44Z = 1550.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28I").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Food vouchers (45): the amount is capped by a day-based limit and a monthly exempt limit.
    ''' The exempt part goes to 49 and EX49, and the taxable rest is added to PSGR for the ISR
    ''' methods.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mPeriodoSemanal As String
        Dim mSUELDOBASE As Double
        Dim mCP As Double
        Dim mDiasTrabajados As Double
        Dim mDiasTrabAcumulados As Double
        Dim mLimite1 As Double
        Dim mLimite2 As Double
        Dim mDiasCalculo As Double
        Dim mDiasIncapacidadParcial As Double
        Dim mDiasAusentismo As Double
        Dim mFactor As Double
        Dim mSinBaseCalculo As Double
        Dim mFechaFinal As Date
        Dim mFechaInicialKardexPago As Date
        Dim mFechaFinalKardexPago As Date

        Try
            mPERIODO = mPERIODO
            mTRABAJADOR = mTRABAJADOR
            mCONCEPTOS = mCONCEPTOS
            mANUALES = mANUALES
            mSALDOS = mSALDOS
            Dim mTotalIncapacidades, mDiasTotales, mTotalAusentismos As Double


            ' Incapacity days in this period. They count as worked days for the voucher
            ' calculation.
            mTotalIncapacidades = mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIAST").Total + mCONCEPTOS("DIASM").Total
            With mCONCEPTOS
                ' Worked days are DVIG+DVAC+SEPD+DPEND, minus DAUS and DIASO, plus incapacities.
                ' For example, 15 - 2 + 1 = 14.
                mDiasTrabajados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                mDiasTrabajados -= .Item("DAUS").Total + .Item("DIASO").Total
                mDiasTrabajados += mTotalIncapacidades
                ' mDiasCalculo starts as the number of days in the month where the period begins,
                ' e.g. 29 for a February in a leap year.
                mDiasCalculo = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            End With

            'mDiasTrabAcumulados_INICIO calculo de components ACUMULADOS PARA CALCULO DIFERENCIA
            Dim mFechaKardexInicio, mFechaKardexFinal As Date
            ' The dates are the first and last day of the month where the period begins.
            mFechaKardexInicio = New Date(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month, 1)
            ' The kardex window is the first through the last day of that month. It is used below
            ' to test the employee's last movement date.
            mFechaKardexFinal = New Date(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month, CInt(mDiasCalculo))
            ' A hire date inside the period replaces both day counts with the inclusive days from
            ' hire to period end. For example, hired on the 10th with the period ending on the
            ' 15th gives 6.
            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                mDiasTrabajados = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                mDiasCalculo = mDiasTrabajados
            End If

            With mANUALES
                ' The same worked-days formula, applied to the monthly accumulations of earlier
                ' periods in the month, gives the days already paid.
                mTotalIncapacidades = .Item("DINCAP").AcumuladoMensual + .Item("DIAST").AcumuladoMensual + .Item("DIASM").AcumuladoMensual
                mDiasTrabAcumulados = .Item("DVIG").AcumuladoMensual + .Item("DVAC").AcumuladoMensual + .Item("SEPD").AcumuladoMensual + .Item("DPEND").AcumuladoMensual
                mDiasTrabAcumulados -= .Item("DAUS").AcumuladoMensual + .Item("DIASO").AcumuladoMensual
                mDiasTrabAcumulados += mTotalIncapacidades
            End With
            mDiasTotales = mDiasTrabajados + mDiasTrabAcumulados


            ' The daily base is the UMA when the 45 entry's AplicaUma is "SI", otherwise the
            ' minimum wage. The exempt daily value is chosen separately by Exento_UMA.
            mSUELDOBASE = IIf(mCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim mValorExento As Double
            mValorExento = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            mSUELDOBASE = mSUELDOBASE * mDiasCalculo
            ' Multiplying and then dividing by mDiasCalculo leaves limit1 = daily base × total
            ' days. For example, 100 × 30 = 3000. Limit1 caps the computed voucher amount.
            mLimite1 = (mSUELDOBASE / mDiasCalculo) * mDiasTotales

            'con acumulado mensual de todos los periodos del mes
            mLimite2 = (mValorExento * 30) - (mANUALES("EX49").AcumuladoMensual)
            ' Limit2 is 30 exempt daily values minus the EX49 exempt amount already used this
            ' month, floored at 0. For example, 100 × 30 - 1200 = 1800. It is the room left for
            ' exempt vouchers.
            mLimite2 = IIf(mLimite2 <= 0, 0, mLimite2)

            With mCONCEPTOS
                ' Month absences (DAUS+DIASO, accumulated plus current) minus month incapacities,
                ' floored at 0 below. They reduce mDiasCalculo, which the "S" formula uses.
                mDiasAusentismo = mANUALES("DAUS").AcumuladoMensual + mANUALES("DIASO").AcumuladoMensual + mCONCEPTOS("DAUS").Total + mCONCEPTOS("DIASO").Total
                mDiasAusentismo = mDiasAusentismo - (mANUALES("DINCAP").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual + mANUALES("DIASM").AcumuladoMensual + mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIAST").Total + mCONCEPTOS("DIASM").Total)
            End With

            mDiasAusentismo = IIf(mDiasAusentismo <= 0, 0, mDiasAusentismo)
            mDiasCalculo -= mDiasAusentismo

            ' Only for period categories starting with "S". An alta or reingreso ("A"/"R") dated
            ' inside the month recounts days from that date to month end inclusive. For example,
            ' the 20th of a 31-day month gives 12.
            If Mid$(mPERIODO.Categoria, 1, 1) = "S" Then


                If (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") And (mTRABAJADOR.FechaUltimoMov >= mFechaKardexInicio And mTRABAJADOR.FechaUltimoMov <= mFechaKardexFinal) Then
                    mDiasTrabajados = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mFechaKardexFinal) + 1 'se le sumo 1 para que cuente el mismo dia
                    mDiasCalculo = mDiasTrabajados
                End If
            End If

            mCP = 0
            mSinBaseCalculo = mTRABAJADOR.SueldoDiario


            ' A captured 45 uses Cap1 as the amount, and its exempt part is the smaller of Cap1
            ' and limit2. Limit1 and the payroll-type-5 rule below do not apply to it.
            If mCONCEPTOS("45").Capturado Then
                mCP = mCONCEPTOS("45").Cap1
                If mCP > mLimite2 Then
                    mDiasIncapacidadParcial = mLimite2
                Else
                    mDiasIncapacidadParcial = mCP
                End If
            Else

                ' Not binds tighter than And, so this reads (TipoFactor is not "CAD") And
                ' CategoriaFactor = "C".
                If Not mTRABAJADOR.TipoFactor.Trim = "CAD" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    'importe en base a dias trabajados
                    mDiasAusentismo = mCONCEPTOS("21").Total + mCONCEPTOS("02R").Total
                    mFactor = gPARAMS02.ValesDespensaCp

                    ' The salary for the worked days plus the amounts of concepts 21 and 02R,
                    ' times the ValesDespensaCp factor. For example, (200 × 15 + 0) × 0.1 = 300.
                    ' mDiasAusentismo is reused here to hold those amounts, not days.
                    mCP = ((mTRABAJADOR.SueldoDiario * mDiasTrabajados) + mDiasAusentismo) * mFactor
                End If

                ' Category "S" is computed only at month end over the whole month. It uses
                ' mDiasCalculo and adds the month's accumulated 21/02R. When neither branch
                ' matches, mCP stays 0 and nothing is written.
                If mPERIODO.IsMesFin And Not mTRABAJADOR.TipoFactor.Trim = "CAD" And mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    mDiasAusentismo = mCONCEPTOS("21").Total + mCONCEPTOS("02R").Total + mANUALES("21").AcumuladoMensual + mANUALES("02R").AcumuladoMensual
                    mFactor = gPARAMS02.ValesDespensaSp
                    mCP = ((mTRABAJADOR.SueldoDiario * mDiasCalculo) + mDiasAusentismo) * mFactor
                End If

                ' Cap at limit1.
                If mCP > mLimite1 Then
                    mCP = mLimite1
                End If

                ' The amount that fits under limit2 is kept in mDiasIncapacidadParcial and becomes
                ' the exempt part.
                If mCP > mLimite2 Then
                    mDiasIncapacidadParcial = mLimite2
                Else
                    mDiasIncapacidadParcial = mCP
                End If

                ' Payroll type "5" gets no computed vouchers.
                If mTRABAJADOR.ClaveTipoNomina.Trim = "5" Then
                    mCP = 0
                    mDiasIncapacidadParcial = 0
                End If
            End If


            ' Entries are written only for a positive amount. For example, mCP = 2000 with limit2
            ' = 1800 gives 49 = EX49 = 1800 and adds 200 to PSGR.
            If mCP > 0 Then
                mCONCEPTOS("45").Total = mCP
                mCONCEPTOS("49").Total = mDiasIncapacidadParcial
                mCONCEPTOS("49").Exento = mDiasIncapacidadParcial
                mCONCEPTOS("EX49").Total = mDiasIncapacidadParcial

                ' PSGR is accumulated with +=, so repeated calls in one calculation add the
                ' taxable part again.
                mCONCEPTOS("PSGR").Total += mCONCEPTOS("45").Total - mCONCEPTOS("49").Total

            End If

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Subsidy for incapacity (46): a captured entry takes Cap1, and the whole total is taxable.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("46").Capturado Then
                    .Item("46").Total = .Item("46").Cap1
                End If
                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adjustment 890Z only overwrites Total when captured. Otherwise it keeps whatever was already
    ''' there.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deduction adjustment 590Z, with the same capture-only rule as 890Z.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Net salary adjustment 50: a captured entry takes Cap1, and the whole total is taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("50").Capturado Then
                    .Item("50").Total = .Item("50").Cap1
                End If
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Voucher deduction 53. It mirrors 45, so it must run after p_45_ValesDespensa.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    ' A captured 53 also overwrites 45's Total with Cap1. Anything that read 45
                    ' earlier in the calculation saw the old value.
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Monthly ISR withholding. It projects the month's taxable income, applies table 113 for the
    ''' tax and table 115 for the salary credit, and splits the net between 51 (withheld) and 51A
    ''' (credit in favour).
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Dim mDiasTrabajados As Double
        Dim mDiasInhabiles As Double
        Dim mDiasTrabAcumulados As Double
        Dim mLimiteInferior As Double
        Dim mCuotaFija As Double
        Dim mPorcentaje As Double
        Dim mExcedentes As Double
        Dim mBase As Double
        Dim mBase2 As Double

        Dim mCreditoAlSalario As Double
        Dim mTOTAL_DIAS_PAGO2, mTollProyectados, mBasePorResolver As Double

        Dim TablaImpuestos113, TablaImpuestos114, TablaImpuestos115 As CLS_TABLAS_IMPUESTOS
        Dim mImpuesto, mSubsidio As Double
        Dim mDiasProyectados As Double

        Dim mISR_ACUMULADO, mISR_OTRO_PATRON, mISR_ANTES_SUBSIDIO As Double
        Dim mTIENE_SUB_COMPENSATORIO As Boolean
        Dim mIMPUESTO_SIN_SUBSIDIO, mSUBSIDIO_GRAVADOS_SUB_COMP As Double
        Dim mBASE_EXENTOS_SUB_COMP, mSUBSIDIO_EXENTOS_SUB_COMP As Double

        Dim mDiasImportes As Double
        Dim mTOTAL_IMPUESTO_FIJO_CREDITO_SALARIO As Double


        Try
            mTRABAJADOR = mTRABAJADOR
            mPERIODO = mPERIODO
            mCONCEPTOS = mCONCEPTOS
            mANUALES = mANUALES
            ' DiasProyecta is the day count of the projected month used to scale period amounts up
            ' and back down.
            mDiasProyectados = gPARAMS02.DiasProyecta


            With mCONCEPTOS
                ' Unlike the voucher calculation, DIASC is included here and incapacity days are
                ' not added back.
                mDiasTrabajados = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                mDiasTrabajados = mDiasTrabajados - .Item("DAUS").Total
                mDiasTrabAcumulados = mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("DIASC").AcumuladoMensual
                mDiasTrabAcumulados = mDiasTrabAcumulados - mANUALES("DAUS").AcumuladoMensual
                mTOTAL_DIAS_PAGO2 = mDiasTrabajados + mDiasTrabAcumulados

                'recorro conceptos de percepcion a Base
                mBase = (mANUALES("PGR1").AcumuladoMensual + mCONCEPTOS("PGR1").Total) + (mANUALES("PSGR").AcumuladoMensual + mCONCEPTOS("PSGR").Total)

                ' Base = monthly accumulated plus current PGR1 and PSGR, the latter fed by p_45.
                ' With a base of 0 or less, everything, including a captured PGR1, falls to the
                ' zeroing branch below.
                If mBase > 0 Then
                    If mPERIODO.IsMesFin Then
                        mBase = (mANUALES("PGR1").AcumuladoMensual + mCONCEPTOS("PGR1").Total) + (mANUALES("PSGR").AcumuladoMensual + mCONCEPTOS("PSGR").Total)
                    Else
                        ' Outside month end the base is projected to a full month, e.g. 5000 / 15
                        ' × 30.4 = 10133.33. With Double division a zero day total gives Infinity
                        ' or NaN rather than an exception.
                        mBase = (mBase / mTOTAL_DIAS_PAGO2) * mDiasProyectados
                    End If

                    ' A captured PGR1 discards the accumulation and projection. The base becomes
                    ' Cap1 plus only the current PSGR.
                    If mCONCEPTOS("PGR1").Capturado Then
                        mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap1
                        mBase = mCONCEPTOS("PGR1").Total
                        mBase += mCONCEPTOS("PSGR").Total
                    End If
                    TablaImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBase)
                    TablaImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBase)
                    TablaImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBase)

                    ' Tax = (base - lower limit) × rate% + fixed fee. For example, base 10000,
                    ' limit 6000, rate 20 and fee 300 give 4000 × 0.2 + 300 = 1100.
                    mLimiteInferior = TablaImpuestos113.LimiteInferior
                    mCuotaFija = TablaImpuestos113.CuotaFija
                    mPorcentaje = (TablaImpuestos113.Excedente / 100)
                    mExcedentes = mBase - mLimiteInferior
                    mExcedentes *= mPorcentaje
                    mImpuesto = mExcedentes + mCuotaFija

                    ' At month end the tax already withheld this month (IMP1 accumulation) is
                    ' subtracted. Otherwise the projected monthly tax is scaled back to this
                    ' period's worked days, e.g. 1100 / 30.4 × 15.
                    If mPERIODO.IsMesFin Then
                        mImpuesto -= mANUALES("IMP1").AcumuladoMensual
                    Else
                        mImpuesto = (mImpuesto / mDiasProyectados) * mDiasTrabajados
                    End If

                    mCONCEPTOS("IMP1").Total = mImpuesto
                    If mCONCEPTOS("IMP1").Capturado Then
                        mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap1
                    End If

                    mCONCEPTOS("SUBS").Total = 0

                    ' The credit is table 115's fixed amount. At month end the month's accumulated
                    ' credit is subtracted and the rest is prorated by period days. Otherwise it
                    ' is prorated from the projected month.
                    mCreditoAlSalario = TablaImpuestos115.CuotaFija
                    If mPERIODO.IsMesFin Then
                        mCreditoAlSalario -= mANUALES("CRED").AcumuladoMensual

                        mCreditoAlSalario = (mCreditoAlSalario / mPERIODO.Dias) * mDiasTrabajados

                    Else
                        mCreditoAlSalario = (mCreditoAlSalario / mDiasProyectados) * mDiasTrabajados
                    End If

                    mCONCEPTOS("CRED").Total = mCreditoAlSalario
                    If mCONCEPTOS("CRED").Capturado Then
                        mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap1
                    End If
                Else
                    mCONCEPTOS("IMP1").Total = 0
                    mCONCEPTOS("SUBS").Total = 0
                    mCONCEPTOS("CRED").Total = 0
                End If

                ' A positive net goes to 51 with 51A cleared, and a negative net stays negative in
                ' 51A. When the net is exactly 0 neither entry is written and both keep their
                ' earlier values.
                mTollProyectados = mCONCEPTOS("IMP1").Total - mCONCEPTOS("CRED").Total
                If mTollProyectados > 0 Then
                    mCONCEPTOS("51").Total = mTollProyectados
                    mCONCEPTOS("51A").Total = 0
                ElseIf mTollProyectados < 0 Then
                    mCONCEPTOS("51").Total = 0
                    mCONCEPTOS("51A").Total = mTollProyectados
                End If


                ' At month end with positive perceptions, a negative IMP1 is handled by the
                ' employee's Aplica_Dev_ISR flag.
                If mPERIODO.IsMesFin And mCONCEPTOS("PERC").Total > 0 Then
                    Dim mSecuencias As Integer

                    mSecuencias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    mDiasImportes = 0
                    mDiasImportes = mDiasImportes + mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DVAC").Total
                    ' Days for the credit proration: current plus accumulated
                    ' DVIG+SEPD+DPEND+DVAC, minus DAUS and the absolute value of DINCAP, so a
                    ' negative DINCAP still reduces the count.
                    mDiasImportes = mDiasImportes - (mCONCEPTOS("DAUS").Total + IIf(mCONCEPTOS("DINCAP").Total < 0, mCONCEPTOS("DINCAP").Total * -1, mCONCEPTOS("DINCAP").Total))

                    mDiasImportes += mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual
                    mDiasImportes = mDiasImportes - (mANUALES("DAUS").AcumuladoMensual + IIf(mANUALES("DINCAP").AcumuladoMensual < 0, mANUALES("DINCAP").AcumuladoMensual * -1, mANUALES("DINCAP").AcumuladoMensual))

                    If mTRABAJADOR.Aplica_Dev_ISR And mCONCEPTOS("IMP1").Total < 0 Then
                        ' With refunds enabled, the negative tax becomes a positive refund in 800.
                        ' 51A becomes the credit prorated by month days, negated. For example,
                        ' CRED 300 / 30 × 15 = 150 gives 51A = -150.
                        mCONCEPTOS("800").Total = mCONCEPTOS("IMP1").Total * -1
                        mCONCEPTOS("51").Total = 0
                        mCONCEPTOS("51A").Total = (mCONCEPTOS("CRED").Total / mSecuencias * mDiasImportes) * -1
                        If mCONCEPTOS("PERC").Total <= 0 Then
                            mCONCEPTOS("IMP1").Total = 0
                            mCONCEPTOS("CRED").Total = 0
                            mCONCEPTOS("800").Total = 0
                        End If
                    ElseIf Not mTRABAJADOR.Aplica_Dev_ISR And mCONCEPTOS("IMP1").Total < 0 Then
                        ' Without refunds, a negative month-end tax clears IMP1, CRED, 51 and 51A.
                        mCONCEPTOS("IMP1").Total = 0
                        mCONCEPTOS("CRED").Total = 0
                        mCONCEPTOS("51").Total = 0
                        mCONCEPTOS("51A").Total = 0
                    End If
                End If


                ' Captured values win over all of the above. If both 51 and 51A are captured, the
                ' 51A block runs last, so 51 ends at 0 and 51A at its Cap1.
                If mCONCEPTOS("51").Capturado Then
                    mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1
                    mCONCEPTOS("51A").Total = 0
                End If

                If mCONCEPTOS("51A").Capturado Then
                    mCONCEPTOS("51").Total = 0
                    mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    'esta funcion la usaremos para los trabajadores dentro de la nomina de honorarios y
    'que necesiten kardex manual
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mBase As Double
        Dim mLimiteInferior As Double
        Dim mCuotaFija As Double
        Dim mPorcentaje As Double
        Dim mExcedentes As Double
        Dim mTollProyectados As Double


        Dim mCreditoAlSalario As Double

        Dim TablaImpuestos113, TablaImpuestos114, TablaImpuestos115 As CLS_TABLAS_IMPUESTOS
        Dim mImpuesto As Double
        Dim mSecuencias As Integer

        Try


            'acumulamos sueldos base identificando si hay multiples periodos en el mes
            mSecuencias = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
            ' Remaining periods in the month including this one. For example, 4 periods with the
            ' current one being the 2nd gives 3. A zero or negative count is forced to 1 so the
            ' divisions below stay valid.
            If mSecuencias <= 0 Then
                mSecuencias = 1
            End If

            If mCONCEPTOS("PGR1").Capturado Then
                mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap1
                mBase = mCONCEPTOS("PGR1").Total
            Else
                ' For example, the current PGR1 3000 × 3 plus 3000 already accumulated gives
                ' 12000. A captured PGR1 uses Cap1 alone with no accumulation. PSGR is added once
                ' and is not multiplied.
                mBase = (mCONCEPTOS("PGR1").Total * mSecuencias) + mANUALES("PGR1").AcumuladoMensual
            End If
            mBase += mCONCEPTOS("PSGR").Total

            ' The gate checks the current PGR1, not the base, so PSGR alone never produces tax.
            If mCONCEPTOS("PGR1").Total > 0 Then
                TablaImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBase)
                TablaImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBase)
                TablaImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBase)

                If mCONCEPTOS("IMP1").Capturado Then
                    mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap1
                Else
                    mLimiteInferior = TablaImpuestos113.LimiteInferior
                    mCuotaFija = TablaImpuestos113.CuotaFija
                    mPorcentaje = (TablaImpuestos113.Excedente / 100)
                    mExcedentes = mBase - mLimiteInferior
                    mExcedentes *= mPorcentaje
                    mImpuesto = mExcedentes + mCuotaFija
                    ' Monthly tax by table 113, minus what was already withheld this month. The
                    ' credit below is handled the same way with table 115.
                    mCONCEPTOS("IMP1").Total = mImpuesto - mANUALES("IMP1").AcumuladoMensual
                End If

                If mCONCEPTOS("CRED").Capturado Then
                    mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap1
                Else
                    mCreditoAlSalario = TablaImpuestos115.CuotaFija
                    mCONCEPTOS("CRED").Total = mCreditoAlSalario - mANUALES("CRED").AcumuladoMensual
                End If

                ' Both values, including captured Cap1 amounts, are divided by the remaining
                ' periods. For example, 900 left over 3 periods gives 300 now.
                mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Total / mSecuencias
                mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Total / mSecuencias
            Else
                mCONCEPTOS("IMP1").Total = 0
                mCONCEPTOS("CRED").Total = 0
                mCONCEPTOS("SUBS").Total = 0
            End If

            ' Same split and capture precedence as d_51_ISPT_. A net of exactly 0 leaves 51 and
            ' 51A unchanged.
            mTollProyectados = mCONCEPTOS("IMP1").Total - mCONCEPTOS("CRED").Total
            If mTollProyectados > 0 Then
                mCONCEPTOS("51").Total = mTollProyectados
                mCONCEPTOS("51A").Total = 0
            ElseIf mTollProyectados < 0 Then
                mCONCEPTOS("51").Total = 0
                mCONCEPTOS("51A").Total = mTollProyectados
            End If

            If mCONCEPTOS("51").Capturado Then
                mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1
                mCONCEPTOS("51A").Total = 0
            End If

            If mCONCEPTOS("51A").Capturado Then
                mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1
                mCONCEPTOS("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    'esta funcion la usaremos para los trabajadores dentro de la nomina de honorarios
    'que necesite proyecta y usaremos subsidio MENSUAL
    'por ser irregular con el fin de evitar hacer ajustes
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal Operacion As String)


        Dim mBASE_ISR As Double
        Dim mLimiteInferior As Double
        Dim mCuotaFija As Double
        Dim mPorcentaje As Double
        Dim mExcedentes As Double
        Dim mTollProyectados As Double
        Dim IsTrabajadorEspecifica As Boolean

        Dim mDiasTrabajados, mDiasInhabiles, mDiasTrabAcumulados As Double
        Dim mCreditoAlSalario As Double
        Dim mTOTAL_DIAS_PAGO2, mBasePorResolver As Double

        Dim TablaImpuestos113, TablaImpuestos114, TablaImpuestos115 As CLS_TABLAS_IMPUESTOS
        Dim mImpuesto, mSubsidio As Double
        Dim mDiasProyectados As Double

        Dim mISR_ACUMULADO, mISR_OTRO_PATRON, mISR_ANTES_SUBSIDIO As Double
        Dim mTIENE_SUB_COMPENSATORIO As Boolean
        Dim mIMPUESTO_SIN_SUBSIDIO, mSUBSIDIO_GRAVADOS_SUB_COMP As Double
        Dim mBASE_EXENTOS_SUB_COMP, mSUBSIDIO_EXENTOS_SUB_COMP As Double

        Dim mTotalPercepciones, mTotalPercepcionesInciso As Double


        Try

            ' All the work is delegated to CalculaISRNominaIncisoCMixto, with Operacion passed
            ' through unchanged. Any exception it raises is reported here.
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try

    End Function

    'esta funcion la usaremos para los trabajadores dentro de la nomina de honorarios
    'que necesite proyecta y usaremos subsidio con la tabla mensual y NO SEGUN EL PROCEDIMIENTO DEL SAT
    'por ser irregular con el fin de evitar hacer ajustes DIRECTOS
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)



        Try

            ' Delegates entirely to CalculaISRNominaSegunTabla. This variant takes no
            ' accumulated-concepts collection.
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try

    End Function

    'esta funcion la usaremos para los trabajadores dentro de la nomina de honorarios
    'por ser irregular con el fin de evitar hacer ajustes
    Public Overridable Function d_51_ISPT_Honorarios_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Dim mBASE_IMPUESTO, mLimiteInferior, mCuotaFija, mPorcentaje, mExcedentes As Double

        Dim mDiasTrabajados, mDiasInhabiles, mDiasTrabAcumulados As Double
        Dim mCreditoAlSalario, mImpuesto, mSubsidio, mDiasProyectados As Double
        Dim TablaImpuestos113, TablaImpuestos114, TablaImpuestos115 As CLS_TABLAS_IMPUESTOS
        Dim mBruto_Percepciones, mISR_Proyectado, mSubsidioProyectado As Double

        Try
            mTRABAJADOR = mTRABAJADOR
            mPERIODO = mPERIODO
            mCONCEPTOS = mCONCEPTOS
            mANUALES = mANUALES
            mDiasProyectados = gPARAMS02.DiasProyecta

            With mCONCEPTOS
                mDiasTrabajados = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                mDiasTrabajados = mDiasTrabajados - .Item("DAUS").Total
            End With

            With mANUALES
                mDiasTrabAcumulados = .Item("DVIG").AcumuladoMensual + .Item("SEPD").AcumuladoMensual + .Item("DPEND").AcumuladoMensual + .Item("DVAC").AcumuladoMensual + .Item("DIASC").AcumuladoMensual
                mDiasTrabAcumulados = mDiasTrabAcumulados - .Item("DAUS").AcumuladoMensual
            End With

            ' The gate uses the computed PGR1, so a captured PGR1 takes effect only when that
            ' computed total is positive.
            mBASE_IMPUESTO = (mCONCEPTOS("PGR1").Total)
            If mBASE_IMPUESTO > 0 Then
                Dim gBASEISR As Double
                gBASEISR = mBASE_IMPUESTO
                If mCONCEPTOS("PGR1").Capturado Then
                    mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap1
                    gBASEISR = mCONCEPTOS("PGR1").Total
                End If
                Dim TablaISR113, TablaISR114, TablaISR115 As CLS_TABLAS_IMPUESTOS

                TablaISR113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(gBASEISR)
                TablaISR114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(gBASEISR)
                TablaISR115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(gBASEISR)


                mLimiteInferior = TablaISR113.LimiteInferior
                mCuotaFija = TablaISR113.CuotaFija
                mPorcentaje = (TablaISR113.Excedente / 100)
                mExcedentes = gBASEISR - mLimiteInferior
                mExcedentes *= mPorcentaje
                ' Same formula as the monthly method, e.g. (10000 - 6000) × 0.2 + 300 = 1100, but
                ' nothing withheld earlier in the month is subtracted.
                mImpuesto = mExcedentes + mCuotaFija
                mCONCEPTOS("IMP1").Total = mImpuesto
                If mCONCEPTOS("IMP1").Capturado Then
                    mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap1
                End If

                mCONCEPTOS("SUBS").Total = 0
                ' The credit is always 0 here unless CRED is captured.
                mCreditoAlSalario = 0
                mCONCEPTOS("CRED").Total = mCreditoAlSalario
                If mCONCEPTOS("CRED").Capturado Then
                    mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap1
                End If
            Else
                mCONCEPTOS("IMP1").Total = 0
                mCONCEPTOS("SUBS").Total = 0
                mCONCEPTOS("CRED").Total = 0
            End If

            Dim mTollProyectados As Double
            ' Same split and capture precedence as the other ISR methods. With CRED at 0, a
            ' positive tax always lands in 51.
            mTollProyectados = mCONCEPTOS("IMP1").Total - mCONCEPTOS("CRED").Total
            If mTollProyectados > 0 Then
                mCONCEPTOS("51").Total = mTollProyectados
                mCONCEPTOS("51A").Total = 0
            ElseIf mTollProyectados < 0 Then
                mCONCEPTOS("51").Total = 0
                mCONCEPTOS("51A").Total = mTollProyectados
            End If

            If mCONCEPTOS("51").Capturado Then
                mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1
                mCONCEPTOS("51A").Total = 0
            End If

            If mCONCEPTOS("51A").Capturado Then
                mCONCEPTOS("51").Total = 0
                mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Honorarios_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' ISR on indemnity 51C: a captured entry takes Cap1. The entry is not split, so Exento and
    ''' Gravado are always zeroed.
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

    ''' <summary>
    ''' Annual ISR adjustment 51D, with the same capture rule and zeroed Exento/Gravado as 51C.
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

End Class
