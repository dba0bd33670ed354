' Computes the receipt concepts for one worker and one period. Captured income concepts 50 and 56B
' are added to the taxable total PGR1. Several alternative methods then turn PGR1 into IMP1 and
' CRED amounts and net them into 51 when the balance is positive or 51A when it is negative. Two
' methods set 51B from concepts whose Reglamento is 86. Every method reads and writes the same
' CLS_COLLECTION_CONCEPTOS receipt by concept key, so the income methods must run before any d_51
' method reads PGR1. In the month-aware variants, a second collection supplies the month's
' accumulated values. Captured values Cap1, Cap2 and Cap3 override computed totals. Errors are
' caught and shown in a message box, and the receipt keeps whatever was written up to that point.
Imports System.Data.SqlClient
Imports CLS
Imports CLST
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Partial Public Class CLS_RESIDENCIAL
    Implements I_FORMULARIO

#Region " CALCULOS TITULO : PROVISIONES"

    ''' <summary>
    ''' Sets concept 50 from its first non-zero capture and adds it to PGR1, so the tax methods that
    ''' run later see it in their taxable base. When all three captures are 0, the Total already
    ''' stored in 50 is kept and is still added to PGR1. The whole amount is taxable: Exento is
    ''' forced to 0, so Gravado equals Total. Each call adds to PGR1 again, so calling this method
    ''' twice counts 50 twice.
    ''' </summary>
    Public Overloads Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' Cap1 has priority over Cap2, and Cap2 over Cap3. For example, Cap1 = 0, Cap2 =
                ' 500 and Cap3 = 800 gives a Total of 500.
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                ' PGR1 is accumulated here, not reset, so it keeps whatever other income steps
                ' have already put into it.
                .Item("PGR1").Total += .Item("50").Total

                .Item("50").Exento = 0.0
                ' Because Exento was just set to 0, Gravado is the full Total, e.g. 500 taxable
                ' out of 500.
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento

            End With

        Catch ex As Exception
            ' Any failure, such as a concept key that is not in the collection, is only displayed.
            ' The method then returns normally, and later steps run on the partly updated receipt.
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same capture-then-accumulate rule as concept 50, here to concept 56B. Its chosen
    ''' Total is added to PGR1 and treated as fully taxable.
    ''' </summary>
    Public Overloads Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS
                ' The first non-zero capture wins. With all three captures at 0, the stored Total
                ' of 56B is left as it is.
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If

                ' Adds to PGR1 on every call, so 56B must be applied once per receipt calculation.
                .Item("PGR1").Total += .Item("56B").Total

                ' With no exempt part, Gravado ends up equal to Total.
                .Item("56B").Exento = 0.0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51B for concepts 31 and 31A when their Reglamento is 86. Each taxable amount is turned
    ''' into a monthly share (amount / 365 * 30.4) and added to a 30-day salary. The tax on that sum
    ''' is compared with the tax on the salary alone. The difference divided by the monthly share
    ''' gives a rate, and that rate is applied to the whole amount. The results for the two concepts
    ''' are added together into 51B.
    ''' </summary>
    Public Overloads Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTO_RECIBO As CLS_COLLECTION_CONCEPTOS

        Dim DiasDelMes As Double
        Dim qPagoDiario As Double
        Dim qGravado_30 As Double

        Dim mIMPUESTOS As New CLS_IMPUESTOS
        Dim mIMPUESTOS_A As New CLS_IMPUESTOS
        Dim mIMPUESTOS_B As New CLS_IMPUESTOS

        ' Number of salary days used to build the monthly base that is looked up in the tax table.
        Const FACT_PROYECCION As Double = 30

        Try

            mCONCEPTO_RECIBO = mCONCEPTOS

            Dim Dias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ' Monthly base without any extra amount, e.g. a SueldoDiario of 200 gives 6000.
            qPagoDiario = mTRABAJADOR.SueldoDiario * FACT_PROYECCION

            Dim qIMPORTEBASE As Double = 0.0

            ' mIMPUESTOS holds the tax on the plain salary. Both marginal comparisons below
            ' subtract its ISPT, so it must be computed before them.
            Call mIMPUESTOS.CalculoReglamento113SinSubsEmp_(qPagoDiario)


            '------------ " CON 31"

            With mCONCEPTO_RECIBO

                ' Only a concept under Reglamento 86 contributes. Otherwise it adds nothing to the
                ' base.
                If .Item("31").Reglamento = 86 Then

                    ' Only the taxable part of 31 is used, which is its Total minus the exempt
                    ' EX31. For example, 36500 - 0 = 36500, and 36500 / 365 * 30.4 = 3040 is added
                    ' to the monthly base.
                    qGravado_30 = .Item("31").Total - .Item("EX31").Total

                    DiasDelMes = (qGravado_30 / 365) * 30.4

                    qPagoDiario = mTRABAJADOR.SueldoDiario * FACT_PROYECCION + DiasDelMes

                    Call mIMPUESTOS_A.CalculoReglamento113SinSubsEmp_(qPagoDiario)

                    ' Marginal tax caused by adding the monthly share to the salary.
                    Dim qACUMULADO = mIMPUESTOS_A.ISPT - mIMPUESTOS.ISPT

                    ' Guards the division: a taxable amount of 0 gives a monthly share of 0 and
                    ' contributes nothing.
                    If DiasDelMes <> 0 Then
                        ' Effective rate on the extra income. For example, a marginal tax of 608
                        ' on 3040 is 0.2, so 36500 * 0.2 = 7300 is added toward 51B.
                        Dim qISR = qACUMULADO / DiasDelMes
                        qIMPORTEBASE += qGravado_30 * qISR
                    Else
                        qIMPORTEBASE += 0
                    End If


                Else
                    qIMPORTEBASE += 0
                End If


                ' 31A has no exempt counterpart here, so its full Total is taxed. mIMPUESTOS_A is
                ' reused, which is fine because the result for 31 has already been added to
                ' qIMPORTEBASE.
                If .Item("31A").Reglamento = 86 Then

                    qGravado_30 = .Item("31A").Total

                    DiasDelMes = (qGravado_30 / 365) * 30.4

                    qPagoDiario = mTRABAJADOR.SueldoDiario * FACT_PROYECCION + DiasDelMes

                    Call mIMPUESTOS_A.CalculoReglamento113SinSubsEmp_(qPagoDiario)

                    Dim qACUMULADO = mIMPUESTOS_A.ISPT - mIMPUESTOS.ISPT

                    If DiasDelMes <> 0 Then
                        Dim qISR = qACUMULADO / DiasDelMes
                        qIMPORTEBASE += qGravado_30 * qISR
                    Else
                        qIMPORTEBASE += 0
                    End If


                Else
                    qIMPORTEBASE += 0
                End If

                ' 51B is assigned, not accumulated. When neither concept is under Reglamento 86 it
                ' becomes 0.
                .Item("51B").Total = qIMPORTEBASE

            End With

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Taxes PGR1 directly with the tax and subsidy tables named by the period's Tabla_Ispt, with
    ''' no projection and no monthly accumulation. The tax goes to IMP1 and the subsidy to CRED.
    ''' Their difference becomes 51 when positive or 51A when negative. A captured 51 or 51A
    ''' replaces the computed value and zeroes the opposite concept. When both are flagged as
    ''' captured, 51A is processed last, so it wins and 51 ends at 0.
    ''' </summary>
    Public Overridable Overloads Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try

            oTRABAJADOR = mTRABAJADOR
            Dim mCONCEPTO_RECIBO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim qGRAVADO As Double = mCONCEPTO_RECIBO.Item("PGR1").Total
            Dim qImpuesto As Double
            Dim qSubsidio As Double

            qImpuesto = 0.0 : qSubsidio = 0.0

            ' Zero or negative taxable income leaves both the tax and the subsidy at 0, and the
            ' netting below then clears 51 and 51A.
            If qGRAVADO > 0 Then

                ' Both lookups receive the same trimmed table name and the same base, so IMP1 and
                ' CRED always come from the same table set.
                qImpuesto = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, qGRAVADO)
                qSubsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, qGRAVADO)

            End If

            ' IMP

            mCONCEPTO_RECIBO.Item("IMP1").Total = qImpuesto
            mCONCEPTO_RECIBO.Item("CRED").Total = qSubsidio

            ' Example: IMP1 150 and CRED 200 give -50, which is stored in 51A as a negative
            ' amount.
            Dim qRESULTADO As Double = mCONCEPTO_RECIBO.Item("IMP1").Total - mCONCEPTO_RECIBO.Item("CRED").Total

            ' A balance of exactly zero clears both 51 and 51A.
            If qRESULTADO > 0 Then
                mCONCEPTO_RECIBO.Item("51").Total = qRESULTADO
                mCONCEPTO_RECIBO.Item("51A").Total = 0
            ElseIf qRESULTADO < 0 Then
                mCONCEPTO_RECIBO.Item("51").Total = 0
                mCONCEPTO_RECIBO.Item("51A").Total = qRESULTADO
            Else
                mCONCEPTO_RECIBO.Item("51").Total = 0
                mCONCEPTO_RECIBO.Item("51A").Total = 0
            End If


            ' If 51 is flagged as captured but all three captures are 0, 51A is still cleared and
            ' the computed 51 is kept.
            If mCONCEPTO_RECIBO.Item("51").Capturado Then
                mCONCEPTO_RECIBO.Item("51A").Total = 0 ' elimino lo de enfrente
                If mCONCEPTO_RECIBO.Item("51").Cap1 <> 0 Then
                    mCONCEPTO_RECIBO.Item("51").Total = mCONCEPTO_RECIBO.Item("51").Cap1
                ElseIf mCONCEPTO_RECIBO.Item("51").Cap2 <> 0 Then
                    mCONCEPTO_RECIBO.Item("51").Total = mCONCEPTO_RECIBO.Item("51").Cap2
                ElseIf mCONCEPTO_RECIBO.Item("51").Cap3 <> 0 Then
                    mCONCEPTO_RECIBO.Item("51").Total = mCONCEPTO_RECIBO.Item("51").Cap3
                End If
            End If

            ' Runs after the 51 block, so a captured 51A overrides a captured 51.
            If mCONCEPTO_RECIBO.Item("51A").Capturado Then
                mCONCEPTO_RECIBO.Item("51").Total = 0 ' elimino lo de enfrente
                If mCONCEPTO_RECIBO.Item("51A").Cap1 <> 0 Then
                    mCONCEPTO_RECIBO.Item("51A").Total = mCONCEPTO_RECIBO.Item("51A").Cap1
                ElseIf mCONCEPTO_RECIBO.Item("51A").Cap2 <> 0 Then
                    mCONCEPTO_RECIBO.Item("51A").Total = mCONCEPTO_RECIBO.Item("51A").Cap2
                ElseIf mCONCEPTO_RECIBO.Item("51A").Cap3 <> 0 Then
                    mCONCEPTO_RECIBO.Item("51A").Total = mCONCEPTO_RECIBO.Item("51A").Cap3
                End If
            End If


        Catch ex As Exception
            ' oTRABAJADOR is the first assignment in the Try block, so the worker's Clave is
            ' available for the message.
            MessageBox.Show("d_51_ISPT_SegunTabla (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Month-aware tax calculation. It builds a monthly base, which is the actual month total at
    ''' month end or a projected average mid-month. Table 113 gives IMP1 and table 115 gives CRED.
    ''' At month end the amounts already accumulated in the month are subtracted. Mid-month the
    ''' monthly amounts are prorated to this receipt's days. The balance is then netted into 51 or
    ''' 51A. A negative IMP1 is moved to concept 800. A negative 51A at month end is scaled by days.
    ''' Captures are applied last.
    ''' </summary>
    Public Overridable Overloads Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try

            oTRABAJADOR = mTRABAJADOR
            Dim mCONCEPTO_RECIBO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIO As CLS_PERIODO = mPERIODO
            Dim mCONCEPTO_MES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim LimiteInferior As Double
            Dim CuotaFija As Double
            Dim porcExcedente As Double
            Dim Factor_Excedente As Double
            Dim qSueldoNominal As Double
            Dim Excedente As Double
            Dim qSubsidioNoAplicado As Double
            Dim qSaldoISPT As Double

            ' Days in a projected month, taken from the global parameters. It is the divisor for
            ' every mid-month proration in this method.
            Dim FactorProyeccion As Double = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.DiasProyecta

            Dim diasIMSS As Double
            Dim diasMensuales As Double

            ' diasIMSS counts DVIG, DPEND, DVAC, DIASC and SEPD from this receipt, while the
            ' month accumulation adds only DVIG, DPEND and DVAC. diasMes spreads the mid-month
            ' base and scales a month-end credit.
            diasIMSS = mCONCEPTO_RECIBO.Item("DVIG").Total + mCONCEPTO_RECIBO.Item("DPEND").Total + mCONCEPTO_RECIBO.Item("DVAC").Total + mCONCEPTO_RECIBO.Item("DIASC").Total + mCONCEPTO_RECIBO.Item("SEPD").Total
            diasMensuales = mCONCEPTO_MES.Item("DVIG").AcumuladoMensual + mCONCEPTO_MES.Item("DPEND").AcumuladoMensual + mCONCEPTO_MES.Item("DVAC").AcumuladoMensual

            ' Example: 15 receipt days plus 15 accumulated days give a diasMes of 30.
            Dim diasMes As Double = diasIMSS + diasMensuales

            ' Only positive taxable income is taxed. Otherwise IMP1, SUBS and CRED are all
            ' cleared.
            If mCONCEPTO_RECIBO.Item("PGR1").Total > 0.0 Then
                ' At month end the month's real taxable total (accumulated plus this receipt) is
                ' taxed without projection, but only if this receipt has IMSS days. With no days
                ' the base is 0.
                If mPERIO.IsMesFin Then
                    qSueldoNominal = IIf(diasIMSS > 0,
                          mCONCEPTO_MES.Item("PGR1").AcumuladoMensual + mCONCEPTO_RECIBO.Item("PGR1").Total,
                          0)
                Else
                    ' Mid-month, the accumulated and current income is spread over diasMes
                    ' and projected to FactorProyeccion days, e.g. 3000 over 15 days with a
                    ' factor of 30 gives 6000. IIf evaluates both arguments, so the division
                    ' runs even when diasIMSS is 0. With Double operands that gives Infinity
                    ' or NaN instead of an exception, and the 0 is returned.
                    qSueldoNominal = IIf(diasIMSS > 0,
                          (mCONCEPTO_MES.Item("PGR1").AcumuladoMensual + mCONCEPTO_RECIBO.Item("PGR1").Total) / diasMes * FactorProyeccion,
                          0)
                End If

                ' A captured PGR1 replaces both the receipt total and the tax base, with no
                ' projection. For example, Cap1 = 8000 makes the base 8000 even mid-month.
                If mCONCEPTO_RECIBO.Item("PGR1").Cap1 <> 0 Then
                    mCONCEPTO_RECIBO.Item("PGR1").Total = mCONCEPTO_RECIBO.Item("PGR1").Cap1
                    qSueldoNominal = mCONCEPTO_RECIBO.Item("PGR1").Total
                ElseIf mCONCEPTO_RECIBO.Item("PGR1").Cap2 <> 0 Then
                    mCONCEPTO_RECIBO.Item("PGR1").Total = mCONCEPTO_RECIBO.Item("PGR1").Cap2
                    qSueldoNominal = mCONCEPTO_RECIBO.Item("PGR1").Total
                ElseIf mCONCEPTO_RECIBO.Item("PGR1").Cap3 <> 0 Then
                    mCONCEPTO_RECIBO.Item("PGR1").Total = mCONCEPTO_RECIBO.Item("PGR1").Cap3
                    qSueldoNominal = mCONCEPTO_RECIBO.Item("PGR1").Total
                End If

                ' Each lookup returns the table row for the monthly base. The 113 row feeds IMP1
                ' and the 115 row feeds CRED.
                Dim oTABLA113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(qSueldoNominal)
                Dim oTABLA114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(qSueldoNominal)
                Dim oTABLA115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(qSueldoNominal)

                LimiteInferior = oTABLA113.LimiteInferior
                CuotaFija = oTABLA113.CuotaFija
                porcExcedente = oTABLA113.Excedente / 100
                ' Tax = CuotaFija + (base - LimiteInferior) * Excedente / 100. For example, a base
                ' of 6000, a limit of 5000, 10% and a fixed amount of 300 give 400.
                Factor_Excedente = (qSueldoNominal - LimiteInferior) * porcExcedente
                Excedente = Factor_Excedente + CuotaFija
                ' At month end the IMP1 already accumulated in the month is subtracted, e.g. 400 -
                ' 250 = 150 on this receipt. Mid-month the monthly tax is scaled to this receipt's
                ' days, e.g. 400 / 30 * 15 = 200.
                If mPERIO.IsMesFin Then
                    Excedente -= CDbl(mCONCEPTO_MES.Item("IMP1").AcumuladoMensual)
                Else
                    Excedente = Excedente / FactorProyeccion * diasIMSS
                End If
                mCONCEPTO_RECIBO.Item("IMP1").Total = Excedente

                ' IMP1 captures apply only when the Capturado flag is set. The first non-zero
                ' capture then wins.
                If mCONCEPTO_RECIBO.Item("IMP1").Capturado Then
                    If mCONCEPTO_RECIBO.Item("IMP1").Cap1 <> 0 Then
                        mCONCEPTO_RECIBO.Item("IMP1").Total = mCONCEPTO_RECIBO.Item("IMP1").Cap1
                    ElseIf mCONCEPTO_RECIBO.Item("IMP1").Cap2 <> 0 Then
                        mCONCEPTO_RECIBO.Item("IMP1").Total = mCONCEPTO_RECIBO.Item("IMP1").Cap2
                    ElseIf mCONCEPTO_RECIBO.Item("IMP1").Cap3 <> 0 Then
                        mCONCEPTO_RECIBO.Item("IMP1").Total = mCONCEPTO_RECIBO.Item("IMP1").Cap3
                    End If
                End If

                ' SUBS is always 0 in this method, so the balance depends only on IMP1 and CRED.
                mCONCEPTO_RECIBO.Item("SUBS").Total = 0
                ' CRED starts from the fixed amount in the table 115 row. It is reduced by the
                ' month's accumulated CRED at month end, or prorated by days mid-month, in the
                ' same way as IMP1.
                qSubsidioNoAplicado = oTABLA115.CuotaFija
                If mPERIO.IsMesFin Then
                    qSubsidioNoAplicado -= CDbl(mCONCEPTO_MES.Item("CRED").AcumuladoMensual)
                Else
                    qSubsidioNoAplicado = qSubsidioNoAplicado / FactorProyeccion * diasIMSS
                End If
                mCONCEPTO_RECIBO.Item("CRED").Total = qSubsidioNoAplicado

                ' Unlike IMP1, the CRED captures are applied without checking Capturado.
                If mCONCEPTO_RECIBO.Item("CRED").Cap1 <> 0 Then
                    mCONCEPTO_RECIBO.Item("CRED").Total = mCONCEPTO_RECIBO.Item("CRED").Cap1
                ElseIf mCONCEPTO_RECIBO.Item("CRED").Cap2 <> 0 Then
                    mCONCEPTO_RECIBO.Item("CRED").Total = mCONCEPTO_RECIBO.Item("CRED").Cap2
                ElseIf mCONCEPTO_RECIBO.Item("CRED").Cap3 <> 0 Then
                    mCONCEPTO_RECIBO.Item("CRED").Total = mCONCEPTO_RECIBO.Item("CRED").Cap3
                End If
            Else
                mCONCEPTO_RECIBO.Item("IMP1").Total = 0
                mCONCEPTO_RECIBO.Item("SUBS").Total = 0
                mCONCEPTO_RECIBO.Item("CRED").Total = 0

            End If
            ' Example: IMP1 200, SUBS 0 and CRED 250 give -50, which goes to 51A.
            qSaldoISPT = mCONCEPTO_RECIBO.Item("IMP1").Total - (mCONCEPTO_RECIBO.Item("SUBS").Total + mCONCEPTO_RECIBO.Item("CRED").Total)

            ' A zero balance clears both 51 and 51A.
            If qSaldoISPT > 0 Then
                mCONCEPTO_RECIBO.Item("51").Total = qSaldoISPT
                mCONCEPTO_RECIBO.Item("51A").Total = 0
            ElseIf qSaldoISPT < 0 Then
                mCONCEPTO_RECIBO.Item("51").Total = 0
                mCONCEPTO_RECIBO.Item("51A").Total = qSaldoISPT
            Else
                mCONCEPTO_RECIBO.Item("51").Total = 0
                mCONCEPTO_RECIBO.Item("51A").Total = 0
            End If
            ' checar si esta de quel rollo !!!
            If mCONCEPTO_RECIBO.Item("IMP1").Total < 0 Then
                mCONCEPTO_RECIBO.Item("800").Total = mCONCEPTO_RECIBO.Item("IMP1").Total * -1
                mCONCEPTO_RECIBO.Item("51").Total = 0
                mCONCEPTO_RECIBO.Item("51A").Total = 0
            End If

            ' Month end only: a negative 51A is scaled by diasMes / FactorProyeccion. For example,
            ' -300 with 15 days and a factor of 30 becomes -150.
            If mPERIO.IsMesFin And mCONCEPTO_RECIBO.Item("51A").Total < 0 Then
                mCONCEPTO_RECIBO.Item("51A").Total = (mCONCEPTO_RECIBO.Item("51A").Total / FactorProyeccion) * diasMes
            End If

            ' Captured 51 clears 51A. The 51A block runs after it, so a captured 51A wins when
            ' both are flagged.
            If mCONCEPTO_RECIBO.Item("51").Capturado Then
                mCONCEPTO_RECIBO.Item("51A").Total = 0 ' elimino lo de enfrente
                If mCONCEPTO_RECIBO.Item("51").Cap1 <> 0 Then
                    mCONCEPTO_RECIBO.Item("51").Total = mCONCEPTO_RECIBO.Item("51").Cap1
                ElseIf mCONCEPTO_RECIBO.Item("51").Cap2 <> 0 Then
                    mCONCEPTO_RECIBO.Item("51").Total = mCONCEPTO_RECIBO.Item("51").Cap2
                ElseIf mCONCEPTO_RECIBO.Item("51").Cap3 <> 0 Then
                    mCONCEPTO_RECIBO.Item("51").Total = mCONCEPTO_RECIBO.Item("51").Cap3
                End If

            End If

            If mCONCEPTO_RECIBO.Item("51A").Capturado Then
                mCONCEPTO_RECIBO.Item("51").Total = 0 ' elimino lo de enfrente
                If mCONCEPTO_RECIBO.Item("51A").Cap1 <> 0 Then
                    mCONCEPTO_RECIBO.Item("51A").Total = mCONCEPTO_RECIBO.Item("51A").Cap1
                ElseIf mCONCEPTO_RECIBO.Item("51A").Cap2 <> 0 Then
                    mCONCEPTO_RECIBO.Item("51A").Total = mCONCEPTO_RECIBO.Item("51A").Cap2
                ElseIf mCONCEPTO_RECIBO.Item("51A").Cap3 <> 0 Then
                    mCONCEPTO_RECIBO.Item("51A").Total = mCONCEPTO_RECIBO.Item("51A").Cap3
                End If

            End If

        Catch ex As Exception
            ' The message shows the worker's Clave. oTRABAJADOR is assigned at the start of the
            ' Try block.
            MessageBox.Show("d_51_ISR_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the month's income as this receipt's PGR1 times the receipts still due in the
    ''' month, plus the PGR1 already accumulated. The monthly tax from table 113 and the credit from
    ''' table 115 are reduced by what the month already holds. The remainder is spread evenly over
    ''' the remaining receipts and then netted into 51 or 51A.
    ''' </summary>
    Public Overridable Overloads Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc

        Try

            oTRABAJADOR = mTRABAJADOR
            Dim mCONCEPTO_RECIBO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIO As CLS_PERIODO = mPERIODO
            Dim mCONCEPTO_MES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim DiasFaltantes As Integer
            ' Receipts still due, counting this one. For example, SecuenciasMes 4 and
            ' SecuenciaActual 2 give 3. The floor of 1 keeps the later divisions from dividing by
            ' 0.
            DiasFaltantes = mPERIO.SecuenciasMes - mPERIO.SecuenciaActual + 1
            If DiasFaltantes <= 0 Then DiasFaltantes = 1

            Dim LimiteInferior As Double
            Dim CuotaFija As Double
            Dim porcExcedente As Double
            Dim Factor_Excedente As Double
            Dim SueldoNominal As Double
            Dim Excedente As Double
            Dim CreditoNoAplicado As Double
            Dim qSaldoISPT As Double
            Dim oTablaSubsidio As CLS_TABLAS_IMPUESTOS
            Dim oTABLA114 As CLS_TABLAS_IMPUESTOS


            ' A captured PGR1 takes Cap1 even when Cap1 is 0, and it is used as the monthly base
            ' without projection.
            If mCONCEPTO_RECIBO.Item("PGR1").Capturado Then
                mCONCEPTO_RECIBO.Item("PGR1").Total = mCONCEPTO_RECIBO.Item("PGR1").Cap1
                SueldoNominal = mCONCEPTO_RECIBO.Item("PGR1").Total
            Else
                ' Example: 2000 per receipt, 3 receipts left and 2000 already accumulated give a
                ' base of 8000.
                SueldoNominal = mCONCEPTO_RECIBO.Item("PGR1").Total * DiasFaltantes + mCONCEPTO_MES.Item("PGR1").AcumuladoMensual
            End If

            ' A captured PGR1 of 0 also lands in the Else branch, which clears IMP1, CRED and
            ' SUBS.
            If mCONCEPTO_RECIBO.Item("PGR1").Total > 0.0 Then

                ' The row read here comes from table 113 and supplies the tax calculation below.
                oTablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(SueldoNominal)

                oTABLA114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(SueldoNominal)
                Dim oTABLA115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(SueldoNominal)

                ' A captured IMP1 takes Cap1 as the month's remainder, and that value is still
                ' divided by DiasFaltantes below.
                If mCONCEPTO_RECIBO.Item("IMP1").Capturado Then
                    mCONCEPTO_RECIBO.Item("IMP1").Total = mCONCEPTO_RECIBO.Item("IMP1").Cap1
                Else
                    LimiteInferior = oTablaSubsidio.LimiteInferior
                    CuotaFija = oTablaSubsidio.CuotaFija
                    porcExcedente = oTablaSubsidio.Excedente / 100
                    Factor_Excedente = (SueldoNominal - LimiteInferior) * porcExcedente
                    Excedente = Factor_Excedente + CuotaFija

                    ' Monthly tax minus the IMP1 already accumulated leaves the amount still to be
                    ' withheld this month.
                    mCONCEPTO_RECIBO.Item("IMP1").Total = Excedente - mCONCEPTO_MES.Item("IMP1").AcumuladoMensual
                End If

                If mCONCEPTO_RECIBO.Item("CRED").Capturado Then
                    mCONCEPTO_RECIBO.Item("CRED").Total = mCONCEPTO_RECIBO.Item("CRED").Cap1
                Else
                    ' The credit is the fixed amount in the table 115 row minus the CRED already
                    ' accumulated in the month.
                    CreditoNoAplicado = oTABLA115.CuotaFija
                    mCONCEPTO_RECIBO.Item("CRED").Total = CreditoNoAplicado - mCONCEPTO_MES.Item("CRED").AcumuladoMensual
                End If

                ' Spreads the remaining tax and credit evenly. For example, 450 left over 3
                ' receipts gives 150 on this receipt. Captured values are divided as well.
                mCONCEPTO_RECIBO.Item("IMP1").Total /= DiasFaltantes
                mCONCEPTO_RECIBO.Item("CRED").Total /= DiasFaltantes
            Else
                mCONCEPTO_RECIBO.Item("IMP1").Total = 0
                mCONCEPTO_RECIBO.Item("CRED").Total = 0
                mCONCEPTO_RECIBO.Item("SUBS").Total = 0
            End If
            ' SUBS is not part of this balance.
            qSaldoISPT = mCONCEPTO_RECIBO.Item("IMP1").Total - mCONCEPTO_RECIBO.Item("CRED").Total

            ' With no Else branch, a balance of exactly 0 leaves 51 and 51A as they were before
            ' the call.
            If qSaldoISPT > 0 Then
                mCONCEPTO_RECIBO.Item("51").Total = qSaldoISPT
                mCONCEPTO_RECIBO.Item("51A").Total = 0
            ElseIf qSaldoISPT < 0 Then
                mCONCEPTO_RECIBO.Item("51").Total = 0
                mCONCEPTO_RECIBO.Item("51A").Total = qSaldoISPT
            End If

            ' A captured 51 takes its first non-zero capture and then clears 51A. The 51A block
            ' comes next, so it wins when both are flagged.
            If mCONCEPTO_RECIBO.Item("51").Capturado Then
                If mCONCEPTO_RECIBO.Item("51").Cap1 <> 0 Then
                    mCONCEPTO_RECIBO.Item("51").Total = mCONCEPTO_RECIBO.Item("51").Cap1
                ElseIf mCONCEPTO_RECIBO.Item("51").Cap2 <> 0 Then
                    mCONCEPTO_RECIBO.Item("51").Total = mCONCEPTO_RECIBO.Item("51").Cap2
                ElseIf mCONCEPTO_RECIBO.Item("51").Cap3 <> 0 Then
                    mCONCEPTO_RECIBO.Item("51").Total = mCONCEPTO_RECIBO.Item("51").Cap3
                End If
                mCONCEPTO_RECIBO.Item("51A").Total = 0
            End If

            If mCONCEPTO_RECIBO.Item("51A").Capturado Then
                If mCONCEPTO_RECIBO.Item("51A").Cap1 <> 0 Then
                    mCONCEPTO_RECIBO.Item("51A").Total = mCONCEPTO_RECIBO.Item("51A").Cap1
                ElseIf mCONCEPTO_RECIBO.Item("51A").Cap2 <> 0 Then
                    mCONCEPTO_RECIBO.Item("51A").Total = mCONCEPTO_RECIBO.Item("51A").Cap2
                ElseIf mCONCEPTO_RECIBO.Item("51A").Cap3 <> 0 Then
                    mCONCEPTO_RECIBO.Item("51A").Total = mCONCEPTO_RECIBO.Item("51A").Cap3
                End If
                mCONCEPTO_RECIBO.Item("51").Total = 0
            End If

        Catch ex As Exception
            ' Shows the worker's Clave with the error. The receipt keeps whatever was written
            ' before the failure.
            MessageBox.Show("d_51_ISPT_Proyecta (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Variant for SEMANAL and QUINCENAL periods. It projects the month's income from the month's
    ''' accumulations, this receipt and the daily salary for the days after this receipt. Mid-month,
    ''' the monthly tax and credit are prorated by this receipt's days over the days left. At month
    ''' end the month's accumulated amounts are subtracted instead. For any other Categoria, a
    ''' computed IMP1 or CRED keeps its previous value. The balance is netted, adjusted and
    ''' overridden by captures.
    ''' </summary>
    Public Overridable Overloads Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc

        Try

            oTRABAJADOR = mTRABAJADOR
            Dim mCONCEPTO_RECIBO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIO As CLS_PERIODO = mPERIODO
            Dim mCONCEPTO_MES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim DiasFaltantes As Double
            ' Receipts still due, counting this one, with a minimum of 1. Declared as Double
            ' because it is multiplied into day counts.
            DiasFaltantes = mPERIO.SecuenciasMes - mPERIO.SecuenciaActual + 1
            If DiasFaltantes <= 0 Then DiasFaltantes = 1

            Dim LimiteInferior As Double
            Dim CuotaFija As Double
            Dim porcExcedente As Double
            Dim Factor_Excedente As Double
            Dim SueldoNominal As Double
            Dim Excedente As Double
            Dim CreditoNoAplicado As Double
            Dim qSaldoISPT As Double
            Dim oTablaSubsidio As CLS_TABLAS_IMPUESTOS
            Dim oTABLA114 As CLS_TABLAS_IMPUESTOS


            Dim JR_DiasAtrasQueQuin As Double = 0.0
            Dim JR_DiasCotQueFal As Double = 0.0
            Dim JR_DiasCotQuin As Integer = 0
            Dim JR_CotifactorCuantasVecesSemEnMesTrabajador As Integer

            ' Days per receipt: 7 for SEMANAL and 15 for every other category.
            JR_CotifactorCuantasVecesSemEnMesTrabajador = IIf(mPERIO.Categoria = "SEMANAL", 7, 15)
            ' Days after this receipt, mid-month only. For example, 3 weekly receipts left give 21
            ' - 7 = 14. At month end this is 0.
            JR_DiasAtrasQueQuin = IIf(mPERIO.IsMesFin, 0, DiasFaltantes * JR_CotifactorCuantasVecesSemEnMesTrabajador)

            If JR_DiasAtrasQueQuin > 0 Then
                JR_DiasAtrasQueQuin -= JR_CotifactorCuantasVecesSemEnMesTrabajador
            End If
            ' Days from this receipt to month end, counting it, e.g. 21 in the same example. It is
            ' the mid-month divisor and is positive there because DiasFaltantes is at least 1.
            JR_DiasCotQueFal = IIf(mPERIO.IsMesFin, 0, DiasFaltantes * JR_CotifactorCuantasVecesSemEnMesTrabajador)
            ' Days in a full month of receipts, e.g. 4 weekly receipts give 28. Used only to scale
            ' a negative 51A at month end.
            JR_DiasCotQuin = mPERIO.SecuenciasMes * JR_CotifactorCuantasVecesSemEnMesTrabajador

            ' This receipt's DVIG, SEPD and DVAC days, used as the multiplier in the mid-month
            ' prorations.
            Dim Dias_IMSS_y_MENSUALES_PROYECTADOS As Double = mCONCEPTO_RECIBO.Item("DVIG").Total + mCONCEPTO_RECIBO.Item("SEPD").Total + mCONCEPTO_RECIBO.Item("DVAC").Total
            ' Adds the month's accumulated days to this receipt's days. Storing the sum as Integer
            ' rounds it.
            Dim Dias_IMSS_y_MENSUALES_Actuales As Integer = Dias_IMSS_y_MENSUALES_PROYECTADOS + mCONCEPTO_MES.Item("DVIG").AcumuladoMensual + mCONCEPTO_MES.Item("SEPD").AcumuladoMensual + mCONCEPTO_MES.Item("DVAC").AcumuladoMensual

            If mCONCEPTO_RECIBO.Item("PGR1").Capturado Then
                mCONCEPTO_RECIBO.Item("PGR1").Total = mCONCEPTO_RECIBO.Item("PGR1").Cap1
                SueldoNominal = mCONCEPTO_RECIBO.Item("PGR1").Total
            Else
                ' Projected month = this receipt + accumulated + daily salary for the days still
                ' ahead. For example, 1400 + 2800 + 200 * 14 = 7000.
                SueldoNominal = mCONCEPTO_RECIBO.Item("PGR1").Total + mCONCEPTO_MES.Item("PGR1").AcumuladoMensual + oTRABAJADOR.SueldoDiario * JR_DiasAtrasQueQuin
            End If

            If mCONCEPTO_RECIBO.Item("PGR1").Total > 0.0 Then

                ' Table 113 supplies the tax row, and table 115, read next, supplies the credit.
                oTablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(SueldoNominal)

                oTABLA114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(SueldoNominal)
                Dim oTABLA115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(SueldoNominal)

                If mCONCEPTO_RECIBO.Item("IMP1").Capturado Then
                    mCONCEPTO_RECIBO.Item("IMP1").Total = mCONCEPTO_RECIBO.Item("IMP1").Cap1
                Else
                    LimiteInferior = oTablaSubsidio.LimiteInferior
                    CuotaFija = oTablaSubsidio.CuotaFija
                    porcExcedente = oTablaSubsidio.Excedente / 100
                    Factor_Excedente = (SueldoNominal - LimiteInferior) * porcExcedente
                    Excedente = Factor_Excedente + CuotaFija

                    '“(I.S.P.T.+SUBS.POR EMPLEO + CRED.SUBS.EMP)-(TOTAL DE I.S.P.T. DEL MES + TOTAL DE 
                    '                                        'CREDITO AL SALARIO DEL MES) * (TOTAL DE DIAS COTIZADOS DEL IMSS DE CEDULASANTERIORES + DE LA ACTUAL)”

                    If mPERIO.Categoria = "SEMANAL" Then
                        ' Weekly month end: the full monthly tax minus the IMP1 already
                        ' accumulated.
                        If mPERIO.IsMesFin Then
                            ' IMP1 is 0 when neither the month nor this receipt has any DVIG, SEPD
                            ' or DVAC days.
                            If Dias_IMSS_y_MENSUALES_Actuales + Dias_IMSS_y_MENSUALES_PROYECTADOS = 0 Then
                                mCONCEPTO_RECIBO.Item("IMP1").Total = 0.0
                            Else

                                mCONCEPTO_RECIBO.Item("IMP1").Total = Excedente - mCONCEPTO_MES.Item("IMP1").AcumuladoMensual ' 27/12/2021 se mantiene esta version
                            End If
                        Else
                            If Dias_IMSS_y_MENSUALES_Actuales + Dias_IMSS_y_MENSUALES_PROYECTADOS = 0 Then
                                mCONCEPTO_RECIBO.Item("IMP1").Total = 0.0
                            Else
                                ' Weekly mid-month: the month's remaining tax divided by the days
                                ' left and multiplied by this receipt's days. For example, (500 -
                                ' 200) / 21 * 7 = 100.
                                mCONCEPTO_RECIBO.Item("IMP1").Total = (Excedente - mCONCEPTO_MES.Item("IMP1").AcumuladoMensual) /
                                                                      JR_DiasCotQueFal * Dias_IMSS_y_MENSUALES_PROYECTADOS
                            End If
                        End If

                    End If

                    ' Checked independently of SEMANAL, so any other Categoria leaves IMP1
                    ' unchanged.
                    If mPERIO.Categoria = "QUINCENAL" Then
                        If mPERIO.IsMesFin Then
                            If Dias_IMSS_y_MENSUALES_Actuales + Dias_IMSS_y_MENSUALES_PROYECTADOS = 0 Then
                                mCONCEPTO_RECIBO.Item("IMP1").Total = 0.0
                            Else

                                ' Quincenal month end behaves like the weekly case: the monthly
                                ' tax minus the accumulated IMP1.
                                mCONCEPTO_RECIBO.Item("IMP1").Total = Excedente - mCONCEPTO_MES.Item("IMP1").AcumuladoMensual
                            End If
                        Else
                            If Dias_IMSS_y_MENSUALES_Actuales + Dias_IMSS_y_MENSUALES_PROYECTADOS = 0 Then
                                mCONCEPTO_RECIBO.Item("IMP1").Total = 0.0
                            Else

                                ' Quincenal mid-month prorates the full monthly tax without
                                ' subtracting the accumulated IMP1. For example, 600 / 30 * 15 =
                                ' 300.
                                mCONCEPTO_RECIBO.Item("IMP1").Total = Excedente / JR_DiasCotQueFal * Dias_IMSS_y_MENSUALES_PROYECTADOS
                            End If
                        End If

                    End If
                End If

                ' A captured CRED takes Cap1 directly, with no proration.
                If mCONCEPTO_RECIBO.Item("CRED").Capturado Then
                    mCONCEPTO_RECIBO.Item("CRED").Total = mCONCEPTO_RECIBO.Item("CRED").Cap1
                Else
                    CreditoNoAplicado = oTABLA115.CuotaFija

                    ' A positive table 115 amount is prorated or reduced in the same way as IMP1.
                    ' A zero or negative amount instead reverses any credit already accumulated
                    ' this month, e.g. 120 accumulated gives a CRED of -120.
                    If CreditoNoAplicado > 0.0 Then

                        If mPERIO.Categoria = "SEMANAL" Then
                            If mPERIO.IsMesFin Then
                                If Dias_IMSS_y_MENSUALES_Actuales + Dias_IMSS_y_MENSUALES_PROYECTADOS = 0 Then
                                    mCONCEPTO_RECIBO.Item("CRED").Total = 0.0
                                Else

                                    ' Weekly month end: the monthly credit minus the CRED already
                                    ' accumulated.
                                    mCONCEPTO_RECIBO.Item("CRED").Total = CreditoNoAplicado - mCONCEPTO_MES.Item("CRED").AcumuladoMensual
                                End If
                            Else
                                If Dias_IMSS_y_MENSUALES_Actuales + Dias_IMSS_y_MENSUALES_PROYECTADOS = 0 Then
                                    mCONCEPTO_RECIBO.Item("CRED").Total = 0.0
                                Else

                                    ' Weekly mid-month: the remaining credit divided by the days
                                    ' left and multiplied by this receipt's days, as for IMP1.
                                    mCONCEPTO_RECIBO.Item("CRED").Total = (CreditoNoAplicado - mCONCEPTO_MES.Item("CRED").AcumuladoMensual) /
                                                                      JR_DiasCotQueFal * Dias_IMSS_y_MENSUALES_PROYECTADOS
                                End If
                            End If

                        End If
                        If mPERIO.Categoria = "QUINCENAL" Then
                            If mPERIO.IsMesFin Then
                                If Dias_IMSS_y_MENSUALES_Actuales + Dias_IMSS_y_MENSUALES_PROYECTADOS = 0 Then
                                    mCONCEPTO_RECIBO.Item("CRED").Total = 0.0
                                Else
                                    mCONCEPTO_RECIBO.Item("CRED").Total = CreditoNoAplicado - mCONCEPTO_MES.Item("CRED").AcumuladoMensual
                                End If
                            Else
                                If Dias_IMSS_y_MENSUALES_Actuales + Dias_IMSS_y_MENSUALES_PROYECTADOS = 0 Then
                                    mCONCEPTO_RECIBO.Item("CRED").Total = 0.0
                                Else
                                    ' Quincenal mid-month prorates the full credit and ignores the
                                    ' accumulated CRED.
                                    mCONCEPTO_RECIBO.Item("CRED").Total = (CreditoNoAplicado / JR_DiasCotQueFal * Dias_IMSS_y_MENSUALES_PROYECTADOS)
                                End If
                            End If

                        End If
                    Else
                        ' Starts from 0, so with no credit accumulated this month nothing is
                        ' reversed.
                        mCONCEPTO_RECIBO.Item("CRED").Total = 0.0

                        If mCONCEPTO_MES.Item("CRED").AcumuladoMensual > 0 Then
                            mCONCEPTO_RECIBO.Item("CRED").Total = mCONCEPTO_MES.Item("CRED").AcumuladoMensual * -1
                        End If

                    End If
                End If

            Else
                mCONCEPTO_RECIBO.Item("IMP1").Total = 0
                mCONCEPTO_RECIBO.Item("CRED").Total = 0
            End If
            ' The balance uses only IMP1 and CRED.
            qSaldoISPT = mCONCEPTO_RECIBO.Item("IMP1").Total - mCONCEPTO_RECIBO.Item("CRED").Total

            ' A balance of exactly 0 leaves 51 and 51A unchanged.
            If qSaldoISPT > 0 Then
                mCONCEPTO_RECIBO.Item("51").Total = qSaldoISPT
                mCONCEPTO_RECIBO.Item("51A").Total = 0
            ElseIf qSaldoISPT < 0 Then
                mCONCEPTO_RECIBO.Item("51").Total = 0
                mCONCEPTO_RECIBO.Item("51A").Total = qSaldoISPT
            End If
            If Not mPERIO.IsMesFin And mCONCEPTO_RECIBO.Item("51A").Total <> 0 Then
                'Se creo para ajustar el caso siguiente: 
                'El impuesto es un monto, se hace el factor de audicion semanal
                'El subsidio al empleo tiene monto, se hace el factor de audicion semanal
                'La resta del impuesto menos el subsidio a veces nos da cantidades mayor a 2 que en lugar de ser cargo sera credito.
                'Si supera la diferencia el primer caso en credito y en cargo se tendria que mandar a ZERO y el credito a lo que quede  (credito-cargo)
                mCONCEPTO_RECIBO.Item("51").Total = 0
                mCONCEPTO_RECIBO.Item("51A").Total = 0
                ' With CRED equal to IMP1, e.g. both 80, IMP1 - CRED nets to 0 on this receipt,
                ' which matches the cleared 51 and 51A.
                mCONCEPTO_RECIBO.Item("CRED").Total = mCONCEPTO_RECIBO.Item("IMP1").Total

            End If
            ' Month end only: a negative 51A is scaled by the month's DVIG and SEPD plus this
            ' receipt's days, over JR_DiasCotQuin. For example, -280 with 21 of 28 days becomes
            ' -210.
            If mPERIO.IsMesFin And mCONCEPTO_RECIBO.Item("51A").Total < 0 Then
                mCONCEPTO_RECIBO.Item("51A").Total = (mCONCEPTO_RECIBO.Item("51A").Total / JR_DiasCotQuin) *
                                                     (mCONCEPTO_MES.Item("DVIG").AcumuladoMensual + mCONCEPTO_MES.Item("SEPD").AcumuladoMensual + Dias_IMSS_y_MENSUALES_PROYECTADOS)
            End If

            ' A captured 51 takes its first non-zero capture and clears 51A. A captured 51A,
            ' handled next, wins when both are flagged.
            If mCONCEPTO_RECIBO.Item("51").Capturado Then
                If mCONCEPTO_RECIBO.Item("51").Cap1 <> 0 Then
                    mCONCEPTO_RECIBO.Item("51").Total = mCONCEPTO_RECIBO.Item("51").Cap1
                ElseIf mCONCEPTO_RECIBO.Item("51").Cap2 <> 0 Then
                    mCONCEPTO_RECIBO.Item("51").Total = mCONCEPTO_RECIBO.Item("51").Cap2
                ElseIf mCONCEPTO_RECIBO.Item("51").Cap3 <> 0 Then
                    mCONCEPTO_RECIBO.Item("51").Total = mCONCEPTO_RECIBO.Item("51").Cap3
                End If
                mCONCEPTO_RECIBO.Item("51A").Total = 0
            End If

            If mCONCEPTO_RECIBO.Item("51A").Capturado Then
                If mCONCEPTO_RECIBO.Item("51A").Cap1 <> 0 Then
                    mCONCEPTO_RECIBO.Item("51A").Total = mCONCEPTO_RECIBO.Item("51A").Cap1
                ElseIf mCONCEPTO_RECIBO.Item("51A").Cap2 <> 0 Then
                    mCONCEPTO_RECIBO.Item("51A").Total = mCONCEPTO_RECIBO.Item("51A").Cap2
                ElseIf mCONCEPTO_RECIBO.Item("51A").Cap3 <> 0 Then
                    mCONCEPTO_RECIBO.Item("51A").Total = mCONCEPTO_RECIBO.Item("51A").Cap3
                End If
                mCONCEPTO_RECIBO.Item("51").Total = 0
            End If

        Catch ex As Exception
            ' Shows the worker's Clave with the error. Amounts written before the failure remain.
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Per-receipt calculation with no monthly accumulations. PGR1 is turned into a monthly amount
    ''' using the DNOM and DPEND days. Table 113 gives the tax. Table 114, scaled by FactorSubcidio,
    ''' gives the SUBS and SUBN split. Table 115 gives CRED. Every amount is prorated back to the
    ''' receipt's days. The balance IMP1 - (SUBS + CRED) is then netted into 51 or 51A.
    ''' </summary>
    Public Overridable Overloads Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try

            oTRABAJADOR = mTRABAJADOR
            Dim mCONCEPTO_RECIBO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim LimiteInferior As Double
            Dim CuotaFija As Double
            Dim porcExcedente As Double
            Dim porcExcedenteSubsidio As Double
            Dim Factor_Excedente As Double
            Dim qSueldoMensual_EnImpuestos As Double
            Dim Excedente As Double
            Dim qSubsidioEmp As Double
            Dim qSubsidioNoAplicado As Double
            Dim qSaldoISPT As Double

            Dim FactorProyeccion As Double = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.DiasProyecta
            ' The projection factor applied in this method is 30.4166, whatever value DiasProyecta
            ' holds.
            FactorProyeccion = 30.4166
            ' Days that convert the receipt to a monthly figure. For example, a PGR1 of 3000 over
            ' 15 days gives 3000 / 15 * 30.4166 ≈ 6083.32.
            Dim Dias_IMSS_Actuales As Double = mCONCEPTO_RECIBO.Item("DNOM").Total + mCONCEPTO_RECIBO.Item("DPEND").Total
            ' With zero days the monthly base is 0, so the prorated amounts below are 0.
            qSueldoMensual_EnImpuestos = If(Dias_IMSS_Actuales <> 0, mCONCEPTO_RECIBO.Item("PGR1").Total / Dias_IMSS_Actuales * FactorProyeccion, 0.0)

            ' A captured PGR1 replaces the receipt total, and the monthly base is recomputed from
            ' it with the same days.
            If mCONCEPTO_RECIBO.Item("PGR1").Cap1 <> 0 Then
                mCONCEPTO_RECIBO.Item("PGR1").Total = mCONCEPTO_RECIBO.Item("PGR1").Cap1
                qSueldoMensual_EnImpuestos = If(Dias_IMSS_Actuales <> 0, mCONCEPTO_RECIBO.Item("PGR1").Total / Dias_IMSS_Actuales * FactorProyeccion, 0.0)
            ElseIf mCONCEPTO_RECIBO.Item("PGR1").Cap2 <> 0 Then
                mCONCEPTO_RECIBO.Item("PGR1").Total = mCONCEPTO_RECIBO.Item("PGR1").Cap2
                qSueldoMensual_EnImpuestos = If(Dias_IMSS_Actuales <> 0, mCONCEPTO_RECIBO.Item("PGR1").Total / Dias_IMSS_Actuales * FactorProyeccion, 0.0)
            ElseIf mCONCEPTO_RECIBO.Item("PGR1").Cap3 <> 0 Then
                mCONCEPTO_RECIBO.Item("PGR1").Total = mCONCEPTO_RECIBO.Item("PGR1").Cap3
                qSueldoMensual_EnImpuestos = If(Dias_IMSS_Actuales <> 0, mCONCEPTO_RECIBO.Item("PGR1").Total / Dias_IMSS_Actuales * FactorProyeccion, 0.0)
            End If

            Dim oTABLA113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(qSueldoMensual_EnImpuestos)
            Dim oTABLA114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(qSueldoMensual_EnImpuestos)
            Dim oTABLA115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(qSueldoMensual_EnImpuestos)

            LimiteInferior = oTABLA113.LimiteInferior
            CuotaFija = oTABLA113.CuotaFija
            porcExcedente = oTABLA113.Excedente / 100
            Factor_Excedente = (qSueldoMensual_EnImpuestos - LimiteInferior) * porcExcedente
            Excedente = Factor_Excedente + CuotaFija
            ' Back to the receipt's share: a monthly tax of 608.33 / 30.4166 * 15 is about 300.
            mCONCEPTO_RECIBO.Item("IMP1").Total = Excedente / FactorProyeccion * Dias_IMSS_Actuales

            If mCONCEPTO_RECIBO.Item("IMP1").Capturado Then
                If mCONCEPTO_RECIBO.Item("IMP1").Cap1 <> 0 Then
                    mCONCEPTO_RECIBO.Item("IMP1").Total = mCONCEPTO_RECIBO.Item("IMP1").Cap1
                ElseIf mCONCEPTO_RECIBO.Item("IMP1").Cap2 <> 0 Then
                    mCONCEPTO_RECIBO.Item("IMP1").Total = mCONCEPTO_RECIBO.Item("IMP1").Cap2
                ElseIf mCONCEPTO_RECIBO.Item("IMP1").Cap3 <> 0 Then
                    mCONCEPTO_RECIBO.Item("IMP1").Total = mCONCEPTO_RECIBO.Item("IMP1").Cap3
                End If
            End If

            LimiteInferior = oTABLA114.LimiteInferior
            CuotaFija = oTABLA114.CuotaFija
            porcExcedenteSubsidio = oTABLA114.Excedente / 100
            ' The excess over the table 114 limit is multiplied by both the table 113 and the
            ' table 114 percentages, and table 114's fixed amount is added.
            Factor_Excedente = ((qSueldoMensual_EnImpuestos - LimiteInferior) * porcExcedente * porcExcedenteSubsidio) + CuotaFija
            ' FactorSubcidio splits the subsidy. SUBS gets that fraction and SUBN gets the rest,
            ' both prorated to the receipt's days. For example, 200 with a factor of 0.5 gives 100
            ' each per month.
            qSubsidioEmp = Factor_Excedente * LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FactorSubcidio
            mCONCEPTO_RECIBO.Item("SUBS").Total = qSubsidioEmp / FactorProyeccion * Dias_IMSS_Actuales
            mCONCEPTO_RECIBO.Item("SUBN").Total = (Factor_Excedente - qSubsidioEmp) / FactorProyeccion * Dias_IMSS_Actuales

            ' CRED is the fixed amount in the table 115 row, prorated like IMP1. Its captures
            ' apply without checking Capturado.
            qSubsidioNoAplicado = oTABLA115.CuotaFija
            mCONCEPTO_RECIBO.Item("CRED").Total = qSubsidioNoAplicado / FactorProyeccion * Dias_IMSS_Actuales
            If mCONCEPTO_RECIBO.Item("CRED").Cap1 <> 0 Then
                mCONCEPTO_RECIBO.Item("CRED").Total = mCONCEPTO_RECIBO.Item("CRED").Cap1
            ElseIf mCONCEPTO_RECIBO.Item("CRED").Cap2 <> 0 Then
                mCONCEPTO_RECIBO.Item("CRED").Total = mCONCEPTO_RECIBO.Item("CRED").Cap2
            ElseIf mCONCEPTO_RECIBO.Item("CRED").Cap3 <> 0 Then
                mCONCEPTO_RECIBO.Item("CRED").Total = mCONCEPTO_RECIBO.Item("CRED").Cap3
            End If

            ' Example: IMP1 300, SUBS 40 and CRED 100 give 160, which goes to 51.
            qSaldoISPT = mCONCEPTO_RECIBO.Item("IMP1").Total - (mCONCEPTO_RECIBO.Item("SUBS").Total + mCONCEPTO_RECIBO.Item("CRED").Total)

            ' A balance of exactly 0 takes the Else branch, so 51 becomes 0 and 51A is set to the
            ' balance of 0.
            If qSaldoISPT > 0 Then
                mCONCEPTO_RECIBO.Item("51").Total = qSaldoISPT
                mCONCEPTO_RECIBO.Item("51A").Total = 0
            Else
                mCONCEPTO_RECIBO.Item("51").Total = 0
                mCONCEPTO_RECIBO.Item("51A").Total = qSaldoISPT
            End If
            ' Here a captured 51 does not clear 51A.
            If mCONCEPTO_RECIBO.Item("51").Capturado Then
                If mCONCEPTO_RECIBO.Item("51").Cap1 <> 0 Then
                    mCONCEPTO_RECIBO.Item("51").Total = mCONCEPTO_RECIBO.Item("51").Cap1
                ElseIf mCONCEPTO_RECIBO.Item("51").Cap2 <> 0 Then
                    mCONCEPTO_RECIBO.Item("51").Total = mCONCEPTO_RECIBO.Item("51").Cap2
                ElseIf mCONCEPTO_RECIBO.Item("51").Cap3 <> 0 Then
                    mCONCEPTO_RECIBO.Item("51").Total = mCONCEPTO_RECIBO.Item("51").Cap3
                End If
            End If
            ' 51A captures apply without the Capturado flag and without clearing 51.
            If mCONCEPTO_RECIBO.Item("51A").Cap1 <> 0 Then
                mCONCEPTO_RECIBO.Item("51A").Total = mCONCEPTO_RECIBO.Item("51A").Cap1
            ElseIf mCONCEPTO_RECIBO.Item("51A").Cap2 <> 0 Then
                mCONCEPTO_RECIBO.Item("51A").Total = mCONCEPTO_RECIBO.Item("51A").Cap2
            ElseIf mCONCEPTO_RECIBO.Item("51A").Cap3 <> 0 Then
                mCONCEPTO_RECIBO.Item("51A").Total = mCONCEPTO_RECIBO.Item("51A").Cap3
            End If


        Catch ex As Exception
            ' Shows the worker's Clave with the error. The receipt keeps the values written so
            ' far.
            MessageBox.Show("d_51_ISPT_SA_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51B from concepts 30 and 21 under Reglamento 86. It uses the same marginal-rate method
    ''' as the PTU variant, but the monthly share is amount / 365 * 30. For concept 30, a captured
    ''' 51B Cap1, or a 51D Cap1 when its Cap3 is 1, replaces the computed part. In periods where
    ''' IsEspecial is set and IsEspecial2 is not, 51, 51A, IMP1 and CRED are cleared, so 51B is the
    ''' only tax amount left on the receipt.
    ''' </summary>
    Public Overloads Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTO_RECIBO As CLS_COLLECTION_CONCEPTOS

        Dim DiasDelMes As Double
        Dim qPagoDiario As Double
        Dim qGravado_30 As Double
        Dim mIMPUESTOS As New CLS_IMPUESTOS
        Dim mIMPUESTOS_A As New CLS_IMPUESTOS
        Dim mIMPUESTOS_B As New CLS_IMPUESTOS
        ' The same 30 sets both the salary days and the monthly share of the extra amount.
        Dim FACT_PROYECCION As Integer

        Try

            mCONCEPTO_RECIBO = mCONCEPTOS

            FACT_PROYECCION = 30

            qPagoDiario = mTRABAJADOR.SueldoDiario * FACT_PROYECCION

            Dim qIMPORTEBASE As Double = 0.0
            Dim qIMPORTEBASE21 As Double = 0.0

            ' Tax on the plain 30-day salary. Both marginal comparisons below subtract it, so it
            ' runs first.
            Call mIMPUESTOS.CalculoReglamento113SinSubsEmp_(qPagoDiario)


            '------------ " CON 31-30  "

            With mCONCEPTO_RECIBO

                ' A concept-30 part is produced only when concept 30 is under Reglamento 86.
                If .Item("30").Reglamento = 86 Then

                    ' A captured 51B has priority over 51D. If 51D is flagged but its Cap3 is not
                    ' 1, the concept-30 part stays 0.
                    If .Item("51B").Capturado Then
                        qIMPORTEBASE = .Item("51B").Cap1
                    ElseIf .Item("51D").Capturado Then
                        If .Item("51D").Cap3 = 1.0 Then
                            qIMPORTEBASE = .Item("51D").Cap1
                        End If
                    Else

                        ' Example: a taxable 3650 from concept 30 gives 3650 / 365 * 30 = 300
                        ' added to the monthly base.
                        qGravado_30 = .Item("30").Total - .Item("EX30").Total

                        DiasDelMes = (qGravado_30 / 365) * FACT_PROYECCION

                        qPagoDiario = mTRABAJADOR.SueldoDiario * FACT_PROYECCION + DiasDelMes

                        Call mIMPUESTOS_A.CalculoReglamento113SinSubsEmp_(qPagoDiario)

                        ' mIMPUESTOS_A serves concept 30 and mIMPUESTOS_B serves concept 21, so
                        ' the two results stay separate. Both are compared with the plain-salary
                        ' tax.
                        Dim qACUMULADO = mIMPUESTOS_A.ISPT - mIMPUESTOS.ISPT

                        ' Guards the division: with no taxable amount the concept contributes 0.
                        If DiasDelMes <> 0.0 Then
                            Dim qISR = qACUMULADO / DiasDelMes
                            qIMPORTEBASE = qGravado_30 * qISR
                        Else
                            qIMPORTEBASE = 0.0
                        End If

                    End If
                Else
                    qIMPORTEBASE = 0.0
                End If

                If .Item("21").Reglamento = 86 Then

                    ' Concept 21 has no capture override. Its taxable part is always Total minus
                    ' EX21.
                    qGravado_30 = .Item("21").Total - .Item("EX21").Total

                    DiasDelMes = (qGravado_30 / 365) * FACT_PROYECCION

                    qPagoDiario = mTRABAJADOR.SueldoDiario * FACT_PROYECCION + DiasDelMes

                    Call mIMPUESTOS_B.CalculoReglamento113SinSubsEmp_(qPagoDiario)

                    Dim qACUMULADO = mIMPUESTOS_B.ISPT - mIMPUESTOS.ISPT

                    If DiasDelMes <> 0.0 Then
                        ' Effective rate on the extra income. For example, a marginal tax of 60 on
                        ' a share of 300 is 0.2, applied to the whole 3650 to give 730.
                        Dim qISR = qACUMULADO / DiasDelMes
                        qIMPORTEBASE21 = qGravado_30 * qISR
                    Else
                        qIMPORTEBASE21 = 0.0
                    End If

                Else
                    qIMPORTEBASE21 = 0.0
                End If

                ' 51B is replaced, not accumulated, with the sum of both parts.
                .Item("51B").Total = qIMPORTEBASE + qIMPORTEBASE21
                ' Only in this kind of period are the other tax concepts cleared. Any other period
                ' keeps the 51, 51A, IMP1 and CRED set by the other methods.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .Item("51A").Total = 0.0
                    .Item("51").Total = 0.0
                    .Item("IMP1").Total = 0.0
                    .Item("CRED").Total = 0.0
                End If
            End With

        Catch ex As Exception
            ' Any failure is only displayed. 51B and the other concepts keep whatever had been
            ' written before it.
            MessageBox.Show("CLS_RESIDENCIAL.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
