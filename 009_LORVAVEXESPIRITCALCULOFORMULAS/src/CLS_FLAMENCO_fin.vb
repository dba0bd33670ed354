' Computes an employee's termination settlement by filling a shared collection of concepts keyed
' by short codes such as "10", "20", "PGR1", "PERC" and "EXEN". Most perception methods check the
' concept's Capturado flag and its capture fields Cap1 to Cap3 to choose between a manually
' entered figure and a formula. They then write Total, Exento and Gravado, and many also add to
' running totals such as PGR1, PERC, EXEN or EX44 that later steps read. ProcesarCalculoFiniquito
' fixes the order, so a method that reads another concept's Total must run after the step that
' fills it. Thresholds come from the global gPARAMS02 (daily UMA or minimum wage), and each method
' catches its own errors and shows them in a message box.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.REGLAS_ENTIDAD
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS



''' <summary>
''' Settlement variant of CLS_FLAMENCO: it overrides p_10_HORAS_EXTRAS_ and d_51_ISPT_, adds
''' settlement-only perceptions such as proportional vacation, year-end bonus, indemnities and
''' savings-fund payouts, and sequences them in ProcesarCalculoFiniquito.
''' </summary>
Public Class CLS_FLAMENCO_fin

       Inherits CLS_FLAMENCO

       Public Sub New()
           MyBase.New()
       End Sub
#Region "Metodos"

#Region "Percepciones"

       ''' <summary>
       ''' Fills concepts "10" and "11" from hours, and "17" and "18" from days, each either by
       ''' formula or from an entered amount. Concepts "10", "17" and "18" share one exemption cap,
       ''' consumed in that order: each later concept subtracts the exempt totals EX10 and EX17
       ''' already granted before taking its own half. "11" is always fully taxed. The exempt parts
       ''' are finally added to EXEN.
       ''' </summary>
       Public Overrides Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
           Try
               With mCONCEPTOS
                   Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR

                   ' Clears these three totals so that, when "10" or "11" is not captured, they
                   ' end at zero rather than keeping an earlier value; the "17" and "18" branches
                   ' read EX10 whether or not "10" was captured.
                   .Item("10").Total = 0
                   .Item("11").Total = 0
                   .Item("EX10").Total = 0

                   ' Cap1 below 9 gives a multiplier of 1, otherwise 2. For example, Cap1 = 8
                   ' gives 1 and Cap1 = 9 gives 2. The same multiplier scales the caps for "17"
                   ' and "18", even though those concepts use Cap1 for days.
                   Dim DiasTrab10 As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)

                   Dim Exento As Double

                   ' Hora Extra al Doble
                   If .Item("10").Capturado Then
                       ' With hours in Cap1 and no amount in Cap2, the pay is double the hourly
                       ' rate, taken as a day's wage over 8 hours. For example, SueldoDiario 400
                       ' and 3 hours give 400/8 × 2 × 3 = 300. If both Cap1 and Cap2 are non-zero,
                       ' neither branch runs and Total stays at the zero set above.
                       If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                           .Item("10").Total = (TRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1
                       End If
                       If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                           .Item("10").Total = .Item("10").Cap2
                       End If
                       ' The cap is five daily base amounts, UMA or minimum wage depending on the
                       ' concept's Exento_UMA flag, times the multiplier. For example, base 100
                       ' and multiplier 1 give 500.
                       Exento = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * DiasTrab10
                       ' A worker earning no more than the minimum wage has the whole amount
                       ' exempt. In that case nothing is added to PGR1 and Gravado comes out zero.
                       If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                           .Item("EX10").Total = .Item("10").Total
                           .Item("10").Exento = .Item("10").Total
                           .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                       Else
                           ' Otherwise half the amount is exempt, up to the cap, and the rest goes
                           ' to PGR1. For example, Total 300 with cap 500 gives 150 exempt and 150
                           ' to PGR1. Total 1200 gives half 600, which is above 500, so 500 is
                           ' exempt and 700 goes to PGR1.
                           If (.Item("10").Total / 2) <= Exento Then
                               .Item("EX10").Total = .Item("10").Total / 2
                               .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total / 2)
                               .Item("10").Exento = .Item("10").Total / 2
                               .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                           Else
                               .Item("EX10").Total = Exento
                               .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total - Exento)
                               .Item("10").Exento = Exento
                               .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                           End If

                       End If
                   End If

                   ' Hora Extra al Triple
                   If .Item("11").Capturado Then
                       ' Triple the hourly rate, all taxed. For example, SueldoDiario 400 and 2
                       ' hours give 400/8 × 3 × 2 = 300.
                       .Item("11").Total = (TRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1
                       ' Acumula Concepto Gravado
                       .Item("PGR1").Total = .Item("PGR1").Total + .Item("11").Total
                       .Item("11").Exento = 0
                       .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                   End If

                   ' ---- PV Dominical
                   If .Item("17").Capturado Then
                       ' Here Cap1 counts days, paid at twice the daily wage. For example, 1 day
                       ' at 400 gives 800.
                       If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                           .Item("17").Total = TRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                       End If
                       If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                           .Item("17").Total = .Item("17").Cap2
                       End If

                       ' Recomputes the cap with this concept's own Exento_UMA flag, but it still
                       ' uses the multiplier derived from concept "10".
                       Exento = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * DiasTrab10
                       If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                           .Item("EX17").Total = .Item("17").Total
                           .Item("17").Exento = .Item("17").Total
                           .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                       Else
                           ' The half of "17" plus the EX10 already granted must fit under the
                           ' cap. For example, with cap 500, EX10 150 and Total 800: 400 + 150 =
                           ' 550 is above 500, so EX17 = 350 and 800 − 350 = 450 goes to PGR1.
                           If (.Item("17").Total / 2) + .Item("EX10").Total <= Exento Then
                               .Item("EX17").Total = .Item("17").Total / 2
                               .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total / 2)
                               .Item("17").Exento = .Item("17").Total / 2
                               .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                           Else
                               .Item("EX17").Total = Exento - .Item("EX10").Total
                               .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total - .Item("EX17").Total)
                               .Item("17").Exento = Exento - .Item("EX10").Total
                               .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                           End If
                       End If
                   End If

                   ' ---- Comision Dominical
                   If .Item("18").Capturado Then

                       If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                           .Item("18").Total = TRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                       End If
                       If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                           .Item("18").Total = .Item("18").Cap2
                       End If

                       Exento = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * DiasTrab10
                       If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                           .Item("EX18").Total = .Item("18").Total
                           .Item("18").Exento = .Item("18").Total
                           .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                       Else
                           ' Same test as for "17", but both EX10 and EX17 count against the cap
                           ' before "18" takes its half.
                           If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= Exento Then
                               .Item("EX18").Total = .Item("18").Total / 2
                               .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total / 2)
                               .Item("18").Exento = .Item("18").Total / 2
                               .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                           Else
                               .Item("EX18").Total = Exento - .Item("EX10").Total - .Item("EX17").Total
                               .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total - .Item("EX18").Total)
                               .Item("18").Exento = Exento - .Item("EX10").Total - .Item("EX17").Total
                               .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                           End If
                           ' If EX10 and EX17 already exceed this concept's cap, which can happen
                           ' when the concepts use different bases, the subtraction goes negative.
                           ' Only the EX18 total is floored at zero here.
                           If .Item("EX18").Total <= 0 Then .Item("EX18").Total = 0
                       End If
                   End If

                   ' Exento
                   .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX10").Total
                   .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX17").Total
                   .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX18").Total

               End With
           Catch ex As Exception
               MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
           End Try
       End Function

       'StatusTrabajador != Activo,CambioPuesto,CambioSalario,Incapacidad,CambioMovimiento,Parcial
       Public Function p_20_VACACIONES_prop_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
           Try
               If mCONCEPTOS("20").Capturado Then
                   If mCONCEPTOS("20").Cap1 <> 0 Then
                       mCONCEPTOS("20").Total = mCONCEPTOS("20").Cap1 * mTRABAJADOR.SueldoDiario
                   ElseIf mCONCEPTOS("20").Cap2 <> 0 Then
                       mCONCEPTOS("20").Total = mCONCEPTOS("20").Cap2
                   Else
                       mCONCEPTOS("20").Total = 0
                   End If

                   mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Total + mCONCEPTOS("20").Total
                   mCONCEPTOS("20").Exento = 0
                   mCONCEPTOS("20").Gravado = mCONCEPTOS("20").Total - mCONCEPTOS("20").Exento
               Else
                   'Obtiene la ultima fecha de ingreso del trabajable
                   Dim UltimoAniversario As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                   ' fnUltimoAniversario works from the current date, not the leave date. When the
                   ' leave date falls before that anniversary, the anniversary is moved back one
                   ' year so that the counted span ends at the leave date.
                   If mTRABAJADOR.FechaBaja < UltimoAniversario Then
                       UltimoAniversario = DateAdd(DateInterval.Year, -1, UltimoAniversario)
                   End If

                   ' The day count is inclusive. A leave date equal to the anniversary gives 1
                   ' day, not 0.
                   Dim dias As Integer = DateDiff(DateInterval.Day, UltimoAniversario, mFINIQUITO.FechaBaja) + 1 '(Fecha de la baja)

                   ' For example, PrestacionVacaciones 12 and 146 days give 12/365 × 146 = 4.8
                   ' days, and with SueldoDiario 400 the amount is 1920.
                   Dim DiasVacaciones As Double = (mTRABAJADOR.PrestacionVacaciones / 365) * dias
                   Dim ImporteMontoDiasVacaciones As Double = DiasVacaciones * mTRABAJADOR.SueldoDiario

                   Dim Exento As Double = mCONCEPTOS("20").Total

                   Dim ExentoPV As Double = mTRABAJADOR.PrestacionPrimaVacacional / 100

                   ' Cap1 is overwritten with the computed days, so the stored concept shows the
                   ' fractional days behind the amount.
                   mCONCEPTOS("20").Cap1 = DiasVacaciones
                   mCONCEPTOS("20").Total = ImporteMontoDiasVacaciones
                   mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Total + ImporteMontoDiasVacaciones

                   mCONCEPTOS("20").Exento = 0
                   mCONCEPTOS("20").Gravado = mCONCEPTOS("20").Total - mCONCEPTOS("20").Exento

               End If
           Catch ex As Exception
               MessageBox.Show("CLS_FLAMENCO_fin.p_20_VACACIONES_prop_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Pays the remaining vacation balance in days times the daily wage, fully exempt-free, with
       ''' Gravado equal to Total. The days come from Cap1 when captured. Otherwise, when PagaVac is
       ''' "SI", they come from the first row for this worker in gdtVACACIONESSALDOS, which also
       ''' supplies the entitlement and duration stored in Cap2 and Cap3. This method does not add
       ''' to PGR1.
       ''' </summary>
       Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
           Try
               With mCONCEPTOS
                   Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                   Dim FINIQUITO As CLS_FINIQUITO = mFINIQUITO

                   Dim Dvac As Integer = 0
                   Dim VacacionesPrestacion As Integer = 0
                   Dim VacacionesDuracion As Integer = 0

                   ' Dvac is an Integer, so a captured Cap1 such as 2.5 is converted to a whole
                   ' number of days. VB conversion rounds halves to even, so 2.5 becomes 2.
                   If .Item("20B").Capturado Then
                       Dvac = .Item("20B").Cap1
                   ElseIf FINIQUITO.PagaVac = "SI" Then
                       ' Buscar Saldo vacaciones
                       Dim VACSALDOS() As DataRow = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & FINIQUITO.ClaveTrabajador & "'")
                       ' With no matching row, or with PagaVac not "SI", all three values stay 0
                       ' and the total is 0.
                       If VACSALDOS.Length > 0 Then
                           Dvac = VACSALDOS(0)("SALDO")
                           VacacionesPrestacion = VACSALDOS(0)("PRESTACION")
                           VacacionesDuracion = VACSALDOS(0)("DURACION")
                           .Item("20B").Cap1 = Dvac
                           .Item("20B").Cap2 = VacacionesPrestacion
                           .Item("20B").Cap3 = VacacionesDuracion
                       End If
                   End If

                   ' These assignments run on every path. A captured concept therefore has Cap2
                   ' and Cap3 reset to 0 and Cap1 replaced by the whole-day value.
                   .Item("20B").Cap1 = Dvac
                   .Item("20B").Cap2 = VacacionesPrestacion
                   .Item("20B").Cap3 = VacacionesDuracion

                   ' For example, 15 days at SueldoDiario 400 give 6000.
                   .Item("20B").Total = Dvac * TRABAJADOR.SueldoDiario
                   .Item("20B").Exento = 0
                   .Item("20B").Gravado = .Item("20B").Total
               End With
           Catch ex As Exception

               System.Windows.Forms.MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Year-end bonus. A captured concept takes Cap1, or else Cap2, directly as the amount,
       ''' unlike the vacation concepts where Cap1 means days. Otherwise the bonus is prorated over
       ''' the days worked in the leave year, less absence and incapacity days. The exempt part is
       ''' then limited to 30 daily base amounts minus what EX30 has already exempted this year. The
       ''' taxed part is not added to PGR1 here.
       ''' </summary>
       Public Overloads Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
           Try
               With mCONCEPTOS
                   Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
                   Dim Ifechaingreso As String
                   If .Item("30").Capturado Then
                       If .Item("30").Cap1 <> 0 Then
                           .Item("30").Total = .Item("30").Cap1
                       ElseIf .Item("30").Cap2 <> 0 Then
                           .Item("30").Total = .Item("30").Cap2
                       Else
                           .Item("30").Total = 0

                       End If
                   Else
                       ' The year-end bonus accrues from 1 January of the leave year, or from the
                       ' hire date if it is later. "01/01" reads the same in either day-month
                       ' order.
                       Ifechaingreso = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                       Dim FechaInicial As Date = Ifechaingreso
                       ' A hire date later in the leave year replaces 1 January as the start of
                       ' the accrual.
                       If mFINIQUITO.FechaIngreso >= FechaInicial Then
                           FechaInicial = mFINIQUITO.FechaIngreso
                       End If
                       Dim dtAusentismosAguinaldo As DataTable
                       Dim strFiltro As String
                       Dim intNumDiasAus As Integer = 0
                       Dim intNumDiasInca As Integer = 0
                       dtAusentismosAguinaldo = TRABAJADOR.GetAusentismos
                       ' Counts matching absence rows of types F, P, X and S between the start and
                       ' the leave date, inclusive. Each row counts as one day. The dates are
                       ' written as #MM/dd/yyyy# literals, which the DataTable filter syntax
                       ' expects.
                       If dtAusentismosAguinaldo IsNot Nothing Then
                           strFiltro = "(fecha_ausentismo>=#" & Format(FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                           intNumDiasAus = dtAusentismosAguinaldo.Select(strFiltro).Length
                       End If
                       ' Counts this worker's incapacity rows in the same range, one day per row,
                       ' and adds them to the absences deducted from the worked days.
                       If gdtINCAPACIDADES IsNot Nothing Then
                           strFiltro = "(CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave & "') and (fecha>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"
                           intNumDiasInca = gdtINCAPACIDADES.Select(strFiltro).Length
                       End If

                       ' For example, an accrual starting on day 1 and ending on day 146 gives 146
                       ' days. Six absence or incapacity days leave 140. With PrestacionAguinaldo
                       ' 15, that is 15/365 × 140 ≈ 5.75 days, and at SueldoDiario 400 about
                       ' 2301.37.
                       Dim IepDias As Integer = DateDiff(DateInterval.Day, FechaInicial, mFINIQUITO.FechaBaja) + 1
                       Dim dias As Integer = IepDias - (intNumDiasAus + intNumDiasInca) '(Fecha de la baja)
                       Dim DiasAguinaldo As Double = (TRABAJADOR.PrestacionAguinaldo / 365)
                       Dim idias As Integer = dias
                       Dim ImporteMontoDiasAguinaldo As Double = DiasAguinaldo * idias * TRABAJADOR.SueldoDiario

                       ' Cap1 receives the bonus days, so the stored concept shows how the amount
                       ' was derived.
                       .Item("30").Cap1 = DiasAguinaldo * idias
                       .Item("30").Total = ImporteMontoDiasAguinaldo

                   End If

                   ' For example, with a base of 100 the cap is 3000. If EX30 has already
                   ' accumulated 1000 this year, 2000 remains. A bonus of 2301.37 then splits into
                   ' 2000 exempt and 301.37 taxed.
                   Dim Exento As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                   Exento = Exento - mANUALES("EX30").AcumuladoAnual
                   Exento = IIf(Exento <= 0, 0, Exento)

                   ' Three cases: a bonus above the remaining cap is exempt up to the cap, a bonus
                   ' within the cap is fully exempt, and a cap used up (zero) leaves it all taxed.
                   If .Item("30").Total > Exento And Exento > 0 Then
                       .Item("EX30").Total = Exento
                       .Item("30").Exento = Exento
                       .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                   ElseIf .Item("30").Total <= Exento And Exento > 0 Then
                       .Item("EX30").Total = .Item("30").Total
                       .Item("30").Exento = .Item("30").Total
                       .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                   ElseIf Exento = 0 Then
                       .Item("EX30").Total = 0
                       .Item("30").Exento = 0
                       .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                   End If
               End With
           Catch ex As Exception
               System.Windows.Forms.MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
           End Try
       End Function

       ' StatusTrabajador = Baja
       Public Function p_32_GRATIFICACION_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
           Try
               ' A settlement key of "F99", after trimming, selects the integrated wage; any other
               ' key selects the plain daily wage.
               Dim SueldoDiario As Double = IIf(mFINIQUITO.ClaveFiniquito.Trim = "F99", mTRABAJADOR.SueldoIntegrado, mTRABAJADOR.SueldoDiario)

               If mCONCEPTOS("32").Capturado Then

                   If mCONCEPTOS("32").Cap1 <> 0 Then
                       mCONCEPTOS("32").Total = mCONCEPTOS("32").Cap1 * SueldoDiario
                   ElseIf mCONCEPTOS("32").Cap2 <> 0 Then
                       mCONCEPTOS("32").Total = mCONCEPTOS("32").Cap2

                   ElseIf mCONCEPTOS("32").Cap3 <> 0 Then
                       SueldoDiario = mCONCEPTOS("32").Cap3
                       If mFINIQUITO.IndemnizacionMonto <> 0 Then
                           mCONCEPTOS("32").Cap1 = mFINIQUITO.IndemnizacionMonto / SueldoDiario
                           mCONCEPTOS("32").Total = mFINIQUITO.IndemnizacionMonto
                       ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                           mCONCEPTOS("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                           mCONCEPTOS("32").Total = mFINIQUITO.IndemnizacionMeses * 30 * SueldoDiario
                       ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                           mCONCEPTOS("32").Cap1 = mFINIQUITO.IndeminizacionDias
                           mCONCEPTOS("32").Total = mFINIQUITO.IndeminizacionDias * SueldoDiario
                       End If
                   End If

               Else
                   ' Priority is amount, then months, then days. With an amount, Cap1 shows its
                   ' equivalent in days: 30000 at a wage of 500 gives 60. Months count 30 days
                   ' each, so 3 months at 500 give Cap1 90 and Total 45000. If all three fields
                   ' are zero, the concept is left unchanged.
                   If mFINIQUITO.IndemnizacionMonto <> 0 Then
                       mCONCEPTOS("32").Cap1 = mFINIQUITO.IndemnizacionMonto / SueldoDiario
                       mCONCEPTOS("32").Total = mFINIQUITO.IndemnizacionMonto
                   ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                       mCONCEPTOS("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                       mCONCEPTOS("32").Total = mFINIQUITO.IndemnizacionMeses * 30 * SueldoDiario
                   ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                       mCONCEPTOS("32").Cap1 = mFINIQUITO.IndeminizacionDias
                       mCONCEPTOS("32").Total = mFINIQUITO.IndeminizacionDias * SueldoDiario
                   End If
               End If
           Catch ex As Exception
               System.Windows.Forms.MessageBox.Show("p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
           End Try
       End Function

       ' StatusTrabajador = Baja
       Public Function p_32A_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
           Try
               Dim SueldoDiario As Double = IIf(mFINIQUITO.ClaveFiniquito.Trim = "F99", mTRABAJADOR.SueldoIntegrado, mTRABAJADOR.SueldoDiario)

               If mCONCEPTOS("32A").Capturado Then

                   If mCONCEPTOS("32A").Cap1 <> 0 Then
                       mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap1 * SueldoDiario
                   ElseIf mCONCEPTOS("32A").Cap2 <> 0 Then
                       mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2

                   ElseIf mCONCEPTOS("32A").Cap3 <> 0 Then
                       SueldoDiario = mCONCEPTOS("32A").Cap3
                       If mFINIQUITO.AntiguedadMonto <> 0 Then
                           mCONCEPTOS("32A").Cap1 = mFINIQUITO.AntiguedadMonto / SueldoDiario
                           mCONCEPTOS("32A").Total = mFINIQUITO.AntiguedadMonto
                       ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                           mCONCEPTOS("32A").Cap1 = mFINIQUITO.AntiguedadMeses * 30
                           mCONCEPTOS("32A").Total = mFINIQUITO.AntiguedadMeses * 30 * SueldoDiario
                       ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                           mCONCEPTOS("32A").Cap1 = mFINIQUITO.AntiguedadDias
                           mCONCEPTOS("32A").Total = mFINIQUITO.AntiguedadDias * SueldoDiario
                       End If
                   End If

               Else

                   If mFINIQUITO.AntiguedadMonto <> 0 Then
                       mCONCEPTOS("32A").Cap1 = mFINIQUITO.AntiguedadMonto / SueldoDiario
                       mCONCEPTOS("32A").Total = mFINIQUITO.AntiguedadMonto
                   ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                       mCONCEPTOS("32A").Cap1 = mFINIQUITO.AntiguedadMeses * 30
                       mCONCEPTOS("32A").Total = mFINIQUITO.AntiguedadMeses * 30 * SueldoDiario
                   ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                       mCONCEPTOS("32A").Cap1 = mFINIQUITO.AntiguedadDias
                       mCONCEPTOS("32A").Total = mFINIQUITO.AntiguedadDias * SueldoDiario
                   End If
               End If
           Catch ex As Exception
               System.Windows.Forms.MessageBox.Show("p_32A_INDEMNIZACION_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Seniority premium "33". The variable named Exento holds the daily base, UMA when
       ''' AplicaUma is "SI" and minimum wage otherwise, and the wage used is limited to twice that
       ''' base. A captured Cap1 counts days at the limited wage, and Cap2 is an amount. Cap3
       ''' replaces the wage with no limit and multiplies it by PrimaAntiguedad and Antiguedad.
       ''' </summary>
       Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
           Try
               Dim Exento As Double
               ' The seniority premium pays days per year of service. The wage is capped at twice
               ' the daily base when the wage it uses is above that cap.
               Dim SueldoDiario As Double = IIf(mFINIQUITO.ClaveFiniquito.Trim = "F99", mTRABAJADOR.SueldoIntegrado, mTRABAJADOR.SueldoDiario)

               ' Exento
               Exento = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

               If mCONCEPTOS("33").Capturado Then
                   If mCONCEPTOS("33").Cap1 <> 0 Then
                       If SueldoDiario > Exento * 2 Then
                           mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (Exento * 2)
                       Else
                           mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * SueldoDiario
                       End If
                   ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                       mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                   ElseIf mCONCEPTOS("33").Cap3 <> 0 Then
                       SueldoDiario = mCONCEPTOS("33").Cap3
                       mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                       mCONCEPTOS("33").Total = SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                   End If

               Else

                   ' For example, with a wage of 500 and a base of 100, the limit of 200 applies.
                   ' PrimaAntiguedad 12 and Antiguedad 5 then give 200 × 12 × 5 = 12000, and Cap1
                   ' records the 12.
                   If SueldoDiario > Exento * 2 Then
                       mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                       mCONCEPTOS("33").Total = (Exento * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                   Else
                       mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                       mCONCEPTOS("33").Total = SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                   End If
               End If
           Catch ex As Exception
               System.Windows.Forms.MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Punctuality premium, fully taxed and added to both PGR1 and PERC. A captured concept
       ''' takes Cap1 as the amount. Otherwise the amount depends on the worker type. It reads the
       ''' totals of "01" and "05", so it must run after p_01_SUELDO_ and p_05_DIAS_PENDIENTES_. If
       ''' the worker type is in none of the lists, Total is not assigned here, and whatever it
       ''' already holds is what gets added to PGR1 and PERC.
       ''' </summary>
       Public Function p_40_PREMIO_PUNTUALIDAD_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
           Try
               With mCONCEPTOS
                   If .Item("40").Capturado Then
                       .Item("40").Total = .Item("40").Cap1
                       ' Acumulado Concepto Gravado
                       .Item("PGR1").Total = .Item("PGR1").Total + .Item("40").Total
                       ' Acumulado  Percepciones
                       .Item("PERC").Total = .Item("PERC").Total + .Item("40").Total
                       .Item("40").Exento = 0
                       .Item("40").Gravado = .Item("40").Total - .Item("40").Exento

                   Else
                       ' Monto Exento
                       Dim Exento As Double = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                       ' The first group of types always earns the sum of "01" and "05" times
                       ' PremioPuntualidadCp. For example, 6000 + 400 with a factor of 0.1 gives
                       ' 640. The second group earns the same only when
                       ' fnGetFaltasPremioPuntualidadAsistencia reports fewer than 2 for the
                       ' period's cut-off dates.
                       If mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CAA" Or mTRABAJADOR.TipoTrabajador.Trim = "CBC" Or
                      mTRABAJADOR.TipoTrabajador.Trim = "CDA" Or mTRABAJADOR.TipoTrabajador.Trim = "CFA" Or
                      mTRABAJADOR.TipoTrabajador.Trim = "CG" Or mTRABAJADOR.TipoTrabajador.Trim = "CH" Or
                      mTRABAJADOR.TipoTrabajador.Trim = "CI" Then
                           .Item("40").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioPuntualidadCp

                       ElseIf mTRABAJADOR.TipoTrabajador.Trim = "CB" Or mTRABAJADOR.TipoTrabajador.Trim = "CBB" Or
                           mTRABAJADOR.TipoTrabajador.Trim = "CC" Or mTRABAJADOR.TipoTrabajador.Trim = "CD" Or
                           mTRABAJADOR.TipoTrabajador.Trim = "CE" Or mTRABAJADOR.TipoTrabajador.Trim = "CF" Then

                           If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) < 2 Then
                               .Item("40").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioPuntualidadCp
                           End If

                       End If
                       ' Types SA and SB are in neither list above. They earn only with a count of
                       ' zero, at a fixed rate per DVIG day: 9.33 for position "0605" and 6.66
                       ' otherwise. For example, 15 days give 6.66 × 15 = 99.9.
                       If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then

                           If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) = 0 Then
                               If mTRABAJADOR.ClavePuesto.Trim = "0605" Then
                                   .Item("40").Total = 9.33 * .Item("DVIG").Total
                               Else
                                   .Item("40").Total = 6.66 * .Item("DVIG").Total
                               End If
                           End If

                       End If

                       ' Acumulado Concepto Gravado
                       .Item("PGR1").Total = .Item("PGR1").Total + .Item("40").Total
                       ' Acumulado  Percepciones
                       .Item("PERC").Total = .Item("PERC").Total + .Item("40").Total
                       .Item("40").Exento = 0
                       .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
                   End If

               End With
           Catch ex As Exception
               MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_FIN_() : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Attendance premium, fully taxed and added to PGR1 and PERC. It follows the type groups
       ''' and count tests of the punctuality premium. The formula branch is reached only when Cap1,
       ''' Cap2 and Cap3 are all zero and the concept is not captured. SA and SB types here use
       ''' PremioAsistenciaSp on the "01" plus "05" base instead of a daily rate.
       ''' </summary>
       Public Function p_41_PREMIO_ASISTENCIA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
           Try
               With mCONCEPTOS
                   If .Item("41").Cap1 <> 0 Or .Item("41").Capturado Then
                       .Item("41").Total = .Item("41").Cap1
                       ' Acumulado Concepto Gravado
                       .Item("PGR1").Total = .Item("PGR1").Total + .Item("41").Total
                       ' Acumulado  Percepciones
                       .Item("PERC").Total = .Item("PERC").Total + .Item("41").Total
                       .Item("41").Exento = 0
                       .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                   ElseIf .Item("41").Cap2 <> 0 Then
                       .Item("41").Total = .Item("41").Cap1
                       ' Acumulado Concepto Gravado
                       .Item("PGR1").Total = .Item("PGR1").Total + .Item("41").Total
                       ' Acumulado  Percepciones
                       .Item("PERC").Total = .Item("PERC").Total + .Item("41").Total
                       .Item("41").Exento = 0
                       .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                   ElseIf .Item("41").Cap3 <> 0 Then
                       .Item("41").Total = .Item("41").Cap1
                       ' Acumulado Concepto Gravado
                       .Item("PGR1").Total = .Item("PGR1").Total + .Item("41").Total
                       ' Acumulado  Percepciones
                       .Item("PERC").Total = .Item("PERC").Total + .Item("41").Total
                       .Item("41").Exento = 0
                       .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                   Else
                       ' Monto Exento
                       Dim Exento As Double = IIf(.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                       If mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CAA" Or mTRABAJADOR.TipoTrabajador.Trim = "CBC" Or
                     mTRABAJADOR.TipoTrabajador.Trim = "CDA" Or mTRABAJADOR.TipoTrabajador.Trim = "CFA" Or
                     mTRABAJADOR.TipoTrabajador.Trim = "CG" Or mTRABAJADOR.TipoTrabajador.Trim = "CH" Or
                     mTRABAJADOR.TipoTrabajador.Trim = "CI" Then
                           .Item("41").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioAsistenciaCp

                       ElseIf mTRABAJADOR.TipoTrabajador.Trim = "CB" Or mTRABAJADOR.TipoTrabajador.Trim = "CBB" Or
                           mTRABAJADOR.TipoTrabajador.Trim = "CC" Or mTRABAJADOR.TipoTrabajador.Trim = "CD" Or
                           mTRABAJADOR.TipoTrabajador.Trim = "CE" Or mTRABAJADOR.TipoTrabajador.Trim = "CF" Then

                           If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) < 2 Then
                               .Item("41").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioAsistenciaCp
                           End If
                       End If

                       If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                           If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) = 0 Then
                               .Item("41").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioAsistenciaSp
                           End If
                       End If

                       ' Acumulado Concepto Gravado
                       .Item("PGR1").Total = .Item("PGR1").Total + .Item("41").Total
                       ' Acumulado  Percepciones
                       .Item("PERC").Total = .Item("PERC").Total + .Item("41").Total
                       .Item("41").Exento = 0
                       .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                   End If

               End With
           Catch ex As Exception
               MessageBox.Show("p_41_PREMIO_ASISTENCIA_FIN_ : " & ex.Message)
           End Try
       End Function

       ' Fondo de Ahorro
       Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
           Try
               With mCONCEPTOS("44")
                   ' Obtener Saldo o Captura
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
                       mCONCEPTOS("EX44").Total = .Exento
                   Else
                       ' When mSALDOS has no "54" entry, Total and Exento keep their prior values,
                       ' and the "42" total is added to those.
                       If mSALDOS("54") IsNot Nothing Then
                           .Total = mSALDOS("54").Saldo
                           .Exento = mSALDOS("54").Saldo
                       End If

                       ' parcial
                       .Total = .Total + mCONCEPTOS("42").Total
                       .Exento = .Exento + mCONCEPTOS("42").Total
                       mCONCEPTOS("EX44").Total = .Exento
                   End If
               End With
           Catch ex As Exception
               System.Windows.Forms.MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
           End Try
       End Function

       ' Fondo de Ahorro
       Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
           Try
               With mCONCEPTOS("44A")
                   ' Obtener Saldo o Captura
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
                       ' acumulado
                       mCONCEPTOS("EX44").Total = mCONCEPTOS("EX44").Total + .Exento
                   Else
                       If mSALDOS("54A") IsNot Nothing Then
                           .Total = mSALDOS("54A").Saldo
                           .Exento = mSALDOS("54A").Saldo
                       End If

                       ' parcial
                       .Total = .Total + mCONCEPTOS("42").Total
                       .Exento = .Exento + mCONCEPTOS("42").Total
                       mCONCEPTOS("EX44").Total = mCONCEPTOS("EX44").Total + .Exento
                   End If
               End With
           Catch ex As Exception
               System.Windows.Forms.MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Grocery vouchers "45". The exemption cap is 30 daily base amounts, rounded to a whole
       ''' number. A captured concept takes Cap1 as the amount. Otherwise the monthly amount for the
       ''' worker's category (Sc when CategoriaFactor is "S", Cc otherwise) is prorated over the
       ''' period's days. The result is rounded to whole units, and its exempt part is limited by
       ''' what was already accumulated this month.
       ''' </summary>
       Public Function p_45_VALES_DESPENSA_fin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mAnuales As CLS_COLLECTION_CONCEPTOS)
           Dim TRABAJADOR As CLS_TRABAJADORc
           Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
           Dim Dias As Double
           Dim ExentoSueldo As Double
           Dim ExentoVales As Double
           Dim ValesDespensa As Double

           Try
               TRABAJADOR = mTRABAJADOR
               CONCEPTOS = mCONCEPTOS

               With CONCEPTOS
                   Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mAnuales
                   ' The period's days are the sum of DVIG, DIAS and DPEND, all filled by earlier
                   ' steps.
                   Dias = .Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total
                   ExentoSueldo = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                   ExentoSueldo = Math.Round(ExentoSueldo, 0)

                   If .Item("45").Capturado Then
                       ValesDespensa = .Item("45").Cap1
                   Else
                       If TRABAJADOR.CategoriaFactor = "S" Then
                           ValesDespensa = gPARAMS02.ValesDespensaSc
                       Else
                           ValesDespensa = gPARAMS02.ValesDespensaCc
                       End If

                       If ValesDespensa <> 0 Then
                           ' The proration uses the length of the month containing the period's
                           ' start date. For example, 1500 over a 31-day month for 15 days gives
                           ' about 725.81.
                           Dim DiasMes As Double = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                           ValesDespensa = (ValesDespensa / DiasMes) * Dias
                       End If
                   End If

                   ' A fraction above 0.5 rounds up, and anything else, including exactly 0.5,
                   ' rounds down. For example, 725.81 becomes 726 and 725.5 becomes 725.
                   If ValesDespensa - Decimal.Truncate(ValesDespensa) > 0.5 Then
                       ValesDespensa = Decimal.Truncate(ValesDespensa) + 1
                   Else
                       ValesDespensa = Decimal.Truncate(ValesDespensa)
                   End If

                   .Item("45").Total = ValesDespensa
                   ' The whole amount is exempt only if it fits under the cap together with the
                   ' month's accumulated vouchers. Otherwise only the part of the cap still unused
                   ' this month is exempt.
                   ExentoVales = IIf(.Item("45").Total + ANUALES("45").AcumuladoMensual <= ExentoSueldo, .Item("45").Total, IIf(ExentoSueldo - ANUALES("45").AcumuladoMensual > 0, ExentoSueldo - ANUALES("45").AcumuladoMensual, 0))

                   .Item("EX49").Total = ExentoVales
                   ' EXEN and PGR1 are assigned here, not added to, so right after this step they
                   ' hold only this concept's amounts. ProcesarCalculoFiniquito runs
                   ' c_EXEN_EXENTOS_NOMINA_ and c_PGR1_PERCEPCION_GRAVADA_ later.
                   .Item("EXEN").Total = .Item("EX49").Total
                   .Item("PGR1").Total = .Item("45").Total - .Item("EX49").Total
                   .Item("45").Exento = ExentoVales
                   .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
               End With
           Catch ex As Exception
               MessageBox.Show("p_45_VALES_DESPENSA_fin_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
           End Try
       End Function

       ' StatusTrabajador : HayCambiodeSueldo,HayCambiodeSalario,HayCambiodePuesto
       Public Function p_70_Diferencia_TipoCambio_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
           Try
               With mCONCEPTOS
                   ' Diferencia Sueldo
                   If .Item("70").Capturado Then
                       ' MONTO
                       .Item("70").Total = .Item("70").Cap1
                   End If

                   ' Acumulado Concepto Gravado
                   .Item("PGR1").Total = .Item("PGR1").Total + .Item("70").Total
                   .Item("70").Exento = 0
                   .Item("70").Gravado = .Item("70").Total - .Item("70").Exento
               End With
           Catch ex As Exception
               MessageBox.Show("p_70_Diferencia_TipoCambio_ : " & ex.Message)
           End Try
       End Function

#End Region

#Region "Deducciones"

       ''' <summary>
       ''' The tax step that ProcesarCalculoFiniquito calls. It passes the settlement's
       ''' AplicaPagoSubs flag on to CalculaISRFiniquitoIncisoC, in place of the d_51_ISPT_ override
       ''' below.
       ''' </summary>
       Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
           Try
               CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
           Catch ex As Exception
               MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
           End Try
       End Function

       ' StatusTrabajador != Activo,CambioPuesto,CambioSalario,Incapacidad,CambioMovimiento
       Public Overrides Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
           Dim TRABAJADOR As CLS_TRABAJADORc
           Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
           Dim ANUALES As CLS_COLLECTION_CONCEPTOS
           Dim PERIODO As CLS_PERIODO

           Dim DIAS As Double
           Dim DIAS_ANUALES As Double
           Dim DIAS_PENDIENTES_ANUALES As Double
           Dim DIAS_SDI As Double

           Dim IMPUESTO_ANUALIZADO As Double
           Dim IMPUESTO As Double
           Dim IMPUESTO_A_FAVOR As Double

           Dim TablasImpuestos As CLS_TABLAS_IMPUESTOS
           Dim LimiteInferior As Double
           Dim CuotaFija As Double
           Dim Excedente As Double
           Dim ExcedenteLimiteInferior As Double
           Dim ImpuestoMarginal As Double


           Try
               TRABAJADOR = mTRABAJADOR
               CONCEPTOS = mCONCEPTOS
               PERIODO = mPERIODO
               ANUALES = mANUALES


               With CONCEPTOS
                   ' ISR x capura
                   If .Item("51").Cap1 <> 0 Then
                       If .Item("51").Cap1 > 0 Then
                           .Item("51").Total = .Item("51").Cap1
                           .Item("51A").Total = 0
                       Else
                           .Item("51").Total = 0
                           .Item("51A").Total = .Item("51").Cap1
                       End If
                   Else

                       DIAS = .Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total

                       Dim dias_vigentes_acumulados As Double
                       dias_vigentes_acumulados = ANUALES("DVIG").AcumuladoMensual
                       Dim dias_pendientes_acumulados As Double
                       dias_pendientes_acumulados = ANUALES("DPEND").AcumuladoMensual
                       Dim dias_habiles_incapacidad_acumulados As Double
                       dias_habiles_incapacidad_acumulados = ANUALES("DIAS").AcumuladoMensual


                       DIAS_ANUALES = 0

                       Dim PercepExentaAcum As Double = 0
                       Dim PercepGravadaAcum As Double = 0
                       Dim PercepAcum As Double = 0
                       Dim ISRretenidoAcum As Double = 0

                       ' Outside the month's first period, this period's PGR1 is added to the PGR1
                       ' accumulated so far in the month, so the bracket applies to the whole
                       ' month's income.
                       If PERIODO.IsMesInicio Then
                           PercepGravadaAcum = .Item("PGR1").Total
                       Else
                           PercepGravadaAcum = .Item("PGR1").Total + ANUALES("PGR1").AcumuladoMensual
                       End If

                       ' A captured PGR1 replaces the total and is scaled to a month of 30.4166
                       ' days. For example, 5000 over 15 days gives 5000/15 × 30.4166 ≈ 10138.87.
                       ' A zero day count gives no usable value.
                       If .Item("PGR1").Cap1 <> 0 Then
                           .Item("PGR1").Total = .Item("PGR1").Cap1
                           PercepGravadaAcum = (.Item("PGR1").Total / DIAS) * 30.4166
                       ElseIf .Item("PGR1").Cap2 <> 0 Then
                           .Item("PGR1").Total = .Item("PGR1").Cap2
                           PercepGravadaAcum = (.Item("PGR1").Total / DIAS) * 30.4166
                       ElseIf .Item("PGR1").Cap3 <> 0 Then
                           .Item("PGR1").Total = .Item("PGR1").Cap3
                           PercepGravadaAcum = (.Item("PGR1").Total / DIAS) * 30.4166
                       End If

                       ' Tax equals the amount above the bracket's lower limit, times its rate
                       ' given as a percentage, plus the fixed fee. For example, with a limit of
                       ' 8000, a rate of 20 and a fee of 700, an income of 10000 gives 2000 × 0.20
                       ' + 700 = 1100.
                       TablasImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PercepGravadaAcum)

                       LimiteInferior = TablasImpuestos.LimiteInferior
                       CuotaFija = TablasImpuestos.CuotaFija
                       Excedente = TablasImpuestos.Excedente / 100
                       ExcedenteLimiteInferior = PercepGravadaAcum - LimiteInferior
                       ImpuestoMarginal = ExcedenteLimiteInferior * Excedente
                       ImpuestoMarginal = ImpuestoMarginal + CuotaFija

                       ' After the month's first period, the tax already accumulated in IMP1 is
                       ' subtracted, so IMP1 becomes this period's share and can go negative.
                       If PERIODO.IsMesInicio Then
                           .Item("IMP1").Total = ImpuestoMarginal
                       Else
                           ISRretenidoAcum = ANUALES("IMP1").AcumuladoMensual
                           .Item("IMP1").Total = ImpuestoMarginal - ISRretenidoAcum
                       End If

                       IMPUESTO = .Item("IMP1").Total

                       If IMPUESTO > 0 Then

                           .Item("51").Total = IMPUESTO
                           .Item("51A").Total = 0
                       Else
                           .Item("51").Total = 0
                           .Item("51A").Total = 0
                       End If

                       ' Determinar Creditos al salario
                       If PERIODO.IsMesFin Then
                           Dim Dias_mes As Integer = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
                           Dim DIAS_CREDITOS_ As Double = 0
                           ' Credito al Salario
                           DIAS_CREDITOS_ = DIAS_CREDITOS_ + .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIAS").Total
                           DIAS_CREDITOS_ = DIAS_CREDITOS_ - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))
                           DIAS_CREDITOS_ = DIAS_CREDITOS_ + ANUALES("DVIG").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DPEND").AcumuladoMensual + ANUALES("DIAS").AcumuladoMensual
                           DIAS_CREDITOS_ = DIAS_CREDITOS_ - (ANUALES("DAUS").AcumuladoMensual + IIf(ANUALES("DINCAP").AcumuladoMensual < 0, ANUALES("DINCAP").AcumuladoMensual * -1, ANUALES("DINCAP").AcumuladoMensual))


                           ' A negative IMP1 with refunds enabled goes to "800" as a positive
                           ' amount. "51A" receives the credit prorated by days, as a negative
                           ' value. For example, CRED 400 over a 30-day month and 27 days give
                           ' −360. If PERC is not positive, IMP1, CRED and "800" are cleared,
                           ' while "51A" keeps its value.
                           If TRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                               .Item("800").Total = .Item("IMP1").Total * -1
                               .Item("51").Total = 0
                               .Item("51A").Total = ((.Item("CRED").Total / Dias_mes) * DIAS_CREDITOS_) * -1
                               ' ISR a Favor
                               If .Item("PERC").Total <= 0 Then
                                   .Item("IMP1").Total = 0
                                   .Item("CRED").Total = 0
                                   .Item("800").Total = 0
                               End If
                           ElseIf Not TRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                               .Item("IMP1").Total = 0
                               .Item("CRED").Total = 0
                               .Item("51").Total = 0
                               .Item("51A").Total = 0
                           End If

                       End If

                   End If

                   ' ISR x captura
                   If .Item("IMP1").Capturado Then
                       If .Item("IMP1").Cap1 <> 0 Then
                           .Item("IMP1").Total = .Item("IMP1").Cap1
                       ElseIf .Item("IMP1").Cap2 <> 0 Then
                           .Item("IMP1").Total = .Item("IMP1").Cap2
                       ElseIf .Item("IMP1").Cap3 <> 0 Then
                           .Item("IMP1").Total = .Item("IMP1").Cap3
                       End If

                   End If
               End With

           Catch ex As Exception
               MessageBox.Show("d_51_ISR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
           End Try

       End Function


       ''' <summary>
       ''' Passes the arguments to EXENTOS_INDEMNIZACION_G_ and catches any error it raises. In
       ''' ProcesarCalculoFiniquito this runs after "32", "32A", "32B" and "33" have been filled.
       ''' </summary>
       Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
           Try
               EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
           Catch ex As Exception
               MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Sets the net settlement FINI to PERC minus DEDU, but only for a payment type of
       ''' "EFECTIVO", compared after trimming and upper-casing. For other types FINI is left
       ''' unchanged.
       ''' </summary>
       Public Function c_TOTA_FINI_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
           Try
               If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                   With mCONCEPTOS
                       .Item("FINI").Total = .Item("PERC").Total - .Item("DEDU").Total
                   End With
               End If
           Catch ex As Exception
               MessageBox.Show("c_TOTA_FINI_NOMINA_EN_EFECTIVO_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Same net calculation as the cash version, for payment types "TARJETA" or "CHEQUE". The
       ''' two methods write the same concept but match different payment types.
       ''' </summary>
       Public Function c_CHEQ_FINI_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
           Try
               If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                   With mCONCEPTOS
                       .Item("FINI").Total = .Item("PERC").Total - .Item("DEDU").Total
                   End With
               End If
           Catch ex As Exception
               MessageBox.Show("c_CHEQ_FINI_NOMINA_ELECTRONICA_ : " & ex.Message)
           End Try
       End Function

#End Region

#End Region

#Region "Funciones"

       ''' <summary>
       ''' Returns the most recent hire anniversary strictly before today. It builds the hire day
       ''' and month in the current year, moving a 29 February hire to the 28th in non-leap years.
       ''' If that date is today or later, it uses the same day and month of the previous year
       ''' instead. The result depends on the clock, not on any leave date.
       ''' </summary>
       Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
           Dim MesIngreso As Integer = FechaIngreso.Month
           Dim DiaIngreso As Integer = FechaIngreso.Day
           Dim Ifechaingreso As String
           Dim LdFechaIngreso As Date

           If MesIngreso = 2 And DiaIngreso = 29 Then
               If Not Date.IsLeapYear(Date.Now.Year) Then
                   Ifechaingreso = CStr(DiaIngreso - 1) & "/" & CStr(MesIngreso) & "/" & Date.Now.Year.ToString
               Else
                   Ifechaingreso = CStr(DiaIngreso) & "/" & CStr(MesIngreso) & "/" & Date.Now.Year.ToString
               End If
           Else
               Ifechaingreso = CStr(DiaIngreso) & "/" & CStr(MesIngreso) & "/" & Date.Now.Year.ToString
           End If

           ' The string is written day first, and Convert.ToDateTime reads it with the current
           ' culture. The result matches the hire day and month only where that culture puts the
           ' day first.
           LdFechaIngreso = Convert.ToDateTime(Ifechaingreso)

           ' DateDiff in days is zero or negative when the anniversary is today or still ahead. In
           ' that case it moves back a year, applying the same 29 February rule to the previous
           ' year.
           If DateDiff(DateInterval.Day, LdFechaIngreso, Date.Now) <= 0 Then
               If MesIngreso = 2 And DiaIngreso = 29 Then
                   If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                       Ifechaingreso = CStr(DiaIngreso - 1) & "/" & CStr(MesIngreso) & "/" & CStr(Date.Now.Year - 1)
                   Else
                       Ifechaingreso = CStr(DiaIngreso) & "/" & CStr(MesIngreso) & "/" & CStr(Date.Now.Year - 1)
                   End If
               Else
                   Ifechaingreso = CStr(DiaIngreso) & "/" & CStr(MesIngreso) & "/" & CStr(Date.Now.Year - 1)
               End If
               LdFechaIngreso = Convert.ToDateTime(Ifechaingreso)
           End If

           Return LdFechaIngreso
       End Function

#End Region

#Region "Proceso"

       ''' <summary>
       ''' Runs the whole settlement in a fixed order: day counters, perceptions, then the PERC,
       ''' EXEN and PGR1 totals. After that come balances and deductions, tax, and finally a
       ''' recount of PERC and DEDU for the net amount. Most steps catch their own errors and show
       ''' a message, so a failing step leaves its concept partial and the remaining steps still
       ''' run; an error a step passes on is shown and passed on to the caller.
       ''' </summary>
       Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
           Try

               ' Day counters come first because later steps read DVIG, DIAS and DPEND, including
               ' the vouchers, the premiums and the tax.
               c_DIAS_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               c_DINCAP_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

               p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "F")
               p_03_BONIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               p_06_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               ' Runs this class's overtime override, which shares one exemption cap across "10",
               ' "17" and "18".
               p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
               p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               ' Proportional vacation adds to PGR1, while the vacation balance that follows only
               ' sets its own concept.
               p_20_VACACIONES_prop_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
               p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
               p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
               p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               p_25_AYUDA_FUNERARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               ' The year-end bonus reads the yearly EX30 exemption already used from mANUALES.
               p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
               p_32_GRATIFICACION_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
               p_32A_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
               p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
               ' Indemnity exemptions run only after "32", "32A", "32B" and "33" have their
               ' totals.
               c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               ' Both premiums use the "01" and "05" totals computed by the sueldo and
               ' pending-days steps above.
               p_40_PREMIO_PUNTUALIDAD_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               p_41_PREMIO_ASISTENCIA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               ' The fund contribution "42" must exist before the worker and company payouts,
               ' which both add its total. The worker payout assigns EX44, and the company payout
               ' adds to it.
               p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
               p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
               p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

               ' The voucher step assigns EXEN and PGR1 outright. The totals calls below come
               ' after it.
               p_45_VALES_DESPENSA_fin_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
               p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

               p_70_Diferencia_TipoCambio_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

               fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
               p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

               ' PERC, EXEN and PGR1 are computed after every perception step and before
               ' deductions and tax, which read them.
               c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

               fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

               ' Tax uses the settlement's AplicaPagoSubs flag, followed by the adjustment steps
               ' that depend on its result.
               d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
               d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               d_51E_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
               d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
               d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
               d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

               d_60A_SEG_VIDA_CONFI_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

               d_60B_DEDUCCION_COMP_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

               d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

               d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

               d_64A_CAJA_DE_AHORRO_DIC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

               d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

               d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               d_65D_CLASES_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               d_65E_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               d_65F_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               d_65G_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               d_65H_POBLADO_APOYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

               d_65I_CxC_HERRAMIENTAS_TRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
               d_65J_CxC_TURIBONOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

               d_66A_CURSO_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               d_66B_CURSO_FRANCES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

               d_66C_DESC_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


               d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)


               d_68_DESC_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

               ' PERC and DEDU are computed again after all deductions, so the net amount reflects
               ' every step.
               c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

           Catch ex As Exception
               MessageBox.Show("CLS_FLAMENCO_fin.ProcesarCalculoFiniquito : " & ex.Message)
               ' Rethrows the same exception after the message, so the caller sees the failure
               ' with its original stack.
               Throw
           End Try
       End Sub

#End Region

   End Class
