' Computes every concept of one worker's finiquito calculation in a shared concept collection
' keyed by short codes, writing each concept's Total, Cap fields, Exento and Gravado. Each method
' first honours a captured entry (Capturado and Cap1 to Cap3). Otherwise it derives the value from
' the worker's daily wage, dates and amounts on the mFINIQUITO record, the gPARAMS02 parameters
' and global data tables. Many methods add their taxable share into PGR1 or PGR3 and their exempt
' share into EX-prefixed concepts, and later methods read those totals, so
' ProcesarCalculoFiniquito runs day counts, then perceptions, totals, deductions and provisions in
' a fixed order. Each method catches its own exceptions and shows a message box, keeping whatever
' it wrote before the failure; only the driver rethrows.
Imports System.Runtime.InteropServices.Marshal
Imports System.Data.SqlClient
Imports System.Windows.Forms

Imports LORVAVEX.DATOS
Imports LORVAVEX.DATA
Imports System.Math

Public Class CLS_TORVAVEX_fin
    Inherits CLS_TORVAVEX

#Region "DEFINICION DE CONCEPTOS"

    Private OPERACION As String

    ''' <summary>
    ''' Pays pending days. When DPEND is captured with a nonzero Cap1, those days become DPEND's
    ''' total, scaled by 1.1666 for categories starting with S, and concept 05 pays them at the
    ''' daily wage. Example: Cap1 6 in an S category gives 6.9996 days; at a daily wage of 300 that
    ''' is 2099.88.
    ''' </summary>
    Public Function p_05_DiasPendientesFIN( _
       ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                ' DPEND is reset first, so an uncaptured or zero entry leaves 0 days for the later
                ' methods that add DPEND into their day counts: p_40, p_41, p_45, d_56 and d_59.
                .Item("DPEND").Total = 0
                If (.Item("DPEND").Capturado = True) And (.Item("DPEND").Cap1 <> 0) Then
                    .Item("DPEND").Total = .Item("DPEND").Cap1

                    If Mid$(mPERIODO.Categoria, 1, 1) = "S" Then
                        .Item("DPEND").Total = .Item("DPEND").Total * CDbl(1.1666)
                    End If

                    ' 05 keeps the days in Cap1 and the money in Total. When DPEND is not
                    ' captured, 05 is not recomputed and keeps whatever Total it already had.
                    .Item("05").Cap1 = .Item("DPEND").Total
                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                End If

                ' These lines run on every call, so 05's total, recomputed or not, is added to
                ' PGR1 as fully taxable; a second call in the same calculation would add it again.
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DiasPendientesFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits captured concepts 10, 17 and 18 into exempt and taxable parts under one cap that all
    ''' three share, in that order, and prices 11 as fully taxable. Each of 10, 17 and 18 takes
    ''' either a quantity in Cap1, priced from the daily wage, or a ready amount in Cap2. Only the
    ''' taxable share of each goes into PGR1, except for workers at or below SalarioMinimoDf, whose
    ''' amounts are wholly exempt.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                Dim vTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
                Dim vExentoMultiplo As Double

                ' Only 10, 11 and EX10 are reset here; 17, 18 and their EX concepts keep earlier
                ' values when they are not captured.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' mmobel doubles the exempt cap for all three concepts when 10's Cap1 is 9 or
                ' more; a Cap1 below 9, including 0, keeps the factor at 1.
                Dim mmobel As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                If .Item("10").Capturado = True Then
                    ' Cap1 is hours, priced at twice the hourly rate of daily wage / 8. Example:
                    ' daily wage 400 and 6 hours give 400 / 8 * 2 * 6 = 600. When Cap1 and Cap2
                    ' are both set, or both zero, neither branch runs and Total stays at the 0 set
                    ' above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = vTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' The cap is five times UMA_Diario or SalarioMinimoDf, chosen by the concept's
                    ' Exento_UMA flag, times mmobel. With a base of 100 and mmobel 1 the cap is
                    ' 500; with mmobel 2 it is 1000.
                    vExentoMultiplo = (IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5) * mmobel
                    ' A worker whose daily wage is at or below SalarioMinimoDf has the whole
                    ' amount exempt, and nothing is added to PGR1 for it.
                    If vTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half the amount is exempt, up to the cap. Example: total 600
                        ' and cap 500: the half, 300, fits, so 300 is exempt and 300 goes to PGR1.
                        ' With a total of 1200 the half, 600, exceeds the cap, so 500 is exempt
                        ' and 700 is taxable.
                        If .Item("10").Total / 2 <= vExentoMultiplo Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = vExentoMultiplo
                            .Item("PGR1").Total += (.Item("10").Total - vExentoMultiplo)
                            .Item("10").Exento = vExentoMultiplo
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                ' 11 has no exemption: three times the hourly rate per captured hour, all of it
                ' added to PGR1. Example: daily wage 400 and 2 hours give 400 / 8 * 3 * 2 = 300.
                If .Item("11").Capturado = True Then
                    .Item("11").Total = vTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ' 17 prices Cap1 at twice the full daily wage per unit rather than per hour, and
                ' draws only on the cap left after EX10.
                If .Item("17").Capturado = True Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = vTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    vExentoMultiplo = (IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5) * mmobel
                    If vTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The cap is shared: 17's half plus what 10 already made exempt must fit
                        ' within it. Example: cap 500, EX10 300 and a 17 total of 600: 300 + 300
                        ' exceeds 500, so EX17 becomes 200 and the other 400 goes to PGR1.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= vExentoMultiplo Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = vExentoMultiplo - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = vExentoMultiplo - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If


                ' 18 follows the same rules as 17, drawing on what remains of the cap after both
                ' EX10 and EX17.
                If .Item("18").Capturado = True Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = vTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    vExentoMultiplo = (IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5) * mmobel
                    If vTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Example: cap 500, EX10 200, EX17 200 and an 18 total of 400: 200 + 200 +
                        ' 200 exceeds 500, so EX18 is 100 and the other 300 is taxable.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= vExentoMultiplo Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = vExentoMultiplo - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = vExentoMultiplo - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = (.Item("18").Total - .Item("18").Exento)
                        End If
                        ' When EX10 and EX17 already use up the cap, the subtraction above yields
                        ' zero or less, and EX18 is floored at 0.
                        If .Item("EX18").Total <= 0 Then
                            .Item("EX18").Total = 0
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices 20A. A captured entry is an amount or days at the daily wage. Otherwise, except for
    ''' EXTRA finiquitos, PrestacionVacaciones is prorated per day over the days from the date
    ''' fnUltimoAniversario gives for the hire date up to the termination date. The same pass fills
    ''' DVAC, seeds concept 21 with days and f_pvaca, and splits 21 into exempt and taxable parts,
    ''' using the EX21 annual accumulator when mANUALES is supplied.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        With mTRABAJADOR

            With mCONCEPTOS
                Try
                    Dim vFechaInicio As Date
                    Dim vTOTAL_DIAS_VAC As Double
                    Dim FechaAniv As Date
                    Dim vDiasTrabajados As Integer
                    Dim vTotalDiasTrabajandoProporcionales As Integer
                    Dim vDiasPrestacionVacaciones As Double
                    Dim vDiasVacacionesProporcion As Double
                    Dim vMontoVacacionesProporcion As Double
                    Dim vDiasTrabajadosProporcion As Double
                    Dim vPrimaVacacionalProporcion As Double
                    Dim vPrimaVacacionalTotal As Double
                    Dim vCAMAS As DataTable
                    Dim mSELECT As String
                    Dim vDiasAusentismosAnivAnt As Integer
                    Dim vDiasAusentismosAnivVig As Integer

                    Dim vExentoMultiplo As Double
                    Dim vDiasCalculo As Double
                    Dim vPrimaExenta As Double


                    ' The window starts on 1 January of the termination year. "01/01/" parses the
                    ' same whether the culture reads the day or the month first.
                    vFechaInicio = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                    ' A worker hired during the termination year has the absence window start at
                    ' the hire date instead.
                    If mFINIQUITO.FechaIngreso >= vFechaInicio Then
                        vFechaInicio = mFINIQUITO.FechaIngreso
                    End If


                    Dim mAUSENTISMOs As DataTable
                    mAUSENTISMOs = mTRABAJADOR.GetAusentismos
                    If Not mAUSENTISMOs Is Nothing Then
                        mSELECT = "(fecha_ausentismo>=#" & Format(vFechaInicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        vDiasAusentismosAnivAnt = mAUSENTISMOs.Select(mSELECT).Length

                        mSELECT = "(fecha_ausentismo>=#" & Format(vFechaInicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                        vDiasAusentismosAnivVig = mAUSENTISMOs.Select(mSELECT).Length
                    End If


                    ' A captured 20A bypasses proration: its Cap2 is an amount and its Cap1 a
                    ' number of days.
                    If .Item("20A").Capturado = True Then
                        ' When both Cap1 and Cap2 are nonzero, none of these branches runs and
                        ' Total keeps its earlier value.
                        If .Item("20A").Cap2 <> 0 And .Item("20A").Cap1 = 0 Then
                            .Item("20A").Total = .Item("20A").Cap2
                        ElseIf .Item("20A").Cap1 <> 0 And .Item("20A").Cap2 = 0 Then
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                            ' Captured days are added to DVAC and copied to 21.Cap1, so 21 can
                            ' later be priced from the same days.
                            .Item("DVAC").Total += .Item("20A").Cap1
                            .Item("21").Cap1 = .Item("20A").Cap1
                        ElseIf .Item("20A").Cap1 = 0 And .Item("20A").Cap2 = 0 Then
                            .Item("20A").Total = 0
                            .Item("DVAC").Total = 0
                            .Item("21").Cap1 = 0
                        End If


                        ' In the captured case the whole 20A amount is taxable and is added to
                        ' PGR1.
                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        ' A nonzero captured amount seeds 21 with the worker's f_pvaca percentage.
                        ' Example: a 20A total of 3000 and f_pvaca 25 give a 21 total of 750.
                        If .Item("20A").Total <> 0 Then
                            '----Pago Vacaciones Prima
                            .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                            .Item("21").Total = .Item("20A").Total * (mTRABAJADOR.f_pvaca / 100)
                        End If


                    Else
                        ' EXTRA finiquitos skip the computed 20A and 21; both keep whatever they
                        ' had before, though the 21 split below still runs on any positive 21.
                        If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then
                            Dim mAcumulado As Double = 0
                            ' If the termination falls before the date fnUltimoAniversario
                            ' returns, the window start moves back one year so the window never
                            ' ends before it begins.
                            vFechaInicio = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                            If mFINIQUITO.FechaBaja < vFechaInicio Then
                                vFechaInicio = DateAdd(DateInterval.Year, -1, vFechaInicio)
                            End If
                            ' Days are counted inclusively: a window that starts and ends on the
                            ' same day counts 1, and a start and end 9 days apart count 10.
                            vDiasTrabajados = DateDiff(DateInterval.Day, vFechaInicio, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                            ' A positive Dias_AntiguedadVig replaces the computed count outright.
                            If mTRABAJADOR.Dias_AntiguedadVig > 0 Then
                                vDiasTrabajados = mTRABAJADOR.Dias_AntiguedadVig
                            End If
                            ' Absences come off by TipoFactor. For types other than CE, SA, SE and
                            ' CH, both counts come off, and only for TipoNomina 3, 5 or 6. For
                            ' those four types only the F, P, X, S count comes off. Both counts
                            ' come from the calendar-year window built above, not from the
                            ' anniversary window.
                            If mTRABAJADOR.TipoFactor <> "CE" And mTRABAJADOR.TipoFactor <> "SA" And mTRABAJADOR.TipoFactor <> "SE" And mTRABAJADOR.TipoFactor <> "CH" Then
                                If mPERIODO.TipoNomina = "3" Or mPERIODO.TipoNomina = "5" Or mPERIODO.TipoNomina = "6" Then
                                    vDiasTrabajados = vDiasTrabajados - (vDiasAusentismosAnivAnt + vDiasAusentismosAnivVig)
                                End If
                            Else
                                vDiasTrabajados = vDiasTrabajados - vDiasAusentismosAnivAnt
                            End If

                            'Ahora ajustamos a proporcionalidad
                            vDiasPrestacionVacaciones = mTRABAJADOR.PrestacionVacaciones / 365

                            vDiasVacacionesProporcion = mAcumulado

                            ' Example: PrestacionVacaciones 12 and 200 days worked give 12 / 365 *
                            ' 200 ≈ 6.575 days; at a daily wage of 300 the amount is about
                            ' 1972.60.
                            vDiasVacacionesProporcion += vDiasPrestacionVacaciones * vDiasTrabajados

                            vMontoVacacionesProporcion = vDiasVacacionesProporcion * mTRABAJADOR.SueldoDiario

                            vPrimaVacacionalProporcion = .Item("20A").Total

                            vPrimaVacacionalProporcion = mTRABAJADOR.PrestacionPrimaVacacional / 100

                            ' DVAC and 20A.Cap1 receive the prorated days;
                            ' p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_ reads 20A.Cap1 later to
                            ' price 21.
                            .Item("DVAC").Total = vDiasVacacionesProporcion

                            .Item("20A").Cap1 = vDiasVacacionesProporcion
                            .Item("20A").Total = vMontoVacacionesProporcion


                            ' The whole computed amount is taxable and is added to PGR1.
                            .Item("PGR1").Total += vMontoVacacionesProporcion
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                            '----Pago Vacaciones Prima
                            If .Item("21").Capturado Then
                                ' A captured 21 is priced from its own entries: Cap1 as days at
                                ' the daily wage times f_pvaca percent, else Cap2 as a percentage
                                ' of the 20 and 20A totals, else Cap3 as a flat amount. All three
                                ' zero leave its total unchanged.
                                If .Item("21").Cap1 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                ElseIf .Item("21").Cap2 <> 0 Then
                                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap2 / 100)
                                ElseIf .Item("21").Cap3 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap3
                                End If
                            Else
                                ' Without a capture, 21 uses the prorated days. Example: 6.575
                                ' days, daily wage 300 and f_pvaca 25 give about 493.15.
                                .Item("21").Cap1 = vDiasVacacionesProporcion
                                .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                .Item("21").Total = vDiasVacacionesProporcion * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                            End If


                        End If
                    End If
                    ' The 21 exemption is capped at 15 times UMA_Diario or SalarioMinimoDf, per
                    ' 21's Exento_UMA flag, and is worked out only for a positive 21 total.
                    If .Item("21").Total > 0 Then
                        vExentoMultiplo = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        If Not mANUALES Is Nothing Then
                            With mANUALES("EX21")
                                ' In the period flagged IsAnioInicio the full cap is available;
                                ' otherwise what EX21 already accumulated this year comes off,
                                ' floored at 0. Example: cap 1500 and 1200 accumulated leave 300.
                                If mPERIODO.IsAnioInicio Then
                                    vPrimaExenta = vExentoMultiplo
                                Else
                                    vPrimaExenta = vExentoMultiplo - .AcumuladoAnual
                                End If
                                If vPrimaExenta < 0 Then vPrimaExenta = 0
                                ' If what remains exceeds 21, all of 21 is exempt; otherwise the
                                ' remainder is exempt and the rest of 21 goes to PGR1. Example:
                                ' 300 left against 493.15 makes 300 exempt and adds 193.15 to
                                ' PGR1.
                                If vPrimaExenta > mCONCEPTOS("21").Total Then
                                    mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                                    mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                Else
                                    mCONCEPTOS("EX21").Total = vPrimaExenta
                                    mCONCEPTOS("PGR1").Total += (mCONCEPTOS("21").Total - vPrimaExenta)
                                    mCONCEPTOS("21").Exento = vPrimaExenta
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                End If
                            End With
                        Else
                            ' Without annual accumulators, the full cap applies to this 21 alone.
                            ' Example: cap 1500 and a total of 1800 leave 1500 exempt and 300
                            ' taxable.
                            If .Item("21").Total > vExentoMultiplo Then
                                .Item("EX21").Total = vExentoMultiplo
                                .Item("PGR1").Total += (.Item("21").Total - vExentoMultiplo)
                                .Item("21").Exento = vExentoMultiplo
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = mCONCEPTOS("21").Total
                                .Item("21").Exento = mCONCEPTOS("21").Total
                                .Item("21").Gravado = mCONCEPTOS("21").Total - .Item("21").Exento
                            End If
                        End If

                    End If


                Catch ex As Exception
                    MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
                End Try
            End With
        End With
    End Function


    ''' <summary>
    ''' Pays the vacation balance at the daily wage, all of it taxable. A captured Cap1 gives the
    ''' days; otherwise the SALDO of the worker's first row in gdtVACACIONESSALDOS is used, and only
    ''' when the finiquito's PagaVac is SI. Nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones( _
           ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
           ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO) As Object

        Try
            With mCONCEPTOS
                Dim vRows() As DataRow
                Dim vDiasVacSaldos As Integer = 0
                Dim vPrestacion As Integer = 0
                Dim vDuracion As Integer = 0

                ' A capture supplies only the days; PRESTACION and DURACION are read only from the
                ' balance table.
                If .Item("20B").Capturado = True Then
                    vDiasVacSaldos = .Item("20B").Cap1
                Else
                    If mFINIQUITO.PagaVac = "SI" Then
                        ' Only the first matching row is read; no row leaves the balance at 0.
                        vRows = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
                        If vRows.Length > 0 Then
                            vDiasVacSaldos = CInt(vRows(0).Item("SALDO"))
                            vPrestacion = CInt(vRows(0).Item("PRESTACION"))
                            vDuracion = CInt(vRows(0).Item("DURACION"))
                            .Item("20B").Cap1 = vDiasVacSaldos
                            .Item("20B").Cap2 = vPrestacion
                            .Item("20B").Cap3 = vDuracion
                        End If
                    End If
                End If

                ' These writes run on every path, so a captured entry keeps its Cap1 but gets Cap2
                ' and Cap3 set to 0, and an unpaid or missing balance zeroes all three.
                .Item("20B").Cap1 = vDiasVacSaldos
                .Item("20B").Cap2 = vPrestacion
                .Item("20B").Cap3 = vDuracion

                ' Example: a balance of 8 days at a daily wage of 300 gives 2400, all of it in
                ' Gravado.
                .Item("20B").Total = vDiasVacSaldos * mTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices 21. A captured 21 comes from its Cap fields and is split against a 15-times cap
    ''' without any annual accumulation. Otherwise, except for EXTRA finiquitos,
    ''' p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_ recomputes it from 20A. It therefore runs after
    ''' p_20_VACACIONES_ and p_20A_VacacionesProporcion, whose results it reads.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_( _
             ByVal mTRABAJADOR As CLS_TRABAJADORc, _
             ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
             ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS, _
              ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO) As Object

        Try
            Dim vPrimaExenta As Double
            Dim vExentoMultiplo As Double

            With mCONCEPTOS
                Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("21").Capturado = True Then
                    ' Precedence here differs from the one in p_20A_VacacionesProporcion: Cap3 (a
                    ' flat amount) wins, then Cap1 (days at the daily wage times f_pvaca percent),
                    ' then Cap2 (a percentage of the 20 and 20A totals).
                    If .Item("21").Cap1 = 0 And .Item("21").Cap2 = 0 And .Item("21").Cap3 = 0 Then
                        .Item("21").Total = 0
                        .Item("21").Cap2 = 0
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = .Item("21").Cap3
                    ElseIf .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * vTRABAJADOR.SueldoDiario * (vTRABAJADOR.f_pvaca / 100)
                        .Item("21").Cap2 = vTRABAJADOR.f_pvaca
                    ' Example: Cap2 25 with 20 at 2000 and 20A at 1000 gives (2000 + 1000) * 0.25
                    ' = 750.
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap2 / 100)
                    End If


                    ' The cap is 15 times UMA_Diario or SalarioMinimoDf; anything above it is
                    ' taxable and goes to PGR1. Example: base 100 gives a cap of 1500, so a total
                    ' of 1800 leaves 1500 exempt and 300 taxable.
                    vExentoMultiplo = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                    If .Item("21").Total > vExentoMultiplo Then
                        .Item("EX21").Total = vExentoMultiplo
                        .Item("PGR1").Total += (.Item("21").Total - vExentoMultiplo)
                        .Item("21").Exento = vExentoMultiplo
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    ' In this branch 21 is not captured; for non-EXTRA finiquitos it is recomputed
                    ' from 20A, and EXTRA finiquitos leave it as it was.
                    If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then
                        If .Item("21").Capturado Then
                            .Item("21").Cap2 = vTRABAJADOR.f_pvaca
                            p_21_PRIMA_VACACIONAL_CAPTURADA_(vTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        Else
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_(vTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes 21 from 20A's prorated days, or, when 20A has no days, as f_pvaca percent of the 20
    ''' and 20A totals. It then splits 21 against a 15-times cap reduced by what EX21 accumulated
    ''' this year, and adds the exempt amount into EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim vExentoMultiplo As Double
                Dim vPrimaExenta As Double
                Dim auxCap1 As Double

                ' The cap is 15 times UMA_Diario or SalarioMinimoDf, per 21's Exento_UMA flag.
                vExentoMultiplo = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                auxCap1 = .Item("20A").Cap1
                ' With days in 20A.Cap1: days times the daily wage times f_pvaca percent, with
                ' Cap3 cleared. Without: f_pvaca percent of the 20 and 20A totals, with that base
                ' kept in Cap3. Example: a base of 3000 and f_pvaca 25 give 750.
                If auxCap1 <> 0 Then
                    .Item("21").Total = auxCap1 * vTRABAJADOR.SueldoDiario * (vTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = auxCap1
                    .Item("21").Cap2 = vTRABAJADOR.f_pvaca
                    .Item("21").Cap3 = 0
                Else
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (vTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = 0
                    .Item("21").Cap2 = vTRABAJADOR.f_pvaca
                    .Item("21").Cap3 = .Item("20").Total + .Item("20A").Total
                End If


                If Not mCONCEPTOSANUALES Is Nothing Then
                    With mCONCEPTOSANUALES("EX21")
                        If mPERIODO.IsAnioInicio Then
                            vPrimaExenta = vExentoMultiplo
                        Else
                            ' The cap and the accumulated amount are compared by their string
                            ' forms; when they print the same, nothing is left to exempt.
                            If vExentoMultiplo.ToString = .AcumuladoAnual.ToString Then
                                vPrimaExenta = 0
                            Else
                                vPrimaExenta = vExentoMultiplo - .AcumuladoAnual
                            End If
                        End If
                        If vPrimaExenta < 0 Then vPrimaExenta = 0
                        ' Three outcomes. A remaining cap above 21 makes all of 21 exempt. A
                        ' positive remaining cap at or below 21 is exempt, and the rest goes to
                        ' PGR1. No remaining cap leaves 21 wholly taxable, and in that case
                        ' nothing is added to PGR1 here.
                        If vPrimaExenta > mCONCEPTOS("21").Total Then
                            mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                            mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                        ElseIf vPrimaExenta > 0 Then
                            mCONCEPTOS("EX21").Total = vPrimaExenta
                            mCONCEPTOS("PGR1").Total += (mCONCEPTOS("21").Total - vPrimaExenta)
                            mCONCEPTOS("21").Exento = vPrimaExenta
                            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                        Else
                            mCONCEPTOS("EX21").Total = 0
                            mCONCEPTOS("21").Exento = 0
                            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                        End If
                    End With
                Else
                    ' Without annual accumulators the full cap applies; a zero or negative total
                    ' falls to the second branch and is copied to EX21 as it is.
                    If .Item("21").Total > vExentoMultiplo And .Item("21").Total > 0 Then
                        .Item("EX21").Total = vExentoMultiplo
                        .Item("PGR1").Total += (.Item("21").Total - vExentoMultiplo)
                        .Item("21").Exento = vExentoMultiplo
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If

                ' EXEN accumulates, so each call adds EX21 into it once more.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices 30. A captured 30 is days at the daily wage (Cap1) or an amount (Cap2). Otherwise,
    ''' except for EXTRA finiquitos, PrestacionAguinaldo is prorated per day over the days from 1
    ''' January of the termination year, or the hire date if later, to the termination date, less
    ''' absences. The result is split against a 30-times cap reduced by EX30's annual accumulation;
    ''' nothing goes to PGR1 here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion( _
     ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     mFINIQUITO As FINIQUITOS.CLS_FINIQUITO) As Object
        Try
            With mCONCEPTOS
                Dim vTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR

                Dim vFechaInicio As Date
                Dim vDiasTIPO_AG_AÑO_VIG As Double
                Dim vDiasTIPO_AG_AÑO_ANT As Double
                Dim vTOTAL_DIAS_AGUINALDO_PROV As Double
                Dim vTOTAL_DIAS_AGUINALDO As Double
                Dim FechaAniv As Date
                Dim vDiasNoTrabajadosVig As Integer
                Dim vDiasNoTrabajadosAnt As Integer
                Dim vIncapacidades As Integer
                Dim vTotalDiasTrabajandoProporcion As Integer
                Dim vDiasPrestacionAguinaldo As Double
                Dim vDiasDeAguinaldoProporcion As Double
                Dim vmoss As Double
                Dim vAGUINALDO As Double
                Dim vMontoAguinaldoProporcion As Double
                Dim vCAMAS As DataTable
                Dim mSELECT As String
                Dim mAUSENTISMOs As DataTable
                Dim vDiasDoblesImss As Double

                Dim vDiasAusentismosGravados As Integer

                Dim vExentoMultiplo As Double
                Dim vDiasCalculo As Double
                Dim vPrimaExenta As Double

                ' Cap1 wins over Cap2; both zero give 0.
                If .Item("30").Capturado = True Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * vTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If

                Else

                    ' EXTRA finiquitos get no computed amount; 30 keeps its earlier total, but the
                    ' exemption split below still runs on it.
                    If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then

                        'Aguinaldo
                        vFechaInicio = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                        If mFINIQUITO.FechaIngreso >= vFechaInicio Then
                            vFechaInicio = mFINIQUITO.FechaIngreso
                        End If

                        ' Only absences of types F, P, X and S reduce the days, each row counting
                        ' as one day; without an absence table none come off.
                        mAUSENTISMOs = vTRABAJADOR.GetAusentismos
                        vDiasAusentismosGravados = 0
                        If Not mAUSENTISMOs Is Nothing Then
                            mSELECT = "(fecha_ausentismo>=#" & Format(vFechaInicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            vDiasAusentismosGravados = mAUSENTISMOs.Select(mSELECT).Length
                        End If


                        '----Dias gravados
                        Dim vRows() As DataRow
                        If Not gdtINCAPACIDADES Is Nothing Then
                            mSELECT = "(CLAVE_TRABAJADOR = '" & vTRABAJADOR.Clave & "') and (fecha>='" & Format(vFechaInicio, "dd/MM/yyyy") & "' and fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"
                            vRows = gdtINCAPACIDADES.Select(mSELECT)
                            vDiasNoTrabajadosVig = vRows.Length
                        End If

                        'Dias trabajados vigentes
                        vTotalDiasTrabajandoProporcion = DateDiff(DateInterval.Day, vFechaInicio, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1 - vDiasAusentismosGravados

                        ' Days run inclusively from the window start, less absences. Example: 181
                        ' days and PrestacionAguinaldo 15 give 15 / 365 * 181 ≈ 7.438 days; at a
                        ' daily wage of 300, about 2231.51.
                        vDiasPrestacionAguinaldo = vTRABAJADOR.PrestacionAguinaldo / 365
                        vDiasDeAguinaldoProporcion = vDiasPrestacionAguinaldo * vTotalDiasTrabajandoProporcion
                        vMontoAguinaldoProporcion = vDiasDeAguinaldoProporcion * vTRABAJADOR.SueldoDiario
                        .Item("30").Cap1 = vDiasPrestacionAguinaldo * vTotalDiasTrabajandoProporcion
                        .Item("30").Total = vMontoAguinaldoProporcion

                    End If
                End If


                ' The cap is 30 times UMA_Diario or SalarioMinimoDf per 30's Exento_UMA flag, less
                ' EX30's annual accumulation, floored at 0. Example: base 100 gives 3000; with
                ' 1000 already exempt this year, 2000 remains. mANUALES must be supplied here.
                vExentoMultiplo = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                vExentoMultiplo = vExentoMultiplo - mANUALES("EX30").AcumuladoAnual
                vExentoMultiplo = IIf(vExentoMultiplo < 0, 0, vExentoMultiplo)
                ' A total above a positive remaining cap is exempt up to the cap; a total below it
                ' is wholly exempt; a zero cap leaves it wholly taxable. A total exactly equal to
                ' a positive cap matches none of these and keeps its earlier Exento, Gravado and
                ' EX30.
                If .Item("30").Total > vExentoMultiplo And vExentoMultiplo > 0 Then
                    .Item("EX30").Total = vExentoMultiplo
                    .Item("30").Exento = vExentoMultiplo
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    If .Item("30").Total < vExentoMultiplo And vExentoMultiplo > 0 Then
                        .Item("EX30").Total = .Item("30").Total
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    Else
                        If vExentoMultiplo = 0 Then
                            .Item("EX30").Total = 0
                            .Item("30").Exento = 0
                            .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Fills 32 from a capture or from the mFINIQUITO record, priced at the daily wage. For
    ''' ClaveFiniquito F05 any capture is ignored, and 32's own Cap3 serves as the daily rate. No
    ''' exempt or taxable split is made here.
    ''' </summary>
    Public Function p_32_Indemnizacion( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO) As Object

        Try
            With mCONCEPTOS("32")

                ' A capture counts only outside F05: Cap1 is days at the daily wage, and Cap2 or
                ' Cap3 an amount.
                If .Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    ' The record's fields are tried in order: AntiguedadMonto, IndemnizacionMeses,
                    ' IndeminizacionDias, AntiguedadDias. The first nonzero one sets the days and
                    ' the amount; when all are zero, 32 keeps its earlier values.
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then

                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' A fixed amount is stored with its equivalent in days. Example: 9000
                            ' at a daily wage of 300 gives Cap1 30.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto

                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months count as 30 days each. Example: 3 months at 300 a day give
                            ' Cap1 90 and a total of 27000.
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    Else

                        ' Under F05 the same order applies with Cap3 as the daily rate, so Cap3
                        ' has to hold that rate before this runs.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto

                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * .Cap3
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * .Cap3
                        End If

                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills 32A, added in full to PGR3 and wholly taxable. A captured Cap1 or Cap2 is an amount,
    ''' not days. Otherwise the days are AntiguedadDias / 365 * Antiguedad * 365, priced at the
    ''' daily wage. Example: AntiguedadDias 20 and Antiguedad 5 give 100 days; at 300 a day, 30000.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO) As Object

        Try
            With mCONCEPTOS
                Dim vExentoMultiplo As Double = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                If mCONCEPTOS("32A").Capturado Then
                    If mCONCEPTOS("32A").Cap1 <> 0 Then
                        mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap1
                    ElseIf mCONCEPTOS("32A").Cap2 <> 0 Then
                        mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
                    Else
                        mCONCEPTOS("32A").Total = 0
                    End If
                Else
                    ' The 365s cancel, so the days are AntiguedadDias times Antiguedad; Cap1 keeps
                    ' that count.
                    mCONCEPTOS("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)

                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                End If

                ' PGR3 accumulates the whole 32A total, whether captured or computed.
                .Item("PGR3").Total += .Item("32A").Total

                mCONCEPTOS("32A").Exento = 0
                mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only a captured 32B is set, with Cap1 as the amount; otherwise its total stays as it was.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                If .Item("32B").Capturado = True Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 33 with the daily rate held to at most twice UMA_Diario or SalarioMinimoDf. A
    ''' captured Cap1 is days at that rate and Cap2 an amount. Uncaptured, it is computed only when
    ''' Antiguedad is at least 15, as the finiquito's PrimaAntiguedad times Antiguedad times the
    ''' rate. Example: base 100 caps the rate at 200; a daily wage of 300 then uses 200, so
    ''' PrimaAntiguedad 12 and Antiguedad 16 give 38400.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_( _
           ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
           ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO) As Object
        Try

            ' The base is UMA_Diario when 33's AplicaUma is SI, SalarioMinimoDf otherwise; twice
            ' the base is the most any day is paid at.
            Dim vExentoMultiplo As Double = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            'Prima de Antiguedad
            If mCONCEPTOS("33").Capturado = True Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    If mTRABAJADOR.SueldoDiario > (vExentoMultiplo * 2) Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (vExentoMultiplo * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If

            Else
                ' With Antiguedad below 15, an uncaptured 33 is not touched and keeps its earlier
                ' values.
                If mTRABAJADOR.Antiguedad >= 15 Then

                    If mTRABAJADOR.SueldoDiario > (vExentoMultiplo * 2) Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (vExentoMultiplo * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    End If

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 40 as a factor of the daily wage over capped period days, wholly taxable. The
    ''' factor is PremioPuntualidadCp for CategoriaFactor C and PremioPuntualidadSp otherwise. Any
    ''' DIASF or DIASS day cancels it; a capture takes the first nonzero Cap instead.
    ''' </summary>
    Public Function p_40_PremioPuntualidad_fin( _
          ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try
            Dim mDASTANTE As Double
            Dim vTotalDiasNoTrabajados As Double
            Dim vDiasTrabajados As Double
            Dim vTotalIncapacidades As Double
            Dim vPremioPuntualidad As Double

            Dim mSALARIO As Double

            With mCONCEPTOS

                Dim vExentoMultiplo As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The day cap is 15 for categories starting with Q and 6 for every other.
                Dim mDiasMes As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)
                Dim vDiasAplicaPat As Double

                ' CategoriaFactor is trimmed, so C with trailing spaces still picks the Cp factor.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    vPremioPuntualidad = gPARAMS02.PremioPuntualidadCp
                Else
                    vPremioPuntualidad = gPARAMS02.PremioPuntualidadSp
                End If

                If .Item("40").Capturado = True Then
                    If .Item("40").Cap1 <> 0 Then
                        .Item("40").Total = .Item("40").Cap1
                    ElseIf .Item("40").Cap2 <> 0 Then
                        .Item("40").Total = .Item("40").Cap2
                    ElseIf .Item("40").Cap3 <> 0 Then
                        .Item("40").Total = .Item("40").Cap3
                    Else
                        .Item("40").Total = 0
                    End If
                Else

                    ' Days add DVIG, 20.Cap1, DPEND, DIASC, DIASZ and SEPD, are capped, then lose
                    ' DIASJ, DIASR, DIASS and DIASX and are floored at 0. Example: 13 + 2 capped
                    ' at 15, less 1 DIASR, give 14; at 300 a day and a factor of 0.1, 420.
                    vDiasAplicaPat = .Item("DVIG").Total + .Item("20").Cap1 + .Item("DPEND").Total + .Item("DIASC").Total + .Item("DIASZ").Total + .Item("SEPD").Total
                    vDiasAplicaPat = IIf(vDiasAplicaPat > mDiasMes, mDiasMes, vDiasAplicaPat)
                    vDiasAplicaPat -= .Item("DIASJ").Total
                    vDiasAplicaPat -= .Item("DIASR").Total
                    vDiasAplicaPat -= .Item("DIASS").Total
                    vDiasAplicaPat -= .Item("DIASX").Total

                    vDiasAplicaPat = IIf(vDiasAplicaPat < 0, 0, vDiasAplicaPat)

                    mSALARIO = mTRABAJADOR.SueldoDiario * vDiasAplicaPat
                    .Item("40").Total = mSALARIO * vPremioPuntualidad

                    ' Checked after the amount is computed, so even one DIASF or DIASS day zeroes
                    ' it.
                    If .Item("DIASF").Total + .Item("DIASS").Total > 0 Then
                        .Item("40").Total = 0
                    End If
                End If

                .Item("40").Exento = 0
                .Item("40").Gravado = .Item("40").Total - .Item("40").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad_fin : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 41 with the same day count as p_40_PremioPuntualidad_fin, but multiplies the days
    ''' by UMA_Diario or SalarioMinimoDf (per 41's AplicaUma) instead of the daily wage, then by
    ''' PremioAsistenciaCp or PremioAsistenciaSp. DIASF days do not cancel it.
    ''' </summary>
    Public Function p_41_PremioAsistencia_Fin( _
           ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                Dim vExentoMultiplo As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mSALARIO As Double

                With mCONCEPTOS("41")
                    Dim mDiasMes As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)
                    Dim vDiasAplicaPat As Double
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
                        vDiasAplicaPat = mCONCEPTOS("DVIG").Total + mCONCEPTOS("20").Cap1 + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DIASZ").Total + mCONCEPTOS("SEPD").Total

                        vDiasAplicaPat = IIf(vDiasAplicaPat > mDiasMes, mDiasMes, vDiasAplicaPat)
                        vDiasAplicaPat -= mCONCEPTOS("DIASJ").Total
                        vDiasAplicaPat -= mCONCEPTOS("DIASR").Total
                        vDiasAplicaPat -= mCONCEPTOS("DIASS").Total
                        vDiasAplicaPat -= mCONCEPTOS("DIASX").Total
                        vDiasAplicaPat = IIf(vDiasAplicaPat < 0, 0, vDiasAplicaPat)
                        ' Example: 14 days with a base of 100 and a factor of 0.1 give 140, wholly
                        ' taxable.
                        mSALARIO = vExentoMultiplo * vDiasAplicaPat
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Total = mSALARIO * gPARAMS02.PremioAsistenciaCp
                        Else
                            .Total = mSALARIO * gPARAMS02.PremioAsistenciaSp
                        End If
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With


            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia_Fin : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills 44 as wholly exempt: the first nonzero captured Cap, or else saldo 54 plus 42's total.
    ''' EX44 is assigned here, not added to, so this runs before
    ''' p_44A_LiquidacionFondoAhorroEmpresa, which adds to it.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object

        Try
            With mCONCEPTOS("44")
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

                    ' A captured 44 is wholly exempt, and EX44 takes that amount.
                    .Exento = .Total

                    mCONCEPTOS("EX44").Total = .Exento

                Else

                    ' Without saldo 54, Total and Exento keep their earlier values and 42's total
                    ' is added on top of them.
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If

                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total

                    mCONCEPTOS("EX44").Total = .Exento

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Mirrors p_44_LiquidacionFondoAhorroTrabajador for 44A using saldo 54A, but adds its exempt
    ''' amount into EX44, so EX44 ends up covering both. It also adds 42's total, so 42 counts once
    ''' in 44 and once in 44A.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa( _
           ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
           ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object


        Try
            With mCONCEPTOS("44A")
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

                    .Exento = .Total
                    ' EX44 holds 44 plus 44A only when p_44_LiquidacionFondoAhorroTrabajador ran
                    ' first in the same calculation.
                    mCONCEPTOS("EX44").Total += .Exento

                Else
                    If Not mSALDOS("54A") Is Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If

                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total

                    mCONCEPTOS("EX44").Total += .Exento

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 45 against a ceiling: UMA_Diario or SalarioMinimoDf times 30.4, rounded, prorated
    ''' over days worked in the month of the period's start, and rounded again. A capture or nonzero
    ''' Cap1 is taken as the amount and is wholly exempt through EX49. Otherwise the amount comes
    ''' from the daily wage and a worker-type factor, is capped at the ceiling, has no exempt part
    ''' and goes wholly into PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN( _
          ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim mTotalDiasTrabajados As Double
                        Dim mValesDespensaExentosXDia As Double
                        Dim mTotalValesDespensa As Double
                        Dim mValesDespensaExentos As Double
                        Dim mValesDespensaGravados As Double

                        Dim mDIAS_DEL_MES As Integer
                        Dim mValesDespensaExtra As Double
                        Dim mValesDespensaExentosExtra As Double

                        ' Days worked start from DVIG, DFXV, DPEND and DIASC, then lose the
                        ' DINCAP, DIASF, DIASJ, DIASM, DIAST, DIASP, DIASR, DIASS and DIASX days.
                        mTotalDiasTrabajados = .Item("DVIG").Total + .Item("DFXV").Total + .Item("DPEND").Total + .Item("DIASC").Total
                        mTotalDiasTrabajados -= .Item("DINCAP").Total
                        mTotalDiasTrabajados -= .Item("DIASF").Total
                        mTotalDiasTrabajados -= .Item("DIASJ").Total
                        mTotalDiasTrabajados -= .Item("DIASM").Total
                        mTotalDiasTrabajados -= .Item("DIAST").Total
                        mTotalDiasTrabajados -= .Item("DIASP").Total
                        mTotalDiasTrabajados -= .Item("DIASR").Total
                        mTotalDiasTrabajados -= .Item("DIASS").Total
                        mTotalDiasTrabajados -= .Item("DIASX").Total

                        ' The days in the month of the period's start date divide the ceiling for
                        ' proration.
                        mDIAS_DEL_MES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        ' The ceiling starts as 30.4 times UMA_Diario or SalarioMinimoDf, per 45's
                        ' Exento_UMA flag.
                        mValesDespensaExentosExtra = (IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30.4

                        ' Rounding rule used throughout this method: a fraction above 0.5 rounds
                        ' up, and 0.5 or less rounds down, so 3040.5 gives 3040 and 3040.51 gives
                        ' 3041.
                        If mValesDespensaExentosExtra - Decimal.Truncate(mValesDespensaExentosExtra) > 0.5 Then
                            mValesDespensaExentosExtra = Decimal.Truncate(mValesDespensaExentosExtra) + 1
                        Else
                            mValesDespensaExentosExtra = Decimal.Truncate(mValesDespensaExentosExtra)
                        End If

                        ' Example: base 100 gives 3040; in a 30-day month with 14 days worked,
                        ' 3040 / 30 * 14 ≈ 1418.67, which rounds to 1419.
                        mValesDespensaExentosExtra = (mValesDespensaExentosExtra / mDIAS_DEL_MES) * mTotalDiasTrabajados

                        If mValesDespensaExentosExtra - Decimal.Truncate(mValesDespensaExentosExtra) > 0.5 Then
                            mValesDespensaExentosExtra = Decimal.Truncate(mValesDespensaExentosExtra) + 1
                        Else
                            mValesDespensaExentosExtra = Decimal.Truncate(mValesDespensaExentosExtra)
                        End If
                        ' Either the capture flag or any nonzero Cap1 counts as a capture.
                        If .Item("45").Capturado = True Or .Item("45").Cap1 <> 0 Then
                            .Item("45").Total = .Item("45").Cap1

                            mValesDespensaExentos = .Item("45").Cap1

                            .Item("45").Exento = mValesDespensaExentos
                            .Item("45").Gravado = .Item("45").Total - mValesDespensaExentos

                            ' The exempt amount is reported through EX49 and 49's Exento, with
                            ' 49's Gravado derived from 49's existing total.
                            .Item("EX49").Total = mValesDespensaExentos
                            .Item("49").Exento = mValesDespensaExentos
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento


                        Else
                            '---Calculo delos Vales a Pagos en Efectivo
                            Dim vVales As Double = 0
                            .Item("45").Total = 0

                            Dim mExentoVales As Double = 0
                            ' Worker types starting with S use ValesDespensaSp, every other
                            ' ValesDespensaCp. Example: daily wage 300, 14 days and a factor of
                            ' 0.4 give 1680, which the ceiling of 1419 then limits.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                mExentoVales = gPARAMS02.ValesDespensaSp
                            Else
                                mExentoVales = gPARAMS02.ValesDespensaCp
                            End If
                            vVales = mTRABAJADOR.SueldoDiario * mTotalDiasTrabajados * mExentoVales


                            If vVales - Decimal.Truncate(vVales) > 0.5 Then
                                vVales = Decimal.Truncate(vVales) + 1
                            Else
                                vVales = Decimal.Truncate(vVales)
                            End If
                            ' The computed amount never exceeds the prorated ceiling; a captured
                            ' amount is not limited by it.
                            If vVales > mValesDespensaExentosExtra Then
                                vVales = mValesDespensaExentosExtra
                            End If

                            .Item("45").Total = vVales


                            ' The exempt part here is 0, so 45 is wholly taxable, EX49 is 0 and
                            ' the full 45 total goes into PGR1.
                            mValesDespensaGravados = 0
                            .Item("45").Exento = mValesDespensaGravados
                            .Item("45").Gravado = .Item("45").Total - mValesDespensaGravados
                            .Item("EX49").Total = mValesDespensaGravados
                            .Item("EXEN").Total += .Item("EX49").Total
                            .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)
                            .Item("49").Exento = mValesDespensaGravados
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 49Y from the first nonzero captured Cap, or from saldo 64 when not captured.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object

        Try
            With mCONCEPTOS("49Y")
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
                    ' Without saldo 64, 49Y keeps its earlier total.
                    If Not mSALDOS("64") Is Nothing Then
                        .Total = mSALDOS("64").Saldo
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured 49Z is set, from its first nonzero Cap; otherwise it keeps its earlier
    ''' total.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja( _
          ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
          ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object

        Try
            With mCONCEPTOS("49Z")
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

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 818 takes Cap1. Otherwise, when concept 60 has a nonzero annual accumulation, it
    ''' pays three times the daily wage, capped at 350. Example: 100 a day gives 300; 150 a day
    ''' gives 350.
    ''' </summary>
    Public Function p_818_UNIFORME_( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("818").Capturado = True Then
                    .Item("818").Total = .Item("818").Cap1
                Else
                    ' Only whether 60's annual accumulation is nonzero matters, not its size; with
                    ' none, 818 keeps its earlier total.
                    If mANUALES("60").AcumuladoAnual <> 0 Then
                        .Item("818").Total = IIf((vTRABAJADOR.SueldoDiario * 3) < 350, (vTRABAJADOR.SueldoDiario * 3), 350)
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_818_UNIFORME_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Estimates 51 by projecting PGR1 to a DiasProyecta-day income and reading tables 113 and 115
    ''' at that income. The table results are prorated back over the period's DVIG, DVAC and DPEND
    ''' days. The table-115 credit is subtracted from the table-113 tax; a positive difference goes
    ''' to 51, a zero or negative one to 51A. Cap values on PGR1, IMP1, CRED, 51 and 51A override
    ''' each stage.
    ''' </summary>
    Public Overridable Function d_51_ISPT_FIN_( _
     ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim vTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR

            'Proyectamos PERCEPCIONES FIJAS AL MES / Dias Proyectados

            With mCONCEPTOS
                Dim vLimInf As Double
                Dim vCuotaFija As Double
                Dim vExcedente As Double
                Dim vMargenGravable As Double
                Dim vImporteISPT As Double
                Dim vSubsidioSalario As Double
                Dim vCreditoSalario As Double
                Dim vSDI As Double
                Dim vPercFijas As Double
                Dim vPercFijasAcumuladas As Double
                Dim vDiasProyecta As Double
                Dim vDiasFijosAcumulados As Double
                Dim vPR As CLS_TABLAS_IMPUESTOS
                Dim vCR As CLS_TABLAS_IMPUESTOS

                ' DiasProyecta is the span that income is projected to; vPercFijas counts this
                ' period's DVIG, DVAC and DPEND days.
                vDiasProyecta = gPARAMS02.DiasProyecta
                vPercFijas = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total


                'Percepciones Fijas Proyectadas al Mes
                vPercFijasAcumuladas = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual


                ' At month end the month's accumulated PGR1 plus this period's is used
                ' unprojected; otherwise PGR1 per fixed day times DiasProyecta, or 0 when there
                ' are no fixed days. Example: 3000 over 10 days with DiasProyecta 30.4 projects to
                ' 9120.
                If mPERIODO.IsMesFin = True Then
                    vSDI = mANUALES("PGR1").AcumuladoMensual + .Item("PGR1").Total
                Else
                    If vPercFijas > 0 Then
                        vSDI = (.Item("PGR1").Total / vPercFijas) * vDiasProyecta
                    Else
                        vSDI = 0
                    End If
                End If

                ' A PGR1 Cap value replaces its total, and the projection is redone from it even
                ' at month end.
                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    vSDI = (.Item("PGR1").Total / vPercFijas) * vDiasProyecta
                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    vSDI = (.Item("PGR1").Total / vPercFijas) * vDiasProyecta
                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    vSDI = (.Item("PGR1").Total / vPercFijas) * vDiasProyecta
                End If

                ' The projected income selects the table-113 row used for the tax and the
                ' table-115 row used for the credit.
                vPR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vSDI)

                'Obtiene la Tabla de Impuestos 114 y 115
                CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vSDI)
                vCR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vSDI)

                ' Excedente is a percentage. Example: income 9120 in a row with lower limit 8000,
                ' Excedente 20 and CuotaFija 500 gives (9120 − 8000) * 0.2 + 500 = 724 for the
                ' projected span.
                vLimInf = vPR.LimiteInferior
                vCuotaFija = vPR.CuotaFija
                vExcedente = vPR.Excedente / 100

                vMargenGravable = (vSDI - vLimInf) * vExcedente + vCuotaFija

                ' Prorated back to the period: 724 / 30.4 * 10 ≈ 238.16 for 10 fixed days.
                .Item("IMP1").Total = vMargenGravable / vDiasProyecta * vPercFijas

                ' A captured IMP1 replaces the computed tax with its first nonzero Cap; all three
                ' zero keep the computed value.
                If .Item("IMP1").Capturado Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If
                End If

                ' SUBS is forced to 0, so only CRED offsets the tax in the net below.
                .Item("SUBS").Total = 0

                ' The table-115 fixed fee is prorated like the tax. Example: 152 over 30.4 for 10
                ' days gives 50.
                vCreditoSalario = vCR.CuotaFija
                .Item("CRED").Total = vCreditoSalario / vDiasProyecta * vPercFijas

                If .Item("CRED").Cap1 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf .Item("CRED").Cap2 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf .Item("CRED").Cap3 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap3
                End If

                vImporteISPT = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                ' Example: tax 238.16 less credit 50 puts 188.16 in 51; a credit of 300 instead
                ' puts −61.84 in 51A.
                If vImporteISPT > 0 Then
                    .Item("51").Total = vImporteISPT
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = vImporteISPT
                End If

                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                ' 51A's Cap values override even without a capture flag, unlike 51's.
                If .Item("51A").Cap1 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap1
                ElseIf .Item("51A").Cap2 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap2
                ElseIf .Item("51A").Cap3 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_FIN_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates 51 to CalculaISRFiniquitoIncisoC, passing the caller's AplicaPagoSubs flag
    ''' through; an exception there is shown and not rethrown.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN( _
       ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
       ByVal AplicaPagoSubs As Boolean) As Object

        Try
            Call CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes 52 from SueldoIntegrado, the newest dbPORCIMSS rate row and several day counts.
    ''' Five components are summed: a rate on the part of SueldoIntegrado above three times the
    ''' base, two rates on the whole SueldoIntegrado, and two rates on SueldoIntegrado capped at
    ''' ivst or cvst times the base. For daily wages at or below SalarioMinimoDf, 52 is 0 and the
    ''' sum goes to PCOSM.
    ''' </summary>
    Public Function d_52_Imss_fin( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc
            Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS
            Dim mANUALES0 As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOS0 = mCONCEPTOS
            vTRABAJADOR = mTRABAJADOR
            mANUALES0 = mANUALES

            Dim mDiasNoAplicaPat As Double
            Dim vSUELDO_INTEGRADO_FIJO_DIARIO As Double

            Dim vTRABAJADORES As DataTable

            Dim mCUOTA As Double
            Dim mPORCIMSS As DataRow
            Dim mPORCIMSSs() As DataRow

            '-----DEFINICIONES
            Dim ENFE_E_II As Double
            Dim ENFE_E_III As Double
            Dim GUARD As Double
            Dim MATERN_E_III As Double
            Dim INVAL_VIDA As Double
            Dim UMA_ACTUAL As Double

            Dim vDiasCalculo As Double
            Dim vTotalDiasTrabajandoProporcion As Integer
            Dim mDiasDescanso As Integer
            Dim mDiasPendientes As Integer
            Dim mExtraLaborado As Integer

            Dim vAUSENTISMOS As DataTable
            Dim vDiasAusentismos As Integer
            Dim vDiasAusentismosGravados As Double
            Dim vDiasAusAcum As Double
            Dim vDiasCotizados As Double

            Dim MOSS_25_9505_E_II As Double
            Dim MOSS_25_9505_E_III As Double
            Dim MOSS_4_5_8592 As Double
            Dim MOSS_1_375_8592 As Double
            Dim PRESTAMO_FONACOT As Double

            Dim vExentoMultiplo As Double
            Dim AcumDiasAus As Double
            Dim vDiasAcumulados As Double
            Dim vTotalDiasTrabajandoProporcionMens As Double
            Dim vDiasAusEmes As Double
            Dim TotalDiasImssMens As Double
            Dim vPERC_FIJAS As Double
            Dim diasdobleP As Integer
            Dim ddbdedc As Double
            Dim DDBMS As Double

            ' Every component uses UMA_Diario as the base when 52's AplicaUma is SI, and
            ' SalarioMinimoDf otherwise.
            UMA_ACTUAL = IIf(mCONCEPTOS0("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            vExentoMultiplo = IIf(mCONCEPTOS0("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim AcumDiasAusMens As Double
            Dim TotalDiasNoCotizadosMens As Double
            Dim vDiasAusPRPuro As Double

            Dim dc As Double = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            'INI: DIAS AUSENTISMO
            Dim vDiasANTIGUEDAD As Double = 0
            Dim vRowANT() As DataRow
            Dim vFechaAntig As Date

            vDiasAusAcum = mANUALES0("DAUS").AcumuladoMensual - mANUALES0("DIASP").AcumuladoMensual
            vDiasAusAcum -= (mANUALES0("DIASM").AcumuladoMensual + mANUALES0("DIAST").AcumuladoMensual)
            If AcumDiasAus >= 7 Then
                vDiasAusAcum -= 7
            Else
                vDiasAusAcum = 0
            End If

            vDiasAusentismosGravados = mCONCEPTOS0("DAUS").Total
            vDiasANTIGUEDAD = vDiasAusAcum + vDiasAusentismosGravados
            vDiasANTIGUEDAD = IIf(vDiasANTIGUEDAD < 0, 0, vDiasANTIGUEDAD)

            vDiasANTIGUEDAD = 0

            'FIN Dias Ausentismos---

            mDiasNoAplicaPat = mCONCEPTOS0("DNOM").Total + mCONCEPTOS0("DPEND").Total + mCONCEPTOS0("DIASC").Total + mCONCEPTOS0("SEPD").Total + mCONCEPTOS0("DFXV").Total + mCONCEPTOS0("DPXP").Total + mCONCEPTOS0("DIASZ").Total

            '-----INI: Obtencion del porcentaje de IMSS -----
            Dim CUOTA_PATRONAL As Double
            Dim INVAL_VIDA_SUELDO As Double, INVAL_VIDA_CUOTA As Double
            Dim SSOCIAL_SUELDO As Double, SSOCIAL_CUOTA As Double
            Dim GUARD_SUELDO As Double, GUARD_CUOTA As Double
            Dim cvst As Integer, cvt As Double
            Dim ivst As Integer, ivt As Double
            Dim mAplicaCompl25 As Boolean
            Dim diasdoble As Integer, cdtery As Double


            Dim mRow As DataRow()
            mAplicaCompl25 = (dc = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(vTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True)
            '-----Calculamos la cantidad de dias y quincenas es que tendra que aplicar las cuotas del patrón---------------
            With mCONCEPTOS0("52")

                ' The base days add DNOM, DPEND, DIASC, SEPD, DFXV, DPXP and DIASZ, and every
                ' component loses DINCAP, DIASM and DIAST days. Example: 15 base days and 2
                ' incapacity days give 13.
                vTotalDiasTrabajandoProporcionMens = mDiasNoAplicaPat - (mCONCEPTOS0("DINCAP").Total + mCONCEPTOS0("DIASM").Total + mCONCEPTOS0("DIAST").Total)

                TotalDiasImssMens = mDiasNoAplicaPat - (mCONCEPTOS0("DINCAP").Total + mCONCEPTOS0("DIASM").Total + mCONCEPTOS0("DIAST").Total)

                vDiasCalculo = mDiasNoAplicaPat - (mCONCEPTOS0("DINCAP").Total + mCONCEPTOS0("DIASM").Total + mCONCEPTOS0("DIAST").Total)

                ' The two capped components also lose the DAUS days. Example: 13 days and 1 DAUS
                ' give 12.
                vDiasCotizados = mDiasNoAplicaPat - vDiasAusentismosGravados - (mCONCEPTOS0("DINCAP").Total + mCONCEPTOS0("DIASM").Total + mCONCEPTOS0("DIAST").Total)

                vDiasAusEmes = mDiasNoAplicaPat - vDiasAusentismosGravados - (mCONCEPTOS0("DINCAP").Total + mCONCEPTOS0("DIASM").Total + mCONCEPTOS0("DIAST").Total)

                ' A capture takes Cap1 as the whole amount and skips the rates; PCOSM and 52A are
                ' then left untouched.
                If .Capturado Then
                    .Total = .Cap1
                Else
                    vSUELDO_INTEGRADO_FIJO_DIARIO = vTRABAJADOR.SueldoIntegrado

                    ' The newest rate row dated at or before the period's final date is used. If no
                    ' row matches, every rate stays 0 and every quota computed below is 0.
                    mPORCIMSSs = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                    If mPORCIMSSs.Length > 0 Then
                        mPORCIMSS = mPORCIMSSs(0)

                        ' cpt, pdt, crpt, ivt and cvt are used as percentages; cvst and ivst are
                        ' multiples of the base used as wage caps. A DBNull column counts as 0.
                        CUOTA_PATRONAL = IIf(Not IsDBNull(mPORCIMSS("cpt")), mPORCIMSS("cpt"), 0)
                        INVAL_VIDA_SUELDO = IIf(Not IsDBNull(mPORCIMSS("pdt")), mPORCIMSS("pdt"), 0)
                        INVAL_VIDA_CUOTA = IIf(Not IsDBNull(mPORCIMSS("crpt")), mPORCIMSS("crpt"), 0)
                        SSOCIAL_SUELDO = IIf(Not IsDBNull(mPORCIMSS("ivt")), mPORCIMSS("ivt"), 0)
                        SSOCIAL_CUOTA = IIf(Not IsDBNull(mPORCIMSS("cvt")), mPORCIMSS("cvt"), 0)
                        cvst = IIf(Not IsDBNull(mPORCIMSS("cvst")), mPORCIMSS("cvst"), 0)
                        ivst = IIf(Not IsDBNull(mPORCIMSS("ivst")), mPORCIMSS("ivst"), 0)

                    End If

                    ' Only SueldoIntegrado above three times the base is charged, floored at 0.
                    ' Example: 500 with a base of 100 leaves 200; at 0.4 percent over 15 days that
                    ' is 12.
                    ENFE_E_II = (vSUELDO_INTEGRADO_FIJO_DIARIO - (UMA_ACTUAL * 3)) * (CUOTA_PATRONAL / 100) * vTotalDiasTrabajandoProporcionMens

                    If ENFE_E_II < 0 Then
                        ENFE_E_II = 0
                    End If

                    ' These two components charge the whole SueldoIntegrado at the pdt and crpt
                    ' rates over the days net of incapacity.
                    ENFE_E_III = vSUELDO_INTEGRADO_FIJO_DIARIO * (INVAL_VIDA_SUELDO / 100) * TotalDiasImssMens

                    GUARD = vSUELDO_INTEGRADO_FIJO_DIARIO * (INVAL_VIDA_CUOTA / 100) * vDiasCalculo

                    ' The charged wage is capped at ivst times the base. Example: SueldoIntegrado
                    ' 3000, ivst 25 and base 100 cap it at 2500.
                    If vTRABAJADOR.SueldoIntegrado >= (ivst * UMA_ACTUAL) Then
                        MATERN_E_III = (UMA_ACTUAL * ivst * (SSOCIAL_SUELDO / 100)) * vDiasCotizados
                    Else
                        MATERN_E_III = (vTRABAJADOR.SueldoIntegrado * (SSOCIAL_SUELDO / 100)) * vDiasCotizados
                    End If

                    ' The cvt component caps the wage at cvst times the base and uses the
                    ' DAUS-reduced days.
                    If vTRABAJADOR.SueldoIntegrado >= (cvst * UMA_ACTUAL) Then
                        INVAL_VIDA = (UMA_ACTUAL * cvst * (SSOCIAL_CUOTA / 100)) * vDiasAusEmes
                    Else
                        INVAL_VIDA = (vTRABAJADOR.SueldoIntegrado * (SSOCIAL_CUOTA / 100)) * vDiasAusEmes
                    End If

                    If ENFE_E_II < 0 Then
                        ENFE_E_II = 0
                    End If

                    ' The split compares SueldoDiario with SalarioMinimoDf, while the components
                    ' themselves use SueldoIntegrado.
                    If vTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mCONCEPTOS0("52").Total = 0
                        mCONCEPTOS0("PCOSM").Total = ENFE_E_II + ENFE_E_III + GUARD + MATERN_E_III + INVAL_VIDA
                    Else
                        mCONCEPTOS0("52").Total = ENFE_E_II + ENFE_E_III + GUARD + MATERN_E_III + INVAL_VIDA
                        mCONCEPTOS0("52A").Total = 0
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_52_Imss_fin : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 53 takes Cap1; otherwise it takes exactly 45's total, so it runs after
    ''' p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                If .Item("53").Capturado = True Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A capture takes the first nonzero Cap. Otherwise, when saldo 54 exists, it returns saldos 54
    ''' and 54A plus twice 42's total, less what 54B accumulated this year. Example: 5000 + 5000 + 2
    ''' * 200 − 1000 = 9400.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object

        Try
            Dim mEXENTOS As Double = 0
            ' mA is 54B's annual accumulation, subtracted from the uncaptured amount.
            Dim mA As Double = mANUALES("54B").AcumuladoAnual
            With mCONCEPTOS("54B")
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
                    ' Without saldo 54, 54B keeps its earlier total.
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo + mSALDOS("54A").Saldo + (mCONCEPTOS("42").Total * 2) - mA
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes 56 by credit type. A capture takes its first nonzero Cap. Tipo_mov_infonavit 1
    ''' gives 0. TipoCredito 1 to 4 compute from a day count and ValorCredito; any other type leaves
    ''' 56 unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit_fin( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim mINFONAVIT As CLS_CONCEPTO
            Dim mPERIODO0 As CLS_PERIODO
            Dim mTRABAJADOR0 As CLS_TRABAJADORc
            Dim vUMA_ACTUAL As Double
            Dim vDiasAFonacot As Double
            Dim vSueldoDiarioPorcentaje As Double
            Dim vPromedioVSM As Double
            Dim dres() As DataRow
            Dim ValorVSM_ As Double = 0
            Dim mTotalDias As Double
            Dim mDiasDeNovedades As Double
            Dim mAplicaPatron As Double
            Dim mDiasDescontados As Double
            Dim DiasBaimss As Double

            Dim DiasBafv As Double

            mPERIODO0 = mPERIODO
            mTRABAJADOR0 = mTRABAJADOR
            Dim mDiasDelMes As Integer = Date.DaysInMonth(mPERIODO0.FechaInicial.Year, mPERIODO0.FechaInicial.Month)

            With mCONCEPTOS
                mINFONAVIT = .Item("56")

                If mINFONAVIT.Capturado = True Then
                    If mINFONAVIT.Cap1 <> 0 Then
                        mINFONAVIT.Total = mINFONAVIT.Cap1
                    ElseIf mINFONAVIT.Cap2 <> 0 Then
                        mINFONAVIT.Total = mINFONAVIT.Cap2
                    ElseIf mINFONAVIT.Cap3 <> 0 Then
                        mINFONAVIT.Total = mINFONAVIT.Cap3
                    Else
                        mINFONAVIT.Total = 0
                    End If
                Else
                    ' Tipo_mov_infonavit 1 forces 56 to 0 whatever the credit type.
                    If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                        mINFONAVIT.Total = 0

                    Else
                        ' TipoCredito values outside 1 to 4 skip the calculation and leave 56 as
                        ' it was.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 _
                            Or mTRABAJADOR.TipoCredito = 4 Then

                            ' With InfonavitProporcional, days are DiasCalculoInfonavit plus DFXV,
                            ' less each F, O, P, R, S row in gdtFALTAS and each I, M, T row in
                            ' gdtINCAPACIDADES from FechaIniciaCredito to the period end, floored
                            ' at 0.
                            If mTRABAJADOR.InfonavitProporcional = True Then
                                DiasBaimss = mTRABAJADOR.DiasCalculoInfonavit + mCONCEPTOS("DFXV").Total
                                Dim vQUERY As String
                                vQUERY = "(cve146='" & mTRABAJADOR0.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR0.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO0.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                dres = gdtFALTAS.Select(vQUERY)
                                Dim faltas0 As Integer
                                faltas0 = dres.Length
                                vQUERY = "(CLAVE_TRABAJADOR='" & mTRABAJADOR0.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR0.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO0.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                dres = gdtINCAPACIDADES.Select(vQUERY)
                                faltas0 = faltas0 + dres.Length

                                DiasBaimss = DiasBaimss - faltas0
                                If DiasBaimss <= 0 Then
                                    DiasBaimss = 0
                                End If
                            Else
                                ' Otherwise days are the period's DVIG, DIASC, DPEND, SEPD and
                                ' DFXV less DAUS.
                                DiasBaimss = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DFXV").Total
                                DiasBaimss = DiasBaimss - mCONCEPTOS("DAUS").Total
                            End If

                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                'Credito 1
                                Dim valor_pagar As Double = 0
                                ' Types 1 and 4 granted on or before the code's fixed cut-off date
                                ' look up a percentage by the ratio of SueldoIntegrado to the
                                ' base. The matching row's 20%, 25% or 30% column follows
                                ' ValorCredito; any other ValorCredito is itself the percentage.
                                ' No matching row leaves it 0. Later credits use ValorCredito
                                ' directly.
                                If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                    vUMA_ACTUAL = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    vPromedioVSM = mTRABAJADOR.SueldoIntegrado / vUMA_ACTUAL

                                    ' The lower bound is exclusive and the upper inclusive, so a
                                    ' ratio equal to a row's upper bound belongs to that row.
                                    dres = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & vPromedioVSM & " AND Rango_superior >= " & vPromedioVSM)

                                    If dres.Length > 0 Then
                                        If mTRABAJADOR.ValorCredito = 20 Then
                                            valor_pagar = dres(0)("20%")
                                        ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                            valor_pagar = dres(0)("25%")
                                        ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                            valor_pagar = dres(0)("30%")
                                        Else
                                            valor_pagar = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    valor_pagar = mTRABAJADOR.ValorCredito
                                End If

                                ' The percentage applies to SueldoIntegrado per day. Example: 20
                                ' percent, 500 a day and 15 days give 1500.
                                mINFONAVIT.Total = valor_pagar * (mTRABAJADOR.SueldoIntegrado * DiasBaimss) / 100
                                vSueldoDiarioPorcentaje = mTRABAJADOR.SueldoIntegrado
                                vDiasAFonacot = valor_pagar / 100

                            ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                'Credito 2
                                If mDiasDelMes > 0 Then
                                    ' Type 2 spreads ValorCredito over the days in the month of
                                    ' the period's start. Example: 3000 in a 30-day month over 15
                                    ' days gives 1500.
                                    mINFONAVIT.Total = (mTRABAJADOR.ValorCredito / mDiasDelMes) * DiasBaimss
                                    vDiasAFonacot = mTRABAJADOR.ValorCredito / 30
                                Else
                                    mINFONAVIT.Total = 0
                                End If

                            ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                'Credito 3
                                vUMA_ACTUAL = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' Type 3 spreads the base times ValorCredito times 2 over
                                ' Dias_Bim. Example: base 100, ValorCredito 15 and Dias_Bim 60
                                ' give 50 a day; 15 days give 750.
                                mINFONAVIT.Total = (vUMA_ACTUAL * mTRABAJADOR.ValorCredito * 2 / mPERIODO0.Dias_Bim) * DiasBaimss

                                vDiasAFonacot = (vUMA_ACTUAL * mTRABAJADOR.ValorCredito) / 30
                            End If

                        End If
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavit_fin : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges 59. A capture takes Cap1. Otherwise, when DescuentoComedor is on and the worker's
    ''' uso_comedor does not start with N, it charges Alimentos per day over the period days less
    ''' incapacity days.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_Fin( _
          ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                Dim mTOPE As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mDiasMes As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)

                Dim vDiasACalcular As Integer
                Dim vALIMENTOS As String
                Dim vROWs() As DataRow


                ' Reset first, so every case that charges nothing ends at 0 rather than keeping an
                ' earlier value.
                .Item("59").Total = 0
                If .Item("59").Capturado = True Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    ' CInt rounds the summed days to the nearest whole, halves to the even
                    ' neighbour. The result is capped at 15 for Q categories or 6 otherwise, then
                    ' DINCAP, DFXV, DIASM and DIAST come off. Example: 13.5 becomes 14, stays 14
                    ' under the cap, and less 1 gives 13.
                    vDiasACalcular = CInt(.Item("DVIG").Total + mCONCEPTOS("20").Cap1 + .Item("DPEND").Total + .Item("DIASC").Total + .Item("DIASZ").Total)
                    vDiasACalcular = IIf(vDiasACalcular > mDiasMes, mDiasMes, vDiasACalcular)
                    vDiasACalcular = vDiasACalcular - (.Item("DINCAP").Total + .Item("DFXV").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                    .Item("59").Cap2 = vDiasACalcular

                    vALIMENTOS = ""
                    ' Only the first gdtDATOsEXTRAS row for the worker is read.
                    vROWs = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & vTRABAJADOR.Clave.Trim & "'")
                    If vROWs.Length > 0 Then
                        vALIMENTOS = IIf(Not IsDBNull(vROWs(0)("uso_comedor")), vROWs(0)("uso_comedor"), "")
                    End If

                    'agregado para el cobro del comedor
                    If gPARAMS02.DescuentoComedor = True And Mid(vALIMENTOS.Trim.ToUpper, 1, 1) <> "N" Then
                        ' A missing row or a null uso_comedor gives an empty string, which does
                        ' not start with N, so the charge applies. Example: Alimentos 40 over 13
                        ' days gives 520.
                        .Item("59").Total = gPARAMS02.Alimentos * vDiasACalcular
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_Fin : " & ex.Message)
        End Try

    End Function


    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim mEMPALMES As Integer
            Dim mDiasIncapacidad As Integer = 0

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        ' A captured Cap1 sets the days even when PagoVigencia is not NO.
                        If mCONCEPTOS("DINCAP").Capturado = True Then
                            mCONCEPTOS("DINCAP").Total = mCONCEPTOS("DINCAP").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            '----Dias gravados

                            '--MARCO PERIODO 
                            Dim MFI As Date
                            Dim MFF As Date
                            ' TipoCorteIncapacidades A uses the period's cut-off dates; anything
                            ' else uses its start and end dates.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                MFI = mPERIODO.FechaCorteInicial
                                MFF = mPERIODO.FechaCorteFinal
                            Else
                                MFI = mPERIODO.FechaInicial
                                MFF = mPERIODO.FechaFinal
                            End If

                            ' A FechaUltimoMov inside the window moves the window start to it, so
                            ' earlier days are not counted.
                            If mTRABAJADOR.FechaUltimoMov >= MFI And mTRABAJADOR.FechaUltimoMov <= MFF Then
                                MFI = mTRABAJADOR.FechaUltimoMov
                            End If
                            Dim vROWs() As DataRow
                            Dim vQUERY As String
                            vQUERY = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(MFI, "dd/MM/yyyy") & "' and fha194<='" & Format(MFF, "dd/MM/yyyy") & "') and (tipo ='I')"

                            vROWs = gdtFALTAS.Select(vQUERY)
                            mEMPALMES = vROWs.Length
                            ' In categories starting with S, six or more rows count as 7. Example:
                            ' 6 rows give 7, 5 rows give 5.
                            If Mid(mPERIODO.Categoria.Trim, 1, 1) = "S" And mEMPALMES >= 6 Then
                                mEMPALMES = 7
                            End If
                            mCONCEPTOS("DINCAP").Cap1 = mEMPALMES
                            mCONCEPTOS("DINCAP").Total = mEMPALMES
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DVIG. A capture or nonzero Cap1 takes Cap1. Otherwise it is DiasTrabajados less DVAC.
    ''' Under PagoConfianza, for workers not of type SA at month end, a period of 15 or more days
    ''' with DiasTrabajados above 15 gives 15 less DVAC. The result is floored at 0. Example: 16
    ''' days worked and 2 DVAC days give 13.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN( _
           ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim vTRABAJADOR As CLS_TRABAJADORc
        Try
            vTRABAJADOR = mTRABAJADOR
            Dim nsm As Integer
            Dim nsm0 As Integer
            Dim nom2 As Integer
            With mPERIODO
                With mCONCEPTOS
                    ' Either the capture flag or a nonzero Cap1 makes Cap1 the answer.
                    If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado = True Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    Else
                        ' Only under PagoConfianza, for workers not of type SA, at month end, can
                        ' DVIG be held to 15 less DVAC.
                        If gPARAMS02.PagoConfianza Then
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
                    End If
                    ' Floored at 0 for when DVAC exceeds the days worked or a capture is negative.
                    If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & vTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE between the period's cut-off dates into
    ''' DAUS, and takes them off DVIG, floored at 0.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mMES_INI As Integer
                        Dim mANIO_INI As Integer
                        Dim mAUSENTISMOs As DataTable
                        Dim mSELECT As String

                        mMES_INI = mPERIODO.FechaCorteFinal.Month.ToString - 1
                        mANIO_INI = mPERIODO.FechaCorteFinal.Year.ToString

                        If mMES_INI <= 0 Then
                            mMES_INI = 12
                            mANIO_INI = mANIO_INI - 1
                        End If


                        Dim mFECHA_INI As Date = "23/" & mMES_INI & "/" & mANIO_INI
                        Dim mFECHA_FIN As Date = "22/" & mPERIODO.FechaCorteFinal.Month.ToString & "/" & mPERIODO.FechaCorteFinal.Year.ToString


                        ' Without an absence table the count stays 0 and DVIG is unchanged.
                        mAUSENTISMOs = mTRABAJADOR.GetAusentismos
                        Dim vDiasAusentismos = 0
                        If Not mAUSENTISMOs Is Nothing Then
                            ' Dates sit between # marks in MM/dd/yyyy form; each matching row
                            ' counts as one day.
                            mSELECT = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                            vDiasAusentismos = mAUSENTISMOs.Select(mSELECT).Length
                        End If

                        mCONCEPTOS("DAUS").Total = 0

                        '---------------------------
                        mCONCEPTOS("DAUS").Total = vDiasAusentismos
                        ' DVIG is reduced in place, so it must already hold its value when this
                        ' runs, and a second call subtracts again.
                        mCONCEPTOS("DVIG").Total -= mCONCEPTOS("DAUS").Total
                        If mCONCEPTOS("DVIG").Total < 0 Then mCONCEPTOS("DVIG").Total = 0
                        '---------------------------

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Rounds the net PERC − DEDU to a whole amount and moves the difference into REDO and DEDU, so
    ''' PERC − DEDU still equals TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN( _
                              ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                Dim mTOTA As Double
                Dim mREDO As Double

                ' The net before rounding.
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                ' Math.Round with no mode rounds halves to the even whole: 1234.50 gives 1234 and
                ' 1235.50 gives 1236.
                mTOTA = Math.Round(.Item("TOTA").Total, 0)

                mREDO = .Item("TOTA").Total - mTOTA
                mREDO = Math.Round(mREDO, 2)

                .Item("REDO").Total = mREDO

                .Item("TOTA").Total = mTOTA

                ' Adding REDO to DEDU keeps PERC − DEDU equal to the rounded TOTA. Example: a net
                ' of 1234.56 gives TOTA 1235 and REDO −0.44, and DEDU drops by 0.44.
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Delegates to EXENTOS_INDEMNIZACION_G_; the driver calls it right after the methods for 32,
    ''' 32A, 32B and 33.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Call EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Runs one whole finiquito calculation on the shared concept collection in a fixed order: day
    ''' counts, perceptions, perception totals, deductions, provisions, then final totals. Order
    ''' matters because later steps read days, totals and exempt or taxable splits that earlier ones
    ''' wrote. The methods of this class catch their own exceptions, so a failure inside one of them
    ''' lets the chain go on.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, _
                                         ByVal LiqPrestamos As Boolean)
        Try

            ' The day counts come first; the perception steps below read them.
            c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DIASJ_DiasFaltaJustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The finiquito version of the DINCAP count runs here, and c_DINCAP_DiasIncapacidad
            ' runs again further down, after DNOM.
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' This second DINCAP step runs after DVIG and DNOM are set.
            c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The sueldo step gets the mode flag F, the same flag passed to the two aggregation
            ' steps further down.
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

            p_02J_DESCANSO_X_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            P_02K_PERMISOS_AL_50(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_02L_FaltaJust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_02M_DiasPagadosMas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_04A_DESPENSA_CONTRATO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' p_05_DiasPendientesFIN sets DPEND, which p_40, p_41, p_45, d_56 and d_59 later add
            ' into their day counts.
            p_05_DiasPendientesFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            P_05A_DESC_FESTIVO_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            P_05B_DEVOLUCION_DIAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_09_HorasNoTrabajadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Concepts 10, 11, 17 and 18 are split here, and their taxable shares are added into
            ' PGR1 before the totals are built.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            P_12A_BONOS_EJECT_2006(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            P_15A_TRANSPORTE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            P_16C_CAMAS_EXTRAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            P_16D_TURNO_SENCILLO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            P_17A_DESC_FECT_X_VAC_SDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' 20A runs before 21: p_21_PRIMA_VACACIONAL_FIN_ reads the 20 and 20A totals and the
            ' days left in 20A.Cap1.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO, mANUALES)

            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Runs after 20A, whose captured path already split 21, so an uncaptured 21 is worked
            ' out again here from 20A.
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_23A_SEGURO_DE_VIDA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_25_VACACIONES_NO_DISPONIBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_29A_DIF_DE_SALARIO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Needs mANUALES, because the 30 cap subtracts EX30's annual accumulation.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_31A_GRATIFICACION_ESPECIAL(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' 32 for F05 uses its own Cap3 as the daily rate, so that value must be set before
            ' this step.
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            ' Runs after 32, 32A, 32B and 33 have their totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The two premium steps read DVIG, 20.Cap1, DPEND, DIASC, DIASZ, SEPD and the absence
            ' days set above.
            p_40_PremioPuntualidad_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_40A_DESPENSA_C_MONTO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41_PremioAsistencia_Fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' 44 runs before 44A because 44 assigns EX44 and 44A adds to it.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' 45 runs before d_53_VALES_DESPENSA_FIN, which copies 45's total.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_47_REMBOLSO_GAS_MEDI(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_48_INDEM_X_RIESGO_ENFE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_818_UNIFORME_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            'PERCEPCIONES----------------------------
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Perception totals are built after every perception and before the deductions.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'DEDUCCIONES----------------------------
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' 51 uses the finiquito's AplicaPagoSubs flag and runs before the other deductions.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' d_52_Imss_fin reads DNOM, DPEND, DIASC, SEPD, DFXV, DPXP, DIASZ, DINCAP, DIASM,
            ' DIAST and DAUS, all set by the day-count steps.
            d_52_Imss_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53A_CUOTA_SIND_EXTRAORD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53B_C_SINDICAL_ORDINARIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53C_CUOTASINDPRODEFUNCION(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' d_56_CreditoInfonavit_fin reads DVIG, DIASC, DPEND, SEPD, DFXV and DAUS when it
            ' builds its day count.
            d_56_CreditoInfonavit_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_59_COMEDOREMPLEADOS_Fin(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_67B_DEUDORES_DIVERSOS2(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_73_CuotaEMME_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' Provisions run after every perception and deduction.
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'TOTALES

            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' DEDU is built after every deduction and provision, and before the final payment
            ' steps.
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            ' Throw with no argument rethrows the caught exception with its original stack, so the
            ' caller learns the calculation failed.
            Throw
        End Try

    End Sub

#End Region

End Class
