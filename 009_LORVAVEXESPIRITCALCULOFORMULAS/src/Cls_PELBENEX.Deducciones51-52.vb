' These methods compute one worker's payroll tax and social-security deductions for one period,
' reading and writing entries of the concept collection keyed by codes such as "PGR1", "IMP1",
' "CRED", "SUBS", "51", "51A", "51B" and "52". The tax methods look up brackets through
' CLS_TABLAS_IMPUESTOS or CLS_IMPUESTOS, derive a monthly figure, and scale it to the period. Most
' then let a captured value replace the computed total, taking the first non-zero of Cap1, Cap2
' and Cap3. The collection is the only state they share, and results come back only through its
' entries, so call order matters. For example, d_51x_REGLAMENTO_86_ zeroes 51, 51A, IMP1 and CRED
' in some special periods, and those zeros last only if no ISPT method runs after it. Each method
' catches its own exceptions and shows them in a message box, keeping any totals written before
' the failure.
#Region "Imports"
Option Explicit On

Imports System.Windows.Forms
Imports MINETRA.CONTAINERS
Imports MINETRA.PROCNASA
Imports LORVAVEX.DATASOURCE.DATAACCESS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.NOMINA.DocumentosDeSalida
Imports MINETRA.INVERT.NOMINA.Procesos
Imports MINETRA.INVERT.NOMINA.Procesos.Reportes
#End Region

Partial Public Class CLS_PELBENEX
    Implements I_FORMULARIO

#Region "Formulas 25-02-09"

    ''' <remarks>
    ''' Modificación 2014-05-14 PROPORCIÓN INVERSA ISPT y PTU Mes Fin de Quincena
    ''' Modificación 2014-09-15 Proporción Inversa Subsidio Para Múltiplos de Quincena
    ''' </remarks>
    Public Overridable Function d_51_ISPT_ProporcionInversa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        ' Declared outside the Try so the Catch can add the worker's key to the error message.
        Dim mTrab As CLS_TRABAJADORc = Nothing
        Try
            mTrab = mTRABAJADOR
            Dim mConc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, mPeri As CLS_PERIODO = mPERIODO,
                mAnt As CLS_COLLECTION_CONCEPTOS = mANUALES

            '   VARIABLES DE OPERACION
            Dim mLimiteInferior As Double, mCuotaFija As Double, mExcedente As Double,
                 mSueldoGravado As Double, mImpuestoMarginalM1 As Double, mSueldoGravadoAnterior As Double, mImpuestoMarginalM2 As Double,
                 mISPTtmp As Double, mImpuesto As Double, mCreditoAnterior As Double, mCreditoActual As Double,
                 mCredito As Double
            Dim mTablaISPT As CLS_TABLAS_IMPUESTOS, mTablaSUB As CLS_TABLAS_IMPUESTOS, mTablaCRE As CLS_TABLAS_IMPUESTOS

            ' Counts the pay periods left in the month, the current one included. With
            ' SecuenciasMes 2 this is 2 in the first quincena and 1 in the second.
            Dim mDiasMesNormal As Integer = mPeri.SecuenciasMes - mPeri.SecuenciaActual + 1
            ' Assimilated days of the current period. The inverse proportion below scales IMP1,
            ' CRED and 51 by these days.
            Dim mDiasAsimilado As Integer = mConc("DVIG").Total + mConc("SEPD").Total + mConc("DVAC").Total
            Dim mDiasTotal As Integer = mDiasAsimilado + mAnt("DVIG").AcumuladoMensual + mAnt("SEPD").AcumuladoMensual + mAnt("DVAC").AcumuladoMensual
            ' Assimilated days already accumulated earlier in the month. Zero marks the first
            ' period with such days, which triggers the proportional scaling of IMP1 and CRED
            ' further down.
            Dim mDiasTotalAcumulado As Integer = mAnt("DVIG").AcumuladoMensual + mAnt("SEPD").AcumuladoMensual + mAnt("DVAC").AcumuladoMensual
            Dim mDias As Integer
            Dim mDiasProyectado As Integer

            ' Keeps at least one period when SecuenciaActual runs past SecuenciasMes, so the
            ' projection never turns negative.
            If mDiasMesNormal <= 0 Then
                mDiasMesNormal = 1
            End If

            ' Period length used for the projection: 7 days for "SEMANAL" categories and 15 for
            ' all others.
            mDiasProyectado = IIf(mPeri.Categoria = "SEMANAL", 7, 15)
            ' At month end nothing is projected. Otherwise the remaining periods are projected at
            ' the daily salary. In the first of two quincenas that gives 2 × 15 = 30 days, and a
            ' daily salary of 500 adds 15000 to the taxable amount.
            mDias = IIf(mPeri.IsMesFin, 0, mDiasMesNormal * mDiasProyectado)

            '   PROPORCION
            mDiasTotal = mPeri.SecuenciasMes * mDiasProyectado

            '[ ] SUELDO QUINCENA ACTUAL NORMAL + ASIMILADOS

            mSueldoGravado = (mConc("PGR1").Total + mAnt("PGR1").AcumuladoMensual) + (mTrab.SueldoDiario * mDias)
            ' Taxable amount without the projection: the current PGR1 plus what was accumulated
            ' this month. At month end it equals mSueldoGravado because mDias is 0.
            mSueldoGravadoAnterior = (mConc("PGR1").Total + mAnt("PGR1").AcumuladoMensual)

            ' Turns True only when the projected bracket's tax exceeds its credit. Only the
            ' negative-net month-end branch reads it.
            Dim DiasProporcionales As Boolean = False

            '   CONSULTAR TABLA DE IMPUESTOS
            If mConc("PGR1").Total > 0 Then
                ' Brackets are chosen by the projected monthly amount, so M1 is the tax for the
                ' whole projected month.
                mTablaISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSueldoGravado)
                mTablaSUB = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mSueldoGravado)
                mTablaCRE = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mSueldoGravado)

                '   CALCULO PROPORCION INVERSA ISR
                mLimiteInferior = mTablaISPT.LimiteInferior
                mCuotaFija = mTablaISPT.CuotaFija
                ' Excedente is stored as a percentage. A table value of 20 becomes the rate 0.20.
                mExcedente = mTablaISPT.Excedente / 100

                ' Marginal tax formula. With hypothetical row values LimiteInferior 15000,
                ' CuotaFija 1000 and Excedente 20, a taxable 20000 gives (20000 − 15000) × 0.20 +
                ' 1000 = 2000.
                mImpuestoMarginalM1 = ((mSueldoGravado - mLimiteInferior) * mExcedente) + mCuotaFija
                '   PREPARACION INVERSA CREDITO
                mCreditoAnterior = mTablaCRE.CuotaFija

                ' Tax minus the projected bracket's credit. A positive value only sets
                ' DiasProporcionales. It is not stored anywhere.
                Dim mCreditoNeto As Double = mImpuestoMarginalM1 - mCreditoAnterior

                '[ ] ACUMULADOS ANTES DEL MES FIN 
                Dim mAcumuladoImpuesto1 As Double = mAnt("IMP1").AcumuladoMensual
                Dim mAcumuladoCredito As Double = mAnt("CRED").AcumuladoMensual
                If mCreditoNeto > 0 Then
                    DiasProporcionales = True
                End If
                ' Before month end the brackets are looked up again on the unprojected amount. The
                ' period's IMP1 becomes M1 − M2, and CRED becomes the projected credit minus the
                ' unprojected credit.
                If Not (mPeri.IsMesFin) Then
                    mTablaISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSueldoGravadoAnterior)
                    mTablaSUB = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mSueldoGravadoAnterior)
                    mTablaCRE = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mSueldoGravadoAnterior)
                    '   CALCULO PROPORCION INVERSA ISR
                    mLimiteInferior = mTablaISPT.LimiteInferior
                    mCuotaFija = mTablaISPT.CuotaFija
                    mExcedente = mTablaISPT.Excedente / 100
                    mImpuestoMarginalM2 = ((mSueldoGravadoAnterior - mLimiteInferior) * mExcedente) + mCuotaFija
                    mCreditoActual = mTablaCRE.CuotaFija
                    mImpuesto = (mImpuestoMarginalM1 - mImpuestoMarginalM2)
                    mCredito = mCreditoAnterior - mCreditoActual
                Else
                    ' At month end the whole month's tax is taxed once, and what earlier periods
                    ' already recorded in IMP1 and CRED is subtracted. For example, M1 2000 and an
                    ' accumulated IMP1 of 1200 leave 800.
                    mImpuesto = (mImpuestoMarginalM1 - mAcumuladoImpuesto1)
                    mCredito = mCreditoAnterior - mAcumuladoCredito
                End If
                mConc("IMP1").Total = mImpuesto
                mConc("CRED").Total = mCredito
                ' This method never produces a subsidy, so SUBS is cleared whenever it runs.
                mConc("SUBS").Total = 0

                '   CAPTURA DIRECTA AL 52
                If mConc("IMP1").Capturado Then
                    ' The IMP1 override applies only when the concept is flagged Capturado, and
                    ' only if some Cap is non-zero.
                    If mConc("IMP1").Cap1 <> 0 Then
                        mConc("IMP1").Total = mConc("IMP1").Cap1
                    ElseIf mConc("IMP1").Cap2 <> 0 Then
                        mConc("IMP1").Total = mConc("IMP1").Cap2
                    ElseIf mConc("IMP1").Cap3 <> 0 Then
                        mConc("IMP1").Total = mConc("IMP1").Cap3
                    End If
                End If

                ' Unlike IMP1, the CRED override is not gated by Capturado. Any non-zero Cap
                ' replaces the computed credit.
                If mConc("CRED").Cap1 <> 0 Then
                    mConc("CRED").Total = mConc("CRED").Cap1
                ElseIf mConc("CRED").Cap2 <> 0 Then
                    mConc("CRED").Total = mConc("CRED").Cap2
                ElseIf mConc("CRED").Cap3 <> 0 Then
                    mConc("CRED").Total = mConc("CRED").Cap3
                End If
            Else
                '   NO IMPUESTOS
                mConc("IMP1").Total = 0
                ' Without current PGR1, no tax or credit is computed for the period, even if
                ' earlier periods had taxable income.
                mConc("CRED").Total = 0
                mConc("SUBS").Total = 0
            End If

            '   ANTICIPO DE DIAS ASIMILADOS
            '   PROPORCION INVERSA DE LOS ASIMILADOS

            ' -----------------------------------------------
            If mDiasTotalAcumulado = 0 Then
                ' Scales the period's tax and credit to its assimilated days. With mDiasTotal = 2
                ' × 15 = 30 and 15 assimilated days, an IMP1 of 1200 becomes 600. With zero
                ' assimilated days, both IMP1 and CRED become 0.
                mConc("IMP1").Total = (mConc("IMP1").Total / mDiasTotal) * mDiasAsimilado
                mConc("CRED").Total = (mConc("CRED").Total / mDiasTotal) * mDiasAsimilado
            End If
            ' ------------------------------------------------
            mISPTtmp = mConc("IMP1").Total - mConc("CRED").Total

            ' A net of exactly zero sets both 51 and 51A to zero.
            If mISPTtmp > 0 Then
                ' A positive net at month end is adjusted once more. Payroll type "6" is scaled by
                ' assimilated days. Other types subtract the accumulated 51A unless both 51 and
                ' 51A have accumulations this month.
                If mPeri.IsMesFin Then
                    '   ANTICIPO DE DIAS ASIMILADOS
                    '   PROPORCION INVERSA DE LOS ASIMILADOS
                    If mPeri.TipoNomina.ToString.Trim = "6" Then
                        ' Example: a net of 900, mDiasTotal 30 and 15 assimilated days give 450.
                        mISPTtmp = ((mISPTtmp / mDiasTotal) * mDiasAsimilado)
                    Else
                        '   CUANDO HAY MESES ESPECIALES
                        If mAnt("51").AcumuladoMensual <> 0 And mAnt("51A").AcumuladoMensual <> 0 Then
                            mISPTtmp = mISPTtmp
                        Else
                            ' The accumulated 51A comes from earlier negative nets, so subtracting
                            ' it raises the net. A net of 900 with an accumulated 51A of −200
                            ' gives 1100.
                            mISPTtmp = mISPTtmp - mAnt("51A").AcumuladoMensual
                        End If
                    End If
                End If
                ' A positive net is always stored in 51, and 51A is cleared so that only one of
                ' the pair carries a value.
                mConc("51").Total = mISPTtmp
                mConc("51A").Total = 0
            ElseIf mISPTtmp < 0 Then
                ' A negative net before month end is stored unchanged. At month end, the
                ' adjustment depends on DiasProporcionales and on the payroll type.
                If mPeri.IsMesFin Then
                    If DiasProporcionales Then
                        '   ANTICIPO DE DIAS ASIMILADOS
                        '   PROPORCION INVERSA DE LOS ASIMILADOS
                        If mPeri.TipoNomina.ToString.Trim = "6" Then
                            mISPTtmp = (mISPTtmp / mDiasTotal) * mDiasAsimilado
                        Else
                            mISPTtmp = mISPTtmp
                        End If
                    Else
                        '   ANTICIPO DE DIAS ASIMILADOS
                        '   PROPORCION INVERSA DE LOS ASIMILADOS
                        '------------------------------------
                        If mPeri.TipoNomina.ToString.Trim = "6" Then
                            '   CUANDO HAY DIAS ASIMILADOS EN EL ULTIMO MES ANTERIOR AL MES FIN
                            mISPTtmp = mISPTtmp - mAnt("51").AcumuladoMensual
                            '   PROPORCION INVERSA DE LOS ASIMILADOS
                            mISPTtmp = (mISPTtmp / mDiasTotal) * mDiasAsimilado
                        Else
                            ' When both 51 and 51A have accumulations, the net is kept as is.
                            ' Otherwise the accumulated 51 is subtracted. A net of −300 with an
                            ' accumulated 51 of 400 gives −700.
                            If mAnt("51").AcumuladoMensual <> 0 And mAnt("51A").AcumuladoMensual <> 0 Then
                                mISPTtmp = mISPTtmp
                            Else
                                mISPTtmp = mISPTtmp - mAnt("51").AcumuladoMensual
                            End If
                        End If
                        '------------------------------------
                    End If
                End If

                ' A negative net goes to 51A as a negative amount, and 51 is cleared.
                mConc("51").Total = 0
                mConc("51A").Total = mISPTtmp
            Else
                mConc("51").Total = 0
                mConc("51A").Total = 0
            End If

            '   CAPTURA DIRECTA DE ISPT 01
            If mConc("51").Capturado Then
                ' A captured 51 replaces the computed value and clears 51A. The 51A capture is
                ' checked next, so if both are captured, 51A wins and 51 ends at 0.
                If mConc("51").Cap1 <> 0 Then
                    mConc("51").Total = mConc("51").Cap1
                ElseIf mConc("51").Cap2 <> 0 Then
                    mConc("51").Total = mConc("51").Cap2
                ElseIf mConc("51").Cap3 <> 0 Then
                    mConc("51").Total = mConc("51").Cap3
                End If
                mConc("51A").Total = 0
            End If

            '   CAPTURA DIRECTA DE ISPT 02

            If mConc("51A").Capturado Then
                ' A captured 51A replaces the computed value and clears 51, mirroring the 51
                ' capture above.
                If mConc("51A").Cap1 <> 0 Then
                    mConc("51A").Total = mConc("51A").Cap1
                ElseIf mConc("51A").Cap2 <> 0 Then
                    mConc("51A").Total = mConc("51A").Cap2
                ElseIf mConc("51A").Cap3 <> 0 Then
                    mConc("51A").Total = mConc("51A").Cap3
                End If
                mConc("51").Total = 0
            End If

            '   CAPTURA DIRECTA DE IMPUESTOS 51
            If mConc("IMP1").Capturado Then
                ' This runs after the net was split into 51 and 51A, so it changes only the
                ' reported IMP1. It also takes Cap1 even when Cap1 is 0, replacing any earlier
                ' Cap2 or Cap3 choice.
                mConc("IMP1").Total = mConc("IMP1").Cap1
            End If

            '   CAPTURA DIRECTA DE CREDITO 80
            If mConc("CRED").Capturado Then
                ' Same as IMP1: CRED is forced to Cap1 after the split, so 51 and 51A keep the
                ' values computed from the earlier CRED.
                mConc("CRED").Total = mConc("CRED").Cap1
            End If

        Catch ex As Exception
            ' The error is shown and swallowed, so any concept totals already written stay as they
            ' are.
            MessageBox.Show("d_51_ISPT_ProporcionInversa (" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Projects the period's PGR1 to a monthly amount, computes the tax (IMP1), subsidy (SUBS,
    ''' SUBN) and credit (CRED) from the monthly brackets, scales each back to the period's days,
    ''' and splits the net into 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim mTrab As CLS_TRABAJADORc = Nothing
        Try
            mTrab = mTRABAJADOR
            Dim mConc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            '   VARIABLES DE OPERACION
            Dim mLimiteInferior As Double, mCuotaFija As Double, mExcedente As Double,
                 mLimiteInferiorSub As Double, mCuotaFijaSub As Double, mExcedenteSub As Double,
                 mSueldoGravado As Double, mImpuestoMarginal As Double, mSubsidio As Double,
                 mISPTtmp As Double, mCredito As Double
            Dim mTablaISPT As CLS_TABLAS_IMPUESTOS, mTablaSUB As CLS_TABLAS_IMPUESTOS, mTablaCRE As CLS_TABLAS_IMPUESTOS

            Dim mDiasProyectado As Double = gPARAMS02.DiasProyecta

            '   DIAS PROPORCIONALES DEL MES
            mDiasProyectado = 30.4166

            ' Period days are DNOM plus DPEND. Every monthly figure is divided by mDiasProyectado
            ' and multiplied by these days.
            Dim mDiasTotales As Double = mConc("DNOM").Total + mConc("DPEND").Total

            '   SUELDO PROYECTADO CALCULO DEL IMPUESTO Y SUBSIDIO
            mSueldoGravado = ((mConc("PGR1").Total) / mDiasTotales) * mDiasProyectado

            '   CAPTURA DIRECTA DE SALRIOS GRAVADOS
            If mConc("PGR1").Cap1 <> 0 Then
                ' A non-zero captured PGR1 replaces the total, whatever the Capturado flag says,
                ' and the monthly projection is redone from it. For example, 7500 over 15 days
                ' projects to 7500 / 15 × 30.4166 ≈ 15208.3.
                mConc("PGR1").Total = mConc("PGR1").Cap1
                mSueldoGravado = ((mConc("PGR1").Total) / mDiasTotales) * mDiasProyectado
            ElseIf mConc("PGR1").Cap2 <> 0 Then
                mConc("PGR1").Total = mConc("PGR1").Cap2
                mSueldoGravado = ((mConc("PGR1").Total) / mDiasTotales) * mDiasProyectado
            ElseIf mConc("PGR1").Cap3 <> 0 Then
                mConc("PGR1").Total = mConc("PGR1").Cap3
                mSueldoGravado = ((mConc("PGR1").Total) / mDiasTotales) * mDiasProyectado
            End If
            '   CONSULTAR TABLA DE IMPUESTOS
            mTablaISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSueldoGravado)
            mTablaSUB = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mSueldoGravado)
            mTablaCRE = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mSueldoGravado)

            '   CALCULO DEL ISPT
            mLimiteInferior = mTablaISPT.LimiteInferior
            mCuotaFija = mTablaISPT.CuotaFija
            mExcedente = mTablaISPT.Excedente / 100
            mImpuestoMarginal = ((mSueldoGravado - mLimiteInferior) * mExcedente) + mCuotaFija
            ' Converts the monthly tax back to the period. A monthly tax of 1521 over 15 days
            ' gives 1521 / 30.4166 × 15 ≈ 750.
            mConc("IMP1").Total = (mImpuestoMarginal / mDiasProyectado) * mDiasTotales
            '   CAPTURA DIRECTA AL 52
            If mConc("IMP1").Capturado Then
                If mConc("IMP1").Cap1 <> 0 Then
                    mConc("IMP1").Total = mConc("IMP1").Cap1
                ElseIf mConc("IMP1").Cap2 <> 0 Then
                    mConc("IMP1").Total = mConc("IMP1").Cap2
                ElseIf mConc("IMP1").Cap3 <> 0 Then
                    mConc("IMP1").Total = mConc("IMP1").Cap3
                End If
            End If

            '   CALCULO DEL SUBSIDIO AL EMPLEO 
            mLimiteInferiorSub = mTablaSUB.LimiteInferior
            mCuotaFijaSub = mTablaSUB.CuotaFija
            ' The subsidy multiplies the excess by both the ISPT table's Excedente and the subsidy
            ' table's Excedente, then applies gPARAMS02.FactorSubcidio.
            mExcedenteSub = mTablaSUB.Excedente / 100
            '   CALCULO DEL SUBSIDIO "C"
            mSubsidio = (((mSueldoGravado - mLimiteInferiorSub) * mExcedente * mExcedenteSub) + mCuotaFijaSub) * (gPARAMS02.FactorSubcidio)
            ' SUBS holds the factored subsidy and SUBN the remainder up to the unfactored amount.
            ' With an unfactored 400 and a hypothetical factor of 0.8, the monthly SUBS is 320 and
            ' SUBN is 80, each then scaled to the period days.
            mConc("SUBS").Total = (mSubsidio / mDiasProyectado) * mDiasTotales
            mConc("SUBN").Total = (((mSueldoGravado - mLimiteInferiorSub) * mExcedente * mExcedenteSub) + mCuotaFijaSub - mSubsidio) / mDiasProyectado * mDiasTotales

            '   PREPARACION INVERSO DEL CREDITO

            mCredito = mTablaCRE.CuotaFija
            ' The credit is the bracket's CuotaFija scaled to the period days. Any non-zero Cap
            ' replaces it, whatever the Capturado flag says.
            mConc("CRED").Total = mCredito / mDiasProyectado * mDiasTotales
            '   CAPTURA DIRECTA DEL CREDITO 80
            If mConc("CRED").Cap1 <> 0 Then
                mConc("CRED").Total = mConc("CRED").Cap1
            ElseIf mConc("CRED").Cap2 <> 0 Then
                mConc("CRED").Total = mConc("CRED").Cap2
            ElseIf mConc("CRED").Cap3 <> 0 Then
                mConc("CRED").Total = mConc("CRED").Cap3
            End If

            ' Net tax is IMP1 minus subsidy and credit, using IMP1 and CRED after any captured
            ' overrides.
            mISPTtmp = (mConc("IMP1").Total - (mConc("SUBS").Total + mConc("CRED").Total))
            If mISPTtmp > 0 Then
                mConc("51").Total = mISPTtmp
                mConc("51A").Total = 0
            Else
                mConc("51").Total = 0
                mConc("51A").Total = mISPTtmp
            End If

            '   CAPTURA DIRECTA DE ISPT 01
            If mConc("51").Capturado Then
                If mConc("51").Cap1 <> 0 Then
                    mConc("51").Total = mConc("51").Cap1
                ElseIf mConc("51").Cap2 <> 0 Then
                    mConc("51").Total = mConc("51").Cap2
                ElseIf mConc("51").Cap3 <> 0 Then
                    mConc("51").Total = mConc("51").Cap3
                End If
            End If

            '   CAPTURA DIRECTA DE ISPT 02
            If mConc("51A").Cap1 <> 0 Then
                ' The 51A override is not gated by Capturado and does not clear 51. A captured 51
                ' and a captured 51A can therefore both keep values.
                mConc("51A").Total = mConc("51A").Cap1
            ElseIf mConc("51A").Cap2 <> 0 Then
                mConc("51A").Total = mConc("51A").Cap2
            ElseIf mConc("51A").Cap3 <> 0 Then
                mConc("51A").Total = mConc("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    '-- Reglamento 86
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim mConc As CLS_COLLECTION_CONCEPTOS
        Dim mSueldoBase As Double
        Dim mTerminacionBase As Double
        Dim mTerminacionTasa As Double
        Dim mTerminacionImporte As Double
        Dim mNominaBase As Double
        Dim mNominaTasa As Double
        Dim mNominaImporte As Double
        Dim mDifISPT As Double
        Dim mSueldoDearmaceno As Double
        Dim mSueldoTerminacion As Double
        Dim mSueldo7 As Double
        Dim mSueldoNomina As Double
        Dim mDiasProyectado As Double

        '   IMPUESTOS DE TRABAJO DE SU SUELDO DIARIO
        Dim mImpCalSueldo As New CLS_IMPUESTOS
        '   IMPUESTOS DE TRABAJO DE SU SUELDO DIARIO + SUELDO BASE TERMINACION
        Dim mImpCalSueldoBase As New CLS_IMPUESTOS
        '   IMPUESTOS DE TRABAJO DE SU SUELDO DIARIO + SUELDO NOMINA
        Dim mImpCalSueldo7 As New CLS_IMPUESTOS

        Try
            mConc = mCONCEPTOS
            ' Reads the projection day count from the global parameters. That count sets both the
            ' baseline salary and the terminación share below.
            mDiasProyectado = gPARAMS02.DiasProyecta

            '   CALCULO DEPENDENCIA DEL REGLAMENTO
            mSueldoDearmaceno = mTRABAJADOR.SueldoDiario * mDiasProyectado

            ' Baseline tax on the daily salary times the projected days. Each extra income's rate
            ' below is the rise in ISPT over this baseline, divided by that income's monthly
            ' share.
            mImpCalSueldo.CalculoReglamento113SinSubsEmp_(mSueldoDearmaceno)

            ' A captured 51B takes Cap1 and skips everything else, including the special-period
            ' zeroing of 51, 51A, IMP1 and CRED.
            If mConc("51B").Capturado Then
                mConc("51B").Total = mConc("51B").Cap1
            Else

                If mConc("30").Reglamento = 86 Then
                    If mConc("51B").Capturado Then
                        mTerminacionImporte = mConc("51B").Cap1
                    Else
                        '   TERMINACION
                        mTerminacionBase = mConc("30").Total - mConc("EX30").Total
                        ' Monthly share of concept 30's taxable part. For example, a taxable 36500
                        ' with 30 projected days gives 3000.
                        mSueldoBase = (mTerminacionBase / 365) * mDiasProyectado
                        mSueldoTerminacion = mSueldoDearmaceno + mSueldoBase
                        mImpCalSueldoBase.CalculoReglamento113SinSubsEmp_(mSueldoTerminacion)
                        '   DIFERENCIA DEL ISPT DEL SUELDO NORMAL 
                        mDifISPT = mImpCalSueldoBase.ISPT - mImpCalSueldo.ISPT
                        ' A zero share would divide by zero, so the terminación tax is set to 0
                        ' instead.
                        If mSueldoBase <> 0 Then
                            '   TASA DE IMPUESTO DEL REGLAMENTO
                            mTerminacionTasa = mDifISPT / mSueldoBase
                            '   IMPORTE  DEL IMPUESTO DE LA TERMINACION
                            mTerminacionImporte = mTerminacionBase * mTerminacionTasa
                        Else
                            mTerminacionImporte = 0
                        End If
                        '   el importe del reglamento 86 no refleja cuando hay reversa de prima vacacional
                        If (mConc("890Z").Capturado Or mConc("590Z").Capturado) And (mConc("890Z").Cap1 <> 0 Or mConc("590Z").Cap1 <> 0) Then
                            ' This tests the Capturado and Cap1 of 890Z and 590Z. It does not test
                            ' the Totals that d_51D_AjusteAnualIspt writes into those concepts.
                            mTerminacionImporte = 0
                        End If
                    End If
                Else
                    mTerminacionImporte = 0
                End If

                '   NOMINA
                If mConc("21").Reglamento = 86 Then
                    ' Same method for concept 21. Here the monthly share uses a fixed 30.4 days
                    ' instead of gPARAMS02.DiasProyecta.
                    mNominaBase = mConc("21").Total - mConc("EX21").Total
                    mSueldo7 = (mNominaBase / 365) * 30.4
                    mSueldoNomina = mSueldoDearmaceno + mSueldo7
                    mImpCalSueldo7.CalculoReglamento113SinSubsEmp_(mSueldoNomina)
                    '   DIFERENCIA DEL ISPT DEL SUELDO NORMAL 
                    mDifISPT = mImpCalSueldo7.ISPT - mImpCalSueldo.ISPT
                    '   TASA DE IMPUESTO DEL REGLAMENTO
                    If mSueldo7 <> 0 Then
                        ' The rate is the ISPT increase divided by the monthly share, applied to
                        ' the whole taxable base of concept 21.
                        mNominaTasa = mDifISPT / mSueldo7
                        mNominaImporte = mNominaBase * mNominaTasa
                    Else
                        mNominaImporte = 0
                    End If
                Else
                    mNominaImporte = 0
                End If

                ' 51B carries the sum of both special taxes, each of which is 0 when its concept
                ' is not under Reglamento 86.
                mConc("51B").Total = mTerminacionImporte + mNominaImporte
                ' In periods flagged IsEspecial but not IsEspecial2, the regular tax concepts are
                ' cleared. 51B then is the only tax, as long as no ISPT method runs afterwards.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    mConc("51A").Total = 0
                    mConc("51").Total = 0

                    mConc("IMP1").Total = 0
                    mConc("CRED").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_ZENRANOR.d__REGLAMENTO_86 : " & ex.Message)
        End Try

    End Function
    ' Reglamento 79
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object

        Dim mDiasMes As Integer, mSueldoMes As Double, mTasaISPT As Double = 0,
            mImporte As Double

        ' CLS_IMPUESTOS computes the tax of the month's salary, and its ISPT property is read
        ' after the calculation call.
        Dim mImpuestos As New CLS_IMPUESTOS

        Try
            With mCONCEPTOS("51C")
                ' A captured 51C takes the first non-zero Cap. When all three are zero, it is set
                ' to 0 rather than left unchanged.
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
                    '   MES DEL PERIODO DE LA NOMINA
                    mDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    '   SUELDO MENSUAL
                    mSueldoMes = mTRABAJADOR.SueldoDiario * mDiasMes

                    '   CALCULO DEL IMPUESTO DEL SUELDO MENSUAL
                    mImpuestos.CalculoReglamento113_(mSueldoMes)

                    '   TASA DE ISPT PARA EL PERIODO MENSUAL
                    mTasaISPT = mImpuestos.ISPT / mSueldoMes

                    '   IMPUESTO RELATIVO AL SUELDO INTEGRADO 

                    mImporte = mCONCEPTOS("PGR3").Total * mTasaISPT


                    ' Applies the month's effective rate to PGR3. With a daily salary of 500 in a
                    ' 31-day month, the salary is 15500. If ISPT is 1550, the rate is 0.10, and a
                    ' PGR3 of 2000 gives 200. d_51C_AJUSTE_CREDITO_ also writes 51C, so call order
                    ' decides which value survives or how they add.
                    .Total = mImporte
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function

    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim mConc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A captured annual adjustment is moved into a deduction or a perception. A negative
            ' Cap1 of −1200 puts 1200 in 890Z, and a positive one goes to 590Z. Either replaces
            ' that concept's Total rather than adding to it.
            If mConc("51D").Capturado Then
                If mConc("51D").Cap1 <> 0 Then
                    If mConc("51D").Cap1 < 0 Then
                        mConc("890Z").Total = mConc("51D").Cap1 * -1
                    ElseIf mConc("51D").Cap1 > 0 Then
                        mConc("590Z").Total = mConc("51D").Cap1
                    End If
                End If
                mConc("51D").Cap1 = 0 ' no acumular 
                mConc("51D").Cap2 = 0 ' no acumular 
                mConc("51D").Cap3 = 0 ' no acumular 
                mConc("51D").Total = 0
                mConc("51D").Exento = 0
                ' With Capturado cleared and the Caps zeroed, a second call in the same run finds
                ' nothing to move.
                mConc("51D").Capturado = False
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function

    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim mConc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Only captured values are applied, whatever the Capturado flag says. When all Caps
            ' are zero, 51B keeps its current Total, such as a Reglamento 86 result.
            If mConc("51B").Cap1 <> 0 Then
                mConc("51B").Total = mConc("51B").Cap1
            ElseIf mConc("51B").Cap2 <> 0 Then
                mConc("51B").Total = mConc("51B").Cap2
            ElseIf mConc("51B").Cap3 <> 0 Then
                mConc("51B").Total = mConc("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try

    End Function

    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object

        Try
            Dim Saldo As CLS_SALDOS, mImporteCredito As Double

            ' A captured 51C takes Cap1 or 0 and skips the balance lookup entirely.
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            ElseIf mSALDOS IsNot Nothing Then
                '   Buscar si existe el CREDITO AL SALARIO
                For Each Saldo In mSALDOS
                    ' Each matching balance adds to 51C. With Saldo 1000 and Descuento 300, 700
                    ' remains, Total gains 300 and Saldo becomes 700. With Saldo 200 and Descuento
                    ' 300, Total gains 200 and Saldo becomes 0. If Saldo equals Descuento, the
                    ' full Saldo is added and Saldo becomes 0. With several matches, Total
                    ' accumulates but Saldo shows only the last one.
                    If Saldo.ClaveConcepto = "51C" Then
                        '   ¿Cuanto queda pendiente a descontar del saldo?
                        '   Total a descontar del saldo
                        mImporteCredito = Saldo.Saldo - Saldo.Descuento
                        '   Acumular el concepto de credito con lo descontado del saldo
                        mCONCEPTOS("51C").Total += IIf(mImporteCredito > 0, Saldo.Descuento, Saldo.Saldo)
                        '   Refleja el saldo final
                        mCONCEPTOS("51C").Saldo = IIf(mImporteCredito > 0, mImporteCredito, 0)
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function

    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                '   SUBSIDIO COMPLEMENTO SUBSIDIO HORAS EXTRAS Y PRIMA DOMINICAL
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

    '[ ] Exceso en Prima de RT
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                       ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mConc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, mTra As CLS_TRABAJADORc = mTRABAJADOR,
                mAnt As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mCuotaEx As Double, mCuotaPr As Double, mCuotaPe As Double,
                mCuotaIV As Double, mCuotaCV As Double

            '   Preparacion de UMA o Salario MInimo
            Dim mValorOciDf As Double = IIf(mConc("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Both reference values are the daily UMA when concept 52 has AplicaUma "SI", and the
            ' Federal District minimum wage otherwise.
            Dim mValorOci As Double = IIf(mConc("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


            Dim mDia As Double = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim mDiasAUS As Double
            Dim mDiasDescuento As Double
            Dim mDiasAcumuladas As Double

            '   Acumulado de Permisos sin goce de sueldo Fallas Injustificadas
            mDiasAcumuladas = mAnt("DAUS").AcumuladoMensual - mAnt("DIASP").AcumuladoMensual

            '   Descontar las incapacidades acumuladas del mes
            mDiasAcumuladas = mDiasAcumuladas - (mAnt("DIASM").AcumuladoMensual + mAnt("DIAST").AcumuladoMensual)

            '   restar una semana si es que se acumularon 
            If mDiasDescuento >= 7 Then
                mDiasAcumuladas = mDiasAcumuladas - 7
            Else
                mDiasAcumuladas = 0
            End If

            ' Current-period absence days. They reduce only the Ga and Cvt day counts, not the CV,
            ' CG and IV counts.
            mDiasAUS = mConc("DAUS").Total
            Dim mBaseDias = (mDiasAcumuladas + mDiasAUS)

            mBaseDias = IIf(mBaseDias < 0, 0, mBaseDias)

            '[ ] Las Ausencias no tienen proporcionalidad con el sueldo
            mBaseDias = 0

            ' Sum of every paid-day concept of the period. All contribution day counts start from
            ' this figure.
            Dim mDiasTrabajados As Double = mConc("DNOM").Total + mConc("DVAC").Total + mConc("DPEND").Total +
                                            mConc("DIASC").Total + mConc("SEPD").Total + mConc("DFXV").Total +
                                            mConc("DPXP").Total + mConc("DIASZ").Total

            '[ ] Existen meses que tienen el ultimo dia de pago a jefaturas 31 este se pasa al dia 28 sólo si es conf y quin

            Dim mSeDebePasarElUltimoDiaPagadoAlDiaInicialPARAP_ModificarElFactorDeIntegracionDePrimaVacacional As Boolean =
                (mDia = 31) And (Mid(mPERIODO.Categoria, 1, 1) = "Q") And (mPERIODO.IsMesFin) And
                (Mid(mTra.TipoTrabajador.Trim, 1, 1) = "C") And (gPARAMS02.PagoConfianza)

            Dim mConcim As CLS_CONCEPTO = mCONCEPTOS("52")
            ' The CV, CG and IV counts subtract incapacity days (DINCAP, DIASM, DIAST). With 15
            ' paid days and 2 of DINCAP, they are 13. One DAUS day more makes the Ga and Cvt
            ' counts 12.
            Dim mDiasExcedentesCV As Double = mDiasTrabajados - (mConc("DINCAP").Total + mConc("DIASM").Total + mConc("DIAST").Total)
            Dim mDiasExcedentesCG As Double = mDiasTrabajados - (mConc("DINCAP").Total + mConc("DIASM").Total + mConc("DIAST").Total)
            Dim mDiasExcedentesIV As Double = mDiasTrabajados - (mConc("DINCAP").Total + mConc("DIASM").Total + mConc("DIAST").Total)

            '   Diferencia de dias trabajados
            Dim mDiasExcedentesGa As Double = (mDiasTrabajados - mDiasAUS) - (mConc("DINCAP").Total + mConc("DIASM").Total + mConc("DIAST").Total)
            Dim mDiasExcedentesCvt As Double = (mDiasTrabajados - mDiasAUS) - (mConc("DINCAP").Total + mConc("DIASM").Total + mConc("DIAST").Total)

            ' A captured 52 takes Cap1, even if zero, and skips the whole calculation, so PCOSM
            ' and 52A are left untouched.
            If mConcim.Capturado Then
                mConcim.Total = mConcim.Cap1
            Else
                Dim mSueldoVar As Double = mTra.SueldoIntegrado
                ' Rate rows dated up to now, newest first. Only the newest row is used. When no
                ' row matches, every rate stays 0, and every quota computes to 0.
                Dim mConsulta() As DataRow = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                Dim mCuotaPatronal, mCuotaPensionado, mCuotaTrabajador, mCuotaCvtPatronal, mCuotaCvtTrabajador As Double,
                     mCuotaCvstPatronal, mCuotaCvstTrabajador As Integer, mRegistro As DataRow

                If mConsulta.Length > 0 Then
                    mRegistro = mConsulta(0)

                    mCuotaPatronal = IIf(Not IsDBNull(mRegistro("cpt")), mRegistro("cpt"), 0)

                    mCuotaPensionado = IIf(Not IsDBNull(mRegistro("pdt")), mRegistro("pdt"), 0)

                    mCuotaTrabajador = IIf(Not IsDBNull(mRegistro("crpt")), mRegistro("crpt"), 0)

                    mCuotaCvtPatronal = IIf(Not IsDBNull(mRegistro("ivt")), mRegistro("ivt"), 0)

                    mCuotaCvtTrabajador = IIf(Not IsDBNull(mRegistro("cvt")), mRegistro("cvt"), 0)

                    mCuotaCvstPatronal = IIf(Not IsDBNull(mRegistro("cvst")), mRegistro("cvst"), 0)

                    mCuotaCvstTrabajador = IIf(Not IsDBNull(mRegistro("ivst")), mRegistro("ivst"), 0)

                End If

                '---------------------------------------------------------------------------------------------
                '   Prestacion de dinero Por Ausentismo de enfermedad general o maternidad
                mCuotaEx = (mSueldoVar - (mValorOciDf * 3)) * (mCuotaPatronal / 100) * mDiasExcedentesCV
                ' Only salary above three times the reference value pays this quota. A salary of
                ' 400 with a reference of 100 leaves 100. At a hypothetical 1.1% over 13 days that
                ' is 100 × 0.011 × 13 = 14.3, and lower salaries are clamped to 0.
                If mCuotaEx < 0 Then
                    mCuotaEx = 0
                End If
                ' These two quotas apply their rates to the full integrated salary, with no
                ' threshold or cap.
                mCuotaPr = mSueldoVar * (mCuotaPensionado / 100) * mDiasExcedentesCG
                mCuotaPe = mSueldoVar * (mCuotaTrabajador / 100) * mDiasExcedentesIV

                ' The base is capped at the multiplier times the reference value. A multiplier of
                ' 25 and a reference of 100 cap it at 2500, so a salary of 3000 is charged on
                ' 2500.
                If mTra.SueldoIntegrado >= (mCuotaCvstTrabajador * mValorOciDf) Then
                    mCuotaIV = (mValorOciDf * mCuotaCvstTrabajador) * (mCuotaCvtPatronal / 100) * mDiasExcedentesGa
                Else
                    mCuotaIV = (mTra.SueldoIntegrado * (mCuotaCvtPatronal / 100) * mDiasExcedentesGa)
                End If


                ' Same cap for the second quota, using the other multiplier and rate read from the
                ' same row.
                If mTra.SueldoIntegrado >= (mCuotaCvstPatronal * mValorOciDf) Then
                    mCuotaCV = (mValorOciDf * mCuotaCvstPatronal) * (mCuotaCvtTrabajador / 100) * mDiasExcedentesCvt
                Else
                    mCuotaCV = (mTra.SueldoIntegrado) * (mCuotaCvtTrabajador / 100) * mDiasExcedentesCvt
                End If

                If mCuotaEx < 0 Then
                    mCuotaEx = 0
                End If


                ' A worker earning at most the minimum wage pays nothing in 52, and the quotas go
                ' to PCOSM instead. This compares against SalarioMinimoDf even when UMA was chosen
                ' above. Otherwise 52 takes the sum and 52A is cleared.
                If mTra.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mConcim.Total = 0
                    mConc("PCOSM").Total = mCuotaEx + mCuotaPr + mCuotaPe + mCuotaIV + mCuotaCV
                Else
                    mConcim.Total = mCuotaEx + mCuotaPr + mCuotaPe + mCuotaIV + mCuotaCV
                    mConc("52A").Total = 0
                End If
            End If
        Catch ex As Exception
            ' The error is shown and swallowed, so the concept totals keep whatever values they
            ' had when the failure occurred.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function
#End Region

End Class
