' Payroll concept formulas: each method takes a worker, a period and a collection of concepts
' keyed by code, and writes Total, Exento and Gravado back into that same collection. Some methods
' also read month-to-date figures through mANUALES(...).AcumuladoMensual. The earnings formulas
' add into PGR1 or PSGR, and the ISR methods d_51_ISPT_ and d_51_ISPT_Proyecta read those two
' concepts as their tax base, so the earnings must already have run for their amounts to be taxed.
' A captured value (Capturado, Cap1 to Cap3) replaces the calculated one wherever the code checks
' for it. Each method catches its own exceptions and shows them in a MessageBox, so anything
' written before the failure stays in the collection.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_INS
    Implements I_FORMULARIO

    ''' <summary>
    ''' Calculates grocery vouchers (concept 45) and splits them into exempt and taxable parts. The
    ''' exempt part goes to 49 and EX49, and the taxable remainder is added to PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mTra As CLS_TRABAJADORc
        Try
            Dim mPer As CLS_PERIODO = mPERIODO
            mTra = mTRABAJADOR
            Dim mCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mMan As CLS_COLLECTION_CONCEPTOS = mANUALES


            Dim mTotalDias As Double
            Dim mDiasMes As Double
            Dim mTotal As Double

            ' Payable days in this period: worked, vacation, SEPD and pending days, minus absences
            ' that are not offset by DIASO.
            mTotal = mCon("DVIG").Total + mCon("DVAC").Total + mCon("SEPD").Total + mCon("DPEND").Total
            mTotal = mTotal - (mCon("DAUS").Total - mCon("DIASO").Total)


            ' A worker who joined inside this period is paid from the joining date through the
            ' period end, counting both ends. For example, joining on the 10th with the period
            ' ending on the 15th gives 6 days.
            If mTra.FechaIngreso >= mPer.FechaInicial And mTra.FechaIngreso <= mPer.FechaFinal Then
                mTotal = DateDiff(DateInterval.Day, mTra.FechaIngreso, mPer.FechaFinal) + 1
            End If

            mTotalDias = mMan("DVIG").AcumuladoMensual + mMan("DVAC").AcumuladoMensual + mMan("SEPD").AcumuladoMensual + mMan("DPEND").AcumuladoMensual
            mTotalDias = mTotalDias - (mMan("DAUS").AcumuladoMensual - mMan("DIASO").AcumuladoMensual)

            mDiasMes = System.DateTime.DaysInMonth(Year(mPer.FechaInicial), Month(mPer.FechaInicial))

            ' Either the daily UMA or the minimum wage is the daily unit, chosen by each concept's
            ' own flags: AplicaUma for the taxable cap and Exento_UMA for the exempt cap.
            Dim mSMD As Double = IIf(mCON("45").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)

            Dim mSMD_EXENTO As Double = IIf(mCONCEPTOS("45").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)


            ' Taxable cap is 15 days plus pending days of the daily unit. For example, 100 × (15 +
            ' 0) = 1,500.
            Dim mVtaGrav As Double = mSMD * (15 + mCon("DPEND").Total)
            ' Exempt cap is 30 days of the unit minus the exempt amount already recorded in EX49
            ' this month, floored at 0. For example, 3,000 − 1,000 = 2,000.
            Dim mVtaExen As Double = mSMD_EXENTO * 30
            mVtaExen = mVtaExen - mMan("EX49").AcumuladoMensual

            mVtaExen = IIf(mVtaExen <= 0, 0, mVtaExen)

            Dim mImporteTotal As Double = 0
            Dim mExento As Double


            ' A captured amount is paid as entered, and only the exempt cap applies to it. A Cap1
            ' of zero evaluates False and yields 0.
            If mCon("45").Capturado Then
                If mCon("45").Cap1 Then
                    mImporteTotal = mCon("45").Cap1
                Else
                    mImporteTotal = 0
                End If

                If mImporteTotal > mVtaExen Then
                    mExento = mVtaExen
                Else
                    mExento = mImporteTotal
                End If
            Else
                Dim mPorcentaje As Double
                ' Otherwise the amount is daily salary × payable days × a percentage from
                ' parameters. Category "S" uses ValesDespensaSp. Every other category uses
                ' ValesDespensaCp, or 5% for factor types CEU and CJQ.
                If mTra.CategoriaFactor.Trim = "S" Then
                    mPorcentaje = MOD_GLOBAL.gPARAMS02.ValesDespensaSp
                    mImporteTotal = mTra.SueldoDiario * mTotal * mPorcentaje
                Else
                    mPorcentaje = MOD_GLOBAL.gPARAMS02.ValesDespensaCp
                    If mTra.TipoFactor.Trim = "CEU" Or mTra.TipoFactor.Trim = "CJQ" Then
                        mPorcentaje = 0.05
                    End If
                    mImporteTotal = mTra.SueldoDiario * mTotal * mPorcentaje
                End If


                ' Calculated amounts are capped at the taxable cap first, then the exempt share is
                ' the smaller of the amount and the exempt cap. For example, 2,500 becomes 1,500,
                ' and the exempt share is min(1,500, 2,000) = 1,500.
                If mImporteTotal > mVtaGrav Then
                    mImporteTotal = mVtaGrav
                End If
                If mImporteTotal > mVtaExen Then
                    mExento = mVtaExen
                Else
                    mExento = mImporteTotal
                End If

            End If

            ' Nothing is written when the amount is zero or negative, so 45, 49 and EX49 keep
            ' whatever totals they already held.
            If mImporteTotal > 0 Then
                mCon("45").Total = mImporteTotal
                mCon("45").Exento = mExento
                mCon("49").Total = mExento
                mCon("EX49").Total = mExento

                ' Only the taxable remainder is added onto PSGR's existing total, which d_51_ISPT_
                ' later includes in its base.
                mCon("PSGR").Total += mCon("45").Total - mCon("45").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTra.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calculates the voucher complement (45A), which is always fully taxable. Only certain
    ''' companies and categories produce an amount. Every other worker ends with 0 because the total
    ''' is cleared first.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTra As CLS_TRABAJADORc = mTRABAJADOR
            Dim mMan As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPer As CLS_PERIODO = mPERIODO


            mCon("45A").Total = 0
            mTra.LoadKardexBasico()
            Dim mDiasMes As Double = System.DateTime.DaysInMonth(Year(mPer.FechaInicial), Month(mPer.FechaInicial))
            Dim mTotalDias As Double

            ' Payable days here are worked, vacation, SEPD and pending days, minus absences, plus
            ' DIASO days.
            mTotalDias = mCon("DVIG").Total + mCon("DVAC").Total + mCon("SEPD").Total + mCon("DPEND").Total
            mTotalDias = mTotalDias - mCon("DAUS").Total
            mTotalDias = mTotalDias + mCon("DIASO").Total

            Dim mTotalDiasKardex As Double
            mTotalDiasKardex = mMan("DVIG").AcumuladoMensual + mMan("DVAC").AcumuladoMensual + mMan("SEPD").AcumuladoMensual + mMan("DPEND").AcumuladoMensual
            mTotalDiasKardex = mTotalDiasKardex - mMan("DAUS").AcumuladoMensual
            mTotalDiasKardex = mTotalDiasKardex + mMan("DIASO").AcumuladoMensual


            ' Cap for the calculated path: the daily UMA or the minimum wage (per AplicaUma)
            ' multiplied by payable days.
            Dim mUMA_Dias As Double = IIf(mCon("45A").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf) * mTotalDias

            If mCon("45A").Capturado Then

                ' For companies 001 through 005, with 005 limited to branches 005 and 012, the
                ' captured monthly amount is prorated by payable days. Category "C" divides by a
                ' 30-day month, and any other category divides by the calendar days of the
                ' period's month. For example, 600 for 15 days gives 300 for "C", and 290.32 in a
                ' 31-day month otherwise.
                If mTra.ClaveCompania.Trim = "001" Or mTra.ClaveCompania.Trim = "004" Then
                    If mTra.CategoriaFactor.Trim = "C" Then
                        mCon("45A").Total = (mCon("45A").Cap1 / 30) * mTotalDias
                    Else
                        mCon("45A").Total = (mCon("45A").Cap1 / mDiasMes) * mTotalDias
                    End If
                End If
                If mTra.ClaveCompania.Trim = "005" And mTra.ClaveSucursal.Trim = "005" Then
                    If mTra.CategoriaFactor.Trim = "C" Then
                        mCon("45A").Total = (mCon("45A").Cap1 / 30) * mTotalDias
                    Else
                        mCon("45A").Total = (mCon("45A").Cap1 / mDiasMes) * mTotalDias
                    End If
                End If
                If mTra.ClaveCompania.Trim = "005" And mTra.ClaveSucursal.Trim = "012" Then
                    If mTra.CategoriaFactor.Trim = "C" Then
                        mCon("45A").Total = (mCon("45A").Cap1 / 30) * mTotalDias
                    Else
                        mCon("45A").Total = (mCon("45A").Cap1 / mDiasMes) * mTotalDias
                    End If
                End If

                If mTra.ClaveCompania.Trim = "002" Or mTra.ClaveCompania.Trim = "003" Then
                    If mTra.CategoriaFactor.Trim = "C" Then
                        mCon("45A").Total = (mCon("45A").Cap1 / 30) * mTotalDias
                    Else
                        mCon("45A").Total = (mCon("45A").Cap1 / mDiasMes) * mTotalDias
                    End If
                End If


                ' Company 006 prorates captured amounts only for category "S", always over
                ' calendar days.
                If mTra.ClaveCompania.Trim = "006" AndAlso mTra.CategoriaFactor.Trim = "S" Then
                    Dim mImporte As Double = mCON("45A").Cap1 / mDiasMes * mTotalDias
                    mCon("45A").Total = mImporte
                End If

            Else
                ' Without a capture, only company 006 category "C" gets an amount: 10% of daily
                ' salary per payable day, capped at the UMA or minimum-wage cap. For example, 500
                ' × 0.1 × 15 = 750, limited to the cap.
                If mTra.ClaveCompania.Trim = "006" AndAlso mTra.CategoriaFactor.Trim = "C" Then
                    mUMA_Dias = IIf(mCon("45A").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf) * mTotalDias
                    Dim mSueldoProy As Double = mTra.SueldoDiario * 0.1 * mTotalDias
                    mCon("45A").Total = mSueldoProy
                    If mCon("45A").Total > mUMA_Dias Then
                        mCon("45A").Total = mUMA_Dias
                    End If
                End If
            End If

            ' Exempt is forced to 0, so the taxable part always equals the total.
            mCon("45A").Exento = 0
            mCon("45A").Gravado = mCon("45A").Total - mCon("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Disability subsidy (46), active only when the Subsidio_Incap parameter is nonzero. The first
    ''' nonzero capture chooses the formula: Cap1 pays days at 40% of daily salary, Cap2 pays days
    ''' at the full daily salary, and Cap3 is a fixed amount. For example, 400 × 0.4 × 3 = 480.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTra As CLS_TRABAJADORc = mTRABAJADOR

            If MOD_GLOBAL.gPARAMS02.Subsidio_Incap <> 0 Then

                If mCon("46").Cap1 Then
                    mCon("46").Total = mTra.SueldoDiario * 0.4 * mCon("46").Cap1
                ElseIf mCon("46").Cap2 Then
                    mCon("46").Total = mTra.SueldoDiario * mCon("46").Cap2
                ElseIf mCon("46").Cap3 Then
                    mCon("46").Total = mCon("46").Cap3
                End If
                ' A parameter value of 1 makes the subsidy fully taxable and 2 makes it fully
                ' exempt. Any other nonzero value leaves Exento and Gravado as they were.
                If MOD_GLOBAL.gPARAMS02.Subsidio_Incap = 1 Then
                    mCon("46").Exento = 0
                    mCon("46").Gravado = mCon("46").Total
                End If

                If MOD_GLOBAL.gPARAMS02.Subsidio_Incap = 2 Then
                    mCon("46").Exento = mCon("46").Total
                    mCon("46").Gravado = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net salary adjustment (50). The first nonzero capture among Cap1 to Cap3 becomes the total.
    ''' If none is set, the existing total is kept.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If mCon("50").Cap1 Then
                mCon("50").Total = mCon("50").Cap1
            ElseIf mCon("50").Cap2 Then
                mCon("50").Total = mCon("50").Cap2
            ElseIf mCon("50").Cap3 Then
                mCon("50").Total = mCon("50").Cap3
            End If

            ' The total is added to PGR1, so it enters the ISR base, and it is recorded as fully
            ' taxable.
            mCon("PGR1").Total += mCon("50").Total
            mCon("50").Exento = 0
            mCon("50").Gravado = mCon("50").Total - mCon("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' INFONAVIT refund (56B) follows the same pattern as concept 50. The first nonzero capture
    ''' becomes the total, which is added to PGR1 and recorded as fully taxable.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If mCon("56B").Cap1 Then
                mCon("56B").Total = mCon("56B").Cap1
            ElseIf mCon("56B").Cap2 Then
                mCon("56B").Total = mCon("56B").Cap2
            ElseIf mCon("56B").Cap3 Then
                mCon("56B").Total = mCon("56B").Cap3
            End If

            mCon("PGR1").Total += mCon("56B").Total
            mCon("56B").Exento = 0
            mCon("56B").Gravado = mCon("56B").Total - mCon("56B").Exento

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Manual earnings adjustment: a captured Cap1 becomes the total. Without a capture, the total
    ''' is left untouched.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCon("890Z").Capturado Then
                mCon("890Z").Total = mCon("890Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Manual deduction adjustment: a captured Cap1 becomes the total. Without a capture, the total
    ''' is left untouched.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCon("590Z").Capturado Then
                mCon("590Z").Total = mCon("590Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calculates 51B, the extra tax on concepts 08A, 31 and 31A when their Reglamento is 86. For
    ''' each one, it finds the marginal tax rate that the concept's monthly share adds on top of a
    ''' 30-day salary. That rate is then applied to the concept's full amount, and negative results
    ''' are floored at 0. A captured 51B replaces the whole calculation.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim miISPT As New CLS_IMPUESTOS
        Dim miISPT_Simulado As New CLS_IMPUESTOS
        Dim miISPT_Ajustado As New CLS_IMPUESTOS

        Try
            Dim mCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cDiasMes As Double
            Dim mSDOreal As Double
            Dim mBaseOriginal As Double
            Dim mDiasDelDespido As Double
            Dim mSueldoAjustado As Double
            Dim mPorcentajeImporte As Double
            Dim mSubTotal As Double
            Dim mTotalPendientes As Double
            Dim mTotal As Double


            cDiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' A 30-day monthly salary is the baseline. Its tax is computed once and subtracted
            ' from each simulated tax below.
            mSDOreal = mTRABAJADOR.SueldoDiario * 30
            mTotal = 0
            mTotalPendientes = 0

            miISPT.CalculoReglamento113SinSubsEmp_(mSDOreal)

            If mCon("51B").Capturado Then
                mCon("51B").Total = mCon("51B").Cap1
            Else
                If mCon("08A").Reglamento = 86 Then
                    ' The monthly share is the base / 365 × 30.4. For example, 36,500 gives 3,040.
                    ' If taxing salary + 3,040 costs 456 more than salary alone, the rate is 456 /
                    ' 3,040 = 0.15, and 36,500 × 0.15 = 5,475.
                    mBaseOriginal = mCon("08A").Total
                    mDiasDelDespido = mBaseOriginal / 365 * 30.4
                    mSueldoAjustado = mSDOreal + mDiasDelDespido
                    miISPT_Simulado.CalculoReglamento113SinSubsEmp_(mSueldoAjustado)
                    mSubTotal = miISPT_Simulado.ISPT - miISPT.ISPT
                    ' A zero base gives a zero share, and this check avoids dividing by it.
                    If mDiasDelDespido <> 0 Then
                        mPorcentajeImporte = mSubTotal / mDiasDelDespido
                        mTotal = mBaseOriginal * mPorcentajeImporte
                    Else
                        mTotal = 0
                    End If
                Else
                    mTotal = 0
                End If

                If mCon("31").Reglamento = 86 Then
                    ' For concept 31, the exempt part EX31 is removed from the base, and 16A's
                    ' total is also added to the simulated salary.
                    mBaseOriginal = mCon("31").Total - mCon("EX31").Total
                    mDiasDelDespido = mBaseOriginal / 365 * 30.4
                    mSueldoAjustado = mSDOreal + mDiasDelDespido + mCon("16A").Total
                    miISPT_Simulado.CalculoReglamento113SinSubsEmp_(mSueldoAjustado)
                    mSubTotal = miISPT_Simulado.ISPT - miISPT.ISPT
                    If mDiasDelDespido <> 0 Then
                        mPorcentajeImporte = mSubTotal / mDiasDelDespido
                        mTotalPendientes = mTotalPendientes + (mBaseOriginal * mPorcentajeImporte)
                    Else
                        mTotalPendientes = mTotalPendientes + 0
                    End If
                Else
                    mTotalPendientes = mTotalPendientes + 0
                End If


                If mCon("31A").Reglamento = 86 Then
                    mBaseOriginal = mCon("31A").Total
                    mDiasDelDespido = mBaseOriginal / 365 * 30.4
                    mSueldoAjustado = mSDOreal + mDiasDelDespido
                    miISPT_Simulado.CalculoReglamento113SinSubsEmp_(mSueldoAjustado)
                    mSubTotal = miISPT_Simulado.ISPT - miISPT.ISPT
                    If mDiasDelDespido <> 0 Then
                        mPorcentajeImporte = mSubTotal / mDiasDelDespido
                        mTotalPendientes = mTotalPendientes + (mBaseOriginal * mPorcentajeImporte)
                    Else
                        mTotalPendientes = mTotalPendientes + 0
                    End If
                Else
                    mTotalPendientes = mTotalPendientes + 0
                End If


                ' The 08A result and the sum for 31 and 31A together form 51B.
                mCon("51B").Total = mTotalPendientes + mTotal
                If mCon("51B").Total < 0 Then
                    mCon("51B").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the whole payroll ISR calculation to MOD_FUNCIONES.CalculaISRNominaSegunTabla.
    ''' Only errors are handled here.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Period ISR (51) or ISR in favour (51A). It builds a monthly base from PGR1 and PSGR, applies
    ''' the Art. 113 rate table and the 115 credit table, and fits the result to this period. At
    ''' month end it settles against what was already withheld; in other periods it prorates a
    ''' projected month.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mTra As CLS_TRABAJADORc
        Try
            mTra = mTRABAJADOR
            Dim mCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mMan As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' DiasProyecta is the number of days in a projected month, used both for the
            ' projection and for prorating back to the period.
            Dim mCtrlDiasMes As Double = MOD_GLOBAL.gPARAMS02.DiasProyecta

            Dim mLimiteInf As Double
            Dim mCuota As Double
            Dim mPorcExce As Double
            Dim mImpuesto As Double
            Dim mCredito As Double
            Dim mISR As Double
            Dim mDiasLab As Double
            Dim mTotalDias As Double

            ' Period days here add DIASC and do not add DIASO. xTotalDiasAcum applies the same
            ' formula to the month-to-date values.
            mTotalDias = mCon("DVIG").Total + mCon("SEPD").Total + mCon("DPEND").Total + mCon("DVAC").Total + mCon("DIASC").Total
            mTotalDias = mTotalDias - mCon("DAUS").Total
            Dim xTotalDiasAcum As Double

            xTotalDiasAcum = mMan("DVIG").AcumuladoMensual + mMan("SEPD").AcumuladoMensual + mMan("DPEND").AcumuladoMensual + mMan("DVAC").AcumuladoMensual + mMan("DIASC").AcumuladoMensual
            xTotalDiasAcum = xTotalDiasAcum - mMan("DAUS").AcumuladoMensual


            With mCon

                If (.Item("PGR1").Total + .Item("PSGR").Total) > 0 Then

                    ' At month end, the base is the real monthly income: accumulated plus current
                    ' PGR1 and PSGR, with no projection.
                    If mPeriodo.IsMesFin Then
                        mDiasLab = IIf(mTotalDias > 0, mMan("PGR1").AcumuladoMensual + mCon("PGR1").Total +
                                                    mMan("PSGR").AcumuladoMensual + mCon("PSGR").Total, 0)

                    Else
                        ' Other periods project to a full month: (accumulated + current) /
                        ' (accumulated + current days) * DiasProyecta. For example, 7,000 / 15 * 30.4 =
                        ' 14,186.67.
                        mDiasLab = IIf(mTotalDias > 0, (mMan("PGR1").AcumuladoMensual + mCon("PGR1").Total +
                                                    mMan("PSGR").AcumuladoMensual + mCon("PSGR").Total) / (xTotalDiasAcum + mTotalDias) * mCtrlDiasMes, 0)

                    End If

                    ' The first nonzero capture on PGR1 replaces both PGR1's total and the base
                    ' used for the tables.
                    If .Item("PGR1").Cap1 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        mDiasLab = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        mDiasLab = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        mDiasLab = .Item("PGR1").Total
                    End If

                    ' Tarifa vigente ISR por semana Art. 113 LISR
                    Dim mTablaISR_113 As CLS_TABLAS_IMPUESTOS
                    mTablaISR_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mDiasLab)

                    Dim mTablaISR As CLS_TABLAS_IMPUESTOS
                    mTablaISR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mDiasLab)

                    '' Cálculo Subsidio Empleados
                    Dim mTablaSubsEmp As CLS_TABLAS_IMPUESTOS
                    mTablaSubsEmp = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mDiasLab)

                    mLimiteInf = mTablaISR_113.LimiteInferior
                    mCuota = mTablaISR_113.CuotaFija
                    mPorcExce = mTablaISR_113.Excedente / 100
                    ' Monthly tax = (base − lower limit) × excess rate + fixed fee.
                    mImpuesto = ((mDiasLab - mLimiteInf) * mPorcExce) + mCuota
                    ' At month end, the tax already recorded this month is subtracted. Otherwise,
                    ' the monthly tax is prorated to this period's days, for example 1,200 / 30.4
                    ' × 15 = 592.11. A month-end result can be negative when more was withheld
                    ' than is due.
                    If mPeriodo.IsMesFin Then
                        mImpuesto = mImpuesto - mMan("IMP1").AcumuladoMensual
                    Else
                        mImpuesto = mImpuesto / mCtrlDiasMes * mTotalDias
                    End If


                    .Item("IMP1").Total = mImpuesto
                    If .Item("IMP1").Capturado Then .Item("IMP1").Total = .Item("IMP1").Cap1

                    .Item("SUBS").Total = 0

                    mCredito = mTablaSubsEmp.CuotaFija

                    ' At month end, the credit is the table credit minus the credit already
                    ' applied this month, then scaled by period days over mPer.Dias. Otherwise it
                    ' is prorated like the tax.
                    If mPeriodo.IsMesFin Then
                        mCredito = mCredito - mMan("CRED").AcumuladoMensual
                        mCredito = mCredito / mPer.Dias * mTotalDias
                    Else
                        mCredito = mCredito / mCtrlDiasMes * mTotalDias
                    End If


                    .Item("CRED").Total = mCredito
                    If .Item("CRED").Capturado Then .Item("CRED").Total = .Item("CRED").Cap1


                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    ' With no taxable income, tax, subsidy and credit are all zero.
                    .Item("CRED").Total = 0
                End If


                ' Positive net tax goes to 51. A negative net goes to 51A as a negative amount. A
                ' net of exactly 0 leaves both concepts as they were.
                mISR = .Item("IMP1").Total - .Item("CRED").Total

                If mISR > 0 Then
                    .Item("51").Total = mISR
                    .Item("51A").Total = 0
                ElseIf mISR < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mISR
                End If

                ' At month end with earnings, days worked for the whole month are counted.
                ' Disability days are subtracted by their absolute value.
                If mPeriodo.IsMesFin And mCon("PERC").Total > 0 Then

                    '' Solo en el ultimo periodo del mes
                    Dim mDiasDelMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim mDiasLaborados As Double = 0

                    mDiasLaborados += mCon("DVIG").Total + mCon("SEPD").Total + mCon("DPEND").Total + mCon("DVAC").Total
                    mDiasLaborados -= mCon("DAUS").Total + IIf(mCON("DINCAP").Total < 0, mCON("DINCAP").Total * -1, mCon("DINCAP").Total)

                    mDiasLaborados += mMan("DVIG").AcumuladoMensual + mMan("SEPD").AcumuladoMensual + mMan("DPEND").AcumuladoMensual + mMan("DVAC").AcumuladoMensual
                    mDiasLaborados -= mMan("DAUS").AcumuladoMensual + IIf(mMan("DINCAP").AcumuladoMensual < 0, mMan("DINCAP").AcumuladoMensual * -1, mMan("DINCAP").AcumuladoMensual)

                    ' When the worker has Aplica_Dev_ISR and the settled tax is negative, the
                    ' excess withheld is returned through 800 as a positive amount. 51A becomes
                    ' the negative credit prorated by days worked over calendar days.
                    If mTra.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then

                        .Item("800").Total = .Item("IMP1").Total * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = .Item("CRED").Total / mDiasDelMes * mDiasLaborados * -1


                        If .Item("PERC").Total <= 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("800").Total = 0
                        End If

                    ElseIf Not mTra.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If
                End If

                ' Captures take precedence last. If both 51 and 51A are captured, 51A runs second
                ' and wins.
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    .Item("51A").Total = .Item("51A").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTra.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' ISR projected over the rest of the month. The current period's PGR1 is assumed to repeat for
    ''' each remaining period. The outstanding monthly tax and credit, after subtracting what was
    ''' already recorded, are then split evenly over those periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mTra As CLS_TRABAJADORc
        Try
            mTra = mTRABAJADOR
            Dim mCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mMan As CLS_COLLECTION_CONCEPTOS = mANUALES


            Dim mLimiteInf As Double
            Dim mCuota As Double
            Dim mPorcExce As Double
            Dim mImpuesto As Double
            Dim mCredito As Double
            Dim mISR As Double
            ' Remaining periods include the current one. For example, with 4 periods in the month
            ' and this being the 3rd, 4 − 3 + 1 = 2. The value is never allowed below 1, which
            ' keeps the later division defined.
            Dim mPuntosNecesarios As Integer = mPer.SecuenciasMes - mPer.SecuenciaActual + 1
            Dim mDiasLab As Double
            Dim tablaISR As CLS_TABLAS_IMPUESTOS
            Dim mTablaSubsEmp As CLS_TABLAS_IMPUESTOS


            If mPuntosNecesarios <= 0 Then
                mPuntosNecesarios = 1
            End If

            If mCon("PGR1").Capturado Then
                mCon("PGR1").Total = mCon("PGR1").Cap1
                mDiasLab = mCon("PGR1").Total

            Else
                ' Projected monthly base = current PGR1 × remaining periods + accumulated PGR1.
                ' For example, 5,000 × 2 + 10,000 = 20,000. A captured PGR1 is used directly as
                ' the base instead. PSGR is not part of this base.
                mDiasLab = (mCon("PGR1").Total * mPuntosNecesarios) + mMan("PGR1").AcumuladoMensual
            End If


            ' Tarifa vigente ISR por semana Art. 113 LISR

            If mCon("PGR1").Total > 0 Then
                tablaISR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mDiasLab)
                CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mDiasLab)
                mTablaSubsEmp = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mDiasLab)

                If mCon("IMP1").Capturado Then
                    mCon("IMP1").Total = mCon("IMP1").Cap1
                Else
                    mLimiteInf = tablaISR.LimiteInferior
                    mCuota = tablaISR.CuotaFija
                    mPorcExce = tablaISR.Excedente / 100
                    ' Tax uses the same Art. 113 formula as d_51_ISPT_, minus the tax already
                    ' recorded this month.
                    mImpuesto = ((mDiasLab - mLimiteInf) * mPorcExce) + mCuota

                    mCon("IMP1").Total = mImpuesto - mMan("IMP1").AcumuladoMensual
                End If

                If mCon("CRED").Capturado Then
                    mCon("CRED").Total = mCon("CRED").Cap1
                Else
                    mCredito = mTablaSubsEmp.CuotaFija
                    mCon("CRED").Total = mCredito - mMan("CRED").AcumuladoMensual
                End If

                ' The division also applies to a captured IMP1 or CRED, so a captured value is
                ' treated as a monthly amount.
                mCon("IMP1").Total = mCon("IMP1").Total / mPuntosNecesarios
                mCon("CRED").Total = mCon("CRED").Total / mPuntosNecesarios
            Else
                mCon("IMP1").Total = 0
                mCon("CRED").Total = 0
                mCon("SUBS").Total = 0
            End If

            ' A positive net goes to 51 and a negative net to 51A. A net of exactly 0 leaves both
            ' concepts unchanged.
            mISR = mCon("IMP1").Total - mCon("CRED").Total

            If mISR > 0 Then
                mCon("51").Total = mISR
                mCon("51A").Total = 0
            ElseIf mISR < 0 Then
                mCon("51").Total = 0
                mCon("51A").Total = mISR
            End If

            ' For a captured 51 or 51A, the first nonzero of Cap1 to Cap3 is used and the other
            ' concept is cleared. The 51A check runs last and wins if both are captured.
            If mCon("51").Capturado Then
                If mCon("51").Cap1 Then
                    mCon("51").Total = mCon("51").Cap1
                ElseIf mCon("51").Cap2 Then
                    mCon("51").Total = mCon("51").Cap2
                ElseIf mCon("51").Cap3 Then
                    mCon("51").Total = mCon("51").Cap3
                End If

                mCon("51A").Total = 0
            End If

            If mCon("51A").Capturado Then
                If mCon("51A").Cap1 Then
                    mCon("51A").Total = mCon("51A").Cap1
                ElseIf mCon("51A").Cap2 Then
                    mCon("51A").Total = mCon("51A").Cap2
                ElseIf mCon("51A").Cap3 Then
                    mCon("51A").Total = mCon("51A").Cap3
                End If

                mCon("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTra.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
