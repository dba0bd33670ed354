' Computes payroll deduction concepts 51 through 55 for one worker and period by reading and
' writing the Total, Saldo and captured values of concepts in the shared collection passed in,
' keyed by concept code. Most methods follow one pattern: a total is computed, then replaced by
' the first nonzero of Cap1, Cap2, Cap3 when a value was captured. The methods feed each other
' through that collection: d_51_ISPT_SA_ writes IMP1, SUBS, SUBN, CRED, 51 and 51A,
' d_51x_REGLAMENTO_86_ can zero four of those, d_52_Imss writes 52, and d_55_PENSION_ALIMENTICIA_
' reads 51, 51A and 52, so call order decides which values win. Each method catches any exception
' and shows it in a message box, and totals written before the failure stay in the collection.
Option Explicit On
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.IMSS
Imports LORVAVEX.ESPIRIT.BD

Partial Public Class CLS_ELLAVO
    Implements I_FORMULARIO


#Region "I_FORMULARIO: ISPT anual"

    ''' <summary>
    ''' Turns the period's PGR1 amount into a monthly figure and looks up three tax tables with it.
    ''' Those rows give the IMP1 tax, the SUBS and SUBN split, the CRED credit, and the net result
    ''' in 51 when positive or in 51A when zero or negative. Each step scales the monthly amounts
    ''' back to the period by days.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim Me_51 As CLS_TRABAJADORc
        Try
            Me_51 = mTRABAJADOR
            Dim mCTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            Dim LimiteInferior As Double

            Dim cuotaFija, excedente As Double
            Dim limiteInferior1 As Double
            Dim cuotaFija1, excedente1 As Double
            Dim impuestoMarginal2 As Double
            Dim cuotaFija3, impuestoMarginal3 As Double

            Dim VMensual, totalISR As Double

            Dim FactorDiasTrabajados As Double = gPARAMS02.DiasProyecta
            Dim ImpuestoMarginal As Double

            FactorDiasTrabajados = 30.4166

            ' Days of the period are DNOM plus DPEND, and every monthly figure below is divided by
            ' 30.4166 and multiplied by this count to bring it back to the period.
            Dim Dias As Double = mCTS("DNOM").Total + mCTS("DPEND").Total
            ' Example: PGR1 total 7000 over 15 days gives 7000 / 15 * 30.4166 ≈ 14194.41 per
            ' month.
            VMensual = (mCTS("PGR1").Total / Dias) * FactorDiasTrabajados
            ' A nonzero captured PGR1 value replaces PGR1's own Total in the collection, not just
            ' a local, so every later formula reading PGR1 sees the captured amount. The checks
            ' run in the order Cap1, Cap2, Cap3.
            If mCTS("PGR1").Cap1 <> 0 Then
                mCTS("PGR1").Total = mCTS("PGR1").Cap1
                VMensual = (mCTS("PGR1").Total / Dias) * FactorDiasTrabajados
            ElseIf mCTS("PGR1").Cap2 <> 0 Then
                mCTS("PGR1").Total = mCTS("PGR1").Cap2
                VMensual = (mCTS("PGR1").Total / Dias) * FactorDiasTrabajados
            ElseIf mCTS("PGR1").Cap3 <> 0 Then
                mCTS("PGR1").Total = mCTS("PGR1").Cap3
                VMensual = (mCTS("PGR1").Total / Dias) * FactorDiasTrabajados
            End If

            Dim tabla113 As CLS_TABLAS_IMPUESTOS
            Dim tabla114 As CLS_TABLAS_IMPUESTOS
            Dim tabla115 As CLS_TABLAS_IMPUESTOS

            ' All three tables are chosen by the same monthly amount; 113 gives the tax, 114 the
            ' subsidy row and 115 the credit row.
            tabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(VMensual)
            tabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(VMensual)
            tabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(VMensual)

            LimiteInferior = tabla113.LimiteInferior
            cuotaFija = tabla113.CuotaFija
            ' Excedente is stored as a percentage, so 20 becomes 0.20.
            excedente = tabla113.Excedente / 100.0


            ' Example with a row of LimiteInferior 10000, CuotaFija 1000 and Excedente 20 on
            ' 14194.41: (4194.41 * 0.2) + 1000 = 1838.88 monthly, then 1838.88 / 30.4166 * 15 ≈
            ' 906.84 for the period.
            ImpuestoMarginal = (((VMensual - LimiteInferior) * excedente) + cuotaFija)
            mCTS("IMP1").Total = (ImpuestoMarginal / FactorDiasTrabajados) * Dias

            ' IMP1 is overridden only when it is flagged as captured; CRED and 51A below are
            ' overridden by any nonzero Cap value, whatever the flag says.
            If mCTS("IMP1").Capturado Then
                If mCTS("IMP1").Cap1 <> 0 Then
                    mCTS("IMP1").Total = mCTS("IMP1").Cap1
                ElseIf mCTS("IMP1").Cap2 <> 0 Then
                    mCTS("IMP1").Total = mCTS("IMP1").Cap2
                ElseIf mCTS("IMP1").Cap3 <> 0 Then
                    mCTS("IMP1").Total = mCTS("IMP1").Cap3
                End If
            End If

            limiteInferior1 = tabla114.LimiteInferior
            cuotaFija1 = tabla114.CuotaFija
            excedente1 = tabla114.Excedente / 100.0

            ' The subsidy uses both the table 113 rate and the table 114 rate on the amount above
            ' table 114's lower limit, plus its fixed fee, scaled by the FactorSubcidio parameter.
            impuestoMarginal2 = (((VMensual - limiteInferior1) * excedente * excedente1) + cuotaFija1) * MOD_GLOBAL.gPARAMS02.FactorSubcidio
            mCTS("SUBS").Total = (impuestoMarginal2 / FactorDiasTrabajados) * Dias

            ' SUBN takes the same gross subsidy minus the part kept in SUBS, so SUBS plus SUBN
            ' equal the unscaled subsidy for the period.
            mCTS("SUBN").Total = ((((VMensual - limiteInferior1) * excedente * excedente1) + cuotaFija1 - impuestoMarginal2) / FactorDiasTrabajados) * Dias

            cuotaFija3 = tabla115.CuotaFija
            ' The credit is the fixed fee of the table 115 row alone, with no part based on the
            ' rate.
            impuestoMarginal3 = cuotaFija3
            mCTS("CRED").Total = (impuestoMarginal3 / FactorDiasTrabajados) * Dias

            If mCTS("CRED").Cap1 <> 0 Then
                mCTS("CRED").Total = mCTS("CRED").Cap1
            ElseIf mCTS("CRED").Cap2 <> 0 Then
                mCTS("CRED").Total = mCTS("CRED").Cap2
            ElseIf mCTS("CRED").Cap3 <> 0 Then
                mCTS("CRED").Total = mCTS("CRED").Cap3
            End If

            ' Example: IMP1 906.84, SUBS 0 and CRED 1000 give -93.16, so 51 becomes 0 and 51A
            ' holds -93.16. Only one of the two concepts is nonzero before the overrides below.
            totalISR = mCTS("IMP1").Total - (mCTS("SUBS").Total + mCTS("CRED").Total)
            If totalISR > 0 Then
                mCTS("51").Total = totalISR
                mCTS("51A").Total = 0
            Else
                mCTS("51").Total = 0
                mCTS("51A").Total = totalISR
            End If

            If mCTS("51").Capturado Then
                If mCTS("51").Cap1 <> 0 Then
                    mCTS("51").Total = mCTS("51").Cap1
                ElseIf mCTS("51").Cap2 <> 0 Then
                    mCTS("51").Total = mCTS("51").Cap2
                ElseIf mCTS("51").Cap3 <> 0 Then
                    mCTS("51").Total = mCTS("51").Cap3
                End If
            End If

            If mCTS("51A").Cap1 <> 0 Then
                mCTS("51A").Total = mCTS("51A").Cap1
            ElseIf mCTS("51A").Cap2 <> 0 Then
                mCTS("51A").Total = mCTS("51A").Cap2
            ElseIf mCTS("51A").Cap3 <> 0 Then
                mCTS("51A").Total = mCTS("51A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & Me_51.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds concept 51B from concepts 30 and 21 when their Reglamento is 86. Tax is computed on a
    ''' 30-day salary, then again with the extra amount averaged over the year added on. The rise in
    ''' tax divided by that averaged extra gives an effective rate, and this rate is applied to the
    ''' whole extra amount.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCOL As CLS_COLLECTION_CONCEPTOS
        Dim ExtraProyectar, ExtraProyectarPromedio, ExtraProyecta, ISRAnualMe As Double
        Dim ISRAnualMeTrabajador, DiferenciaISRAnual, IMPInicialRMT As Double
        Dim PCTISRExtraProyectar, ExtraProyectarIVM, ImpInicrmnt, TotalISRExtraProyecIV As Double

        Dim DiasTrabajados As Integer

        Dim ImpuestosExtra As New CLS_IMPUESTOS
        Dim ImpuestosExtraP As New CLS_IMPUESTOS
        Dim ImpuestosExtraT As New CLS_IMPUESTOS
        Try
            mCOL = mCONCEPTOS

            DiasTrabajados = 30

            ' The baseline is always 30 days of SueldoDiario, whatever the period length.
            ISRAnualMeTrabajador = mTRABAJADOR.SueldoDiario * DiasTrabajados

            ImpuestosExtra.CalculoReglamento113SinSubsEmp_(ISRAnualMeTrabajador)

            If mCOL("30").Reglamento = 86 Then
                ' A captured 51B takes its Cap1 as-is. Otherwise a captured 51D supplies Cap1 only
                ' when its Cap3 is 1; any other Cap3 leaves IMPInicialRMT at its default of 0.
                If mCOL("51B").Capturado Then
                    IMPInicialRMT = mCOL("51B").Cap1
                ElseIf mCOL("51D").Capturado Then
                    If mCOL("51D").Cap3 = 1 Then
                        IMPInicialRMT = mCOL("51D").Cap1
                    End If
                Else
                    ' Only the part of concept 30 above its exempt part EX30 is taxed.
                    ExtraProyectar = mCOL("30").Total - mCOL("EX30").Total
                    ' Example: an extra of 3650 averages to 3650 / 365 * 30 = 300 a month.
                    ExtraProyectarPromedio = ExtraProyectar / 365 * DiasTrabajados

                    ISRAnualMe = ISRAnualMeTrabajador + ExtraProyectarPromedio
                    ImpuestosExtraP.CalculoReglamento113SinSubsEmp_(ISRAnualMe)

                    DiferenciaISRAnual = ImpuestosExtraP.ISPT - ImpuestosExtra.ISPT
                    If ExtraProyectarPromedio <> 0 Then
                        ' Continuing the example, if tax rises by 45 then the rate is 45 / 300 =
                        ' 0.15 and the tax on the extra is 3650 * 0.15 = 547.5. A zero average
                        ' skips the division and yields 0.
                        PCTISRExtraProyectar = DiferenciaISRAnual / ExtraProyectarPromedio
                        IMPInicialRMT = ExtraProyectar * PCTISRExtraProyectar
                    Else
                        IMPInicialRMT = 0
                    End If
                End If
            Else
                IMPInicialRMT = 0
            End If

            ' Concept 21 follows the same projection as concept 30 but has no captured 51B or 51D
            ' shortcut, and it reuses the same 30-day baseline tax.
            If mCOL("21").Reglamento = 86 Then
                ExtraProyecta = mCOL("21").Total - mCOL("EX21").Total
                ExtraProyectarIVM = ExtraProyecta / 365 * DiasTrabajados

                ImpInicrmnt = ISRAnualMeTrabajador + ExtraProyectarIVM
                ImpuestosExtraT.CalculoReglamento113SinSubsEmp_(ImpInicrmnt)

                DiferenciaISRAnual = ImpuestosExtraT.ISPT - ImpuestosExtra.ISPT

                If ExtraProyectarIVM <> 0 Then
                    PCTISRExtraProyectar = DiferenciaISRAnual / ExtraProyectarIVM
                    TotalISRExtraProyecIV = ExtraProyecta * PCTISRExtraProyectar
                Else
                    TotalISRExtraProyecIV = 0
                End If
            Else
                TotalISRExtraProyecIV = 0
            End If

            ' 51B is overwritten here with the sum of both projections, replacing any earlier
            ' total.
            mCOL("51B").Total = IMPInicialRMT + TotalISRExtraProyecIV

            ' In a period that is special but not special-2, the regular tax concepts are zeroed
            ' so only 51B carries tax. This holds only if d_51_ISPT_SA_ is not run afterwards,
            ' because it writes all four totals again.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                mCOL("51A").Total = 0
                mCOL("51").Total = 0
                mCOL("IMP1").Total = 0
                mCOL("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_ELLAVO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 51C, not 51, despite the variable name: a captured 51C takes its first
    ''' nonzero Cap value or 0, and otherwise PGR3 is taxed at the effective rate of one month's
    ''' salary.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(mTRABAJADOR As CLS_TRABAJADORc,
                                   mPERIODO As CLS_PERIODO,
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Dim DiasPeriodo As Integer
        Dim SueldoMensual As Double
        Dim ProyCapitalCte As Double = 0
        Dim ImpuestoxProyeccion As Double
        Dim imp_Capital As New CLS_IMPUESTOS
        Try
            Dim D51 As CLS_CONCEPTO = mCONCEPTOS("51C")
            If D51.Capturado Then
                If D51.Cap1 <> 0 Then
                    D51.Total = D51.Cap1
                ElseIf D51.Cap2 <> 0 Then
                    D51.Total = D51.Cap2
                ElseIf D51.Cap3 <> 0 Then
                    D51.Total = D51.Cap3
                Else
                    D51.Total = 0
                End If
            Else
                ' The month length comes from the period's start date, so February gives 28 or 29
                ' days and January 31.
                DiasPeriodo = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                SueldoMensual = mTRABAJADOR.SueldoDiario * DiasPeriodo
                imp_Capital.CalculoReglamento113_(SueldoMensual)
                ' Example: SueldoDiario 500 in a 28-day month gives 14000; if ISPT there is 2100
                ' the rate is 0.15, and a PGR3 of 10000 yields 1500.
                ProyCapitalCte = imp_Capital.ISPT / SueldoMensual
                ImpuestoxProyeccion = (mCONCEPTOS("PGR3").Total * ProyCapitalCte)
                D51.Total = ImpuestoxProyeccion
            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When 51D is captured, Cap3 of 0 takes Cap1 as the total and any other Cap3 sets it to 0.01.
    ''' d_51x_REGLAMENTO_86_ reads the same Cap3 to decide whether 51D's Cap1 feeds 51B. When 51D is
    ''' not captured its total is left as it was.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim D51 As CLS_CONCEPTO = mCONCEPTOS("51D")
            If D51.Capturado Then
                If D51.Cap3 = 0 Then
                    D51.Total = D51.Cap1
                Else
                    D51.Total = 0.01
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overrides 51B with its first nonzero Cap value whether or not it is flagged captured; with
    ''' all three at zero, the 51B computed elsewhere stays.
    ''' </summary>
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCC("51B").Cap1 <> 0 Then
                mCC("51B").Total = mCC("51B").Cap1
            ElseIf mCC("51B").Cap2 <> 0 Then
                mCC("51B").Total = mCC("51B").Cap2
            ElseIf mCC("51B").Cap3 <> 0 Then
                mCC("51B").Total = mCC("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills 51C either from a captured Cap1 (0 when Cap1 is zero) or by drawing down outstanding
    ''' 51C balances from the saldo collection. With no captured value and no saldo collection, the
    ''' total is left untouched.
    ''' </summary>
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            Dim mSaldo As CLS_SALDOS
            Dim mDifSaldo As Double
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            ElseIf mSALDOS IsNot Nothing Then
                ' Every saldo row with concept code 51C is processed, so several balances each add
                ' their installment to the total.
                For Each mSaldo In mSALDOS
                    If mSaldo.ClaveConcepto = "51C" Then
                        ' When the balance exceeds the scheduled discount, the discount is charged
                        ' and the rest carried; otherwise the whole remaining balance is charged.
                        ' Example: saldo 500 and descuento 200 add 200 and leave 300; saldo 150
                        ' and descuento 200 add 150 and leave 0.
                        mDifSaldo = mSaldo.Saldo - mSaldo.Descuento

                        ' This adds onto the existing 51C total rather than replacing it, so any
                        ' value already there, such as one from d_51xx_REGLAMENTO_79_, is kept and
                        ' increased.
                        mCONCEPTOS("51C").Total += IIf(mDifSaldo > 0, mSaldo.Descuento, mSaldo.Saldo)

                        ' Saldo is assigned, not added, so with several matching rows it ends up
                        ' holding the carry-over of the last one.
                        mCONCEPTOS("51C").Saldo = IIf(mDifSaldo > 0, mDifSaldo, 0)
                    End If
                Next
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overrides 51E with its first nonzero Cap value regardless of the captured flag; otherwise
    ''' the existing total stays.
    ''' </summary>
    Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCOL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOL("51E").Cap1 <> 0 Then
                mCOL("51E").Total = mCOL("51E").Cap1
            ElseIf mCOL("51E").Cap2 <> 0 Then
                mCOL("51E").Total = mCOL("51E").Cap2
            ElseIf mCOL("51E").Cap3 <> 0 Then
                mCOL("51E").Total = mCOL("51E").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

#End Region

#Region "I_FORMULARIO: IMSS"

    ''' <summary>
    ''' Computes the concept 52 contribution from the integrated daily salary, a rate row from the
    ''' dbPORCIMSS table and several day counts from the period's concepts. A captured value or a
    ''' salary below the exemption threshold short-circuits the calculation. Otherwise five parts
    ''' are summed, and 52A is set to zero.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                       ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim mIMSS As CLS_CONCEPTO
            Dim mCTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim msm As Double = gPARAMS02.SalarioMinimoDf
            Dim Pagados As Double

            Pagados = GetSalarioMinimo_(mTRA, mPER)

            Dim DiasPeriodo1 As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim DiasAus As Integer
            ' Monthly accumulated absence days from the annual collection, net of the three
            ' incapacity-type day counts.
            DiasAus = mANUAL("DAUS").AcumuladoMensual
            DiasAus = DiasAus - (mANUAL("DINCAP").AcumuladoMensual + mANUAL("DIASM").AcumuladoMensual + mANUAL("DIAST").AcumuladoMensual)

            Dim DiasAusTolerancia As Integer
            If DiasAusTolerancia >= 7 Then
                DiasAus = DiasAus - 7
            Else
                DiasAus = 0
            End If


            Dim DiasAusMensual As Integer
            DiasAusMensual = mCTS("DAUS").Total
            DiasAusMensual = DiasAusMensual - (mCTS("DINCAP").Total + mCTS("DIASM").Total + mCTS("DIAST").Total)

            Dim TotAusentimos As Integer = (DiasAus) + (DiasAusMensual)
            TotAusentimos = IIf(TotAusentimos < 0, 0, TotAusentimos)

            Dim DiasMensualesPagado As Integer
            ' Paid days for the month are the sum of DVIG, DVAC, DPEND, DIASC, SEPD and DPXP.
            DiasMensualesPagado = (mCTS("DVIG").Total) + (mCTS("DVAC").Total) + (mCTS("DPEND").Total) + (mCTS("DIASC").Total) + (mCTS("SEPD").Total) + (mCTS("DPXP").Total)

            Dim Pconfianza As Integer = 0
            ' An extra day is counted only when all five conditions hold: a 31-day month, a period
            ' category starting with Q, the month-end period, a worker type starting with C, and
            ' the PagoConfianza parameter set.
            If DiasPeriodo1 = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRA.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                Pconfianza = 1
            End If

            mIMSS = mCONCEPTOS("52")

            ' Three parts use paid plus absent days and two use paid days only, each minus the
            ' incapacity days. Example: 15 paid, 2 absent and 1 incapacity day give 16 days for
            ' the first three parts and 14 for the last two.
            Dim TotDiasDescontarEnfer As Integer = (DiasMensualesPagado) + (DiasAusMensual) - ((mCTS("DINCAP").Total) + (mCTS("DIASM").Total) + (mCTS("DIAST").Total))
            Dim TotDiasDescontMater As Integer = (DiasMensualesPagado) + (DiasAusMensual) - ((mCTS("DINCAP").Total) + (mCTS("DIASM").Total) + (mCTS("DIAST").Total))
            Dim TotDiasDescontGuarderia As Integer = (DiasMensualesPagado) + (DiasAusMensual) - ((mCTS("DINCAP").Total) + (mCTS("DIASM").Total) + (mCTS("DIAST").Total))
            Dim TotDiasDescontInvGeVej As Integer = DiasMensualesPagado - ((mCTS("DINCAP").Total) + (mCTS("DIASM").Total) + (mCTS("DIAST").Total))
            Dim TotDiasDescontGT As Integer = DiasMensualesPagado - ((mCTS("DINCAP").Total) + (mCTS("DIASM").Total) + (mCTS("DIAST").Total))

            If mIMSS.Capturado Then
                If mIMSS.Cap1 <> 0 Then
                    mIMSS.Total = mIMSS.Cap1
                    ' Besides becoming the 52 total, a captured Cap1 is also added onto the DNOM
                    ' total.
                    mCONCEPTOS("DNOM").Total += mIMSS.Cap1
                ElseIf mIMSS.Cap2 <> 0 Then
                    mIMSS.Total = mIMSS.Cap2
                ElseIf mIMSS.Cap3 <> 0 Then
                    mIMSS.Total = mIMSS.Cap3
                Else
                    mIMSS.Total = 0
                End If
            ElseIf mTRA.SueldoIntegrado < msm * 1.0452 Then
                mCTS("52").Total = 0
            Else
                Dim IntVacacional As Double = ((mCTS("DVAC").Total * mCTS("21").Total) + mCTS("30").Total) / 365.0
                Dim SaldoVariablesPorPagar As Double = (mCTS("10").Total + mCTS("19").Total + mCTS("18").Total + mCTS("17").Total + mCTS("45").Total) / DiasMensualesPagado
                Dim SueldoIntegradToday As Double = mTRA.SueldoIntegrado

                Dim DiasDescontarMaternidad As Integer

                Dim Rv_PrmE3Veces, Rv_PrmE2Veces, Rv_PrmE25, valorFixeTarifaE3Veces, valorFixeTarifaE2Veces As Double
                Dim Rs_CpcEf As Integer

                ' Takes the most recent rate row dated up to now. If no row matches, every rate
                ' and multiple stays 0, so each part below comes out as 0.
                Dim dr() As DataRow = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                Dim row As DataRow
                If dr.Length > 0 Then
                    row = dr(0)
                    Rv_PrmE3Veces = IIf(Not IsDBNull(row("cpt")), row("cpt"), 0)
                    Rv_PrmE2Veces = IIf(Not IsDBNull(row("pdt")), row("pdt"), 0)
                    Rv_PrmE25 = IIf(Not IsDBNull(row("crpt")), row("crpt"), 0)
                    valorFixeTarifaE3Veces = IIf(Not IsDBNull(row("ivt")), row("ivt"), 0)
                    valorFixeTarifaE2Veces = IIf(Not IsDBNull(row("cvt")), row("cvt"), 0)
                    Rs_CpcEf = IIf(Not IsDBNull(row("cvst")), row("cvst"), 0)
                    DiasDescontarMaternidad = IIf(Not IsDBNull(row("ivst")), row("ivst"), 0)
                End If

                Dim DiasEnfermedad As Integer = (mCTS("DVIG").Total) + (mCTS("DVAC").Total) + (mCTS("DPEND").Total) + (mCTS("DIASC").Total) + (mCTS("SEPD").Total) + (Pconfianza) + (mCTS("DPXP").Total)

                Dim DiasIncap, DiasDeAusencia As Integer
                DiasIncap = mCTS("DINCAP").Total + mCTS("DIASM").Total + mCTS("DIAST").Total
                If mPER.Categoria = "QUINCENAL" And DiasIncap >= 15 Then
                    DiasEnfermedad = DiasEnfermedad - Pconfianza
                End If

                DiasDeAusencia = (mCTS("DAUS").Total) - DiasIncap

                DiasEnfermedad = IIf(DiasEnfermedad <= 0, 0, DiasEnfermedad)
                DiasIncap = IIf(DiasIncap <= 0, 0, DiasIncap)
                DiasDeAusencia = IIf(DiasDeAusencia <= 0, 0, DiasDeAusencia)

                If DiasEnfermedad < (DiasIncap + DiasDeAusencia) Then
                    DiasIncap = 0
                End If


                Dim valorExceso, PrestDinero, PensInv, CesantInVeces, CesantEF As Double
                ' Only the part of the integrated salary above three times SalarioMinimoDf is
                ' charged. Example: salary 800 and minimum 200 leave 200, and at rate 0.4 over 16
                ' days that gives 200 * 0.004 * 16 = 12.8. A salary below the threshold gives a
                ' negative value, which is clamped to 0.
                valorExceso = (SueldoIntegradToday - (msm * 3)) * ((Rv_PrmE3Veces / 100)) * TotDiasDescontarEnfer
                If valorExceso < 0 Then valorExceso = 0

                PrestDinero = (SueldoIntegradToday * (Rv_PrmE2Veces / 100)) * TotDiasDescontMater
                PensInv = (SueldoIntegradToday * (Rv_PrmE25 / 100)) * TotDiasDescontGuarderia


                ' The row's ivst value acts as a multiple of SalarioMinimoDf that caps the base.
                ' Example: multiple 25 and minimum 200 cap the base at 5000, and salaries below
                ' that use the salary itself.
                If (mTRA.SueldoIntegrado >= (DiasDescontarMaternidad * msm)) Then
                    CesantInVeces = (msm * DiasDescontarMaternidad * (valorFixeTarifaE3Veces / 100)) * TotDiasDescontInvGeVej
                Else
                    CesantInVeces = (mTRA.SueldoIntegrado * (valorFixeTarifaE3Veces / 100)) * TotDiasDescontInvGeVej
                End If

                ' Same cap logic with the row's cvst multiple, applied to the fifth part.
                If (mTRA.SueldoIntegrado >= (Rs_CpcEf * msm)) Then
                    CesantEF = (msm * Rs_CpcEf * (valorFixeTarifaE2Veces / 100)) * TotDiasDescontGT
                Else
                    CesantEF = (mTRA.SueldoIntegrado * (valorFixeTarifaE2Veces / 100)) * TotDiasDescontGT
                End If

                If valorExceso < 0 Then valorExceso = 0

                ' 52 is the sum of the five parts, and 52A is reset to zero on this path only.
                mCTS("52").Total = (valorExceso + PrestDinero) + PensInv + CesantInVeces + CesantEF
                mCTS("52A").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function

#End Region


#Region "I_FORMULARIO: otras deducciones"

    ''' <summary>
    ''' A captured 53 takes Cap1 and also overwrites concept 45 with it, so later formulas reading
    ''' 45 see the captured amount. Otherwise 53 is the sum of 45 and 45A.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCC("53").Capturado Then
                mCC("53").Total = mCC("53").Cap1
                mCC("45").Total = mCC("53").Cap1
            Else
                mCC("53").Total = mCC("45").Total + mCC("45A").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured 53B is set, to Cap1 even if zero; otherwise its total is left as found.
    ''' </summary>
    Function d_53B_CUOTA_SINDICAL_B_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCC("53B").Capturado Then
                mCC("53B").Total = mCC("53B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_B_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured 53C is set, to Cap1 even if zero; otherwise its total is left as found.
    ''' </summary>
    Function d_53C_CUOTA_SINDICAL_C_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCC("53C").Capturado Then
                mCC("53C").Total = mCC("53C").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_53C_CUOTA_SINDICAL_C_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Keeps 54 and 54A equal. An uncaptured 54 mirrors concept 42, a captured 54 with nonzero Cap1
    ''' takes Cap1, and a captured 54 with zero Cap1 leaves both totals as they were.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCC("54").Capturado Then
                If mCC("54").Cap1 <> 0 Then
                    mCC("54").Total = mCC("54").Cap1
                    mCC("54A").Total = mCC("54").Cap1
                End If

            Else
                mCC("54").Total = mCC("42").Total
                mCC("54A").Total = mCC("42").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            ' The innermost With is the worker, so the leading-dot members LoadKardexBasico,
            ' ClaveCompania and Clave below all resolve on mTRABAJADOR.
            With mCONCEPTOS : With mPERIODO : With mTRABAJADOR
                    If mCONCEPTOS("55").Capturado Then
                        mCONCEPTOS("55").Total = mCONCEPTOS("55").Cap1
                    Else
                        ' The worker's kardex data is loaded before the calculation, and only on
                        ' the uncaptured path.
                        .LoadKardexBasico()
                        ' The pension is computed from PERC, 51, 51A, 52 and NOGR as they stand,
                        ' with six slots passed as zero. This method must therefore run after the
                        ' 51 and 52 formulas have set those totals.
                        mCONCEPTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(.ClaveCompania, .Clave, mPERIODO.TipoNomina, mPERIODO.Clave, mCONCEPTOS("PERC").Total, mCONCEPTOS("51").Total, mCONCEPTOS("51A").Total, mCONCEPTOS("52").Total, 0, 0, 0, 0, 0, 0, mCONCEPTOS("NOGR").Total)
                    End If
                End With
            End With : End With

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

#End Region


End Class
