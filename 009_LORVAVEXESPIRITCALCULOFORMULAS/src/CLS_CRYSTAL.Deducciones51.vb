' Computes the withholding-tax concepts in the 51 family for one worker and period, writing
' results into the Total field and sometimes into Saldo, Exento or Gravado of the concept
' collection passed in. The main path, d_51_ISPT_ProyectaSUBSMen, projects a monthly taxable base
' from current and month-accumulated amounts, reads the 113 and 115 tax tables, spreads tax and
' credit over the remaining periods of the month, and nets them into 51 or 51A. d_51_ISPT_SA_ does
' a similar calculation against a fixed 30.4166-day month, and the remaining methods compute 51B,
' 51C, 51D and 51G adjustments or copy captured values. Captured values in Cap1, Cap2 or Cap3
' override computed totals. Every method catches its own exceptions and shows a message box
' instead of passing them on.
Option Strict Off
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CRYSTAL
    Implements I_FORMULARIO

#Region "IMPUESTO ISPT"
    ''' <summary>
    ''' Works on shared concept objects, so results go into the concepts collection and the
    ''' period-to-date values come from anuales. Steps run in a fixed order: project the base,
    ''' compute IMP1 and CRED, move negative month-end amounts to 890Z and 590Z, net into 51 or 51A,
    ''' apply the Operacion "F" reset, then apply captured 51 and 51A values.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, Operacion As String)
        Dim trab As CLS_TRABAJADORc
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim periodo As CLS_PERIODO
        Dim anuales As CLS_COLLECTION_CONCEPTOS
        Dim impuesto As CLS_TABLAS_IMPUESTOS
        Dim credito As CLS_TABLAS_IMPUESTOS
        Dim Base_Gravable_F As Double

        Try
            trab = mTRABAJADOR
            conceptos = mCONCEPTOS
            periodo = mPERIODO
            anuales = mANUALES

            Dim limiteInf As Double
            Dim cuotaFija As Double
            Dim excedente As Double
            Dim IMSS_ISR As Double
            ' Cap on the credit the month may accumulate, enforced after CRED is computed.
            Dim LimiteCredito As Double = CLS_TABLAS_IMPUESTOS.GetTopeCRED
            Dim CRED As Double
            ' Days used to scale the average daily taxable amount up to a monthly base when the
            ' month is not yet closed.
            Dim DiasProyecta As Double = gPARAMS02.DiasProyecta
            Dim SecuenciasRestantes As Double
            Dim DiasPorPeriodo As Integer
            Dim DiasDelMes As Double

            ' Counts the current sequence as remaining. Example: SecuenciasMes 4 and
            ' SecuenciaActual 2 give 3 remaining; the guard below keeps the value at least 1,
            ' because it is used as a divisor.
            SecuenciasRestantes = (periodo.SecuenciasMes - periodo.SecuenciaActual) + 1

            If SecuenciasRestantes <= 0 Then SecuenciasRestantes = 1
            ' Any category other than "SEMANAL" is treated as 15 days. IIf evaluates both branches
            ' and returns Object, which Option Strict Off converts implicitly.
            DiasPorPeriodo = IIf(periodo.Categoria = "SEMANAL", 7, 15)
            DiasDelMes = IIf(periodo.IsMesFin, 0, SecuenciasRestantes * DiasPorPeriodo)
            If DiasDelMes > 0 Then DiasDelMes = DiasDelMes - DiasPorPeriodo
            ' Remaining days including the current period, and 0 at month end. Example: quincenal
            ' with 2 remaining gives 30. It is a divisor only in the non-month-end quincenal
            ' branches, where it is positive.
            Dim DiasDelMesTrans As Double = IIf(periodo.IsMesFin, 0, SecuenciasRestantes * DiasPorPeriodo)
            Dim DiasMesCompleto As Double = periodo.SecuenciasMes * DiasPorPeriodo
            ' Days counted in the current period from DVIG, DPEND, DVAC and SEPD. The sum below
            ' adds the month's accumulated values of the same four concepts.
            Dim DiasTotales As Double = conceptos("DVIG").Total +
                                        conceptos("DPEND").Total +
                                         conceptos("DVAC").Total +
                                         conceptos("SEPD").Total
            Dim SecuenciasPasadas As Integer
            ' The Double sum is stored in an Integer. Under Option Strict Off it is rounded to the
            ' nearest integer, with ties going to the even number.
            SecuenciasPasadas = DiasTotales +
                                anuales("DVIG").AcumuladoMensual +
                                anuales("DPEND").AcumuladoMensual +
                                anuales("DVAC").AcumuladoMensual +
                                anuales("SEPD").AcumuladoMensual
            ' Checked in order: captured PGR1 or PSGR amounts replace the base outright. At month
            ' end the base is the actual month total. Otherwise the month-to-date amount is
            ' averaged per day and projected.
            If conceptos("PGR1").Capturado = True Or
               conceptos("PSGR").Capturado = True Then

                ' A concept that is not captured gets its Total reset to 0 here, so only captured
                ' amounts form the base.
                conceptos("PGR1").Total = IIf(conceptos("PGR1").Capturado = True, conceptos("PGR1").Cap1, 0)
                conceptos("PSGR").Total = IIf(conceptos("PSGR").Capturado = True, conceptos("PSGR").Cap1, 0)
                Base_Gravable_F = conceptos("PGR1").Total + conceptos("PSGR").Total
            ElseIf periodo.IsMesFin Then
                Base_Gravable_F = anuales("PGR1").AcumuladoMensual + conceptos("PGR1").Total + anuales("PSGR").AcumuladoMensual + conceptos("PSGR").Total
            ElseIf SecuenciasPasadas > 0 Then
                ' Example: accumulated plus current taxable amount of 8000 over 20 days with
                ' DiasProyecta 30.4 gives 8000 / 20 * 30.4 = 12160.
                Base_Gravable_F = ((anuales("PGR1").AcumuladoMensual + conceptos("PGR1").Total + anuales("PSGR").AcumuladoMensual + conceptos("PSGR").Total) /
                                           SecuenciasPasadas * DiasProyecta)
            ElseIf SecuenciasPasadas = 0 And conceptos("PGR1").Total + conceptos("PSGR").Total > 0 Then
                Base_Gravable_F = conceptos("PGR1").Total + conceptos("PSGR").Total
            End If

            If Base_Gravable_F > 0 Then

                ' Both table entries are read for the same projected base: 113 supplies the tax
                ' bracket and 115 the credit amount.
                impuesto = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Base_Gravable_F)
                credito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Base_Gravable_F)
                ' A captured IMP1 skips the whole tax computation, including the per-category
                ' splitting below.
                If conceptos("IMP1").Capturado = True Then
                    conceptos("IMP1").Total = conceptos("IMP1").Cap1
                Else
                    limiteInf = impuesto.LimiteInferior
                    cuotaFija = impuesto.CuotaFija
                    excedente = impuesto.Excedente / 100
                    ' Example: base 12160, LimiteInferior 10000, Excedente 20 (percent), CuotaFija
                    ' 1000 gives 2160 * 0.2 + 1000 = 1432 of monthly tax.
                    IMSS_ISR = ((Base_Gravable_F - limiteInf) * excedente) + cuotaFija

                    If periodo.Categoria = "SEMANAL" Then
                        If periodo.IsMesFin Then
                            ' When no days exist this month or in the current period, the tax is
                            ' forced to 0 rather than charged.
                            If SecuenciasPasadas + DiasTotales = 0 Then
                                conceptos("IMP1").Total = 0
                            Else
                                ' At month end the period takes the full monthly tax minus what
                                ' was already withheld this month. This can be negative, which is
                                ' handled through 890Z below.
                                conceptos("IMP1").Total = (IMSS_ISR - anuales("IMP1").AcumuladoMensual)
                            End If
                        Else
                            If SecuenciasPasadas + DiasTotales = 0 Then
                                conceptos("IMP1").Total = 0
                            Else
                                ' Example: 1432 monthly tax, 600 already withheld, 3 remaining
                                ' sequences gives (1432 - 600) / 3 = 277.33.
                                conceptos("IMP1").Total = ((IMSS_ISR - anuales("IMP1").AcumuladoMensual) / SecuenciasRestantes)
                            End If
                        End If
                    End If
                    ' A category that is neither SEMANAL nor QUINCENAL leaves IMP1.Total as it was
                    ' before this method ran.
                    If periodo.Categoria = "QUINCENAL" Then
                        If periodo.IsMesFin Then
                            If SecuenciasPasadas + DiasTotales = 0 Then
                                conceptos("IMP1").Total = 0
                            Else
                                conceptos("IMP1").Total = (IMSS_ISR - anuales("IMP1").AcumuladoMensual)
                            End If
                        Else
                            If SecuenciasPasadas + DiasTotales = 0 Then
                                conceptos("IMP1").Total = 0
                            Else
                                ' Quincenal periods before month end prorate by days instead of
                                ' deducting the accumulated amount. Example: 1432 / 30 * 15 = 716.
                                conceptos("IMP1").Total = ((IMSS_ISR / DiasDelMesTrans) * DiasTotales)
                            End If
                        End If
                    End If
                End If

                If conceptos("CRED").Capturado = True Then
                    conceptos("CRED").Total = conceptos("CRED").Cap1
                Else
                    ' The credit is the fixed amount of the table 115 entry for the projected
                    ' base; it follows the same SEMANAL and QUINCENAL split as the tax.
                    CRED = credito.CuotaFija
                    If CRED > 0 Then
                        If periodo.Categoria = "SEMANAL" Then
                            If periodo.IsMesFin Then
                                If SecuenciasPasadas + DiasTotales = 0 Then
                                    conceptos("CRED").Total = 0
                                Else
                                    conceptos("CRED").Total = CRED - anuales("CRED").AcumuladoMensual
                                End If
                            Else
                                If SecuenciasPasadas + DiasTotales = 0 Then
                                    conceptos("CRED").Total = 0
                                Else
                                    conceptos("CRED").Total = ((CRED - anuales("CRED").AcumuladoMensual) / SecuenciasRestantes)
                                End If
                            End If
                        End If
                        If periodo.Categoria = "QUINCENAL" Then
                            If periodo.IsMesFin Then
                                If SecuenciasPasadas + DiasTotales = 0 Then
                                    conceptos("CRED").Total = 0
                                Else
                                    conceptos("CRED").Total = CRED - anuales("CRED").AcumuladoMensual
                                End If
                            Else
                                If SecuenciasPasadas + DiasTotales = 0 Then
                                    conceptos("CRED").Total = 0
                                Else
                                    conceptos("CRED").Total = ((CRED / DiasDelMesTrans) * DiasTotales)
                                End If
                            End If
                        End If
                        ' Example: limit 400, accumulated 300, computed 150 gives 450 > 400, so
                        ' CRED becomes 100.
                        If (anuales("CRED").AcumuladoMensual + conceptos("CRED").Total) > LimiteCredito Then
                            conceptos("CRED").Total = (LimiteCredito - anuales("CRED").AcumuladoMensual)
                        End If
                    Else
                        ' With no credit for this base, CRED is 0. At month end any credit already
                        ' given this month is reversed as a negative amount, which then flows to
                        ' 590Z.
                        conceptos("CRED").Total = 0
                        If periodo.IsMesFin = True And anuales("CRED").AcumuladoMensual > 0 Then
                            conceptos("CRED").Total = anuales("CRED").AcumuladoMensual * (-1)

                        End If
                    End If
                End If
            Else
                ''IMP1
                conceptos("IMP1").Total = 0
                conceptos("CRED").Total = 0
            End If

            ' A captured 890Z wins. Otherwise, at month end a negative IMP1 is moved into 890Z as
            ' a positive amount, and IMP1 is cleared.
            If conceptos("890Z").Capturado = True Then
                conceptos("890Z").Total = conceptos("890Z").Cap1
            Else
                If periodo.IsMesFin = True And conceptos("IMP1").Total < 0 Then
                    conceptos("890Z").Total = conceptos("IMP1").Total * (-1)
                    conceptos("IMP1").Total = 0
                End If
            End If

            If conceptos("590Z").Capturado = True Then
                conceptos("590Z").Total = conceptos("590Z").Cap1
            Else
                ' Same as 890Z for the credit: a negative month-end CRED becomes a positive 590Z,
                ' and CRED is cleared.
                If periodo.IsMesFin = True And conceptos("CRED").Total < 0 Then
                    conceptos("590Z").Total = conceptos("CRED").Total * (-1)
                    conceptos("CRED").Total = 0
                End If
            End If


            ' Net tax after the credit, computed from IMP1 and CRED after the 890Z and 590Z moves.
            Dim RZZZZ As Double = conceptos("IMP1").Total - conceptos("CRED").Total

            ' At month end a positive net goes to 51 and a negative net to 51A. A net of exactly 0
            ' leaves both concepts as they were.
            If periodo.IsMesFin = True Then
                If RZZZZ > 0 Then
                    conceptos("51").Total = RZZZZ
                    conceptos("51A").Total = 0
                ElseIf RZZZZ < 0 Then
                    conceptos("51").Total = 0
                    conceptos("51A").Total = RZZZZ
                End If
            Else
                ' Before month end a negative net is not carried into 51A; CRED is lowered to
                ' equal IMP1 so the two cancel. 51 is not touched in this case.
                If periodo.IsMesFin = False And RZZZZ < 0 Then
                    conceptos("51A").Total = 0
                    conceptos("CRED").Total = conceptos("IMP1").Total
                ElseIf periodo.IsMesFin = False And RZZZZ > 0 Then
                    conceptos("51").Total = RZZZZ
                End If
            End If

            ' For Operacion "F", any negative net or any nonzero 590Z or 890Z clears all four
            ' result concepts and makes CRED equal IMP1, so the period nets to zero.
            If Operacion = "F" And (RZZZZ < 0 Or Not conceptos("590Z").Total = 0 Or Not conceptos("890Z").Total = 0) Then
                conceptos("51").Total = 0
                conceptos("51A").Total = 0
                conceptos("590Z").Total = 0
                conceptos("890Z").Total = 0
                conceptos("CRED").Total = conceptos("IMP1").Total
            End If

            ' Captured 51 and 51A are applied last and override everything above. If both are
            ' captured, 51A wins, because its block runs second and zeroes 51.
            If conceptos("51").Capturado = True Then
                conceptos("51").Total = conceptos("51").Cap1
                conceptos("51A").Total = 0
            End If
            If conceptos("51A").Capturado = True Then
                conceptos("51A").Total = conceptos("51A").Cap1
                conceptos("51").Total = 0
            End If

        Catch ex As Exception
            ' Errors are only shown, not rethrown, so totals written before the failure remain in
            ' the collection.
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & trab.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes per-period tax, subsidy and credit by scaling the period's taxable amount to a
    ''' 30.4166-day month, applying the tables, and prorating back by the days worked. The
    ''' configured DiasProyecta is overwritten below.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim trab As CLS_TRABAJADORc

        Try
            trab = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim limiteInf As Double
            Dim cuotaFija As Double
            Dim excedente As Double
            Dim Imp_Sub As Double
            Dim Tasa_Excedente As Double
            Dim Subsidio_108 As Double
            Dim DiasProyecta As Double = gPARAMS02.DiasProyecta
            Dim Dias As Double
            Dim Espirit_SE_R_F As Double
            Dim IMSS_ISR As Double


            DiasProyecta = 30.4166
            ' Days worked in the period are DNOM plus DPEND. Both the projection and the prorating
            ' back use this figure.
            Dias = (conceptos("DNOM").Total + conceptos("DPEND").Total)
            ' Example: PGR1 4000 over 15 days gives 4000 / 15 * 30.4166 = 8111.09 as the
            ' monthly-equivalent base.
            Espirit_SE_R_F = (conceptos("PGR1").Total / Dias) * DiasProyecta
            ' The first nonzero of Cap1, Cap2, Cap3 replaces PGR1 and recomputes the base. This
            ' depends only on the captured values, not on the Capturado flag.
            If conceptos("PGR1").Cap1 <> 0 Then
                conceptos("PGR1").Total = conceptos("PGR1").Cap1
                Espirit_SE_R_F = (conceptos("PGR1").Total / Dias) * DiasProyecta
            ElseIf conceptos("PGR1").Cap2 <> 0 Then
                conceptos("PGR1").Total = conceptos("PGR1").Cap2
                Espirit_SE_R_F = (conceptos("PGR1").Total / Dias) * DiasProyecta
            ElseIf conceptos("PGR1").Cap3 <> 0 Then
                conceptos("PGR1").Total = conceptos("PGR1").Cap3
                Espirit_SE_R_F = (conceptos("PGR1").Total / Dias) * DiasProyecta
            End If

            ' The variable subsidio holds the table 113 entry that drives IMP1, impuesto holds the
            ' table 114 entry that drives SUBS and SUBN, and credito holds the table 115 entry.
            Dim subsidio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Espirit_SE_R_F)
            Dim impuesto As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Espirit_SE_R_F)
            Dim credito As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Espirit_SE_R_F)

            limiteInf = subsidio.LimiteInferior
            cuotaFija = subsidio.CuotaFija
            excedente = subsidio.Excedente / 100

            Imp_Sub = (((Espirit_SE_R_F - limiteInf) * excedente) + cuotaFija)
            ' The monthly tax is prorated back to the period. Example: 8111.09 base with a monthly
            ' tax of 700 over 15 days gives 700 / 30.4166 * 15 = 345.21.
            conceptos("IMP1").Total = ((Imp_Sub / DiasProyecta) * Dias)

            If conceptos("IMP1").Capturado = True Then
                If conceptos("IMP1").Cap1 <> 0 Then
                    conceptos("IMP1").Total = conceptos("IMP1").Cap1
                ElseIf conceptos("IMP1").Cap2 <> 0 Then
                    conceptos("IMP1").Total = conceptos("IMP1").Cap2
                ElseIf conceptos("IMP1").Cap3 <> 0 Then
                    conceptos("IMP1").Total = conceptos("IMP1").Cap3
                End If
            End If

            limiteInf = impuesto.LimiteInferior
            cuotaFija = impuesto.CuotaFija
            Tasa_Excedente = impuesto.Excedente / 100
            ' Uses the table 113 rate held in excedente together with the table 114 rate and fixed
            ' amount. The result is scaled by gPARAMS02.FactorSubcidio, and the unscaled remainder
            ' goes to SUBN below.
            Subsidio_108 = (((Espirit_SE_R_F - limiteInf) * excedente * Tasa_Excedente) + cuotaFija) * gPARAMS02.FactorSubcidio

            conceptos("SUBS").Total = (Subsidio_108 / DiasProyecta) * Dias

            ' SUBN is the same table 114 amount minus its FactorSubcidio share, prorated to the
            ' period's days.
            conceptos("SUBN").Total = ((((Espirit_SE_R_F - limiteInf) * excedente * Tasa_Excedente) + cuotaFija) - Subsidio_108) / DiasProyecta * Dias

            IMSS_ISR = credito.CuotaFija

            ' The credit is the table 115 fixed amount prorated to the period. A nonzero captured
            ' value replaces it, again without checking Capturado.
            conceptos("CRED").Total = (IMSS_ISR / DiasProyecta) * Dias

            If conceptos("CRED").Cap1 <> 0 Then
                conceptos("CRED").Total = conceptos("CRED").Cap1
            ElseIf conceptos("CRED").Cap2 <> 0 Then
                conceptos("CRED").Total = conceptos("CRED").Cap2
            ElseIf conceptos("CRED").Cap3 <> 0 Then
                conceptos("CRED").Total = conceptos("CRED").Cap3
            End If

            ' Net tax is IMP1 minus subsidy and credit. A net of 0 or less goes to 51A, so a zero
            ' net sets both 51 and 51A to 0.
            Dim RZZZZ As Double = conceptos("IMP1").Total - (conceptos("SUBS").Total + conceptos("CRED").Total)

            If RZZZZ > 0 Then
                conceptos("51").Total = RZZZZ
                conceptos("51A").Total = 0
            Else
                conceptos("51").Total = 0
                conceptos("51A").Total = RZZZZ
            End If

            If conceptos("51").Capturado = True Then
                If conceptos("51").Cap1 <> 0 Then
                    conceptos("51").Total = conceptos("51").Cap1
                ElseIf conceptos("51").Cap2 <> 0 Then
                    conceptos("51").Total = conceptos("51").Cap2
                ElseIf conceptos("51").Cap3 <> 0 Then
                    conceptos("51").Total = conceptos("51").Cap3
                End If
            End If
            ' Unlike 51, this override for 51A depends only on nonzero captured values, not on the
            ' Capturado flag.
            If conceptos("51A").Cap1 <> 0 Then
                conceptos("51A").Total = conceptos("51A").Cap1
            ElseIf conceptos("51A").Cap2 <> 0 Then
                conceptos("51A").Total = conceptos("51A").Cap2
            ElseIf conceptos("51A").Cap3 <> 0 Then
                conceptos("51A").Total = conceptos("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & trab.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes 51B as the tax on taxable parts of concepts 30 and 21 marked as Reglamento86. Each
    ''' is taxed at the marginal rate obtained by spreading the amount over a 30-day month.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim impuestos51F As Double
        Dim impuestos51C As Double
        Dim Dias_Unidad_Tiempo As Integer
        Dim GravadoActualMensual As Double
        Dim SueldoDiarioIntegrado As Double
        Dim GravadoElegible As Double
        Dim ISRFactorMensualPGR1 As Double
        Dim ISRFactorMensualPSGR As Double
        Dim ISRConFactorMensual As Double

        ' Separate instances keep each ISPT result apart, so the salary-only result in cls_ISR_1
        ' stays available for both differences below.
        Dim cls_ISR_1 As New CLS_IMPUESTOS
        Dim cls_ISR_2 As New CLS_IMPUESTOS
        Dim cls_ISR_3 As New CLS_IMPUESTOS
        Try
            conceptos = mCONCEPTOS
            Dias_Unidad_Tiempo = 30
            ' A 30-day monthly salary from the daily salary; its ISR is the baseline that the
            ' marginal tax is measured against.
            SueldoDiarioIntegrado = mTRABAJADOR.SueldoDiario * Dias_Unidad_Tiempo

            cls_ISR_1.CalculoReglamento113_(SueldoDiarioIntegrado)

            If conceptos("30").Reglamento = enumReglamentoISPT.Reglamento86 Then
                ' For concept 30, a captured 51B takes priority. Next comes a captured 51D, but
                ' only when its Cap3 is 1; with any other Cap3 value, concept 30 adds 0.
                If conceptos("51B").Capturado = True Then
                    impuestos51F = conceptos("51B").Cap1
                Else
                    If conceptos("51D").Capturado = True Then
                        If conceptos("51D").Cap3 = 1 Then
                            impuestos51F = conceptos("51D").Cap1
                        End If
                    Else
                        ' Example: 7300 taxable gives 7300 / 365 * 30 = 600 eligible. If ISR(9000)
                        ' = 800 and ISR(9600) = 920, the rate is 120 / 600 = 0.2, so the tax is
                        ' 7300 * 0.2 = 1460.
                        GravadoActualMensual = conceptos("30").Total - conceptos("EX30").Total
                        GravadoElegible = GravadoActualMensual / 365 * Dias_Unidad_Tiempo
                        ISRFactorMensualPGR1 = SueldoDiarioIntegrado + GravadoElegible
                        cls_ISR_2.CalculoReglamento113_(ISRFactorMensualPGR1)
                        ISRConFactorMensual = cls_ISR_2.ISPT - cls_ISR_1.ISPT
                        ' A zero eligible amount would be a zero divisor in the rate, so the tax
                        ' is set to 0 instead.
                        If GravadoElegible <> 0 Then
                            ISRFactorMensualPSGR = ISRConFactorMensual / GravadoElegible
                            impuestos51F = GravadoActualMensual * ISRFactorMensualPSGR
                        Else
                            impuestos51F = 0
                        End If
                    End If
                End If
            Else
                impuestos51F = 0
            End If
            ' Concept 21 follows the same marginal-rate steps using EX21, without the captured 51B
            ' or 51D shortcuts.
            If conceptos("21").Reglamento = enumReglamentoISPT.Reglamento86 Then
                GravadoActualMensual = conceptos("21").Total - conceptos("EX21").Total
                GravadoElegible = GravadoActualMensual / 365 * Dias_Unidad_Tiempo
                ISRFactorMensualPGR1 = SueldoDiarioIntegrado + GravadoElegible
                cls_ISR_3.CalculoReglamento113_(ISRFactorMensualPGR1)
                ISRConFactorMensual = cls_ISR_3.ISPT - cls_ISR_1.ISPT
                If GravadoElegible <> 0 Then
                    ISRFactorMensualPSGR = ISRConFactorMensual / GravadoElegible
                    impuestos51C = GravadoActualMensual * ISRFactorMensualPSGR
                Else
                    impuestos51C = 0
                End If
            Else
                impuestos51C = 0
            End If
            conceptos("51B").Total = impuestos51F + impuestos51C
            ' The combined adjustment is never allowed below zero.
            If conceptos("51B").Total < 0 Then conceptos("51B").Total = 0

            ' In a period flagged IsEspecial but not IsEspecial2, the regular tax concepts are
            ' cleared so only 51B applies.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                conceptos("51A").Total = 0
                conceptos("51").Total = 0
                conceptos("IMP1").Total = 0
                conceptos("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
     
    'AJUSTE DEL MES ANTERIOR
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim DiasDelMes As Integer
        Dim SueldoCorrespondiente As Double
        Dim PorcentajeTasaImpuesto As Double = 0
        Dim ImpuestoAFavor As Double
        Dim Cls_ISR As New CLS_IMPUESTOS
        ' Sets 51C from the first nonzero captured value, or 0 if all are zero. Otherwise it
        ' applies the effective ISR rate of a full calendar month's salary to PGR3.
        Try
            Dim concepto_51C As CLS_CONCEPTO = mCONCEPTOS("51C")
            If concepto_51C.Capturado = True Then
                If concepto_51C.Cap1 <> 0 Then
                    concepto_51C.Total = concepto_51C.Cap1
                ElseIf concepto_51C.Cap2 <> 0 Then
                    concepto_51C.Total = concepto_51C.Cap2
                ElseIf concepto_51C.Cap3 <> 0 Then
                    concepto_51C.Total = concepto_51C.Cap3
                Else
                    concepto_51C.Total = 0
                End If
            Else
                ' Uses the actual number of days in the month of the period's start date, so
                ' February and 31-day months give different salaries.
                DiasDelMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                SueldoCorrespondiente = mTRABAJADOR.SueldoDiario * DiasDelMes
                Cls_ISR.CalculoReglamento113_(SueldoCorrespondiente)
                PorcentajeTasaImpuesto = Cls_ISR.ISPT / SueldoCorrespondiente
                ' Example: daily salary 300 in a 31-day month gives 9300. ISPT 930 gives a rate of
                ' 0.1, so a PGR3 of 2000 gives 200.
                ImpuestoAFavor = mCONCEPTOS("PGR3").Total * PorcentajeTasaImpuesto
                concepto_51C.Total = ImpuestoAFavor
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    'AJUSTE POR CAMBIO DE TRABAJADOR AL SIGUIENTE MES
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Only a captured 51D is set: Cap3 = 0 uses Cap1, and any other Cap3 sets 0.01. When
            ' not captured, Total keeps its prior value.
            Dim concepto_51D As CLS_CONCEPTO = mCONCEPTOS("51D")
            If concepto_51D.Capturado = True Then
                If concepto_51D.Cap3 = 0 Then
                    concepto_51D.Total = concepto_51D.Cap1
                Else
                    concepto_51D.Total = 0.01
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
    'AJUSTE DE ANUAL DE IMPUESTO
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Takes the first nonzero of Cap1, Cap2, Cap3 for 51B, regardless of Capturado. If all
        ' three are zero, the Total is left unchanged.
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If conceptos("51B").Cap1 <> 0 Then
                conceptos("51B").Total = conceptos("51B").Cap1
            ElseIf conceptos("51B").Cap2 <> 0 Then
                conceptos("51B").Total = conceptos("51B").Cap2
            ElseIf conceptos("51B").Cap3 <> 0 Then
                conceptos("51B").Total = conceptos("51B").Cap3
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function
    'AJUSTE DEL CREDITO
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' When captured, only Cap1 is used, and a zero Cap1 clears the Total. Otherwise the
            ' amount is drawn from pending balances.
            If mCONCEPTOS("51C").Capturado = True Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If

            Else
                If Not mSALDOS Is Nothing Then
                    For Each saldo As CLS_SALDOS In mSALDOS
                        If saldo.ClaveConcepto = "51C" Then
                            Dim ImporteRestante As Double
                            ' Example: Saldo 500 and Descuento 200 add 200 and leave Saldo 300.
                            ' Saldo 150 and Descuento 200 add 150 and leave Saldo 0.
                            ImporteRestante = saldo.Saldo - saldo.Descuento
                            ' The Total accumulates with += from its current value. With several
                            ' matching balances, the amounts add up, but Saldo reflects only the
                            ' last one processed.
                            mCONCEPTOS("51C").Total += IIf(ImporteRestante > 0, saldo.Descuento, saldo.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(ImporteRestante > 0, ImporteRestante, 0)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
    'COMPLEMENTO DE  SUBSIDIO AL EMPLEO
    Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Takes the first nonzero captured value for 51E. If all three are zero, the Total is
            ' left unchanged.
            If conceptos("51E").Cap1 <> 0 Then
                conceptos("51E").Total = conceptos("51E").Cap1
            ElseIf conceptos("51E").Cap2 <> 0 Then
                conceptos("51E").Total = conceptos("51E").Cap2
            ElseIf conceptos("51E").Cap3 <> 0 Then
                conceptos("51E").Total = conceptos("51E").Cap3
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function
    'ISR POR RLISR ARTÍCULO 148-147
    Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Captured Cap1 replaces the Total. Exento and Gravado are zeroed whether or not the
            ' value was captured.
            If conceptos("51B").Capturado = True Then
                conceptos("51B").Total = conceptos("51B").Cap1
            End If
            conceptos("51B").Exento = 0
            conceptos("51B").Gravado = 0
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function
    'ISR POR INDEMNIZACIÓN
    Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Same pattern as 51B: the captured Cap1 sets the Total, and the exempt and taxable
            ' parts are always cleared.
            If conceptos("51C").Capturado = True Then
                conceptos("51C").Total = conceptos("51C").Cap1
            End If
            conceptos("51C").Exento = 0
            conceptos("51C").Gravado = 0
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function
    'ISR POR AJUSTE ANUAL
    Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Captured Cap1 sets the Total, with exempt and taxable parts always cleared. This
            ' does not apply the Cap3 rule used by d_51D_AjusteAnualIspt.
            If conceptos("51D").Capturado = True Then
                conceptos("51D").Total = conceptos("51D").Cap1
            End If
            conceptos("51D").Exento = 0
            conceptos("51D").Gravado = 0
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function
    'AJUSTE MES INTERIOR SUBSIDIO AL EMPLEO
    Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Captured Cap1 sets the Total, and Exento and Gravado are always cleared.
            If conceptos("51E").Capturado = True Then
                conceptos("51E").Total = conceptos("51E").Cap1
            End If
            conceptos("51E").Exento = 0
            conceptos("51E").Gravado = 0
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function
#End Region
    Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim total_51G As Double

            ' A flat 10 percent of 01A, with no captured override. Example: 01A of 5000 gives 500.
            total_51G = conceptos("01A").Total * 0.1

            conceptos("51G").Total = total_51G
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function
    Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Captured Cap1 sets the Total, and Exento and Gravado are always cleared.
            If conceptos("51H").Capturado = True Then
                conceptos("51H").Total = conceptos("51H").Cap1
            End If
            conceptos("51H").Exento = 0
            conceptos("51H").Gravado = 0
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function
    Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Captured Cap1 sets the Total, and Exento and Gravado are always cleared.
            If conceptos("51I").Capturado = True Then
                conceptos("51I").Total = conceptos("51I").Cap1
            End If
            conceptos("51I").Exento = 0
            conceptos("51I").Gravado = 0
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function
End Class
