' Computes payroll concepts for one worker and one period. Each method reads captured inputs
' (Capturado, Cap1 to Cap3) from a concept collection keyed by code and writes back Total, Exento
' and Gravado. Most methods also add their amount into the PGR1 accumulator, so the order in which
' a caller runs them decides what PGR1 holds when it is read. The overtime method first sums
' weekly rows of extra hours, holidays and rest days. It then prices each group through private
' helpers that return a Double array: index 0 is the amount, index 1 the exempt part and index 2
' the part added to PGR1. Exempt caps come from gPARAMS02 rates, and every method catches errors
' and shows them in a message box instead of raising them.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.BaseDeDatos
Imports LORVAVEX.COMUN

Partial Public Class CLS_VELNENEX
       Implements I_FORMULARIO

       ''' <summary>
       ''' Computes base salary (concept 01) from worked days. A manual capture takes priority, then
       ''' captured DVIG days, then the default DVIG days. Example: SueldoDiario 300 and Cap1 7 give
       ''' Total 2100. Results are written into the collection and the function sets no return
       ''' value. Unlike most concepts here, 01 is not added to PGR1.
       ''' </summary>
       Public Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, modo As String) As Object
           Try
               With mTRABAJADOR
                   With mCONCEPTOS
                       ' When 01 was captured, Cap1 is read as a day count and Cap2 as a fixed
                       ' amount. If neither is set, the salary is zero.
                       If .Item("01").Capturado Then
                           If .Item("01").Cap1 <> 0 Then
                               ' Captured days overwrite the DVIG total, so DVIG reflects the same
                               ' day count as the salary line.
                               .Item("DVIG").Total = .Item("01").Cap1
                               .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                           ElseIf .Item("01").Cap2 <> 0 Then
                               .Item("01").Total = .Item("01").Cap2
                           Else
                               .Item("01").Total = 0
                           End If
                       ' DVIG days entered by hand drive the salary when 01 itself was not
                       ' captured.
                       ElseIf .Item("DVIG").Capturado Then
                           .Item("01").Cap1 = .Item("DVIG").Total
                           .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                       Else
                           ' On the default path, Cap1 is filled from DVIG so the day count is
                           ' recorded even when the amount comes from the validity branch below.
                           .Item("01").Cap1 = .Item("DVIG").Total
                           ' The kardex must be loaded before the validity check below, which runs
                           ' against the worker's movements.
                           mTRABAJADOR.LoadKardexBasico()

                           ' The check uses And, not AndAlso, so
                           ' GetValidaSueldosVigenciaMovimiento runs even when modo is not "N".
                           ' Only mode "N" takes the amount from vig_sueldo_diario.
                           If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) And modo = "N" Then
                               mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                               ' vig_sueldo_diario is read after
                               ' MovimientoEnPeriodoActualVigenciasSueldoDiario runs on this
                               ' worker, and it is used as the whole amount with no day
                               ' multiplication.
                               .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                           Else
                               .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                           End If
                       End If
                       ' Salary is fully taxable: Exento is forced to 0, so Gravado equals Total.
                       .Item("01").Exento = 0
                       .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                   End With
               End With
           Catch ex As Exception
               MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Computes paternity leave pay (02P). A captured Cap1 is taken as the amount itself;
       ''' otherwise the DPXP day total is multiplied by SueldoDiario. For example, 5 DPXP days at
       ''' 300 give 1500. The result is not added to PGR1.
       ''' </summary>
       Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
           Try
               With mCONCEPTOS("02P")
                   ' When 02P is captured, a zero Cap1 gives a zero amount. The DPXP days are not
                   ' consulted on this path.
                   If .Capturado Then
                       If .Cap1 <> 0 Then
                           .Total = .Cap1
                       Else
                           .Total = 0
                       End If
                   Else
                       ' Cap1 records the DPXP day count so the line shows the days it was priced
                       ' on.
                       .Cap1 = mCONCEPTOS("DPXP").Total
                       .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                   End If

                   .Exento = 0
                   .Gravado = .Total - .Exento
               End With

           Catch ex As Exception
               MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Takes the first non-zero value of Cap1, Cap2 or Cap3 as the 03 amount. If all three are
       ''' zero, Total keeps whatever value it already held. The amount is added to PGR1 as fully
       ''' taxable.
       ''' </summary>
       Public Function p_03_BONIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               With mCONCEPTOS
                   If .Item("03").Cap1 <> 0 Then
                       .Item("03").Total = .Item("03").Cap1
                   ElseIf .Item("03").Cap2 <> 0 Then
                       .Item("03").Total = .Item("03").Cap2
                   ElseIf .Item("03").Cap3 <> 0 Then
                       .Item("03").Total = .Item("03").Cap3
                   End If
                   ' PGR1 is accumulated with +=, so running this method twice for one worker adds
                   ' the 03 amount twice.
                   .Item("PGR1").Total += .Item("03").Total
                   .Item("03").Exento = 0
                   .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
               End With

           Catch ex As Exception
               MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Applies the same Cap1, Cap2, Cap3 precedence as p_03_BONIFICACION_ANUAL_ and also writes
       ''' concept 03. Whichever of the two runs last sets the 03 fields, and each run adds to PGR1.
       ''' </summary>
       Public Function p_03_COMISIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               With mCONCEPTOS
                   If .Item("03").Cap1 <> 0 Then
                       .Item("03").Total = .Item("03").Cap1
                   ElseIf .Item("03").Cap2 <> 0 Then
                       .Item("03").Total = .Item("03").Cap2
                   ElseIf .Item("03").Cap3 <> 0 Then
                       .Item("03").Total = .Item("03").Cap3
                   End If
                   ' 03's Total is added to PGR1 whether it was set above or carried over from
                   ' before.
                   .Item("PGR1").Total += .Item("03").Total
                   .Item("03").Exento = 0
                   .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
               End With

           Catch ex As Exception
               MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Prices extra rooms as captured Cap1 units times the gPARAMS02.CuartosExtras rate. For
       ''' example, 3 units at a rate of 50 give 150. If 04 is not captured or Cap1 is zero, Total
       ''' keeps its prior value, and that value is still added to PGR1.
       ''' </summary>
       Public Function p_04_CUARTOS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               With mCONCEPTOS
                   If .Item("04").Capturado AndAlso .Item("04").Cap1 <> 0 Then
                       .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                   End If
                   .Item("PGR1").Total += .Item("04").Total
                   .Item("04").Exento = 0
                   .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
               End With

           Catch ex As Exception
               MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Uses the captured Cap1 of 04A as its amount. An uncaptured 04A keeps its existing Total,
       ''' which is still added to PGR1 and treated as fully taxable.
       ''' </summary>
       Public Function p_04A_BINIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               With mCONCEPTOS
                   If .Item("04A").Capturado Then .Item("04A").Total = .Item("04A").Cap1
                   .Item("PGR1").Total += .Item("04A").Total
                   .Item("04A").Exento = 0
                   .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento
               End With
           Catch ex As Exception
               MessageBox.Show("p_04A_BINIFICACION_ANUAL_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Pays pending days (05) at SueldoDiario. The day count comes either from a captured DPEND
       ''' Cap1 or from the gap between the worker's last movement and the start of the current
       ''' period.
       ''' </summary>
       Public Function p_05_DIAS_PENDIENTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               With mCONCEPTOS
                   ' A captured DPEND with Cap1 zero leaves both DPEND and 05 untouched, so 05
                   ' keeps any earlier Total.
                   If .Item("DPEND").Capturado Then
                       If .Item("DPEND").Cap1 <> 0 Then
                           .Item("DPEND").Total = .Item("DPEND").Cap1
                           .Item("05").Cap1 = .Item("DPEND").Total
                           .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                       End If
                   Else
                       ' Days are derived only when the worker had no perceptions in the previous
                       ' period and the last movement code is "A" or "R". The And operators
                       ' evaluate every condition.
                       If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                           ' The movement date must fall inside the previous period, inclusive of
                           ' both ends. Otherwise no pending days are computed.
                           If (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt) And (mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                               ' DayOfYear in DateDiff counts calendar days. For example, a
                               ' movement on day 10 and a period starting on day 16 give 6 days,
                               ' which at 300 a day is 1800.
                               .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                               .Item("05").Cap1 = .Item("DPEND").Total
                               .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                           End If
                       End If
                   End If
                   ' 05 is added to PGR1 even when no branch above set it, so any prior Total is
                   ' carried in.
                   .Item("PGR1").Total += .Item("05").Total
                   .Item("05").Exento = 0
                   .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
               End With

           Catch ex As Exception
               MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Prices overtime, holiday and rest-day time from weekly rows in mCONCEPTOSHrs. If the
       ''' collection is Nothing, nothing is reset or computed. Double hours go to 10, triple hours
       ''' to 11, holidays to 17 and rest days to 18. The exempt parts go to EX10, EX17 and EX18 and
       ''' are finally added to EXEN.
       ''' </summary>
       Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
           If mCONCEPTOSHrs IsNot Nothing Then
               Try
                   With mCONCEPTOS
                       Dim nArrSub_Extra As Double()
                       Dim nArrSub_Extra_Tri As Double()
                       Dim nArrSubDescanso As Double()
                       Dim nArrSubFestivo As Double()
                       Dim MontoAnterior As Double
                       Dim MontoAnteriorDescanso As Double
                       Dim nArrMontoAnterior As Double
                       Dim nCantidad As Double
                       Dim nExentos As Integer
                       Dim nUltimoTipo As Double

                       ' Concepts 10, EX10, 11 and BIMS are cleared before accumulating with +=.
                       ' Concepts 17, 18, EX17 and EX18 are not cleared, so their values add onto
                       ' whatever they held.
                       .Item("10").Cap1 = 0
                       .Item("10").Total = 0
                       .Item("EX10").Total = 0
                       ' The captured triple hours must be read before 11.Cap1 is cleared on the
                       ' next line, or the override would always be zero.
                       Dim nTriplesCapturadas As Double = .Item("11").Cap1
                       .Item("11").Cap1 = 0
                       .Item("11").Total = 0
                       .Item("BIMS").Total = 0
                       ' MyCTEEx collects the sum of every weekly row. Its Total counts how many
                       ' times the Semana value changes from one row to the next.
                       Dim MyCTEEx As New CLS_TIEMPoEXTRA
                       For Each concargado As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                           With MyCTEEx
                               .DescansoActuales += concargado.DescansoActuales
                               .DescansoAnteriores += concargado.DescansoAnteriores
                               .DescansoTotal += concargado.DescansoTotal
                               .FestivoActual += concargado.FestivoActual
                               .FestivoAnteriores += concargado.FestivoAnteriores
                               .FestivoTotal += concargado.FestivoTotal
                               .HorasExtraActuales += concargado.HorasExtraActuales
                               .HorasExtraAnteriores += concargado.HorasExtraAnteriores
                               .HorasExtraTotales += concargado.HorasExtraTotales
                               ' ClavePeriodo and Semana keep the last row's values, and only the
                               ' sums are carried across rows.
                               .ClavePeriodo = concargado.ClavePeriodo
                               .Total += IIf(MyCTEEx.Semana <> concargado.Semana, 1, 0)
                               .Semana = concargado.Semana
                           End With
                       Next

                       'Si tiene descansos o festivos el total es 2 si es semana normal el total es 1
                       MontoAnterior = 0
                       ' Up to 18 hours are paid as double time, and hours above that are paid as
                       ' triple time.
                       nExentos = 18
                       ' More than one week makes nUltimoTipo 2, which doubles the exempt cap in the
                       ' helpers. Total is then cleared so the aggregate carries no leftover
                       ' count.
                       nUltimoTipo = IIf(MyCTEEx.Total > 1, 2, 1)
                       MyCTEEx.Total = 0
                       ' Full weeks use the Actuales counts, and a truncated week uses the
                       ' Anteriores counts instead. Both post exempt and taxable splits.
                       If Not MyCTEEx.IsSemanaTrunca Then
                           'Horas Extras
                           If MyCTEEx.HorasExtraActuales > nExentos Then
                               nCantidad = nExentos
                               ' Full weeks pass MontoAnterior 0, and the fifth argument
                               ' nUltimoTipo (1 or 2) multiplies the exempt cap inside the helper.
                               nArrSub_Extra = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, nCantidad, 0, nUltimoTipo, .Item("10").Exento_UMA)
                               .Item("10").Cap1 += nCantidad
                               .Item("10").Total += nArrSub_Extra(0)
                               .Item("EX10").Total += nArrSub_Extra(1)
                               .Item("PGR1").Total += nArrSub_Extra(2)
                               .Item("10").Exento += nArrSub_Extra(1)
                               .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                               '- Triples.
                               nCantidad = MyCTEEx.HorasExtraActuales - nExentos
                               If nTriplesCapturadas <> 0 Then
                                   nCantidad = nTriplesCapturadas
                               End If
                               nArrSub_Extra_Tri = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, nCantidad)
                               .Item("11").Cap1 += nCantidad
                               .Item("11").Total += nArrSub_Extra_Tri(0)
                               .Item("PGR1").Total += nArrSub_Extra_Tri(2)
                               ' Triple time is entirely taxable, so 11 has no exempt part and
                               ' nothing from it goes to EX10.
                               .Item("11").Exento = 0
                               .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                           Else
                               nCantidad = MyCTEEx.HorasExtraActuales
                               nArrSub_Extra = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, nCantidad, 0, nUltimoTipo, .Item("10").Exento_UMA)
                               .Item("10").Cap1 += nCantidad
                               .Item("10").Total += nArrSub_Extra(0)
                               .Item("EX10").Total += nArrSub_Extra(1)
                               .Item("PGR1").Total += nArrSub_Extra(2)
                               .Item("10").Exento += nArrSub_Extra(1)
                               .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                               ' Under 18 hours, triples are paid only when they were captured by
                               ' hand. Their count is added on top of the doubles.
                               If nTriplesCapturadas <> 0 Then
                                   nCantidad = nTriplesCapturadas
                                   nArrSub_Extra_Tri = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, nCantidad)
                                   .Item("11").Cap1 += nCantidad
                                   .Item("11").Total += nArrSub_Extra_Tri(0)
                                   .Item("PGR1").Total += nArrSub_Extra_Tri(2)
                                   .Item("11").Exento = 0
                                   .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                               End If
                           End If

                           'Festivos
                           If .Item("17").Cap2 <> 0 Then
                               nCantidad = MyCTEEx.FestivoActual
                               ' nArrSub_Extra is read here, so the double-time call above must
                               ' always run first. It does, even with zero hours, returning zeros.
                               nArrSubFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, nCantidad, nArrSub_Extra(1), nUltimoTipo, .Item("17").Exento_UMA)
                               .Item("17").Total = .Item("17").Cap2
                               .Item("EX17").Total += nArrSubFestivo(1)
                               .Item("PGR1").Total += nArrSubFestivo(2)
                               .Item("17").Exento += nArrSubFestivo(1)
                               .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                           Else
                               nCantidad = MyCTEEx.FestivoActual
                               nArrSubFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, nCantidad, nArrSub_Extra(1), nUltimoTipo, .Item("17").Exento_UMA)
                               .Item("17").Cap1 += nCantidad
                               .Item("17").Total += nArrSubFestivo(0)
                               .Item("EX17").Total += nArrSubFestivo(1)
                               .Item("PGR1").Total += nArrSubFestivo(2)
                               .Item("17").Exento += nArrSubFestivo(1)
                               .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                           End If

                           nCantidad = MyCTEEx.DescansoActuales
                           ' Rest days receive the exempt amounts already given to doubles and
                           ' holidays as their MontoAnterior.
                           nArrSubDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, nCantidad, nArrSub_Extra(1) + nArrSubFestivo(1), nUltimoTipo, .Item("18").Exento_UMA)
                           .Item("18").Cap1 += nCantidad
                           .Item("18").Total += nArrSubDescanso(0)
                           .Item("EX18").Total += nArrSubDescanso(1)
                           .Item("PGR1").Total += nArrSubDescanso(2)
                           .Item("18").Exento += nArrSubDescanso(1)
                           .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                       Else
                           'Horas Extras
                           If MyCTEEx.HorasExtraAnteriores > nExentos Then
                               nCantidad = nExentos
                               ' In a truncated week the Anteriores counts are used, and each
                               ' helper is called twice. The first result is kept in MontoAnterior
                               ' and related variables, and only the second call's amounts are
                               ' posted.
                               nArrSub_Extra = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, nCantidad, 0, nUltimoTipo, .Item("10").Exento_UMA)
                               MontoAnterior = nArrSub_Extra(0)
                               MontoAnteriorDescanso = nArrSub_Extra(1)
                               nArrMontoAnterior = nArrSub_Extra(2)
                               nArrSub_Extra = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, nCantidad, MontoAnteriorDescanso, nUltimoTipo, .Item("10").Exento_UMA)
                               .Item("10").Cap1 += nCantidad
                               .Item("10").Total += nArrSub_Extra(0)
                               .Item("EX10").Total += nArrSub_Extra(1)
                               .Item("PGR1").Total += nArrSub_Extra(2)
                               .Item("10").Exento += nArrSub_Extra(1)
                               .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                               'Triples.
                               nCantidad = MyCTEEx.HorasExtraAnteriores - nExentos
                               nArrSub_Extra_Tri = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, nCantidad)
                               ' The triple results are stored in the Monto variables, but later
                               ' calls take their inputs from nArrSub_Extra and nArrSubFestivo,
                               ' not from these variables.
                               MontoAnterior = nArrSub_Extra_Tri(0)
                               MontoAnteriorDescanso = nArrSub_Extra_Tri(1)
                               nArrMontoAnterior = nArrSub_Extra_Tri(2)
                               .Item("11").Cap1 += nCantidad
                               .Item("11").Total += nArrSub_Extra_Tri(0)
                               .Item("PGR1").Total += nArrSub_Extra_Tri(2)
                               .Item("11").Exento = 0
                               .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                           Else
                               nCantidad = MyCTEEx.HorasExtraAnteriores
                               nArrSub_Extra = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, nCantidad, 0, nUltimoTipo, .Item("10").Exento_UMA)
                               MontoAnterior = nArrSub_Extra(0)
                               MontoAnteriorDescanso = nArrSub_Extra(1)
                               nArrMontoAnterior = nArrSub_Extra(2)
                               nArrSub_Extra = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, nCantidad, MontoAnteriorDescanso, nUltimoTipo, .Item("10").Exento_UMA)
                               .Item("10").Cap1 += nCantidad
                               .Item("10").Total += nArrSub_Extra(0)
                               .Item("EX10").Total += nArrSub_Extra(1)
                               .Item("PGR1").Total += nArrSub_Extra(2)
                               .Item("10").Exento += nArrSub_Extra(1)
                               .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                           End If
                           'Festivos
                           If .Item("17").Cap2 <> 0 Then
                               nCantidad = MyCTEEx.FestivoAnteriores
                               nArrSubFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, nCantidad, nArrSub_Extra(1), nUltimoTipo, .Item("17").Exento_UMA)
                               .Item("17").Total = .Item("17").Cap2
                               .Item("EX17").Total += nArrSubFestivo(1)
                               .Item("PGR1").Total += nArrSubFestivo(2)
                               .Item("17").Exento += nArrSubFestivo(1)
                               .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                           Else
                               nCantidad = MyCTEEx.FestivoAnteriores
                               nArrSubFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, nCantidad, nArrSub_Extra(1), nUltimoTipo, .Item("17").Exento_UMA)
                               MontoAnterior = nArrSubFestivo(0)
                               MontoAnteriorDescanso = nArrSubFestivo(1)
                               nArrMontoAnterior = nArrSubFestivo(2)
                               ' The second holiday call passes the first call's full amount
                               ' (index 0), not its exempt part, as MontoAnterior.
                               nArrSubFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, nCantidad, MontoAnterior, nUltimoTipo, .Item("17").Exento_UMA)
                               .Item("17").Cap1 += nCantidad
                               .Item("17").Total += nArrSubFestivo(0)
                               .Item("EX17").Total += nArrSubFestivo(1)
                               .Item("PGR1").Total += nArrSubFestivo(2)
                               .Item("17").Exento += nArrSubFestivo(1)
                               .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                           End If

                           'Descanso
                           nCantidad = MyCTEEx.DescansoAnteriores
                           nArrSubDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, nCantidad, nArrSub_Extra(1) + nArrSubFestivo(1), nUltimoTipo, .Item("18").Exento_UMA)
                           MontoAnterior = nArrSubDescanso(0)
                           MontoAnteriorDescanso = nArrSubDescanso(1)
                           nArrMontoAnterior = nArrSubDescanso(2)
                           ' As with holidays, the second rest-day call passes the first call's
                           ' full amount as MontoAnterior.
                           nArrSubDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, nCantidad, MontoAnterior, nUltimoTipo, .Item("18").Exento_UMA)
                           .Item("18").Cap1 += nCantidad
                           .Item("18").Total += nArrSubDescanso(0)
                           .Item("EX18").Total += nArrSubDescanso(1)
                           .Item("PGR1").Total += nArrSubDescanso(2)
                           .Item("18").Exento += nArrSubDescanso(1)
                           .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                       End If

                       ' EXEN is accumulated, not reset. It gains the full EX10, EX17 and EX18
                       ' totals, including any values EX17 and EX18 carried in.
                       .Item("EXEN").Total += .Item("EX10").Total
                       .Item("EXEN").Total += .Item("EX17").Total
                       .Item("EXEN").Total += .Item("EX18").Total
                   End With

               Catch ex As Exception
                   MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
               End Try
           End If
       End Function

       ''' <summary>
       ''' Triple-time pay is SueldoDiario / 8 × 3 per hour. For example, 400 a day and 2 hours give
       ''' 300. The amount is placed in index 0 and index 2, so it is fully taxable with no exempt
       ''' part. Zero or negative hours return all zeros.
       ''' </summary>
       Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
           Try
               With mTRABAJADOR
                   Dim nArrMontos(3) As Double
                   If Horas > 0 Then
                       nArrMontos(0) = (.SueldoDiario / 8) * 3 * Horas
                       nArrMontos(2) = nArrMontos(0)
                       nArrMontos(2) = nArrMontos(0)
                   End If
                   Return nArrMontos
               End With

           Catch ex As Exception
               MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Double-time pay is SueldoDiario / 8 × 2 per hour. A worker at or below SalarioMinimoDf
       ''' gets the whole amount as exempt. Otherwise half of the amount is exempt, up to a cap of
       ''' the daily UMA or minimum wage × 5 × nExentos, and the remainder is taxable.
       ''' </summary>
       Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal ExentoUMA As Boolean) As Double()
           Try
               With mTRABAJADOR
                   Dim nArrMontos(3) As Double
                   If Horas > 0 Then
                       ' The ExentoUMA flag chooses UMA_Diario or SalarioMinimoDf as the cap base.
                       ' For example, a base of 100 with nExentos 2 gives a cap of 1000.
                       Dim MaximoExentoHoras As Double = (CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5) * nExentos
                       nArrMontos(0) = (.SueldoDiario / 8) * 2 * Horas
                       If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                           ' At or below minimum wage, index 2 stays 0, so none of the amount
                           ' reaches PGR1 through the caller.
                           nArrMontos(1) = nArrMontos(0)
                       Else
                           ' Example: 400 a day over 12 hours gives 1200. Half is 600; with a cap
                           ' of 500, 500 is exempt and 700 is taxable. With a cap of 1000, 600 is
                           ' exempt and 600 is taxable.
                           If (nArrMontos(0) / 2) <= MaximoExentoHoras Then
                               nArrMontos(1) = nArrMontos(0) / 2
                               nArrMontos(2) = nArrMontos(0) / 2
                           Else
                               nArrMontos(1) = MaximoExentoHoras
                               nArrMontos(2) = nArrMontos(0) - MaximoExentoHoras
                           End If
                       End If
                   End If
                   Return nArrMontos

               End With

           Catch ex As Exception
               MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Rest-day pay is SueldoDiario × 2 per day. The split follows the same rules as double
       ''' time, with the cap at the daily base × 5 × nExentos. Zero or negative days return zeros.
       ''' </summary>
       Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()
           Try
               With mTRABAJADOR
                   Dim nArrMontos(3) As Double
                   If Dias > 0 Then
                       Dim MaximoExentoHoras As Double = (CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5) * nExentos
                       ' Example: 300 a day over 1.5 days gives 900. Half is 450, which is exempt
                       ' when the cap is at least 450.
                       nArrMontos(0) = (.SueldoDiario * 2) * Dias
                       If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                           nArrMontos(1) = nArrMontos(0)
                       Else
                           If (nArrMontos(0) / 2) <= MaximoExentoHoras Then
                               nArrMontos(1) = nArrMontos(0) / 2
                               nArrMontos(2) = nArrMontos(0) / 2
                           Else
                               nArrMontos(1) = MaximoExentoHoras
                               nArrMontos(2) = nArrMontos(0) - MaximoExentoHoras
                           End If
                       End If
                   End If
                   Return nArrMontos

               End With

           Catch ex As Exception
               MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Holiday pay is SueldoDiario × 2 per day. The nExentos argument is replaced by the day
       ''' count rounded up, so the cap scales with the holiday days, not with the week type passed
       ''' by the caller.
       ''' </summary>
       Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()
           Try
               With mTRABAJADOR
                   Dim nArrMontos(3) As Double
                   If Dias > 0 Then
                       Dim mValorExento As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                       ' Any fractional part rounds up. For example, 2.5 days give a multiplier of
                       ' 3 and 2 days give 2, so with a base of 100 the cap is 1500 or 1000.
                       nExentos = IIf(Dias - CDec(Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                       Dim MaximoExentoHoras As Double = (mValorExento * 5) * nExentos
                       nArrMontos(0) = (.SueldoDiario * 2) * Dias
                       ' Workers at or below minimum wage get the whole holiday amount as exempt,
                       ' so index 2 stays zero.
                       If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                           nArrMontos(1) = nArrMontos(0)
                       Else
                           If (nArrMontos(0) / 2) <= MaximoExentoHoras Then
                               nArrMontos(1) = nArrMontos(0) / 2
                               nArrMontos(2) = nArrMontos(0) / 2
                           Else
                               nArrMontos(1) = MaximoExentoHoras
                               nArrMontos(2) = nArrMontos(0) - MaximoExentoHoras
                           End If
                       End If
                   End If
                   Return nArrMontos

               End With

           Catch ex As Exception
               MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
           End Try
       End Function
   End Class
