' Computes one payroll perception concept per method, each working on the CLS_COLLECTION_CONCEPTOS
' entries for one worker and period. Each method sets the concept's Total, from captured values
' (Cap1..Cap3) or from a formula over the worker's daily salary, day counters (DNOM, DPEND, DVIG,
' DAUS, DIAST) and gPARAMS02 parameters. It then splits Total into Exento and Gravado. Most
' methods add their full amount to PGR1; the year-end bonus, profit-sharing and retirement methods
' add only their taxable part to PGR2, and write exempt totals to EX30 or EX31. Each method
' catches every exception and shows it in a message box, so a failure leaves the concepts partly
' updated and the caller continues.
Imports Espirit_INVERT.TOOLS
Imports Espirit_INVERT.DB
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_RENBERO_031
	Implements I_FORMULARIO


#Region " METODOS --> PERCEPCIONES "

       ''' <summary>
       ''' Taxable captured amount: when captured, Total is Cap1; otherwise Total keeps whatever
       ''' value it already had. Either way the full Total is added to PGR1 and is fully taxable.
       ''' </summary>
       Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
           Try
               With mCONCEPTOS
                   If .Item("27B").Capturado = True Then
                       .Item("27B").Total = .Item("27B").Cap1
                   End If
                   ' Adds to PGR1 in both branches. A stale Total on a non-captured concept is
                   ' therefore still accumulated.
                   .Item("PGR1").Total += .Item("27B").Total
                   .Item("27B").Exento = 0
                   .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
               End With
           Catch ex As Exception
               ' Any error, such as a missing key in the collection, is only shown to the user.
               ' Steps already done, such as the PGR1 addition, stay applied.
               System.Windows.Forms.MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Same pattern as p_27B_AYUDA_GASOLINA_, but Total is reset first. A non-captured concept
       ''' therefore contributes 0 to PGR1 instead of a leftover value.
       ''' </summary>
       Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
           Try
               With mCONCEPTOS
                   .Item("27D").Total = 0

                   If .Item("27D").Capturado = True Then
                       .Item("27D").Total = .Item("27D").Cap1
                   End If

                   .Item("PGR1").Total += .Item("27D").Total
                   .Item("27D").Exento = 0
                   .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
               End With

           Catch ex As Exception
               System.Windows.Forms.MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Captured Cap1 or zero becomes Total. All of it goes to PGR1 and all of it is taxable.
       ''' </summary>
       Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
           Try
               With mCONCEPTOS
                   .Item("27E").Total = 0

                   If .Item("27E").Capturado = True Then
                       .Item("27E").Total = .Item("27E").Cap1
                   End If

                   .Item("PGR1").Total += .Item("27E").Total
                   .Item("27E").Exento = 0
                   .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
               End With

           Catch ex As Exception
               System.Windows.Forms.MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Captured Cap1 or zero becomes Total. All of it goes to PGR1 and all of it is taxable.
       ''' </summary>
       Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
           Try
               With mCONCEPTOS
                   .Item("28").Total = 0

                   If .Item("28").Capturado = True Then
                       .Item("28").Total = .Item("28").Cap1
                   End If

                   .Item("PGR1").Total += .Item("28").Total
                   .Item("28").Exento = 0
                   .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
               End With

           Catch ex As Exception
               System.Windows.Forms.MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Captured Cap1 or zero becomes Total for concept 29. All of it goes to PGR1 and all of it
       ''' is taxable.
       ''' </summary>
       Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
           Try
               With mCONCEPTOS
                   .Item("29").Total = 0

                   If .Item("29").Capturado = True Then
                       .Item("29").Total = .Item("29").Cap1
                   End If

                   .Item("PGR1").Total += .Item("29").Total
                   .Item("29").Exento = 0
                   .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
               End With

           Catch ex As Exception
               System.Windows.Forms.MessageBox.Show("p_29_BONO_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Captured Cap1 or zero becomes Total for concept 29B. All of it goes to PGR1 and all of it
       ''' is taxable.
       ''' </summary>
       Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
           Try
               With mCONCEPTOS
                   .Item("29B").Total = 0

                   If .Item("29B").Capturado = True Then
                       .Item("29B").Total = .Item("29B").Cap1
                   End If

                   .Item("PGR1").Total += .Item("29B").Total
                   .Item("29B").Exento = 0
                   .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
               End With

           Catch ex As Exception
               System.Windows.Forms.MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Also fills concept 29, without looking at Capturado. It takes the first nonzero of Cap1,
       ''' Cap2, Cap3; for example Cap1 = 0 and Cap2 = 250 gives 250. If all three are zero, Total
       ''' keeps its previous value.
       ''' </summary>
       Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
           Try
               With mCONCEPTOS
                   If .Item("29").Cap1 <> 0 Then
                       .Item("29").Total = .Item("29").Cap1
                   ElseIf .Item("29").Cap2 <> 0 Then
                       .Item("29").Total = .Item("29").Cap2
                   ElseIf .Item("29").Cap3 <> 0 Then
                       .Item("29").Total = .Item("29").Cap3
                   End If

                   .Item("PGR1").Total += .Item("29").Total

                   .Item("29").Exento = 0
                   .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
               End With
           Catch ex As Exception
               System.Windows.Forms.MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Year-end bonus with an annual exemption cap. The cap is 30 daily UMA or 30 daily minimum
       ''' wages, reduced by what EX30 has already accumulated this year. Only the part above the
       ''' remaining cap is added to PGR2, and EX30 receives the exempt part.
       ''' </summary>
       Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
           Try
               ' When captured, a nonzero Cap1 is read as days and multiplied by SueldoDiario,
               ' while Cap2 is read as an amount. When not captured, Cap1 is also treated as days.
               If mCONCEPTOS.Item("30").Capturado = True Then
                   If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                       mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                   ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                       mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                   Else
                       mCONCEPTOS.Item("30").Total = 0
                   End If
               Else
                   mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
               End If

               ' Exento_UMA chooses which daily base is multiplied by 30.
               Dim mLimitExento030 As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

               '===========================================================================

               If CStr(mLimitExento030) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                   ' Compares the string forms of the limit and the annual accumulation instead of
                   ' the Doubles. Values that print the same therefore count as equal, and the cap
                   ' is fully used.
                   mLimitExento030 = 0
               Else
                   ' Remaining yearly exemption equals the full cap minus what is already
                   ' accumulated.
                   mLimitExento030 = mLimitExento030 - mANUALES.Item("EX30").AcumuladoAnual
               End If
               ' An accumulation larger than the cap would go negative; the clamp keeps the
               ' remaining exemption at 0.
               mLimitExento030 = IIf(mLimitExento030 <= 0, 0, mLimitExento030)

               '==========================================================================
               ' LOGICA PARA CALCULAR EL EXENTO Y GRAVADO
               '==========================================================================
               If mCONCEPTOS.Item("30").Total > mLimitExento030 Then
                   ' Example with base 100: cap 3000, accumulated 1000, remaining 2000. A Total of
                   ' 2500 gives EX30 = 2000, PGR2 += 500 and Gravado 500.
                   mCONCEPTOS.Item("EX30").Total = mLimitExento030
                   mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total

                   mCONCEPTOS.Item("30").Exento = mLimitExento030
                   mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
               Else
                   ' Total fits within the remaining cap, so it is fully exempt, and PGR2 gains 0.
                   mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                   mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total

                   mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                   mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
               End If

           Catch ex As Exception
               System.Windows.Forms.MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Year-end bonus accrued per payroll. When captured, Cap1 is the amount. Otherwise the
       ''' amount is the aguinaldo days for the worker's type and seniority, divided by 365, times
       ''' the paid days, times SueldoDiario. The exemption here is the full 30-day cap each run,
       ''' with no reduction by the annual accumulation, and PGR2 is not touched.
       ''' </summary>
       Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
           Try
               With mCONCEPTOS
                   Dim mantiguedad As Integer
                   Dim mFactor As Double

                   Dim mLimitExento030 As Double = 0

                   Dim mTotalDias As Integer
                   Dim mDiasAguinaldo As Integer
                   Dim mDobleFactor As Integer = 0

                   ' Exento_UMA chooses the base, and the base is multiplied by 30.
                   mLimitExento030 = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30

                   ' Number of days in the month of the period's start date. A value of 31 is one
                   ' condition for the extra day below.
                   mTotalDias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                   ' Uses Cap1 directly as the amount. When the amount equals the limit, the Else
                   ' branch gives the same split: everything exempt and nothing taxable.
                   If .Item("30").Capturado = True Then
                       .Item("30").Total = .Item("30").Cap1

                       If mLimitExento030 > .Item("30").Total Then
                           .Item("30").Exento = .Item("30").Total
                           .Item("30").Gravado = 0
                       Else
                           .Item("30").Exento = mLimitExento030
                           .Item("30").Gravado = .Item("30").Total - mLimitExento030
                       End If
                       .Item("EX30").Total = .Item("30").Exento
                   Else
                       mFactor = 0

                       ' Adds one extra paid day only when all of these hold: the month has 31
                       ' days, the period category starts with Q, the period closes the month, the
                       ' worker type starts with C, and PagoConfianza is on.
                       If mTotalDias = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then mDobleFactor = 1

                       ' Completed years at FechaFinal plus one, so the first year is 1.
                       mantiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                       ' Looks up the row for this worker type and seniority year. Single quotes
                       ' in the type are doubled so the Select filter string stays valid.
                       Dim mFacInteg() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mantiguedad & "'")

                       ' If no row matches, mFactor stays 0 and the computed bonus is 0.
                       If mFacInteg.Length > 0 Then
                           mDiasAguinaldo = mFacInteg(0).Item("dias_aguinaldo")
                           mFactor = mDiasAguinaldo / 365
                       End If

                       ' Overwrites Cap1 with the computed factor, so the rate used stays visible
                       ' on the concept.
                       .Item("30").Cap1 = mFactor
                       ' Example: 15 aguinaldo days gives 15/365. With DNOM 15, DPEND 0, one extra
                       ' day and SueldoDiario 500, the result is 15/365 × 16 × 500 ≈ 328.77.
                       .Item("30").Total = mFactor * (.Item("DNOM").Total + .Item("DPEND").Total + mDobleFactor) * mTRABAJADOR.SueldoDiario

                       If mLimitExento030 > .Item("30").Total Then
                           .Item("30").Exento = .Item("30").Total
                           .Item("30").Gravado = 0
                       Else
                           .Item("30").Exento = mLimitExento030
                           .Item("30").Gravado = .Item("30").Total - mLimitExento030
                       End If

                       ' EX30 mirrors the exempt part for later accumulation.
                       .Item("EX30").Total = .Item("30").Exento
                   End If
               End With

           Catch ex As Exception
               System.Windows.Forms.MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Profit sharing. When captured, the first nonzero of Cap1..Cap3 is used, or 0 if all are
       ''' zero; otherwise Total is left as it was. The exemption cap is 15 daily UMA or 15 minimum
       ''' wages, with no reduction by annual accumulation. EX31 takes the exempt part and PGR2 the
       ''' excess.
       ''' </summary>
       Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
           Try
               With mCONCEPTOS
                   If .Item("31").Capturado Then
                       If .Item("31").Cap1 <> 0 Then
                           .Item("31").Total = .Item("31").Cap1
                       ElseIf .Item("31").Cap2 <> 0 Then
                           .Item("31").Total = .Item("31").Cap2
                       ElseIf .Item("31").Cap3 <> 0 Then
                           .Item("31").Total = .Item("31").Cap3
                       Else
                           .Item("31").Total = 0
                       End If
                   End If

                   ' Exento_UMA chooses which daily base is multiplied by 15.
                   Dim mLimitExento31 As Double = IIf(mCONCEPTOS.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                   '==========================================================================
                   ' LOGICA PARA CALCULAR EL EXENTO Y GRAVADO
                   '==========================================================================
                   If mCONCEPTOS.Item("31").Total > mLimitExento31 Then

                       ' Example with base 100: the cap is 1500. A Total of 2000 gives EX31 =
                       ' 1500, PGR2 += 500 and Gravado 500.
                       mCONCEPTOS.Item("EX31").Total = mLimitExento31
                       mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("EX31").Total

                       mCONCEPTOS.Item("31").Exento = mLimitExento31
                       mCONCEPTOS.Item("31").Gravado = mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("31").Exento

                   Else

                       mCONCEPTOS.Item("EX31").Total = mCONCEPTOS.Item("31").Total
                       mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("EX31").Total

                       mCONCEPTOS.Item("31").Exento = mCONCEPTOS.Item("31").Total
                       mCONCEPTOS.Item("31").Gravado = mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("31").Exento
                   End If

               End With

           Catch ex As Exception
               System.Windows.Forms.MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Captured Cap1 becomes Total; otherwise Total keeps its prior value. The full amount goes
       ''' to PGR1 and is taxable.
       ''' </summary>
       Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
           Try
               With mCONCEPTOS
                   If .Item("31A").Capturado = True Then
                       .Item("31A").Total = .Item("31A").Cap1
                   End If

                   .Item("PGR1").Total += .Item("31A").Total
                   .Item("31A").Exento = 0
                   .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
               End With

           Catch ex As Exception
               System.Windows.Forms.MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Captured value is Cap1 if nonzero, else Cap2, else 0. A non-captured Total is kept as is.
       ''' The whole amount is taxable and is added to PGR2, not PGR1.
       ''' </summary>
       Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
           Try
               With mCONCEPTOS
                   If mCONCEPTOS.Item("32B").Capturado Then
                       If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                           mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                       ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                           mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                       Else
                           mCONCEPTOS.Item("32B").Total = 0
                       End If
                   End If

                   .Item("PGR2").Total += .Item("32B").Total
                   mCONCEPTOS.Item("32B").Exento = 0
                   mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
               End With
           Catch ex As Exception
               System.Windows.Forms.MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Punctuality bonus. It is captured, or computed from gPARAMS02 rates by worker category.
       ''' Only the computed value is capped at the daily base times DNOM paid days. The result is
       ''' fully taxable and is not added to PGR1 here.
       ''' </summary>
       Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
           Try
               Dim mUMA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
               Dim mUMA25 As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
               Dim mPAGODIAS As Double = mCONCEPTOS.Item("DNOM").Total
               ' The cap on the computed bonus: for example, base 100 times DNOM 15 gives 1500.
               Dim mUMAPAGO = mUMA * mPAGODIAS

               With mCONCEPTOS.Item("40")
                   ' Captured values take the first nonzero of Cap1..Cap3, or 0, and skip the cap.
                   If .Capturado = True Then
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
                       ' Category C uses the Cp rate first: base × rate × (DVIG − DAUS). If Cp is
                       ' not positive, the flat Cc amount applies. If neither parameter is
                       ' positive, Total keeps its previous value before capping.
                       If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                           If gPARAMS02.PremioPuntualidadCp > 0 Then
                               .Total = mUMA * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                           ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                               .Total = gPARAMS02.PremioPuntualidadCc
                           End If
                       Else
                           If gPARAMS02.PremioPuntualidadSp > 0 Then
                               .Total = mUMA * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                           ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                               ' Sc is treated as a 15-day amount prorated per day worked. For
                               ' example, Sc 300, DVIG 15 and DAUS 1 give 300/15 × 14 = 280.
                               .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                           End If
                       End If

                       ' Reaching or passing the cap replaces Total with the cap.
                       If .Total >= mUMAPAGO Then
                           .Total = mUMAPAGO
                       End If
                   End If

                   ' No exemption, so Gravado always equals Total.
                   .Exento = 0
                   .Gravado = .Total - .Exento

               End With

           Catch ex As Exception
               System.Windows.Forms.MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Fixed-amount punctuality bonus chosen by company, branch and position prefix. When
       ''' captured, Cap1 is used. If no rule matches, Total keeps its prior value. The result is
       ''' fully added to PGR1 and is taxable.
       ''' </summary>
       Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
           Try
               With mCONCEPTOS
                   Dim mDAUS As Double = 0

                   If .Item("40B").Capturado Then
                       .Item("40B").Total = .Item("40B").Cap1
                   Else
                       ' Absences not covered by DIAST, floored at 0. Only this figure can cancel
                       ' the company 001 bonus.
                       mDAUS = .Item("DAUS").Total - .Item("DIAST").Total
                       mDAUS = IIf(mDAUS < 0, 0, mDAUS)
                       ' Position prefixes 188, 187 and 32 in company 001 get 300, 200 and 200.
                       ' The prefixes do not overlap, so at most one applies.
                       If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                           .Item("40B").Total = 300
                       End If
                       If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187" Then
                           .Item("40B").Total = 200
                       End If
                       If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Then
                           .Item("40B").Total = 200
                       End If

                       ' Any uncovered absence cancels the company 001 bonus for those positions.
                       If mTRABAJADOR.ClaveCompania.Trim = "001" And (Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187") Then
                           If mDAUS > 0 Then
                               .Item("40B").Total = 0
                           End If
                       End If

                       ' Checked after the absence rule, so this 100 applies even when there are
                       ' absences.
                       If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                           .Item("40B").Total = 100
                       End If
                   End If


                   .Item("PGR1").Total += .Item("40B").Total
                   .Item("40B").Exento = 0
                   .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
               End With

           Catch ex As Exception
               System.Windows.Forms.MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Attendance bonus with the same structure and cap as p_40_PremioPuntualidad, using the
       ''' Asistencia parameters and concept 41. It is fully taxable and is not added to PGR1 here.
       ''' </summary>
       Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
           Try
               Dim mUMA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
               Dim mUMA25 As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
               Dim mPAGODIAS As Double = mCONCEPTOS.Item("DNOM").Total
               Dim mUMAPAGO = mUMA * mPAGODIAS

               With mCONCEPTOS.Item("41")
                   If .Capturado = True Then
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
                       If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                           If gPARAMS02.PremioAsistenciaCp > 0 Then
                               .Total = mUMA * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                           ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                               .Total = gPARAMS02.PremioAsistenciaCc
                           End If
                       Else
                           ' Unlike the punctuality bonus, non-C workers check the prorated Sc
                           ' amount before the per-day Sp rate. When both are positive, Sc wins:
                           ' for example, Sc 300 with 14 days worked gives 280.
                           If gPARAMS02.PremioAsistenciaSc > 0 Then
                               .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                           ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                               .Total = mUMA * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                           End If
                       End If
                       ' The cap applies only to computed amounts; captured values bypass it.
                       If .Total >= mUMAPAGO Then
                           .Total = mUMAPAGO
                       End If
                   End If

                   .Exento = 0
                   .Gravado = .Total - .Exento

               End With

           Catch ex As Exception
               System.Windows.Forms.MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
           End Try
       End Function

#End Region

   End Class
