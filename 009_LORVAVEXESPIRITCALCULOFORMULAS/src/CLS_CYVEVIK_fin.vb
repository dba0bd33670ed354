Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Settlement (finiquito) formulas on top of CLS_CYVEVIK. Each method reads and writes
''' concepts in mCONCEPTOS by key: Total, Exento and Gravado, EX* keys for exempt amounts, and
''' PGR1, which collects taxable shares with +=. Every method catches its own exceptions, shows
''' the message and returns. A failure leaves that concept partly written, and the caller goes
''' on to the next step.
''' </summary>
Public Class CLS_CYVEVIK_fin
	Inherits CLS_CYVEVIK


       Dim OPERACION As String

	' **********************************************************************************************
	'
	'
	' PARTE I CONCEPTOS PARTICULARES
	'  DEL FINIQUITO
	'
	'

	' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
	' HORAS EXTRAS
	' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
       Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
           ' Pays double-rate hours (10) and triple-rate hours (11) plus concepts 17 and 18, then
           ' splits 10, 17 and 18 into exempt and taxable parts against one shared cap. Only 10,
           ' 11 and EX10 are reset on entry, so 17, 18, EX17 and EX18 keep earlier values when
           ' they are not captured. mCONCEPTOSHrs and mPERIODO are not read.
           Try
               With mCONCEPTOS
                   With mTRABAJADOR

                       mCONCEPTOS.Item("10").Total = 0
                       mCONCEPTOS.Item("11").Total = 0
                       mCONCEPTOS.Item("EX10").Total = 0

                       ' The multiplier is set once from concept 10's Cap1 and reused for the caps
                       ' of 17 and 18: a Cap1 of 8 gives 1 and a Cap1 of 9 or more gives 2, even
                       ' when concept 10 is not captured.
                       Dim pMultiplo As Integer = IIf(mCONCEPTOS.Item("10").Cap1 < 9, 1, 2)
                       Dim vUMA As Double
                       If mCONCEPTOS.Item("10").Capturado Then

                           ' Cap1 is hours at twice the hourly wage (daily wage over 8), and Cap2
                           ' is a direct amount. Exactly one of them must be nonzero: when both
                           ' are zero or both are nonzero, neither line fires and Total stays at
                           ' the 0 set above. Example: a wage of 400 and a Cap1 of 3 give
                           ' 400/8*2*3 = 300.
                           If mCONCEPTOS.Item("10").Cap1 <> 0 And mCONCEPTOS.Item("10").Cap2 = 0 Then mCONCEPTOS.Item("10").Total = (.SueldoDiario / 8) * 2 * mCONCEPTOS.Item("10").Cap1 ' Solo Cantidades !!
                           If mCONCEPTOS.Item("10").Cap1 = 0 And mCONCEPTOS.Item("10").Cap2 <> 0 Then mCONCEPTOS.Item("10").Total = mCONCEPTOS.Item("10").Cap2

                           ' The cap is five days of the chosen base times the multiplier; a base
                           ' of 100 with a multiplier of 2 gives 1000.
                           vUMA = IIf(mCONCEPTOS.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * pMultiplo

                           ' A worker at or below SalarioMinimoDf gets the whole amount exempt,
                           ' and nothing is added to PGR1.
                           If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                               mCONCEPTOS.Item("EX10").Total = mCONCEPTOS.Item("10").Total
                               mCONCEPTOS.Item("10").Exento = mCONCEPTOS.Item("10").Total
                               mCONCEPTOS.Item("10").Gravado = mCONCEPTOS.Item("10").Total - mCONCEPTOS.Item("10").Exento
                           ElseIf mCONCEPTOS.Item("10").Total / 2 <= vUMA Then
                               mCONCEPTOS.Item("EX10").Total = mCONCEPTOS.Item("10").Total / 2
                               mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("10").Total / 2
                               mCONCEPTOS.Item("10").Exento = mCONCEPTOS.Item("10").Total / 2
                               mCONCEPTOS.Item("10").Gravado = mCONCEPTOS.Item("10").Total - mCONCEPTOS.Item("10").Exento
                           Else
                               ' Over the cap, the exempt part is the cap itself and the rest is
                               ' taxable: a Total of 3000 with a cap of 1000 leaves EX10 at 1000
                               ' and adds 2000 to PGR1.
                               mCONCEPTOS.Item("EX10").Total = vUMA
                               mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("10").Total - vUMA
                               mCONCEPTOS.Item("10").Exento = vUMA
                               mCONCEPTOS.Item("10").Gravado = mCONCEPTOS.Item("10").Total - mCONCEPTOS.Item("10").Exento
                           End If

                       End If

                       ' Concept 11 is Cap1 hours at three times the hourly wage and is fully
                       ' taxable. Unlike concept 10, it has no Cap2 amount path. Example: a wage
                       ' of 400 and 2 hours give 400/8*3*2 = 300.
                       If mCONCEPTOS.Item("11").Capturado Then
                           mCONCEPTOS.Item("11").Total = (.SueldoDiario / 8) * 3 * mCONCEPTOS.Item("11").Cap1
                           mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("11").Total
                           mCONCEPTOS.Item("11").Exento = 0
                           mCONCEPTOS.Item("11").Gravado = mCONCEPTOS.Item("11").Total - mCONCEPTOS.Item("11").Exento
                       End If

                       '------------------------------------------------------------
                       ' COMPLEMENTOS        17 , 18
                       '------------------------------------------------------------

                       If mCONCEPTOS.Item("17").Capturado Then

                           ' Concept 17 uses Cap1 as days at twice the daily wage, not hours, or
                           ' Cap2 as an amount, with the same exactly-one-nonzero rule as concept
                           ' 10.
                           If mCONCEPTOS.Item("17").Cap1 <> 0 And mCONCEPTOS.Item("17").Cap2 = 0 Then mCONCEPTOS.Item("17").Total = .SueldoDiario * 2 * mCONCEPTOS.Item("17").Cap1 ' Solo Cantidades !!
                           If mCONCEPTOS.Item("17").Cap1 = 0 And mCONCEPTOS.Item("17").Cap2 <> 0 Then mCONCEPTOS.Item("17").Total = mCONCEPTOS.Item("17").Cap2

                           vUMA = IIf(mCONCEPTOS.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * pMultiplo

                           If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                               mCONCEPTOS.Item("EX17").Total = mCONCEPTOS.Item("17").Total
                               mCONCEPTOS.Item("17").Exento = mCONCEPTOS.Item("17").Total
                               mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento

                           ElseIf (mCONCEPTOS.Item("17").Total / 2) + mCONCEPTOS.Item("EX10").Total <= vUMA Then
                               ' Concept 17 shares the cap with what EX10 already used: half of 17
                               ' is exempt only while that half plus EX10 fits. Example: with a
                               ' cap of 1000, an EX10 of 600 and a Total of 600 for 17, 300 + 600
                               ' = 900 fits, so 300 is exempt.
                               mCONCEPTOS.Item("EX17").Total = mCONCEPTOS.Item("17").Total / 2
                               mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("17").Total / 2
                               mCONCEPTOS.Item("17").Exento = mCONCEPTOS.Item("17").Total / 2
                               mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                           Else
                               ' Otherwise 17 gets only the cap left after EX10: a cap of 1000, an
                               ' EX10 of 600 and a Total of 1000 for 17 give 400 exempt and 600
                               ' taxable. When EX10 alone exceeds the cap, the remainder is
                               ' written as a negative number.
                               mCONCEPTOS.Item("EX17").Total = (vUMA - mCONCEPTOS.Item("EX10").Total)
                               mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("EX17").Total)
                               mCONCEPTOS.Item("17").Exento = (vUMA - mCONCEPTOS.Item("EX10").Total)
                               mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento

                           End If

                       End If

                       If mCONCEPTOS.Item("18").Capturado Then

                           ' Concept 18 follows the same rule: Cap1 days at double the daily wage,
                           ' or Cap2 as an amount.
                           If mCONCEPTOS.Item("18").Cap1 <> 0 And mCONCEPTOS.Item("18").Cap2 = 0 Then mCONCEPTOS.Item("18").Total = .SueldoDiario * 2 * mCONCEPTOS.Item("18").Cap1 ' Solo Cantidades !!
                           If mCONCEPTOS.Item("18").Cap1 = 0 And mCONCEPTOS.Item("18").Cap2 <> 0 Then mCONCEPTOS.Item("18").Total = mCONCEPTOS.Item("18").Cap2

                           vUMA = IIf(mCONCEPTOS.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * pMultiplo

                           If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                               mCONCEPTOS.Item("EX18").Total = mCONCEPTOS.Item("18").Total
                               mCONCEPTOS.Item("18").Exento = mCONCEPTOS.Item("18").Total
                               mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento

                           Else
                               ' Half of 18 is exempt only while that half plus EX10 and EX17 fits
                               ' the cap. EX17 is read as it stands, so when 17 was not captured
                               ' in this call, it carries whatever value it held before.
                               If ((mCONCEPTOS.Item("18").Total / 2) + mCONCEPTOS.Item("EX10").Total + mCONCEPTOS.Item("EX17").Total) <= vUMA Then
                                   mCONCEPTOS.Item("EX18").Total = mCONCEPTOS.Item("18").Total / 2
                                   mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("18").Total / 2
                                   mCONCEPTOS.Item("18").Exento = mCONCEPTOS.Item("18").Total / 2
                                   mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento
                               Else
                                   ' Otherwise 18 gets whatever is left of the cap after EX10 and
                                   ' EX17.
                                   mCONCEPTOS.Item("EX18").Total = (vUMA - mCONCEPTOS.Item("EX10").Total - mCONCEPTOS.Item("EX17").Total)
                                   mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("EX18").Total
                                   mCONCEPTOS.Item("18").Exento = (vUMA - mCONCEPTOS.Item("EX10").Total - mCONCEPTOS.Item("EX17").Total)
                                   mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento

                               End If
                               ' Only EX18 is floored at zero; 18.Exento, 18.Gravado and the PGR1
                               ' addition keep the unfloored remainder. Example: a cap of 1000
                               ' with an EX10 of 700 and an EX17 of 400 leaves -100, so EX18
                               ' becomes 0 while 18.Exento stays -100.
                               If mCONCEPTOS.Item("EX18").Total <= 0 Then mCONCEPTOS.Item("EX18").Total = 0
                           End If

                       End If

                   End With
               End With

           Catch ex As Exception
               MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Pays the Sunday premium (19) as days times the daily wage times the PrimaDominical
       ''' parameter, exempt up to one base unit per day. It runs when any of Cap1, Cap2 or
       ''' Capturado is set. When only Capturado is set and both counts are zero, nothing is
       ''' written. Total is not reset on entry.
       ''' </summary>
       Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
           Try

               With mTRABAJADOR
                   With mCONCEPTOS

                       '1.5 SUELDO DIARIO 
                       'CUANDO TRABAJA TIEMPO ORDINARIO EN DOMINGO 
                       'O POR DESCANSAR TRABAJADOR EN ESTE DIA SE LE PAGA A 1.5 SUELDO DIARIO

                       If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then

                           ' Cap2 takes priority over Cap1 and skips the exclusion checks below.
                           ' Example: a wage of 400, a parameter of 0.25 and a Cap2 of 2 give 200.
                           ' With a base of 80 the cap is 160, so EX19 is 160 and 40 is added to
                           ' PGR1.
                           If .Item("19").Cap2 <> 0 Then
                               .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                               Dim vUMA As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                               ' The comparison is strictly greater, so a total exactly equal to
                               ' the cap is entirely exempt.
                               If .Item("19").Total > (vUMA * .Item("19").Cap2) Then
                                   .Item("EX19").Total = vUMA * .Item("19").Cap2
                                   .Item("PGR1").Total += .Item("19").Total - (vUMA * .Item("19").Cap2)
                                   .Item("19").Exento = vUMA * .Item("19").Cap2
                                   .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                               Else
                                   .Item("EX19").Total = .Item("19").Total
                                   .Item("19").Exento = .Item("19").Total
                                   .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                               End If

                           ElseIf .Item("19").Cap1 <> 0 Then

                               ' InStr returns the 1-based position of the worker's trimmed type
                               ' inside the parameter list, and any nonzero position counts as
                               ' True. A type that appears as part of a longer code in the list
                               ' therefore also matches. Each exclusion clears Capturado and
                               ' leaves before Total is written.
                               If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) Then
                                   .Item("19").Capturado = False
                                   Exit Function
                               End If
                               If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) Then
                                   .Item("19").Capturado = False
                                   Exit Function
                               End If
                               If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) Then
                                   .Item("19").Capturado = False
                                   Exit Function
                               End If

                               ' A worker whose first or second rest day is exactly DOMINGO after
                               ' trimming gets no premium on the Cap1 path.
                               If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                   .Item("19").Capturado = False
                                   Exit Function
                               End If

                               ' This uses the same formula and per-day cap as the Cap2 branch,
                               ' with Cap1 as the day count.
                               .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                               Dim vUMA As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                               If .Item("19").Total > (vUMA * .Item("19").Cap1) Then
                                   .Item("EX19").Total = vUMA * .Item("19").Cap1
                                   .Item("PGR1").Total += (.Item("19").Total - (vUMA * .Item("19").Cap1))
                                   .Item("19").Exento = vUMA * .Item("19").Cap1
                                   .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                               Else
                                   .Item("EX19").Total = .Item("19").Total
                                   .Item("19").Exento = .Item("19").Total
                                   .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                               End If

                           End If
                       End If


                   End With
               End With

           Catch ex As Exception
               MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
           End Try

       End Function

       ''' <summary>
       ''' Computes vacation pay (20A) and the vacation day count DVAC, and seeds concept 21 with
       ''' those days. A captured 20A takes Cap1 days times the wage, or else Cap2 as an amount.
       ''' Otherwise, key F09 uses a looked-up day factor, and any other key prorates the days since
       ''' the last anniversary. Concept 20A is always fully taxable.
       ''' </summary>
       Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

           With mTRABAJADOR
           With mCONCEPTOS
           Try

               If .Item("20A").Capturado Then

                   If .Item("20A").Cap1 <> 0 Then
                       .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                   Else
                       ' When Cap1 is zero, the amount comes from Cap2 and Cap1 stays 0, so DVAC
                       ' below is 0 days even though an amount is paid.
                       .Item("20A").Total = .Item("20A").Cap2
                   End If

                   .Item("20A").Exento = 0 'unicamente :::: en este metodo p-20A_VACACIONES PROPORCION ::::
                   .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

               Else

                   If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                       Dim pFinVac As Double = 0
                       ' fnUltimoAniversario receives only the hire date. When the termination
                       ' date falls before the returned anniversary, the count starts one year
                       ' earlier.
                       Dim pFechaUltimoAniversario As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                       If mFINIQUITO.FechaBaja < pFechaUltimoAniversario Then pFechaUltimoAniversario = DateAdd(DateInterval.Year, -1, pFechaUltimoAniversario)

                       ' The day count is inclusive: an anniversary on 1 March and termination on
                       ' 30 April give 60 + 1 = 61 days.
                       Dim pDias As Integer = DateDiff(DateInterval.Day, pFechaUltimoAniversario, mFINIQUITO.FechaBaja) + 1

                       ' The yearly vacation days are spread per calendar day: 12 days a year over
                       ' 61 days gives 12/365*61 ≈ 2.005 days, which at a wage of 400 is about
                       ' 802.
                       Dim pFactor As Double = mTRABAJADOR.PrestacionVacaciones / 365
                       Dim pDiasProporcionales As Double = pFinVac
                       pDiasProporcionales += (pFactor * pDias)
                       Dim pTotal As Double = pDiasProporcionales * mTRABAJADOR.SueldoDiario

                       Dim pTotalPrima As Double = .Item("20A").Total
                       Dim pFactorPrima As Double = mTRABAJADOR.PrestacionPrimaVacacional / 100
                       '------------------------------------------------------------------

                       .Item("20A").Cap1 = pDiasProporcionales
                       .Item("20A").Total = pTotal
                       .Item("20A").Exento = 0
                       .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                       '-------------------------------------------------------------------------
                       'GENERA PRIMA VACACIONAL CONCEPTO 21
                       mCONCEPTOS.Item("21").Cap1 = 0
                       ' Clearing concept 21 here lets the block after the If fill 21.Cap1 with
                       ' these prorated days and mark it captured, unless 21.Cap3 is nonzero.
                       mCONCEPTOS.Item("21").Capturado = False
                       '-------------------------------------------------------------------------

                   ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                       'calculo vacaciones
                       Dim pFinVac As Double = 0

                       ' The F09 path counts whole years of service by integer division: 800 days
                       ' gives 2, and anything under 365 days is raised to 1, so the lookup gets a
                       ' year of at least 1.
                       Dim pDias As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                       Dim pAniversario As Integer

                       pAniversario = pDias \ 365
                       pAniversario = Decimal.Truncate(pAniversario)
                       pAniversario = IIf(pAniversario <= 0, 1, pAniversario)

                       Dim pFactor As Double = 0

                       ' FactoresDiferentes is asked for the company's factor for that year. Only
                       ' the first row is used. An empty table throws at Rows(0), which the Catch
                       ' reports, and a null VACACIONES_DIF gives 0 days.
                       Dim dtFactores = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", pAniversario)

                       If (Not dtFactores Is Nothing) Then

                           Dim dr As DataRow = dtFactores.Rows(0)

                           pFactor = IIf(Not IsDBNull(dr("VACACIONES_DIF")), dr("VACACIONES_DIF"), 0)

                       End If

                       ' On this path, Cap1 holds the looked-up days and Total is those days times
                       ' the wage. Concept 21 is not cleared here.
                       .Item("20A").Cap1 = pFactor
                       .Item("20A").Total = (pFactor * mTRABAJADOR.SueldoDiario)
                       .Item("20A").Exento = 0
                       .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                   End If

               End If

               ' DVAC receives 20A's day count whichever branch ran, so later steps read the
               ' vacation days from here.
               mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1

               ' Both checks require concept 21 not to be captured. Only a 21 with zero Cap3 and
               ' zero Cap1 is seeded, and seeding it makes p_21_PRIMA_VACACIONAL_FIN_ take its
               ' captured branch afterwards.
               If mCONCEPTOS.Item("21").Cap3 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                   If mCONCEPTOS.Item("21").Cap1 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                       mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                       mCONCEPTOS.Item("21").Capturado = True
                   End If
               End If

           Catch ex As Exception
               MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
           End Try
           End With
           End With
       End Function

       ''' <summary>
       ''' Pays the remaining vacation balance (20B) at the daily wage, fully taxable and without
       ''' any PGR1 addition. The balance is Cap1 when captured; otherwise it is the SALDO of the
       ''' worker's first gdtVACACIONESSALDOS row when PagaVac is SI, and 0 in every other case.
       ''' </summary>
       Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

           Try
               With mCONCEPTOS
                   With mTRABAJADOR
                       With mFINIQUITO

                           Dim mDrVacaciones() As DataRow
                           ' The three locals are Integer, so a fractional captured Cap1 is
                           ' rounded to the nearest whole day on assignment, with halves going to
                           ' the even number.
                           Dim pSaldo As Integer = 0
                           Dim pPrestacion As Integer = 0
                           Dim pDuracion As Integer = 0

                           If mCONCEPTOS.Item("20B").Capturado Then
                               pSaldo = mCONCEPTOS.Item("20B").Cap1
                           ElseIf .PagaVac = "SI" Then
                               ' Select can return several rows for the worker key; only the first
                               ' one is used.
                               mDrVacaciones = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & .ClaveTrabajador & "'")

                               If mDrVacaciones.Length > 0 Then
                                   pSaldo = mDrVacaciones(0).Item("SALDO")
                                   pPrestacion = mDrVacaciones(0).Item("PRESTACION")
                                   pDuracion = mDrVacaciones(0).Item("DURACION")

                                   mCONCEPTOS.Item("20B").Cap1 = pSaldo
                                   mCONCEPTOS.Item("20B").Cap2 = pPrestacion
                                   mCONCEPTOS.Item("20B").Cap3 = pDuracion

                               End If
                           End If

                           ' Cap1 to Cap3 are rewritten unconditionally. A captured 20B keeps its
                           ' Cap1 but has Cap2 and Cap3 set to 0, and with no matching row all
                           ' three become 0.
                           mCONCEPTOS.Item("20B").Cap1 = pSaldo
                           mCONCEPTOS.Item("20B").Cap2 = pPrestacion
                           mCONCEPTOS.Item("20B").Cap3 = pDuracion

                           ' Example: a balance of 6 days at a wage of 400 gives 2400, all of it
                           ' taxable.
                           mCONCEPTOS.Item("20B").Total = pSaldo * mTRABAJADOR.SueldoDiario 'calcular saldo vacaciones
                           mCONCEPTOS.Item("20B").Exento = 0
                           mCONCEPTOS.Item("20B").Gravado = mCONCEPTOS.Item("20B").Total

                       End With
                   End With
               End With
           Catch ex As Exception
               MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
           End Try
       End Function


       ''' <summary>
       ''' Routes concept 21. When 21 is captured or has a nonzero Cap3, Cap2 is first set from the
       ''' worker's f_pvaca and the captured routine runs; otherwise the proportional routine runs.
       ''' Both routines receive the same four arguments.
       ''' </summary>
       Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

           Try
               With mCONCEPTOS
                   With mTRABAJADOR
                       With mPERIODO
                           With mCONCEPTOSANUALES

                               If mCONCEPTOS.Item("21").Capturado Or mCONCEPTOS.Item("21").Cap3 <> 0 Then
                                   mCONCEPTOS.Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                   p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                               Else
                                   p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                               End If

                           End With
                       End With
                   End With
               End With
           Catch ex As Exception
               MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
           End Try

       End Function


       ''' <summary>
       ''' Computes the year-end bonus (30) and splits it against a yearly exemption cap. A captured
       ''' 30 takes Cap1 days times the wage, or else the Cap2 amount, or else 0. Otherwise, non-F09
       ''' keys prorate from the start of the termination year, and F09 uses a looked-up day factor.
       ''' Nothing here is added to PGR1.
       ''' </summary>
       Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
           Try
               With mCONCEPTOS
                   With mTRABAJADOR
                       If mCONCEPTOS.Item("30").Capturado Then

                           If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                               mCONCEPTOS.Item("30").Total = .SueldoDiario * mCONCEPTOS.Item("30").Cap1
                           ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                               mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                           Else
                               mCONCEPTOS.Item("30").Total = 0
                           End If

                       Else

                           If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then ' TRABAJADORES IMSS

                               Dim pFechaInicial As Date
                               Dim pMes As Integer
                               Dim pFactorDiario As Double
                               Dim pFactorDias As Double
                               Dim pTotalAguinaldo As Double
                               Dim pVariableRegreso As Double
                               Dim pDiasAusencias As Integer

                               ' The year comes from FechaBaja. A
                               ' later hire date replaces January 1.
                               pFechaInicial = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)

                               ' The January 1 text built above has 01 for both day and month, so
                               ' it parses to the same date under either day-month order.
                               If mFINIQUITO.FechaIngreso >= pFechaInicial Then
                                   pFechaInicial = mFINIQUITO.FechaIngreso
                               End If

                               'calculo aguinaldo trabajadores normales
                               'DOBLE QUE INCAPACIDADES POR ACCIDENTE DE TRABAJO Y ENFERMEDAD GENERAL

                               Dim pAusencias As DataTable = mTRABAJADOR.GetAusentismos

                               If Not pAusencias Is Nothing Then

                                   Dim Filtro As String

                                   ' Only absences of types F, P, X and S inside the
                                   ' start-to-termination range reduce the days, and each matching
                                   ' row counts as one day. The dates are written between # signs
                                   ' in month/day/year order, which is the order DataTable filter
                                   ' expressions read date literals in.
                                   Filtro = "(fecha_ausentismo>=#" & Format(pFechaInicial, "MM/dd/yyyy") & "#) AND " _
                                          & "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " _
                                          & "(tipo_ausentismo IN ('F','P','X','S'))"

                                   pDiasAusencias = pAusencias.Select(Filtro).Length

                               End If

                               ' The day count is inclusive, minus absences. Example: 1 January to
                               ' 31 March in a non-leap year is 90 days, and 2 absences leave 88.
                               Dim pDias As Integer = DateDiff(DateInterval.Day, pFechaInicial, mFINIQUITO.FechaBaja) + 1 - pDiasAusencias

                               ' The yearly bonus days are spread over 365 days. Example: 15 days
                               ' a year and 88 days give about 3.616 days, which at a wage of 400
                               ' is about 1446.58. Cap1 stores the days.
                               pFactorDiario = .PrestacionAguinaldo / 365
                               pFactorDias = pDias

                               pTotalAguinaldo = pFactorDiario * pFactorDias * mTRABAJADOR.SueldoDiario

                               mCONCEPTOS.Item("30").Cap1 = pFactorDiario * pFactorDias
                               mCONCEPTOS.Item("30").Total = pTotalAguinaldo

                           ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then ' TRABAJADORES NO SON ASIMILADOS

                               Dim pDias As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                               Dim pAniversario As Integer

                               ' This uses the same whole-years rule as
                               ' p_20A_VacacionesProporcion: 800 days gives 2, and under a year
                               ' gives 1.
                               pAniversario = pDias \ 365
                               pAniversario = Decimal.Truncate(pAniversario)
                               pAniversario = IIf(pAniversario <= 0, 1, pAniversario)

                               ' pFactor is Integer here, unlike the Double in
                               ' p_20A_VacacionesProporcion, so a fractional AGUINALDO_DIF is
                               ' rounded to whole days.
                               Dim pFactor As Integer = 0
                               Dim dtFactores = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", pAniversario)

                               If (Not dtFactores Is Nothing) Then

                                   Dim dr As DataRow = dtFactores.Rows(0)

                                   pFactor = IIf(Not IsDBNull(dr("AGUINALDO_DIF")), dr("AGUINALDO_DIF"), 0)

                               End If

                               mCONCEPTOS.Item("30").Cap1 = pFactor
                               mCONCEPTOS.Item("30").Total = (pFactor * mTRABAJADOR.SueldoDiario)

                           End If

                       End If

                       Dim pFactorUMA As Double
                       ' The yearly cap is 30 base days minus the exempt amount already
                       ' accumulated this year in mANUALES EX30, floored at 0. Example: a base of
                       ' 100 gives 3000, and 1000 already exempt leaves 2000.
                       Dim pUMA As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                       pUMA -= mANUALES.Item("EX30").AcumuladoAnual
                       pUMA = IIf(pUMA < 0, 0, pUMA)

                       ' The three branches cover every case, since pUMA is at least 0. Over the
                       ' cap, a bonus of 2500 against 2000 is 2000 exempt and 500 taxable. Within
                       ' the cap, all of it is exempt. With no cap left, all of it is taxable.
                       If (mCONCEPTOS.Item("30").Total > pUMA) And (pUMA > 0) Then
                           mCONCEPTOS.Item("EX30").Total = pUMA
                           mCONCEPTOS.Item("30").Exento = pUMA
                           mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
                       ElseIf (mCONCEPTOS.Item("30").Total <= pUMA) And (pUMA > 0) Then
                           mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                           mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                           mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
                       ElseIf (pUMA = 0) Then
                           mCONCEPTOS.Item("EX30").Total = 0
                           mCONCEPTOS.Item("30").Exento = 0
                           mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
                       End If

                       ' A captured EX30 replaces the computed exemption with its Cap1, regardless
                       ' of the cap.
                       If mCONCEPTOS.Item("EX30").Capturado Then

                           mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("EX30").Cap1
                           mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("EX30").Cap1
                           mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento

                       End If

                   End With
               End With
           Catch ex As Exception
               MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
           End Try

       End Function

       ''' <summary>
       ''' Computes severance (32) as a day count times a daily amount, leaving Exento and Gravado
       ''' untouched. Key F05 takes the daily amount from the concept's own Cap3 and ignores any
       ''' capture; other keys use the worker's daily wage and honor a capture. The key is compared
       ''' without Trim here, unlike the F09 and PJ checks elsewhere.
       ''' </summary>
       Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
           Try

               Dim pCONCEPTO As CLS_CONCEPTO

               pCONCEPTO = mCONCEPTOS.Item("32")

               With pCONCEPTO

                   If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then

                       If .Cap1 <> 0 Then
                           .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                       ElseIf .Cap2 <> 0 Then
                           .Total = .Cap2
                       Else
                           .Total = 0
                       End If

                   ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then

                       ' The uncaptured sources are tried in a fixed order and the first nonzero
                       ' one wins: an amount, months of 30 days, days, then seniority days.
                       ' Example: an IndemnizacionMeses of 3 and a wage of 400 give a Cap1 of 90
                       ' and a Total of 36000. When all four are zero, Cap1 and Total keep their
                       ' previous values.
                       If mFINIQUITO.AntiguedadMonto <> 0 Then

                           ' An amount is turned back into days by dividing by the wage: 12000 at
                           ' 400 gives 30.
                           .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                           .Total = mFINIQUITO.AntiguedadMonto

                       ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then

                           .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                           .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario

                       ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then

                           .Cap1 = mFINIQUITO.IndeminizacionDias
                           .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario

                       ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                           .Cap1 = mFINIQUITO.AntiguedadDias
                           .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario

                       End If

                   Else

                       ' This follows the same order as above, with Cap3 as the daily amount, so
                       ' Cap3 must be filled before this runs. An amount of 12000 with a Cap3 of
                       ' 300 gives a Cap1 of 40.
                       If mFINIQUITO.AntiguedadMonto <> 0 Then

                           .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                           .Total = mFINIQUITO.AntiguedadMonto

                       ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then

                           .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                           .Total = (mFINIQUITO.IndemnizacionMeses * 30) * .Cap3

                       ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then

                           .Cap1 = mFINIQUITO.IndeminizacionDias
                           .Total = mFINIQUITO.IndeminizacionDias * .Cap3

                       ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                           .Cap1 = mFINIQUITO.AntiguedadDias
                           .Total = mFINIQUITO.AntiguedadDias * .Cap3
                       End If

                   End If
               End With

           Catch ex As Exception
               MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
           End Try

       End Function


       ''' <summary>
       ''' Computes concept 32A, which is always fully taxable. A captured 32A takes Cap1 days times
       ''' the wage, or else Cap2, or else 0. Uncaptured, it is filled only when the key is F03 or
       ''' the worker's Antiguedad is 15 or more. Both blocks apply the same formula, the second
       ''' overwriting the first; in any other case Total keeps its previous value.
       ''' </summary>
       Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
           Try
               Dim pUMA As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
               Dim pDiasImss As Double
               Dim pTipoFiniquito As Integer = 1

               If mCONCEPTOS.Item("32A").Capturado Then
                   If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                       mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1 ' Captura en dias ausencia 
                   ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                       mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2 ' IMPORTE captura cantidad
                   Else
                       mCONCEPTOS.Item("32A").Total = 0
                   End If
               Else ' sin captura
                   If mFINIQUITO.ClaveFiniquito = "F03" Then ' INDEMNIZACION X BASE A 20 DIAS

                       ' Years of service come from AntiguedadDias: a fraction of 0.49 or more
                       ' rounds up to the next whole year, and a smaller fraction is kept.
                       ' Example: 1280 days is about 3.507 years and becomes 4, while 1100 days
                       ' stays about 3.014.
                       pDiasImss = mFINIQUITO.AntiguedadDias
                       pDiasImss /= 365

                       If pDiasImss - Decimal.Truncate(pDiasImss) >= 0.49 Then
                           pDiasImss = Decimal.Truncate(pDiasImss) + 1
                       Else
                           pDiasImss = mFINIQUITO.AntiguedadDias / 365
                       End If

                       ' Cap1 multiplies those years by Antiguedad times 365, and Total pays that
                       ' many days at the daily wage.
                       mCONCEPTOS.Item("32A").Cap1 = pDiasImss * (mTRABAJADOR.Antiguedad * 365)
                       mCONCEPTOS.Item("32A").Total = (mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1)
                   End If
                   ' This check is independent of the F03 check above, so a worker with 15 or more
                   ' years gets the same formula under any settlement key.
                   If mTRABAJADOR.Antiguedad >= 15 Then ' tratan de trabajadores con 15 años y mas

                       pDiasImss = mFINIQUITO.AntiguedadDias
                       pDiasImss /= 365

                       If pDiasImss - Decimal.Truncate(pDiasImss) >= 0.49 Then
                           pDiasImss = Decimal.Truncate(pDiasImss) + 1
                       Else
                           pDiasImss = mFINIQUITO.AntiguedadDias / 365
                       End If

                       mCONCEPTOS.Item("32A").Cap1 = pDiasImss * (mTRABAJADOR.Antiguedad * 365)
                       mCONCEPTOS.Item("32A").Total = (mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1)
                   End If

               End If

               mCONCEPTOS.Item("32A").Exento = 0
               mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

           Catch ex As Exception
               MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Concept 32B is set from Cap1 only when it is captured; otherwise its Total is left as is.
       ''' Exento and Gravado are not written.
       ''' </summary>
       Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

           Try

               With mCONCEPTOS

                   If .Item("32B").Capturado Then .Item("32B").Total = .Item("32B").Cap1

               End With
           Catch ex As Exception
               MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Computes the seniority premium (33) with the daily wage capped at twice the base, which
       ''' is UMA_Diario when AplicaUma is SI and SalarioMinimoDf otherwise. Exento and Gravado are
       ''' not written here.
       ''' </summary>
       Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

           Try
               Dim pUMA As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
               If mCONCEPTOS.Item("33").Capturado Then

                   If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                       ' A captured Cap1 is days at the capped wage: a base of 100 and a wage of
                       ' 400 pay 200 per day. A wage exactly twice the base uses the wage, which
                       ' is the same value.
                       If mTRABAJADOR.SueldoDiario > (pUMA * 2) Then
                           mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (pUMA * 2)
                       Else
                           mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                       End If
                   ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                       mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                   Else
                       mCONCEPTOS.Item("33").Total = 0
                   End If

               Else
                   ' Uncaptured, the premium is the capped wage times the settlement's
                   ' PrimaAntiguedad times the worker's Antiguedad: 200, 12 and 5 give 12000. Cap1
                   ' and Cap3 record the two factors used.
                   If mTRABAJADOR.SueldoDiario > (pUMA * 2) Then
                       mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                       mCONCEPTOS.Item("33").Cap3 = mTRABAJADOR.Antiguedad
                       mCONCEPTOS.Item("33").Total = ((pUMA * 2) * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                   Else
                       mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                       mCONCEPTOS.Item("33").Cap3 = mTRABAJADOR.Antiguedad
                       mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                   End If
               End If
           Catch ex As Exception
               MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' The punctuality bonus 40B is Cap1 when captured; otherwise its existing Total is used,
       ''' which p_41C_PREMIO_ASISTENCIA_CC_FIN_ may have written. Either way the whole Total is
       ''' taxable and is added to PGR1, so each call adds it again.
       ''' </summary>
       Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

           Try
               With mCONCEPTOS

                   If .Item("40B").Capturado Then
                       .Item("40B").Total = .Item("40B").Cap1
                   End If
                   .Item("PGR1").Total += .Item("40B").Total
                   .Item("40B").Exento = 0
                   .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

               End With
           Catch ex As Exception
               MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' The attendance bonus 41A takes Cap2 when nonzero, or else Cap1, and copies the result to
       ''' 53E; only a captured 41A refreshes 53E. The full Total is taxable and is added to PGR1.
       ''' </summary>
       Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

           Try
               With mCONCEPTOS

                   If .Item("41A").Capturado Then
                       If .Item("41A").Cap2 <> 0 Then
                           .Item("41A").Total = .Item("41A").Cap2
                       Else
                           .Item("41A").Total = .Item("41A").Cap1
                       End If
                       .Item("53E").Total = .Item("41A").Total
                   End If
                   .Item("PGR1").Total += .Item("41A").Total
                   .Item("41A").Exento = 0
                   .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

               End With
           Catch ex As Exception
               MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Concept 41C is Cap1 days times the wage when captured, and the same amount is written to
       ''' 40B as fully taxable. Only 41C's Total is added to PGR1 here. If
       ''' p_40B_PREMIO_PUNTUALIDAD_A_FIN_ runs afterwards, it adds the mirrored 40B amount to PGR1
       ''' as well.
       ''' </summary>
       Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

           Try
               With mCONCEPTOS
                   With mTRABAJADOR

                       If mCONCEPTOS.Item("41C").Capturado Then
                           mCONCEPTOS.Item("41C").Total = mCONCEPTOS.Item("41C").Cap1 * .SueldoDiario
                           mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total
                           mCONCEPTOS.Item("40B").Exento = 0
                           mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                       End If
                       mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41C").Total
                       mCONCEPTOS.Item("41C").Exento = 0
                       mCONCEPTOS.Item("41C").Gravado = mCONCEPTOS.Item("41C").Total - mCONCEPTOS.Item("41C").Exento

                   End With
               End With
           Catch ex As Exception
               MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
           End Try
       End Function

       '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
       ' CONCEPTOS FONDO DE AHORRO
       '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -

       Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

           ' Pays out the worker's savings fund (44), fully exempt, and writes the exempt amount
           ' to EX44. A captured 44 takes the first nonzero of Cap1, Cap2 and Cap3; otherwise the
           ' amount is the saldo 54 balance plus this period's concept 42.
           Try


               With mCONCEPTOS.Item("44")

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
                       .Exento = .Total
                       mCONCEPTOS.Item("EX44").Total = .Exento

                   Else

                       ' When saldo 54 is missing, Total and Exento are not reset, so the
                       ' additions below build on whatever they held. Example: a balance of 5000
                       ' and a 42 of 200 give 5200.
                       If mSALDOS.Item("54") IsNot Nothing Then
                           .Total = mSALDOS.Item("54").Saldo
                           .Exento = mSALDOS.Item("54").Saldo
                       End If

                       .Total += mCONCEPTOS.Item("42").Total
                       .Exento += mCONCEPTOS.Item("42").Total

                       ' This assigns EX44, while p_44A_LiquidacionFondoAhorroEmpresa adds to it,
                       ' so this method must run first for EX44 to hold both shares.
                       mCONCEPTOS.Item("EX44").Total = .Exento

                   End If

               End With

           Catch ex As Exception
               MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Works like p_44_LiquidacionFondoAhorroTrabajador, but for concept 44A and saldo 54A; it
       ''' also adds this period's 42.
       ''' </summary>
       Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

           Try


               With mCONCEPTOS.Item("44A")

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
                       .Exento = .Total
                       ' The captured path assigns EX44 and replaces any share written by
                       ' p_44_LiquidacionFondoAhorroTrabajador, while the uncaptured path below
                       ' adds to it.
                       mCONCEPTOS.Item("EX44").Total = .Exento

                   Else

                       If mSALDOS.Item("54A") IsNot Nothing Then
                           .Total = mSALDOS.Item("54A").Saldo
                           .Exento = mSALDOS.Item("54A").Saldo
                       End If

                       .Total += mCONCEPTOS.Item("42").Total
                       .Exento += mCONCEPTOS.Item("42").Total

                       mCONCEPTOS.Item("EX44").Total += .Exento

                   End If

               End With

           Catch ex As Exception
               MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
           End Try
       End Function

       '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
       ' CONCEPTO VALES DE DESPENSA
       '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -

       Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

           ' Computes food vouchers (45) and their exempt part, which is written to EX49 and
           ' concept 49. The day count feeds both the amount and the cap. The cap applies only
           ' when there is an amount and Cap2 is 0.
           Try
               With mPERIODO
                   With mTRABAJADOR
                       With mCONCEPTOS
                           With mANUALES

                               Dim pValesDespensa As Double
                               Dim pSueldoDiarioGMA_VAlesDespensa As Double
                               Dim pTipoTrabajador As Double

                               ' NOMINA ANTERIOR, SE METE PARA CREDITO INFONAVIT
                               CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                               ' Neither shared call's result is kept; the calculation below does
                               ' not read them.
                               CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                               Dim pDiasImss As Integer

                               ' Days come from DNOM when it is nonzero, or else from DVIG; when
                               ' both are zero the count stays 0. The SEPD and DPEND totals are
                               ' then added.
                               If mCONCEPTOS.Item("DVIG").Total <> 0 And mCONCEPTOS.Item("DNOM").Total = 0 Then
                                   pDiasImss = mCONCEPTOS.Item("DVIG").Total

                               ElseIf mCONCEPTOS.Item("DVIG").Total = 0 And mCONCEPTOS.Item("DNOM").Total <> 0 Then
                                   pDiasImss = mCONCEPTOS.Item("DNOM").Total

                               ElseIf mCONCEPTOS.Item("DVIG").Total <> 0 And mCONCEPTOS.Item("DNOM").Total <> 0 Then
                                   pDiasImss = mCONCEPTOS.Item("DNOM").Total

                               End If

                               pDiasImss = pDiasImss + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total

                               ' The cap is 30 base days brought back to a daily rate and
                               ' multiplied by the day count, which equals base times days: a base
                               ' of 100 and 20 days give 2000.
                               Dim pGMAVales As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30 'convertimos la uma en salario minimo para vales despensa , por que tipo de persona determina su máximo

                               pGMAVales = (pGMAVales / 30) * pDiasImss '

                               Dim pImporte As Double = 0

                               mCONCEPTOS.Item("45").Total = pImporte

                               If mCONCEPTOS.Item("45").Capturado Then
                                   pImporte = mCONCEPTOS.Item("45").Cap1
                               Else
                                   Dim pMontoMensual As Double
                                   Dim pTabulador As String

                                   pTabulador = Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1)

                                   If pTabulador = "S" Then
                                       pMontoMensual = gPARAMS02.ValesDespensaSp
                                   Else
                                       pMontoMensual = gPARAMS02.ValesDespensaCp
                                   End If

                                   ' The uncaptured amount is wage times days times the monthly
                                   ' parameter. The parameter is ValesDespensaSp when the trimmed
                                   ' worker type starts with S, and ValesDespensaCp otherwise.
                                   pImporte = mTRABAJADOR.SueldoDiario * pDiasImss * pMontoMensual
                               End If
                               '------------------------------------------------------------------------------------------------------

                               mCONCEPTOS.Item("45").Total = pImporte

                               'NOMINA PARA DECIMALES

                               If (pImporte <> 0) And (mCONCEPTOS.Item("45").Cap2 = 0) Then
                                   If pGMAVales > 0 Then
                                       ' When this amount plus the month's accumulated vouchers
                                       ' passes the cap, the amount becomes the whole cap, not the
                                       ' cap minus what was already accumulated.
                                       If pImporte + mANUALES.Item("45").AcumuladoMensual > pGMAVales Then
                                           pImporte = pGMAVales
                                       End If
                                   End If

                                   ' Fractions above 0.5 round up, and everything else truncates,
                                   ' including exactly 0.5: 1234.51 becomes 1235 and 1234.5
                                   ' becomes 1234.
                                   If (pImporte - Decimal.Truncate(pImporte) > 0.5) Then
                                       pImporte = Decimal.Truncate(pImporte) + 1
                                   Else
                                       pImporte = Decimal.Truncate(pImporte)
                                   End If

                                   mCONCEPTOS.Item("45").Total = pImporte

                                   'NOMINA ANTERIOR PAGO
                                   Dim pTotAcum As Double = IIf(mCONCEPTOS.Item("45").Total + mANUALES.Item("45").AcumuladoMensual <= pGMAVales, mCONCEPTOS.Item("45").Total, pGMAVales)
                                   ' The exempt part is the rounded amount when it plus the
                                   ' month's accumulated vouchers fits the cap, and the cap
                                   ' otherwise. It is stored on EX49 and on 49, and 49.Gravado
                                   ' uses 49's own Total.
                                   mCONCEPTOS.Item("EX49").Total = pTotAcum
                                   mCONCEPTOS.Item("49").Exento = pTotAcum ' guarde  para el 193
                                   mCONCEPTOS.Item("49").Gravado = mCONCEPTOS.Item("49").Total - mCONCEPTOS.Item("49").Exento
                               End If

                               ' A captured EX49 replaces the exempt value with its Cap1. This is
                               ' the only place where 45's own Exento and Gravado are written.
                               If mCONCEPTOS.Item("EX49").Capturado Then
                                   mCONCEPTOS.Item("EX49").Total = mCONCEPTOS.Item("EX49").Cap1
                                   mCONCEPTOS.Item("45").Exento = mCONCEPTOS.Item("EX49").Total
                                   mCONCEPTOS.Item("45").Gravado = mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("45").Exento
                               End If

                           End With
                       End With
                   End With
               End With

           Catch ex As Exception
               MessageBox.Show("p_45_ValesDespensa_FIN " & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Only a captured 45A produces a complement-voucher amount; otherwise Total stays 0 after
       ''' the reset. The amount is fully taxable and is added to PGR1.
       ''' </summary>
       Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

           Try
               With mCONCEPTOS
                   With mTRABAJADOR
                       With mANUALES
                           With mPERIODO
                               mCONCEPTOS.Item("45A").Total = 0

                               mTRABAJADOR.LoadKardexBasico()
                               Dim pNumeroDias As Double
                               pNumeroDias = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                               Dim pDias As Double
                               Dim pDiasDescansos As Double = 0
                               Dim pDiasImss As Double
                               Dim pCreditoInfonavitDia As Double
                               Dim pAcumuladoBim As Double

                               ' The day count is DVIG + DVAC + SEPD + DPEND - DAUS + DIASO; for
                               ' example, 20 + 3 + 2 + 0 - 1 + 1 = 25.
                               pDias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                               pDias = pDias - (mCONCEPTOS.Item("DAUS").Total)
                               pDias = pDias + (mCONCEPTOS.Item("DIASO").Total)

                               pAcumuladoBim = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                               pAcumuladoBim = pAcumuladoBim - (mANUALES.Item("DAUS").AcumuladoMensual)
                               pAcumuladoBim = pAcumuladoBim + (mANUALES.Item("DIASO").AcumuladoMensual)

                               Dim pGMAVales As Double = IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30 'convertimos la uma en salario minimo para vales despensa , por que tipo de persona determina su máximo

                               pGMAVales = pGMAVales
                               ' The monthly cap is 30 base days rounded to whole units.
                               ' Math.Round rounds halves to even, so 2674.5 becomes 2674.
                               pGMAVales = Math.Round(pGMAVales, 0)

                               If mCONCEPTOS.Item("45A").Capturado Then
                                   ' Cap2 is an amount taken without the cap. Cap1 is a monthly
                                   ' amount prorated by the day count and then capped: a Cap1 of
                                   ' 3000 over 25 days gives 2500.
                                   If mCONCEPTOS.Item("45A").Cap2 <> 0 Then
                                       mCONCEPTOS.Item("45A").Total = mCONCEPTOS.Item("45A").Cap2
                                   Else
                                       mCONCEPTOS.Item("45A").Total = (mCONCEPTOS.Item("45A").Cap1 / 30) * pDias
                                       If mCONCEPTOS.Item("45A").Total > pGMAVales Then mCONCEPTOS.Item("45A").Total = pGMAVales
                                   End If
                               End If

                               mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("45A").Total
                               mCONCEPTOS.Item("45A").Exento = 0
                               mCONCEPTOS.Item("45A").Gravado = mCONCEPTOS.Item("45A").Total - mCONCEPTOS.Item("45A").Exento

                           End With
                       End With
                   End With
               End With

           Catch ex As Exception
               MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
           End Try
       End Function

       '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
       ' CONCEPTOS CAJA AHORRO
       '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -

       Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

           ' Pays out the savings box (49Y) as the captured Cap1, or else the saldo 64 balance
           ' when present. With neither, Total is left untouched. Exento and Gravado are not
           ' written.
           Try


               With mCONCEPTOS.Item("49Y")

                   If .Capturado Then

                       .Total = .Cap1

                   ElseIf mSALDOS.Item("64") IsNot Nothing Then

                       .Total = mSALDOS.Item("64").Saldo

                   End If

               End With

           Catch ex As Exception
               MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Concept 49Z is set from Cap1 only when it is captured; otherwise it keeps its value.
       ''' </summary>
       Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

           Try

               With mCONCEPTOS.Item("49Z")

                   If .Capturado Then

                       .Total = .Cap1

                   End If

               End With

           Catch ex As Exception
               MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
           End Try
       End Function

       '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
       ' CONCEPTOS DEDUCTIVOS DEL FINIQUITO
       '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -

       Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, AplicaPagoSubs As Boolean)
           ' Passes every input unchanged to CalculaISRFiniquitoIncisoC. The method is
           ' Overridable, so a derived class can replace it.
           Try
               '-- - - - - - - - - - - - - - - - - - - -
               ' VALE PARA LA UMA
               '-- - - - - - - - - - - - - - - - - - - -
               CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

           Catch ex As Exception
               MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' The voucher deduction 53 is Cap1 when captured; otherwise it mirrors 45's Total, and a
       ''' negative 45 gives 0.
       ''' </summary>
       Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
           Try


               With mCONCEPTOS

                   If .Item("53").Capturado Then
                       .Item("53").Total = .Item("53").Cap1
                   ElseIf .Item("45").Total < 0 Then
                       .Item("53").Total = 0
                   Else
                       .Item("53").Total = .Item("45").Total
                   End If

               End With

           Catch ex As Exception
               MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
           End Try

       End Function

       ''' <summary>
       ''' The savings fund return 54B takes the first nonzero of Cap1, Cap2 and Cap3 when captured.
       ''' Uncaptured, it is computed only when saldo 54 exists, and saldo 54A is added when
       ''' present.
       ''' </summary>
       Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

           Try


               With mCONCEPTOS.Item("54B")

                   Dim pAcumuladoAguinaldo As Double

                   ' The amount subtracted is 54B's own accumulated annual total.
                   pAcumuladoAguinaldo = mANUALES.Item("54B").AcumuladoAnual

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

                   ElseIf mSALDOS.Item("54") IsNot Nothing Then
                       ' Example: 5000 + 5000 + 2 * 200 - 0 accumulated this year = 10400. Concept
                       ' 42 enters this sum doubled.
                       .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") IsNot Nothing, mSALDOS.Item("54A").Saldo, 0) + (mCONCEPTOS.Item("42").Total * 2) - pAcumuladoAguinaldo

                   End If

               End With

           Catch ex As Exception
               MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' The union fee 58 is reset to 0 first, and a captured Cap1 wins. Otherwise, only workers
       ''' with CategoriaFactor S and a nonzero DVIG pay: the fixed CuotaSindicalMonto when it is
       ''' set, or else 3 percent of the daily wage per day.
       ''' </summary>
       Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
           Try

               With mCONCEPTOS
                   With mTRABAJADOR
                       Dim pUMA As Double = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                       mCONCEPTOS.Item("58").Total = 0

                       If mCONCEPTOS.Item("58").Capturado Then

                           mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1

                       ElseIf mCONCEPTOS.Item("DVIG").Total <> 0 Then

                           If .CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                               mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto

                           ElseIf .CategoriaFactor.Trim = "S" Then
                               ' Days are DVIG + DPEND - DAUS: a wage of 400 and 14 days give 12 *
                               ' 14 = 168.
                               Dim pDias As Double = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total

                               mCONCEPTOS.Item("58").Total = (.SueldoDiario * 0.03) * pDias

                           End If

                       End If

                   End With

               End With

           Catch ex As Exception
               MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Applies only to company keys 009 and 012, and only to S-category workers with at least
       ''' one DNOM day. A captured Cap1 wins. Otherwise it charges what is missing to bring the
       ''' month's accumulated 58A up to 69, so 40 accumulated gives 29. With 69 or more
       ''' accumulated, Total is left as it was.
       ''' </summary>
       Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
           Try


               With mCONCEPTOS
                   With mANUALES
                       With mTRABAJADOR

                           If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then

                               If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then

                                   If mCONCEPTOS.Item("58A").Capturado Then

                                       mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1

                                   ElseIf mANUALES.Item("58A").AcumuladoMensual < 69 Then

                                       mCONCEPTOS.Item("58A").Total = 69.0 - mANUALES.Item("58A").AcumuladoMensual

                                   End If

                               End If
                           End If
                       End With
                   End With
               End With

           Catch ex As Exception
               MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
           End Try

       End Function

       ''' <summary>
       ''' Uses the same rules as d_58A_SEGURO_VIDA_CROC_FIN_, for 58B with a monthly total of 5: 2
       ''' accumulated gives 3.
       ''' </summary>
       Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
           Try


               With mCONCEPTOS
                   With mANUALES
                       With mTRABAJADOR

                           If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then

                               If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then

                                   If mCONCEPTOS.Item("58B").Capturado Then

                                       mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1

                                   ElseIf mANUALES.Item("58B").AcumuladoMensual < 5 Then

                                       mCONCEPTOS.Item("58B").Total = 5.0 - mANUALES.Item("58B").AcumuladoMensual

                                   End If

                               End If
                           End If
                       End With
                   End With
               End With

           Catch ex As Exception
               MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
           End Try

       End Function

       ''' <summary>
       ''' Concept 66 applies only while concept 56 has a nonzero Total, so it must run after the
       ''' step that fills 56. A captured Cap1 wins. Otherwise it charges the gap between the
       ''' bimonthly accumulated amount and PolizaSeguroInfonavit, so 15 against 30 gives 15, and it
       ''' charges 0 once that amount is reached.
       ''' </summary>
       Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
           Try


               With mCONCEPTOS
                   With mANUALES

                       If mCONCEPTOS.Item("56").Total <> 0 Then

                           If mCONCEPTOS.Item("66").Capturado Then

                               mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1

                           ElseIf .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then

                               mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral

                           Else

                               mCONCEPTOS.Item("66").Total = 0

                           End If

                       Else

                           mCONCEPTOS.Item("66").Total = 0

                       End If

                   End With
               End With

           Catch ex As Exception
               MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
           End Try
       End Function

       '-- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
       ' CONCEPTOS RESULTADOS DEL CALCULO DE NOMINA
       '-- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -

       Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
           Try
               With mTRABAJADOR
                   With mCONCEPTOS
                       With mPERIODO
                           Dim pFechaInicial As Date
                           Dim pFechaFinal As Date
                           Dim dtAusentismos As DataTable
                           Dim Filtro As String
                           Dim pDiasAusencia As Integer = 0


                           If mCONCEPTOS.Item("DINCAP").Capturado Then
                               mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                           Else
                               ' The window is the period's cut dates when TipoCorteIncapacidades
                               ' is A, and its start and end dates otherwise.
                               If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                   pFechaInicial = .FechaCorteInicial
                                   pFechaFinal = .FechaCorteFinal
                               Else
                                   pFechaInicial = .FechaInicial
                                   pFechaFinal = .FechaFinal
                               End If

                               '------------------------------------------------- siguiente codigo solo es para quincenal
                               If mTRABAJADOR.FechaUltimoMov >= pFechaInicial And mTRABAJADOR.FechaUltimoMov <= pFechaFinal Then
                                   ' A last movement inside the window moves the window's start to
                                   ' that date, so absences before the movement are not counted.
                                   pFechaInicial = mTRABAJADOR.FechaUltimoMov
                               End If
                               '-----------------------------------------------------------------------------------


                               dtAusentismos = mTRABAJADOR.GetAusentismos

                               If Not dtAusentismos Is Nothing Then

                                   Filtro = "(fecha_ausentismo>=#" & Format(pFechaInicial, "MM/dd/yyyy") & "#) AND " _
                                          & "(fecha_ausentismo<=#" & Format(pFechaFinal, "MM/dd/yyyy") & "#) AND " _
                                          & "(tipo_ausentismo IN ('I'))"

                                   pDiasAusencia = dtAusentismos.Select(Filtro).Length

                               End If

                               mCONCEPTOS.Item("DINCAP").Total = pDiasAusencia
                           End If
                       End With
                   End With
               End With

           Catch ex As Exception
               MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Unjustified absences DIASF take Cap1 when captured. Otherwise they are counted only when
       ''' PagoVigencia is NO; under any other setting DIASF is left as is.
       ''' </summary>
       Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

           Try
               With mTRABAJADOR
                   With mCONCEPTOS
                       With mPERIODO

                           Dim pFechaInicial As Date
                           Dim pFechaFinal As Date

                           Dim Filtro As String
                           Dim pDiasAusencia As Integer = 0

                           If mCONCEPTOS.Item("DIASF").Capturado Then

                               mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1

                           ElseIf gPARAMS02.PagoVigencia = "NO" Then

                               If gPARAMS02.TipoCorteAusentismo = "A" Then

                                   pFechaInicial = .FechaCorteInicial
                                   pFechaFinal = .FechaCorteFinal

                               Else

                                   pFechaInicial = .FechaInicial
                                   pFechaFinal = .FechaFinal

                               End If

                               '------------------------------------------------- siguiente codigo solo es para quincenal
                               If mTRABAJADOR.FechaUltimoMov >= pFechaInicial And mTRABAJADOR.FechaUltimoMov <= pFechaFinal Then
                                   pFechaInicial = mTRABAJADOR.FechaUltimoMov
                               End If
                               '-----------------------------------------------------------------------------------

                               Dim Retorno As String

                               ' The count is the number of rows in gdtFALTAS whose cve146 equals
                               ' the trimmed worker key.
                               Retorno = "(cve146='" & mTRABAJADOR.Clave.Trim & "')"

                               pDiasAusencia = gdtFALTAS.Select(Retorno).Length

                               ' Payroll type 1 is capped at 6 days, so 8 matching rows give 6.
                               If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And pDiasAusencia > 6 Then
                                   pDiasAusencia = 6
                               End If

                               mCONCEPTOS.Item("DIASF").Cap1 = pDiasAusencia
                               mCONCEPTOS.Item("DIASF").Total = pDiasAusencia
                           End If
                       End With
                   End With
               End With


           Catch ex As Exception
               MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Worked days DVIG take Cap1 when it is nonzero or captured; otherwise they are the days
       ''' worked minus DVAC, so DVAC must be set first.
       ''' </summary>
       Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
           Try


               With mTRABAJADOR
                   With mPERIODO
                       With mCONCEPTOS

                           If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then

                               .Item("DVIG").Total = .Item("DVIG").Cap1


                           ElseIf gPARAMS02.PagoConfianza Then

                               ' With PagoConfianza on, a non-SA worker in a month-end period with
                               ' at least 15 period days and more than 15 days worked gets 15 -
                               ' DVAC: 16 worked and 3 on vacation give 12.
                               If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
                                   If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                       .Item("DVIG").Total = 15 - .Item("DVAC").Total
                                   Else
                                       .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                                   End If
                               Else
                                   .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                               End If

                           Else

                               .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total

                           End If

                           ' The result is floored at 0, so vacation days beyond the days worked
                           ' never make DVIG negative.
                           If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0

                       End With
                   End With
               End With


           Catch ex As Exception
               MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Counts absences of types F, I, O, P, R, S and PE between the period's cut dates into
       ''' DAUS, then subtracts that count from DVIG with a floor of 0. DVIG must already be set,
       ''' and a second call subtracts again.
       ''' </summary>
       Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

           Try


               With mTRABAJADOR
                   With mCONCEPTOS
                       With mPERIODO
                           Dim dtAusentismos As DataTable
                           Dim Filtro As String
                           Dim pDiasAusencia As Integer


                           Dim pMes As Integer
                           Dim pAño As Integer
                           Dim pFechaInicialD As Date
                           Dim pFechaFinalD As Date

                           pMes = CInt(mPERIODO.FechaCorteFinal.Month.ToString) - 1
                           pAño = CInt(mPERIODO.FechaCorteFinal.Year.ToString)
                           If pMes <= 0 Then
                               pMes = 12
                               pAño = pAño - 1
                           End If

                           pFechaInicialD = CDate("23/" & pMes & "/" & pAño)
                           pFechaFinalD = CDate("22/" & mPERIODO.FechaCorteFinal.Month.ToString & "/" & mPERIODO.FechaCorteFinal.Year.ToString)

                           dtAusentismos = mTRABAJADOR.GetAusentismos

                           If Not dtAusentismos Is Nothing Then

                               Filtro = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " _
                                      & "(fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " _
                                      & "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                               pDiasAusencia = dtAusentismos.Select(Filtro).Length

                           End If

                           mCONCEPTOS.Item("DAUS").Total = 0

                           mCONCEPTOS.Item("DAUS").Total = pDiasAusencia

                           With mCONCEPTOS.Item("DVIG")
                               .Total -= mCONCEPTOS.Item("DAUS").Total
                               If mCONCEPTOS.Item("DVIG").Total < 0 Then mCONCEPTOS.Item("DVIG").Total = 0
                           End With

                       End With
                   End With
               End With


           Catch ex As Exception
               MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
           End Try
       End Function
       ''' <summary>
       ''' Rounds net pay to a whole amount and moves the difference into REDO and DEDU, so PERC -
       ''' DEDU still equals TOTA. Example: 1234.56 rounds to 1235, REDO is -0.44, and DEDU drops by
       ''' 0.44. Math.Round rounds halves to even, so 1234.50 gives 1234 and a REDO of 0.50.
       ''' </summary>
       Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

           Try
               With mCONCEPTOS
                   .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                   Dim pTotal As Double = System.Math.Round(.Item("TOTA").Total, 0)
                   Dim pRedondeo As Double
                   pRedondeo = (.Item("TOTA").Total - pTotal)
                   pRedondeo = System.Math.Round(pRedondeo, 2)
                   .Item("REDO").Total = pRedondeo
                   .Item("TOTA").Total = pTotal
                   .Item("DEDU").Total += .Item("REDO").Total
               End With

           Catch ex As Exception
               MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Runs EXENTOS_INDEMNIZACION_G_ under its own error message.
       ''' </summary>
       Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
           Try
               EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
           Catch ex As Exception
               MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
           End Try
       End Function

       '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
       ' Realizar Calculo del Finiquito
       '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
       Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, LiqPrestamos As Boolean)
           ' Runs the whole settlement on the shared collections in a fixed order. Key PJ runs
           ' only the pension concept and the totals. Every other key runs day counts,
           ' perceptions, perception totals, deductions, provisions and final totals.
           Dim MiTrabajador As CLS_TRABAJADOR

           Try

               MiTrabajador = mTRABAJADOR

               If mFINIQUITO.ClaveFiniquito.Trim <> "PJ" Then

                   ' Day counts come first because the later steps read totals such as DIASF,
                   ' DVIG, DNOM, DAUS and DVAC.
                   c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' FALTAS INJUSTIFICADAS
                   c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' INCAPACIDADES
                   c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' PERMISO SOLIDARIO
                   c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' PERMISO SIN SUELDO
                   c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' RETARDOS
                   c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' DIAS SUSPENDIDO
                   c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                   c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                   c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                   c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                   c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                   c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                   c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                   ' SEPD is counted only when the period category is SEMANAL; other categories
                   ' leave it as it was.
                   If mPERIODO.Categoria.Trim = "SEMANAL" Then c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' SEPTIMO DIA

                   ' SALDOS INICIALES SON DESGLOSADOS DE MANERA INDIVIDUAL
                   p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

                   p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                   p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                   p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                   p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                   p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                   p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                   p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                   p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                   p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                   p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                   p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                   p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                   p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                   p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                   p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                   '- - - - - - - - - - - - - - - - - - - - - - - - - - - - -
                   ' CONCEPTOS FINIQUITO
                   '- - - - - - - - - - - - - - - - - - - - - - - - - - - - -

                   p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                   p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                   p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                   p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                   ' p_20A_VacacionesProporcion sets DVAC and seeds concept 21's Cap1, so it sits
                   ' before the concept 21 step.
                   p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                   p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                   p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                   p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                   p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                   p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

                   p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                   p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                   p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                   p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                   ' This exemption step runs after 32, 32A, 32B and 33 have their totals;
                   ' p_32_Indemnizacion and p_33_PRIMA_ANTIGUEDAD_ write no exempt split of their
                   ' own.
                   c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                   p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                   p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                   p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

                   p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                   p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                   c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                   p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                   p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)


                   p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                   fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                   p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                   ' Perception totals are built after every perception step and before the
                   ' deduction steps that follow.
                   c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                   c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                   c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                   'deducciones del finiquito
                   fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")


                   ' The subsidy flag comes from the settlement record.
                   d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
                   d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                   d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                   d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' CUOTA IMSS
                   d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                   d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                   d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                   ' d_56_CreditoInfonavit runs only when DVIG is positive.
                   ' d_66_SEGURO_VIVIENDA_FIN_ below reads concept 56, so the two must keep this
                   ' order.
                   If mCONCEPTOS.Item("DVIG").Total > 0 Then
                       d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                   End If

                   d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                   d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                   d_60B_SEGURO_AUTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                   d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                   If mCONCEPTOS.Item("DVIG").Total > 0 Then
                       d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                   End If

                   d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                   '- - - - - - - - - - - - - - - - - - - - - - - - - - - - -
                   ' CONCEPTOS PROVISIONES
                   '- - - - - - - - - - - - - - - - - - - - - - - - - - - - -

                   c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                   c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                   c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                   c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                   c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                   c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                   '- - - - - - - - - - - - - - - - - - - - - - - - - - - - -
                   ' CONCEPTOS RESULTADOS
                   '- - - - - - - - - - - - - - - - - - - - - - - - - - - - -

                   c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                   c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                   c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                   c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

               ElseIf mFINIQUITO.ClaveFiniquito.Trim = "PJ" Then

                   ' The PJ path computes only the pension concept and then the totals. No day
                   ' counts, provisions or deduction steps run, so DEDU is totaled from whatever
                   ' deductions the collection already holds.
                   p_07_JUBILACION_PENSION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                   c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                   c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                   c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                   c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                   c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

               End If

           Catch ex As Exception
               MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
           End Try
       End Sub


   End Class
