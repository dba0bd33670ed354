' Computes concept totals for one worker and pay period: a few perception concepts, then the
' deduction concept 51 and its variants 51A to 51D. Every method looks concepts up by string key
' in the shared CLS_COLLECTION_CONCEPTOS and writes each result back into that concept's Total, so
' later methods read what earlier ones left there. The order of calls therefore matters. The ISR
' methods read PGR1 and PSGR totals, and d_51D writes 890Z, 590Z or 843, which the 890Z and 590Z
' methods overwrite from their own captures if they run later. Month-to-date figures come from the
' AcumuladoMensual of a second, annual collection, and amounts come from the bracket rows
' CLS_TABLAS_IMPUESTOS returns for a monthly amount. No method assigns its Object return value,
' and every method catches its own exceptions, shows them in a message box and carries on, leaving
' the concepts partly updated.
Option Explicit On
Imports System.Math
Imports System.Windows.Forms
Imports ESPIRIT_DLL.FORMULAS
Partial Public Class CLS_NORBEREX
Implements I_FORMULARIO

#Region "PERCEPCIONES"
       ''' <summary>
       ''' When PSGR is captured, its Total becomes the first nonzero of Cap1, Cap2 and Cap3 in that
       ''' order, or 0 if all three are zero. When it is not captured, the Total already set
       ''' elsewhere is kept. Exento is always forced to 0, so Gravado ends up equal to Total. For
       ''' example, Cap1 = 0 and Cap2 = 250 gives Total = 250 and Gravado = 250.
       ''' </summary>
       Public Function p_PSGR_PrevisionSocialGravable(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               With mCONCEPTOS("PSGR")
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
                   End If
                   .Exento = 0
                   .Gravado = .Total - .Exento
               End With
           Catch ex As Exception
               MessageBox.Show("p_PSGR_PrevisionSocialGravable : " + ex.Message)
           End Try
       End Function
       ''' <summary>
       ''' Only Cap1 is used here. A captured 890Z with Cap1 = 0 gets Total 0, and this replaces any
       ''' amount d_51D_AjusteAnualIspt put in 890Z if this method runs after it.
       ''' </summary>
       Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               With mCONCEPTOS
                   If .Item("890Z").Capturado Then .Item("890Z").Total = .Item("890Z").Cap1
               End With
           Catch ex As Exception
               MessageBox.Show("p_890Z_AJUSTE_ : " + ex.Message)
           End Try
       End Function
#End Region

#Region "DEDUCCIONES"

       ''' <summary>
       ''' Works like p_890Z_AJUSTE_ but on 590Z. A captured value replaces the Total that
       ''' d_51D_AjusteAnualIspt may have routed here for a positive capture.
       ''' </summary>
       Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               With mCONCEPTOS
                   If .Item("590Z").Capturado Then .Item("590Z").Total = .Item("590Z").Cap1
               End With
           Catch ex As Exception
               MessageBox.Show("d_590Z_AJUSTE_ : " + ex.Message)
           End Try

       End Function

       ''' <summary>
       ''' All the work happens in MOD_FUNCIONES.CalculaISRNominaSegunTabla, which receives the same
       ''' worker, period and concept collection. This wrapper only adds the message-box error
       ''' handling.
       ''' </summary>
       Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
           Catch ex As Exception
               MessageBox.Show("d_51_ISPT_SegunTabla : " + ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Works out the month's tax and credit from the monthly amount Pgr. It writes IMP1, CRED
       ''' and the net split into 51 (positive net) or 51A (zero or negative net). On the last
       ''' period of the month it may then redistribute the credit or clear the totals, and last of
       ''' all manual captures on 51 and 51A override the result. mANUALES supplies the
       ''' month-to-date AcumuladoMensual of each concept, which turns the month figures into
       ''' amounts for this period.
       ''' </summary>
       Public Overridable Function d_51_Ispt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
           With mTRABAJADOR

               Try
                   Dim Do_Percepciones_X_Concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                   Dim M_29_Periodo As CLS_PERIODO = mPERIODO
                   Dim Do_Percepciones_Anual As CLS_COLLECTION_CONCEPTOS = mANUALES

                   Dim limiteInferior113 As Double
                   Dim cuotaFija113 As Double
                   Dim Excedente113 As Double

                   Dim subsidioEmpleo As Double
                   Dim cuotaFija115 As Double

                   Dim ISPT_Bruto As Double
                   Dim ISPT_Neto As Double

                   ' baseGravable is the sum of the period Totals of DVIG, DVAC, DPEND and DICG.
                   ' It is the divisor for scaling the period up to 30.42 and back down. When it
                   ' is 0, the first-period branch leaves Pgr at 0.
                   Dim baseGravable As Double = Do_Percepciones_X_Concepto.Item("DVIG").Total + Do_Percepciones_X_Concepto.Item("DVAC").Total + Do_Percepciones_X_Concepto.Item("DPEND").Total + Do_Percepciones_X_Concepto.Item("DICG").Total

                   Dim Ac_Diasvigencia As Double = Do_Percepciones_Anual.Item("DVIG").AcumuladoMensual
                   Dim Ac_DiasvacPendientes As Double = Do_Percepciones_Anual.Item("DPEND").AcumuladoMensual
                   Dim Ac_Diasvacdisfrutados As Double = Do_Percepciones_Anual.Item("DVAC").AcumuladoMensual
                   Dim Ac_DiasIncapacidad As Double = Do_Percepciones_Anual.Item("DICG").AcumuladoMensual

                   Dim Pgr As Double

                   ' In the month's first period, Pgr scales the period's PGR1 + PSGR up to a
                   ' month. For example, 6000 over baseGravable 15 gives 6000 / 15 × 30.42 =
                   ' 12168. In later periods, Pgr is the month-to-date sum of the period and
                   ' accumulated totals of PGR1 and PSGR, with no scaling.
                   If M_29_Periodo.IsMesInicio Then
                       If baseGravable > 0 Then Pgr = ((Do_Percepciones_X_Concepto.Item("PGR1").Total + Do_Percepciones_X_Concepto.Item("PSGR").Total) / baseGravable) * 30.42
                   Else
                       Pgr = Do_Percepciones_X_Concepto.Item("PGR1").Total + Do_Percepciones_Anual.Item("PGR1").AcumuladoMensual + Do_Percepciones_Anual.Item("PSGR").AcumuladoMensual + Do_Percepciones_X_Concepto.Item("PSGR").Total
                   End If


                   ' When PGR1 is captured, Pgr is rebuilt from the period Total over
                   ' baseGravable days times 30. With baseGravable above 0 this applies in every
                   ' period and replaces the figure above. If all caps are zero, the existing Total is
                   ' still used.
                   If Do_Percepciones_X_Concepto.Item("PGR1").Capturado Then
                       ' The Cap1, Cap2, Cap3 priority here only updates PGR1's Total. The Pgr
                       ' rebuild below then uses that Total.
                       If Do_Percepciones_X_Concepto.Item("PGR1").Cap1 <> 0 Then
                           Do_Percepciones_X_Concepto.Item("PGR1").Total = Do_Percepciones_X_Concepto.Item("PGR1").Cap1
                       ElseIf Do_Percepciones_X_Concepto.Item("PGR1").Cap2 <> 0 Then
                           Do_Percepciones_X_Concepto.Item("PGR1").Total = Do_Percepciones_X_Concepto.Item("PGR1").Cap2
                       ElseIf Do_Percepciones_X_Concepto.Item("PGR1").Cap3 <> 0 Then
                           Do_Percepciones_X_Concepto.Item("PGR1").Total = Do_Percepciones_X_Concepto.Item("PGR1").Cap3
                       End If
                       If baseGravable > 0 Then Pgr = (Do_Percepciones_X_Concepto.Item("PGR1").Total / baseGravable) * 30
                   End If

                   ' All three tables are picked from the same Pgr, so any change to Pgr above
                   ' moves both the tax bracket and the credit row. TablaISPTANT is fetched but
                   ' not read afterwards.
                   Dim TablaISPT As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Pgr)
                   Dim TablaISPTANT As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Pgr)
                   Dim TablaCredito As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Pgr)

                   limiteInferior113 = TablaISPT.LimiteInferior
                   cuotaFija113 = TablaISPT.CuotaFija
                   ' Excedente is held as a percentage and divided by 100. For example, Pgr 12168,
                   ' LimiteInferior 10000, Excedente 20 and CuotaFija 500 give ISPT_Bruto = 2168 ×
                   ' 0.2 + 500 = 933.6.
                   Excedente113 = TablaISPT.Excedente / 100
                   ISPT_Bruto = ((Pgr - limiteInferior113) * Excedente113) + cuotaFija113

                   ' ISPT_Bruto is a month figure. In the first period it is prorated back to the
                   ' period: 933.6 / 30.42 × 15 ≈ 460.36. Otherwise the IMP1 already accumulated
                   ' this month is subtracted, leaving only the part not yet withheld.
                   If M_29_Periodo.IsMesInicio Then 'MES DE INICIO DE PERIODO
                       Do_Percepciones_X_Concepto.Item("IMP1").Total = (ISPT_Bruto / 30.42) * baseGravable
                   Else
                       Do_Percepciones_X_Concepto.Item("IMP1").Total = ISPT_Bruto - Do_Percepciones_Anual.Item("IMP1").AcumuladoMensual
                   End If


                   ' A manual IMP1 capture replaces the computed value with the first nonzero
                   ' capture. If every capture is zero, the computed IMP1 stays.
                   If Do_Percepciones_X_Concepto.Item("IMP1").Capturado Then
                       If Do_Percepciones_X_Concepto.Item("IMP1").Cap1 <> 0 Then
                           Do_Percepciones_X_Concepto.Item("IMP1").Total = Do_Percepciones_X_Concepto.Item("IMP1").Cap1
                       ElseIf Do_Percepciones_X_Concepto.Item("IMP1").Cap2 <> 0 Then
                           Do_Percepciones_X_Concepto.Item("IMP1").Total = Do_Percepciones_X_Concepto.Item("IMP1").Cap2
                       ElseIf Do_Percepciones_X_Concepto.Item("IMP1").Cap3 <> 0 Then
                           Do_Percepciones_X_Concepto.Item("IMP1").Total = Do_Percepciones_X_Concepto.Item("IMP1").Cap3
                       End If
                   End If
                   'CALCULAR EL CREDITO AL SALARIO
                   subsidioEmpleo = TablaCredito.CuotaFija

                   If M_29_Periodo.IsMesInicio Then 'MES DE INICIO DE PERIODO
                       Do_Percepciones_X_Concepto.Item("CRED").Total = (subsidioEmpleo / 30.42) * baseGravable
                   Else
                       Do_Percepciones_X_Concepto.Item("CRED").Total = subsidioEmpleo - Do_Percepciones_Anual.Item("CRED").AcumuladoMensual
                   End If


                   If Do_Percepciones_X_Concepto.Item("CRED").Capturado Then
                       If Do_Percepciones_X_Concepto.Item("CRED").Cap1 <> 0 Then
                           Do_Percepciones_X_Concepto.Item("CRED").Total = Do_Percepciones_X_Concepto.Item("CRED").Cap1
                       ElseIf Do_Percepciones_X_Concepto.Item("CRED").Cap2 <> 0 Then
                           Do_Percepciones_X_Concepto.Item("CRED").Total = Do_Percepciones_X_Concepto.Item("CRED").Cap2
                       ElseIf Do_Percepciones_X_Concepto.Item("CRED").Cap3 <> 0 Then
                           Do_Percepciones_X_Concepto.Item("CRED").Total = Do_Percepciones_X_Concepto.Item("CRED").Cap3
                       End If
                   End If

                   ' The net sign decides where it lands. IMP1 500 with CRED 700 gives -200, so 51
                   ' = 0 and 51A = -200. A net of exactly 0 also takes the Else path and sets both
                   ' to 0.
                   ISPT_Neto = Do_Percepciones_X_Concepto.Item("IMP1").Total - Do_Percepciones_X_Concepto.Item("CRED").Total

                   If ISPT_Neto > 0 Then
                       Do_Percepciones_X_Concepto.Item("51").Total = ISPT_Neto
                       Do_Percepciones_X_Concepto.Item("51A").Total = 0
                   Else
                       Do_Percepciones_X_Concepto.Item("51").Total = 0
                       Do_Percepciones_X_Concepto.Item("51A").Total = ISPT_Neto
                   End If

                   ' This month-end block runs only in the last period of the month and only when
                   ' PERC is positive. NoDias comes from the month of FechaInicial, for example 30
                   ' for a 30-day month.
                   If M_29_Periodo.IsMesFin And Do_Percepciones_X_Concepto.Item("PERC").Total > 0 Then
                       Dim NoDias As Integer = Date.DaysInMonth(Year(M_29_Periodo.FechaInicial), Month(M_29_Periodo.FechaInicial))
                       Dim dbDASP As Double = 0

                       ' dbDASP counts the month's days by adding the DVIG, SEPD, DPEND and DVAC
                       ' totals, for the period and accumulated. It subtracts DAUS and the
                       ' absolute value of DINCAP, so a negatively stored DINCAP still reduces the
                       ' count. For example, DVIG 15 + accumulated DVIG 15 - DAUS 1 = 29.
                       dbDASP += Do_Percepciones_X_Concepto.Item("DVIG").Total + Do_Percepciones_X_Concepto.Item("SEPD").Total + Do_Percepciones_X_Concepto.Item("DPEND").Total + Do_Percepciones_X_Concepto.Item("DVAC").Total
                       dbDASP -= Do_Percepciones_X_Concepto.Item("DAUS").Total + IIf(Do_Percepciones_X_Concepto.Item("DINCAP").Total < 0, Do_Percepciones_X_Concepto.Item("DINCAP").Total * -1, Do_Percepciones_X_Concepto.Item("DINCAP").Total)
                       dbDASP += Do_Percepciones_Anual.Item("DVIG").AcumuladoMensual + Do_Percepciones_Anual.Item("SEPD").AcumuladoMensual + Do_Percepciones_Anual.Item("DPEND").AcumuladoMensual + Do_Percepciones_Anual.Item("DVAC").AcumuladoMensual
                       dbDASP -= Do_Percepciones_Anual.Item("DAUS").AcumuladoMensual + IIf(Do_Percepciones_Anual.Item("DINCAP").AcumuladoMensual < 0, Do_Percepciones_Anual.Item("DINCAP").AcumuladoMensual * -1, Do_Percepciones_Anual.Item("DINCAP").AcumuladoMensual)

                       ' When the worker has Aplica_Dev_ISR and IMP1 came out negative, that
                       ' amount is moved as a positive value into 800 and 51 is cleared. 51A is
                       ' then the credit prorated over dbDASP days and negated: CRED 100, NoDias
                       ' 30 and dbDASP 29 give 51A ≈ -96.67.
                       If .Aplica_Dev_ISR And Do_Percepciones_X_Concepto.Item("IMP1").Total < 0 Then
                           Do_Percepciones_X_Concepto.Item("800").Total = Do_Percepciones_X_Concepto.Item("IMP1").Total * -1
                           Do_Percepciones_X_Concepto.Item("51").Total = 0
                           Do_Percepciones_X_Concepto.Item("51A").Total = ((Do_Percepciones_X_Concepto.Item("CRED").Total) / NoDias) * dbDASP * -1

                           If Do_Percepciones_X_Concepto.Item("PERC").Total <= 0 Then
                               Do_Percepciones_X_Concepto.Item("IMP1").Total = 0
                               Do_Percepciones_X_Concepto.Item("CRED").Total = 0
                               Do_Percepciones_X_Concepto.Item("800").Total = 0
                           End If
                       ElseIf Not .Aplica_Dev_ISR And Do_Percepciones_X_Concepto.Item("IMP1").Total < 0 Then
                           Do_Percepciones_X_Concepto.Item("IMP1").Total = 0
                           Do_Percepciones_X_Concepto.Item("CRED").Total = 0

                           Do_Percepciones_X_Concepto.Item("51").Total = 0
                           Do_Percepciones_X_Concepto.Item("51A").Total = 0
                       End If
                   End If

                   'validar captura manual
                   If Do_Percepciones_X_Concepto.Item("51").Capturado Then
                       ' A manual 51 takes the first nonzero capture but does not touch 51A. So 51
                       ' and 51A can both be nonzero if 51A already held a value.
                       If Do_Percepciones_X_Concepto.Item("51").Cap1 <> 0 Then
                           Do_Percepciones_X_Concepto.Item("51").Total = Do_Percepciones_X_Concepto.Item("51").Cap1
                       ElseIf Do_Percepciones_X_Concepto.Item("51").Cap2 <> 0 Then
                           Do_Percepciones_X_Concepto.Item("51").Total = Do_Percepciones_X_Concepto.Item("51").Cap2
                       ElseIf Do_Percepciones_X_Concepto.Item("51").Cap3 <> 0 Then
                           Do_Percepciones_X_Concepto.Item("51").Total = Do_Percepciones_X_Concepto.Item("51").Cap3
                       End If
                   End If

                   ' Only a nonzero Cap1 on 51A also clears 51. A Cap2 or Cap3 value sets 51A and
                   ' leaves 51 as it was. The final ElseIf is reached only when all three captures
                   ' are zero, and it sets 51A to 0.
                   If Do_Percepciones_X_Concepto.Item("51A").Capturado Then
                       If Do_Percepciones_X_Concepto.Item("51A").Cap1 <> 0 Then
                           Do_Percepciones_X_Concepto.Item("51").Total = 0
                           Do_Percepciones_X_Concepto.Item("51A").Total = Do_Percepciones_X_Concepto.Item("51A").Cap1
                       ElseIf Do_Percepciones_X_Concepto.Item("51A").Cap2 <> 0 Then
                           Do_Percepciones_X_Concepto.Item("51A").Total = Do_Percepciones_X_Concepto.Item("51A").Cap2
                       ElseIf Do_Percepciones_X_Concepto.Item("51A").Cap3 <> 0 Then
                           Do_Percepciones_X_Concepto.Item("51A").Total = Do_Percepciones_X_Concepto.Item("51A").Cap3
                       ElseIf Do_Percepciones_X_Concepto.Item("51A").Cap1 = 0 Then
                           Do_Percepciones_X_Concepto.Item("51A").Total = 0
                       End If
                   End If

               Catch ex As Exception
                   ' The worker's Clave is included so the failing employee can be found. It is
                   ' read through the With block and is available even when the error occurs
                   ' inside the calculation.
                   MessageBox.Show("d_51_ISR_ (" & .Clave.Trim & "): " + ex.Message)
               End Try

           End With
       End Function
       ''' <summary>
       ''' Projects the month-to-date PGR1 over the remaining sequences of the month. It gets the
       ''' month tax and credit from the tables, subtracts what has already accumulated and spreads
       ''' the rest evenly over those remaining sequences. The net goes to 51 or 51A, and captures
       ''' on either concept then override it using Cap1 only.
       ''' </summary>
       Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
           With mTRABAJADOR

               Try
                   Dim Do_Percepciones_X_Concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                   Dim M_29_Periodo As CLS_PERIODO = mPERIODO
                   Dim Do_Percepciones_Anual As CLS_COLLECTION_CONCEPTOS = mANUALES

                   Dim limiteInferior113 As Double
                   Dim cuotaFija113 As Double
                   Dim Excedente113 As Double

                   Dim subsidioEmpleo As Double
                   Dim cuotaFija115 As Double

                   Dim ISPT_Bruto As Double
                   Dim ISPT_Neto As Double


                   ' Dias_Faltantes counts the current sequence and all later ones. With
                   ' SecuenciasMes 4 and SecuenciaActual 2 it is 3. It is floored at 1 so the
                   ' later divisions never divide by zero or a negative number.
                   Dim Dias_Faltantes As Integer = M_29_Periodo.SecuenciasMes - M_29_Periodo.SecuenciaActual + 1
                   If Dias_Faltantes <= 0 Then Dias_Faltantes = 1
                   Dim Pgr As Double
                   ' A captured PGR1 takes Cap1 as the whole monthly amount, even when Cap1 is 0.
                   ' Otherwise the period total is multiplied by the remaining sequences and added
                   ' to the accumulation. For example, 2000 × 3 + 4000 accumulated = 10000.
                   If Do_Percepciones_X_Concepto.Item("PGR1").Capturado Then
                       Do_Percepciones_X_Concepto.Item("PGR1").Total = Do_Percepciones_X_Concepto.Item("PGR1").Cap1
                       Pgr = Do_Percepciones_X_Concepto.Item("PGR1").Total
                   Else
                       Pgr = (Do_Percepciones_X_Concepto.Item("PGR1").Total * Dias_Faltantes) + (Do_Percepciones_Anual.Item("PGR1").AcumuladoMensual)
                   End If
                   ' This test is on PGR1's period Total, not on Pgr. A zero period amount clears
                   ' IMP1, CRED and SUBS even when earlier periods accumulated income.
                   If Do_Percepciones_X_Concepto.Item("PGR1").Total > 0 Then
                       Dim TablaISPT As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Pgr)
                       Dim TablaISPTANT As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Pgr)

                       Dim TablaCredito As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Pgr)

                       ' A captured IMP1 uses Cap1 as the month's remaining amount. It is still
                       ' divided by Dias_Faltantes below, just like the computed value.
                       If Do_Percepciones_X_Concepto.Item("IMP1").Capturado Then
                           Do_Percepciones_X_Concepto.Item("IMP1").Total = Do_Percepciones_X_Concepto.Item("IMP1").Cap1
                       Else
                           limiteInferior113 = TablaISPT.LimiteInferior
                           cuotaFija113 = TablaISPT.CuotaFija
                           Excedente113 = TablaISPT.Excedente / 100
                           ISPT_Bruto = ((Pgr - limiteInferior113) * Excedente113) + cuotaFija113

                           Do_Percepciones_X_Concepto.Item("IMP1").Total = ISPT_Bruto - Do_Percepciones_Anual.Item("IMP1").AcumuladoMensual
                       End If

                       'CALCULAR EL CREDITO AL SALARIO
                       If Do_Percepciones_X_Concepto.Item("CRED").Capturado Then
                           Do_Percepciones_X_Concepto.Item("CRED").Total = Do_Percepciones_X_Concepto.Item("CRED").Cap1
                       Else
                           subsidioEmpleo = TablaCredito.CuotaFija
                           Do_Percepciones_X_Concepto.Item("CRED").Total = subsidioEmpleo - Do_Percepciones_Anual.Item("CRED").AcumuladoMensual
                       End If

                       ' Both remaining amounts are split evenly across the remaining sequences.
                       ' For example, 900 of tax still due with Dias_Faltantes 3 gives 300 this
                       ' period.
                       Do_Percepciones_X_Concepto.Item("IMP1").Total = Do_Percepciones_X_Concepto.Item("IMP1").Total / Dias_Faltantes
                       Do_Percepciones_X_Concepto.Item("CRED").Total = Do_Percepciones_X_Concepto.Item("CRED").Total / Dias_Faltantes
                   Else
                       Do_Percepciones_X_Concepto.Item("IMP1").Total = 0
                       Do_Percepciones_X_Concepto.Item("CRED").Total = 0
                       Do_Percepciones_X_Concepto.Item("SUBS").Total = 0
                   End If

                   ISPT_Neto = Do_Percepciones_X_Concepto.Item("IMP1").Total - Do_Percepciones_X_Concepto.Item("CRED").Total

                   ' Unlike d_51_Ispt, a net of exactly 0 writes neither concept, so 51 and 51A
                   ' keep whatever Totals they already had.
                   If ISPT_Neto > 0 Then
                       Do_Percepciones_X_Concepto.Item("51").Total = ISPT_Neto
                       Do_Percepciones_X_Concepto.Item("51A").Total = 0
                   ElseIf ISPT_Neto < 0 Then
                       Do_Percepciones_X_Concepto.Item("51").Total = 0
                       Do_Percepciones_X_Concepto.Item("51A").Total = ISPT_Neto
                   End If

                   'validar captura manual
                   If Do_Percepciones_X_Concepto.Item("51").Capturado Then
                       Do_Percepciones_X_Concepto.Item("51").Total = Do_Percepciones_X_Concepto.Item("51").Cap1
                       Do_Percepciones_X_Concepto.Item("51A").Total = 0
                   End If

                   If Do_Percepciones_X_Concepto.Item("51A").Capturado Then
                       Do_Percepciones_X_Concepto.Item("51A").Total = Do_Percepciones_X_Concepto.Item("51A").Cap1
                       Do_Percepciones_X_Concepto.Item("51").Total = 0
                   End If

               Catch ex As Exception
                   MessageBox.Show("d_51_ISPT_Proyecta (" & .Clave.Trim & "): " + ex.Message)
               End Try

           End With
       End Function
       ''' <summary>
       ''' MOD_FUNCIONES.CalculaISRNominaIncisoCMixto does the work, with the Operacion text passed
       ''' through unchanged. This method adds only the error message.
       ''' </summary>
       Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String) As Object
           Try
               MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
           Catch ex As Exception
               MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " + ex.Message)
           End Try
       End Function
       ''' <summary>
       ''' Spreads the extra tax from concept 30 over its own amount at a marginal rate, but only
       ''' when concept 30 is marked with Reglamento 86. The rate is the tax difference between a
       ''' projected wage and that wage plus a share of the base, divided by the share. The result
       ''' goes to 51B, after which 51B captures are applied.
       ''' </summary>
       Public Overridable Function d_51B_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Dim Reglamenticos As New DataTable()
           Try
               Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
               Dim dbSueldofaltante As Double
               Dim dbBaseIsrOrd As Double
               Dim dbBaseIsrAG As Double
               Dim dbISRAnualOrd As Double
               Dim dbISRAnualAG As Double
               Dim dbSalesper As Double
               Dim lcSUELDOFALTANTE As Double
               Dim Do_Impuestos_X_Periodo As New CLS_IMPUESTOS
               Dim Do_Impuestos_X_Periodo1 As New CLS_IMPUESTOS
               Do_Impuestos_X_Periodo = New CLS_IMPUESTOS

               ' The projected wage is SueldoDiario × gPARAMS02.DiasProyecta. For example, 300 ×
               ' 30 gives 9000, and its tax without employment subsidy is kept in
               ' Do_Impuestos_X_Periodo.ISPT as the baseline.
               lcSUELDOFALTANTE = gPARAMS02.DiasProyecta
               dbSueldofaltante = mTRABAJADOR.SueldoDiario * lcSUELDOFALTANTE

               Do_Impuestos_X_Periodo.CalculoReglamento113SinSubsEmp_(dbSueldofaltante)
               With mCONCEPTOS

                   If .Item("30").Reglamento = 86 Then
                       If .Item("51B").Capturado Then
                           dbSalesper = .Item("51B").Cap1
                       Else
                           ' BaseIspt is 30 + 30A - EX30 + 29. Its share over the projected days
                           ' is added to the wage: BaseIspt 3650 gives Suefalt = 3650 / 365 × 30 =
                           ' 300, so PerIspt86 = 9300. If that tax is 30 above the baseline, mym =
                           ' 0.1 and dbSalesper = 365.
                           Dim BaseIspt As Double = .Item("30").Total + .Item("30A").Total - .Item("EX30").Total + .Item("29").Total
                           Dim Suefalt As Double = (BaseIspt / 365) * lcSUELDOFALTANTE
                           Dim PerIspt86 As Double = dbSueldofaltante + Suefalt
                           Do_Impuestos_X_Periodo1.CalculoReglamento113SinSubsEmp_(PerIspt86)
                           Dim sd As Double = (Do_Impuestos_X_Periodo1.ISPT - Do_Impuestos_X_Periodo.ISPT)
                           ' A zero Suefalt, for example a zero base or zero DiasProyecta, sets
                           ' the amount to 0 instead of dividing by zero.
                           If Suefalt <> 0 Then
                               Dim mym As Double = sd / Suefalt
                               dbSalesper = BaseIspt * mym
                           Else : dbSalesper = 0
                           End If
                           ' The result is cleared when either 890Z or 590Z is captured and either
                           ' of them has a nonzero Cap1. The two conditions are tested across both
                           ' concepts together, not pair by pair.
                           If ((.Item("890Z").Capturado Or .Item("590Z").Capturado) And (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0)) Then
                               dbSalesper = 0
                           End If
                       End If

                   Else
                       dbSalesper = 0
                   End If
                   .Item("51B").Total = dbSalesper
                   ' A capture with all three fields zero ends in the last ElseIf and sets 51B to
                   ' 0. This replaces even the Cap1 value copied into dbSalesper above.
                   If .Item("51B").Capturado Then
                       If .Item("51B").Cap1 <> 0 Then
                           .Item("51B").Total = .Item("51B").Cap1
                       ElseIf .Item("51B").Cap2 <> 0 Then
                           .Item("51B").Total = .Item("51B").Cap2
                       ElseIf .Item("51B").Cap3 <> 0 Then
                           .Item("51B").Total = .Item("51B").Cap3
                       ElseIf .Item("51B").Cap1 = 0 Then
                           .Item("51B").Total = 0
                       End If
                   End If
               End With
           Catch ex As Exception
               MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " + ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Adds up the same marginal-rate amount for concepts 31, 31A, 36 and 28, one block for each
       ''' concept that has Reglamento 86, and writes the sum to 51B. A captured 51B skips all of
       ''' this and takes Cap1.
       ''' </summary>
       Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
               Dim dbSueldofaltante As Double 'sueldo proyect
               Dim dbSueldofaltant86 As Double
               Dim lcNODIAS As Integer
               Dim dbSalesper86 As Double

               Dim dbBaseIsrOrd As Double
               Dim dbBaseIsrAG As Double
               Dim dbISRAnualOrd As Double
               Dim dbISRAnualOrdAnt As Double
               Dim dbISRAGAnual As Double
               Dim dbSalesper As Double
               Dim dbSalesper36 As Double
               Dim dbSalesper28 As Double

               Dim Do_Impuestos_X_Periodo As New CLS_IMPUESTOS
               Dim Do_Impuestos_X_Periodo1 As New CLS_IMPUESTOS
               Do_Impuestos_X_Periodo = New CLS_IMPUESTOS

               With mCONCEPTOS
                   If .Item("51B").Capturado Then
                       .Item("51B").Total = .Item("51B").Cap1
                   Else
                       lcNODIAS = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                       ' The baseline wage here is SueldoDiario × 30.42, not the DiasProyecta used
                       ' by d_51B_REGLAMENTO_86_. Each block below measures its tax increase
                       ' against this one baseline.
                       dbSueldofaltante = (mTRABAJADOR.SueldoDiario * 30.42)

                       Do_Impuestos_X_Periodo.CalculoReglamento113SinSubsEmp_(dbSueldofaltante)

                       'REGLAMENTO_86 FALTANTE

                       If .Item("31").Reglamento = 86 Then 'PTU

                           ' Only concept 31's base adds 27 and subtracts EX31. The other three
                           ' use their own Total as is. For each, the share is base / 365 × 30.4,
                           ' so 3650 gives 304.
                           dbBaseIsrOrd = .Item("31").Total - .Item("EX31").Total + .Item("27").Total
                           dbSueldofaltant86 = (dbBaseIsrOrd / 365) * 30.4
                           Dim dbPerIspt86 As Double = dbSueldofaltante + dbSueldofaltant86

                           ' Do_Impuestos_X_Periodo1 is reused and recalculated in every block, so
                           ' each block's ISPT reflects only its own concept. The blocks do not
                           ' depend on each other's order.
                           Do_Impuestos_X_Periodo1.CalculoReglamento113SinSubsEmp_(dbPerIspt86)
                           Dim sd86 As Double = (Do_Impuestos_X_Periodo1.ISPT - Do_Impuestos_X_Periodo.ISPT)

                           If dbSueldofaltant86 <> 0 Then
                               Dim mym86 As Double = sd86 / dbSueldofaltant86
                               dbSalesper86 = dbBaseIsrOrd * mym86
                           Else : dbSalesper86 = 0
                           End If
                       Else : dbSalesper86 = 0
                       End If

                       'REGLAMENTO_86 PRIMA_DOMINICAL
                       If .Item("31A").Reglamento = 86 Then 'ot 100%
                           dbBaseIsrOrd = .Item("31A").Total
                           dbSueldofaltant86 = (dbBaseIsrOrd / 365) * 30.4
                           Dim dbPerIspt86 As Double = dbSueldofaltante + dbSueldofaltant86
                           Do_Impuestos_X_Periodo1.CalculoReglamento113SinSubsEmp_(dbPerIspt86)
                           Dim sd86 As Double = (Do_Impuestos_X_Periodo1.ISPT - Do_Impuestos_X_Periodo.ISPT)
                           If dbSueldofaltant86 <> 0 Then
                               Dim mym86 As Double = sd86 / dbSueldofaltant86
                               dbSalesper = dbBaseIsrOrd * mym86
                           Else : dbSalesper = 0
                           End If
                       Else : dbSalesper = 0
                       End If
                       'REGLAMENTO_86 FONACOT
                       If .Item("36").Reglamento = 86 Then 'otrasperc grav
                           dbBaseIsrOrd = .Item("36").Total
                           dbSueldofaltant86 = (dbBaseIsrOrd / 365) * 30.4
                           Dim dbPerIspt86 As Double = dbSueldofaltante + dbSueldofaltant86
                           Do_Impuestos_X_Periodo1.CalculoReglamento113SinSubsEmp_(dbPerIspt86)
                           Dim sd86 As Double = (Do_Impuestos_X_Periodo1.ISPT - Do_Impuestos_X_Periodo.ISPT)
                           If dbSueldofaltant86 <> 0 Then
                               Dim mym86 As Double = sd86 / dbSueldofaltant86
                               dbSalesper36 = dbBaseIsrOrd * mym86
                           Else : dbSalesper36 = 0
                           End If
                       Else : dbSalesper36 = 0
                       End If

                       'REGLAMENTO_86 FONACOT
                       If .Item("28").Reglamento = 86 Then
                           dbBaseIsrOrd = .Item("28").Total
                           dbSueldofaltant86 = (dbBaseIsrOrd / 365) * 30.4
                           Dim dbPerIspt86 As Double = dbSueldofaltante + dbSueldofaltant86
                           Do_Impuestos_X_Periodo1.CalculoReglamento113SinSubsEmp_(dbPerIspt86)
                           Dim sd86 As Double = (Do_Impuestos_X_Periodo1.ISPT - Do_Impuestos_X_Periodo.ISPT)
                           If dbSueldofaltant86 <> 0 Then
                               Dim mym86 As Double = sd86 / dbSueldofaltant86
                               dbSalesper28 = dbBaseIsrOrd * mym86
                           Else : dbSalesper28 = 0
                           End If
                       Else : dbSalesper28 = 0
                       End If

                       ' A concept without Reglamento 86, or with a zero share, contributes 0 to
                       ' the sum.
                       .Item("51B").Total = dbSalesper86 + dbSalesper + dbSalesper36 + dbSalesper28
                   End If


               End With

           Catch ex As Exception
               MessageBox.Show("d__REGLAMENTO_86_ : " + ex.Message)
           End Try
       End Function
       ''' <summary>
       ''' Applies one average rate to PGR3 and writes the result to 51C. The rate is the
       ''' monthly-wage tax (CalculoReglamento113_) plus the CuotaFija of the table-115 row for the
       ''' same wage, all divided by that wage, which is SueldoDiario × 30.42. For example, wage
       ''' 9000, ISPT 800 and cuota 100 give 0.1, so PGR3 2000 gives 200. A zero wage gives a
       ''' non-finite Double here rather than an exception.
       ''' </summary>
       Public Overridable Function d_51C_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               Dim tasa As Double = 0
               Dim dbSueldofaltante As Double
               Dim lcNODIAS As Integer
               Dim dbSalesper79 As Double
               Dim dbCuotaFija115 As Double
               Dim Do_Impuestos_X_Periodo As New CLS_IMPUESTOS
               With mCONCEPTOS
                   lcNODIAS = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                   dbSueldofaltante = (mTRABAJADOR.SueldoDiario * 30.42)
                   Do_Impuestos_X_Periodo.CalculoReglamento113_(dbSueldofaltante)
                   dbCuotaFija115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dbSueldofaltante).CuotaFija
                   tasa = (Do_Impuestos_X_Periodo.ISPT + dbCuotaFija115) / dbSueldofaltante

                   dbSalesper79 = .Item("PGR3").Total * tasa
                   .Item("51C").Total = dbSalesper79
               End With

           Catch ex As Exception
               MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " + ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Routes a captured 51D into the adjustment concepts. A negative Cap1 becomes a positive
       ''' 890Z Total and a positive Cap1 goes into 590Z unchanged. Cap2 and Cap3 are ignored. Every
       ''' captured 51D is then wiped and marked as not captured, so a second call in the same run
       ''' finds nothing to route.
       ''' </summary>
       Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
           Dim mCto As CLS_CONCEPTO
           Try
               mCto = mCONCEPTOS("51D")
               If mCto.Capturado Then
                   If mCto.Cap1 <> 0 Then
                       If mCto.Cap1 < 0 Then
                           mCONCEPTOS("890Z").Total = mCto.Cap1 * -1
                       ElseIf mCto.Cap1 > 0 Then
                           mCONCEPTOS("590Z").Total = mCto.Cap1
                       End If
                   End If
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
       ''' <summary>
       ''' Unlike d_51D_AjusteAnualIspt, this keeps 51D captured. A negative Cap1 goes into 843 as a
       ''' positive amount and zeroes 51D. Otherwise 51D's Total is the first nonzero of Cap1, Cap2
       ''' and Cap3, or 0. For example, Cap1 -150 gives 843 = 150 and 51D = 0.
       ''' </summary>
       Public Function d_51D_AjusteAnualIsptNOM(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
           Dim mCto As CLS_CONCEPTO
           Try
               mCto = mCONCEPTOS("51D")
               If mCto.Capturado Then
                   If mCto.Cap1 < 0 Then
                       mCONCEPTOS("843").Total = mCto.Cap1 * -1
                       mCto.Total = 0
                   ElseIf mCto.Cap1 <> 0 Then
                       mCto.Total = mCto.Cap1
                   ElseIf mCto.Cap2 <> 0 Then
                       mCto.Total = mCto.Cap2
                   ElseIf mCto.Cap3 <> 0 Then
                       mCto.Total = mCto.Cap3
                   Else
                       mCto.Total = 0
                   End If
               End If
           Catch ex As Exception
               MessageBox.Show("d_51D_AjusteAnualIsptNOM : " & ex.Message)
           End Try
       End Function
#End Region

End Class
