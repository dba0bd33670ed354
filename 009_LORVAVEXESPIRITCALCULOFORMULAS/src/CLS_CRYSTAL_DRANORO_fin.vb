' Computes one worker's termination settlement amounts. The p_ methods price perception concepts,
' the d_ methods deduction concepts and the c_ methods day counters and totals, all by writing
' Total, the Cap fields, Exento and Gravado on entries of the shared mCONCEPTOS collection, keyed
' by concept code. A captured entry (Capturado set, or a non-zero Cap value) usually wins over a
' computed one; computed values draw on the worker, the settlement record mFINIQUITO, the year's
' accumulations in mANUALES, balances in mSALDOS and the global parameters in gPARAMS02. Exempt
' parts go to EX-prefixed concepts and many methods add taxed parts into PGR1, so later steps
' depend on earlier ones, an order that ProcesarCalculoFiniquito fixes. Each method traps its own
' exceptions, shows the message in a MessageBox and lets the sequence carry on with whatever it
' had already written.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.DATOS
Imports System.Windows.Forms
Public Class CLS_CRYSTAL_DRANORO_fin
    Inherits CLS_CRYSTAL_DRANORO
    Dim OPERACION As String
#Region " FINIQUITOS "
    ''' <summary>
    ''' Prices overtime concepts 10 and 11 and concepts 17 and 18 from captured values only. For 10,
    ''' 17 and 18 it splits the amount into an exempt part, recorded both in Exento and in the
    ''' matching EX concept, and a taxed part added to PGR1. Concepts 17 and 18 share one exempt
    ''' ceiling with 10, so they must be worked in this order.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' "10-HORAS EXTRAS   
        Try
            With mCONCEPTOS
                Dim LimiteEx As Double
                Dim DiasHr As Integer
                ' ************* CONCEPTO 
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' DiasHr doubles the exempt ceiling when concept 10's Cap1 is 9 or more: Cap1 6
                ' gives 1, Cap1 12 gives 2. The same multiplier is reused for 17 and 18.
                DiasHr = IIf(.Item("10").Cap1 < 9, 1, 2)
                If .Item("10").Capturado Then
                    ' With only Cap1 set, Cap1 is a count of hours paid at double the hourly rate,
                    ' which is the daily wage over 8: a daily wage of 400 and Cap1 6 give 50 × 2 ×
                    ' 6 = 600. When both Cap1 and Cap2 are set, or neither is, no rule fires and
                    ' Total stays 0.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    End If
                    ' With only Cap2 set, Cap2 is taken as the finished amount.
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' The ceiling is five daily bases, UMA or minimum wage according to the
                    ' concept's Exento_UMA flag, times DiasHr: a base of 100 and DiasHr 1 give
                    ' 500.
                    LimiteEx = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * DiasHr
                    ' A worker earning no more than the minimum wage parameter gets the whole
                    ' amount exempt, and nothing is added to PGR1. This test uses the minimum wage
                    ' even when the ceiling above was built from UMA.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half the amount is exempt up to the ceiling, and the rest,
                        ' equal to Gravado, is added to PGR1. With a ceiling of 500, a Total of
                        ' 600 gives 300 exempt and 300 taxed. A Total of 1200 gives a half of 600,
                        ' which is over the ceiling, so 500 is exempt and 700 taxed.
                        If .Item("10").Total / 2 <= LimiteEx Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += (.Item("10").Total / 2)
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = LimiteEx
                            .Item("PGR1").Total += (.Item("10").Total - LimiteEx)
                            .Item("10").Exento = LimiteEx
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If
                ' Concept 11 pays Cap1 hours at triple the hourly rate and is taxed in full: a
                ' daily wage of 400 and Cap1 2 give 50 × 3 × 2 = 300, all added to PGR1. It has no
                ' Cap2 path.
                If .Item("11").Capturado Then
                    .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If
                ' Concept 17 multiplies Cap1 by the full daily wage, not the hourly rate, times 2:
                ' Cap1 1 at 400 gives 800. Its Total is not reset at the start, so an uncaptured
                ' 17 keeps any earlier value.
                If .Item("17").Capturado Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = (mTRABAJADOR.SueldoDiario) * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    ' The base comes from 17's own Exento_UMA flag, while DiasHr still comes from
                    ' concept 10's Cap1.
                    LimiteEx = IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * DiasHr
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Concept 17 only gets what is left of the ceiling after EX10. With a
                        ' ceiling of 500, EX10 at 300 and a Total of 800, 400 + 300 = 700 exceeds
                        ' 500, so EX17 is 200 and 600 is taxed.
                        If ((.Item("17").Total / 2) + .Item("EX10").Total) <= LimiteEx Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += (.Item("17").Total / 2)
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' EX17 is set before the PGR1 line, which reads it to work out the
                            ' taxed part; swapping the two lines would add the wrong amount.
                            .Item("EX17").Total = LimiteEx - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = LimiteEx - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If
                ' Concept 18 follows 17's rules but shares the ceiling with both EX10 and EX17.
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = (mTRABAJADOR.SueldoDiario) * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    LimiteEx = IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * DiasHr
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' A ceiling of 500 with EX10 at 300 and EX17 at 200 leaves nothing, so
                        ' EX18 becomes 0 and all of 18 is taxed.
                        If ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total) <= LimiteEx Then
                            .Item("EX18").Total = (.Item("18").Total / 2)
                            .Item("PGR1").Total += (.Item("18").Total / 2)
                            .Item("18").Exento = (.Item("18").Total / 2)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' As with 17, EX18 must be set before the PGR1 line that reads it.
                            .Item("EX18").Total = LimiteEx - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = LimiteEx - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            ' On an error the message names the routine and the method ends. Totals set so far
            ' stay in the collection, and the caller goes on to its next step.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices Sunday premium concept 19 when it has a Cap value or is captured. Cap2 wins over Cap1
    ''' and skips the exclusion checks that the Cap1 path applies. On either path the amount is the
    ''' day count times the daily wage times the PrimaDominical factor; it is exempt up to one daily
    ''' base per day counted, and the excess is added to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '"19 - PRIMA DOMINICAL
        Try
            With mCONCEPTOS
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                    Dim LimiteEx As Double
                    ' With Cap2 2, a daily wage of 400 and a PrimaDominical of 0.25, Total is 200.
                    ' With a daily base of 100 the ceiling is 200; Total is not greater, so all
                    ' 200 is exempt.
                    If .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                        LimiteEx = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > (LimiteEx * .Item("19").Cap2) Then
                            .Item("EX19").Total = LimiteEx * .Item("19").Cap2
                            .Item("PGR1").Total += (.Item("19").Total - (LimiteEx * .Item("19").Cap2))
                            .Item("19").Exento = LimiteEx * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' InStr is a substring test, so the worker is excluded when its trimmed
                        ' type occurs anywhere inside the parameter string, including inside a
                        ' longer code. An excluded worker leaves with Capturado cleared and Total
                        ' untouched. The department and position lists that follow work the same
                        ' way.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        ' Workers whose first or second rest day is exactly DOMINGO get no payment
                        ' on the Cap1 path.
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        .Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                        LimiteEx = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Same split as the Cap2 branch, per Cap1 day: Cap1 3 at a base of 100
                        ' sets a ceiling of 300.
                        If .Item("19").Total > (LimiteEx * .Item("19").Cap1) Then
                            .Item("EX19").Total = LimiteEx * .Item("19").Cap1
                            .Item("PGR1").Total += (.Item("19").Total - (LimiteEx * .Item("19").Cap1))
                            .Item("19").Exento = LimiteEx * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out vacation pay concept 20A in one of three ways: a captured value, a proportion
    ''' accrued since the last anniversary, or, for settlement code F09, a day count read from the
    ''' FactoresDiferentes table. Afterwards it copies the days into DVAC. When concept 21 has no
    ''' Cap3, no Cap1 and no capture, it also seeds 21's Cap1 with the days and marks 21 captured,
    ''' so p_21_PRIMA_VACACIONAL_FIN_ takes its captured route. Only the first two ways add the
    ''' amount to PGR1.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        With mCONCEPTOS
            Try
                ' A captured 20A takes Cap1 as days at the daily wage, else Cap2 as an amount, and
                ' is fully taxed. Concept 21 is not cleared in this branch, so a user's capture of
                ' 21 survives.
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    ' Clearing 21 lets the block at the end of the method seed it with the days
                    ' computed here.
                    mCONCEPTOS("21").Cap1 = 0
                    mCONCEPTOS("21").Capturado = False
                    Dim Vacaciones As Double
                    Dim AnualSdo As Double
                    Dim DiasVac As Integer
                    Dim FechaV As Date

                    Dim VacPermitidas As Double
                    Dim Prestadas As Double
                    Dim Saldo As Double

                    AnualSdo = 0
                    ' The window starts at the date fnUltimoAniversario returns for the hire date.
                    ' If the termination falls before that date, the start moves back a year so it
                    ' is not after the termination date.
                    FechaV = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If (mFINIQUITO.FechaBaja < FechaV) Then
                        FechaV = DateAdd(DateInterval.Year, -1, FechaV)
                    End If
                    ' Inclusive day count: a start of 1 March and a termination on 31 March give
                    ' 31 days.
                    DiasVac = DateDiff(DateInterval.Day, FechaV, mFINIQUITO.FechaBaja) + 1
                    ' Annual vacation days are spread over 365: 12 days a year over 73 days accrue
                    ' 12 / 365 × 73 = 2.4 days, paid as 2.4 × the daily wage.
                    VacPermitidas = mTRABAJADOR.PrestacionVacaciones / 365
                    ' AnualSdo is 0 here, so Saldo is only the accrual.
                    Prestadas = AnualSdo

                    Saldo = Prestadas
                    Saldo = Saldo + (VacPermitidas * DiasVac)

                    Vacaciones = Saldo * mTRABAJADOR.SueldoDiario
                    Dim ImpPrimVac As Double = .Item("20A").Total
                    Dim PrimaVac As Double = mTRABAJADOR.PrestacionPrimaVacacional / 100

                    ' Cap1 keeps the fractional days, which the end of this method copies into
                    ' DVAC and 21.
                    .Item("20A").Cap1 = Saldo
                    .Item("20A").Total = Vacaciones
                    .Item("PGR1").Total += (Vacaciones)
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    mCONCEPTOS("21").Cap1 = 0
                    mCONCEPTOS("21").Capturado = False

                    ' Whole years of service are the inclusive days integer-divided by 365, with a
                    ' minimum of 1: 800 days give 2, and 200 days give 0, which becomes 1.
                    Dim AplicaAniversario As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    AplicaAniversario = AplicaAniversario \ 365
                    AplicaAniversario = Decimal.Truncate(AplicaAniversario)
                    AplicaAniversario = IIf(AplicaAniversario <= 0, 1, AplicaAniversario)
                    Dim Dias As Double = 0
                    ' Factors are looked up by company, the literals SAE and SA, and the years.
                    ' Only the first row is read, and a null VACACIONES_DIF gives 0 days. A
                    ' Nothing table leaves 0 days, while a table with no rows raises an error on
                    ' Rows(0) that the Catch reports.
                    Dim dtDIFE As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", AplicaAniversario)
                    Dim Factor As DataRow
                    If Not dtDIFE Is Nothing Then
                        Factor = dtDIFE.Rows(0)
                        Dias = IIf(Not IsDBNull(Factor("VACACIONES_DIF")), Factor("VACACIONES_DIF"), 0)
                    End If
                    ' This branch does not add the amount to PGR1.
                    .Item("20A").Cap1 = Dias
                    .Item("20A").Total = (Dias * mTRABAJADOR.SueldoDiario)
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                End If
                ' p_45A_ComplementoVales_FIN_ reads DVAC later when it counts paid days.
                mCONCEPTOS("DVAC").Total = .Item("20A").Cap1
                ' Together the two nested checks require that 21 has no Cap3, no Cap1 and no
                ' capture; only then are the vacation days handed to it.
                If mCONCEPTOS("21").Cap3 = 0 And mCONCEPTOS("21").Capturado = False Then
                    If mCONCEPTOS("21").Cap1 = 0 And mCONCEPTOS("21").Capturado = False Then
                        mCONCEPTOS("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS("21").Capturado = True
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Pays out the remaining vacation balance as concept 20B. It is fully taxed and not added to
    ''' PGR1. The day count comes from a captured Cap1 or, when the settlement's PagaVac is SI, from
    ''' the worker's row in gdtVACACIONESSALDOS; otherwise it is 0.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim drV() As DataRow
                ' SaldoVac is an Integer, so a fractional captured or stored balance is converted
                ' to a whole number before pricing.
                Dim SaldoVac As Integer = 0
                Dim Prestacion As Integer = 0
                Dim Duracion As Integer = 0
                If .Item("20B").Capturado Then
                    SaldoVac = .Item("20B").Cap1
                ElseIf mFINIQUITO.PagaVac = "SI" Then
                    ' Single quotes in the key are doubled so the DataTable.Select expression
                    ' stays well formed. Only the first matching row is used.
                    drV = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                    If drV.Length > 0 Then
                        SaldoVac = drV(0)("SALDO")
                        Prestacion = drV(0)("PRESTACION")
                        Duracion = drV(0)("DURACION")
                        .Item("20B").Cap1 = SaldoVac
                        .Item("20B").Cap2 = Prestacion
                        .Item("20B").Cap3 = Duracion
                    End If
                End If
                ' These lines run in every case. On the captured path they overwrite Cap2 and Cap3
                ' with 0, and when no balance is found all three become 0, giving a Total of 0.
                .Item("20B").Cap1 = SaldoVac
                .Item("20B").Cap2 = Prestacion
                .Item("20B").Cap3 = Duracion

                .Item("20B").Total = SaldoVac * mTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0

                .Item("20B").Gravado = .Item("20B").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses between the captured and proportional routines for concept 21.
    ''' p_20A_VacacionesProporcion normally marks 21 captured with the vacation days in Cap1, so it
    ''' must run first for this choice to see those days.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' 21 - PRIMA VACACIONAL 
        Try
            With mCONCEPTOS
                If .Item("21").Capturado = True Or .Item("21").Cap3 <> 0 Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices year-end bonus concept 30 and splits it against a yearly exempt ceiling. A captured
    ''' Cap1 or Cap2 is taken as an amount. Otherwise the bonus is a proportion of the yearly bonus
    ''' days for days since 1 January or hire, less absences, or, for code F09, a day count from
    ''' FactoresDiferentes. The ceiling is 30 daily bases minus the exempt part already paid this
    ''' year according to mANUALES. Nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        '30 - AGUINALDOS
        Dim AguinaldoProp As Double
        Dim Dias As Integer
        Dim LimiteEx As Double
        Dim dtAusentismos As DataTable
        Dim Where As String
        Dim Faltas As Integer
        Dim Dias1 As Double
        Dim DiasAg As Double
        Try
            With mCONCEPTOS
                If .Item("30").Capturado = True Then
                    ' Unlike in 20A, Cap1 here is an amount, not a day count. A captured 30 with
                    ' no Cap values ends at 0.
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        ' "01/01" reads the same in day-first and month-first cultures. The year
                        ' comes from the termination date, so the count starts on 1 January of the
                        ' year of termination.
                        Dim FIng As Date = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString

                        ' A worker hired during the termination year is counted from the hire date
                        ' instead.
                        If mFINIQUITO.FechaIngreso >= FIng Then
                            FIng = mFINIQUITO.FechaIngreso
                        End If

                        dtAusentismos = mTRABAJADOR.GetAusentismos
                        If Not dtAusentismos Is Nothing Then

                            ' Counts absences of types F, P, X and S from the start date through
                            ' the termination date, inclusive. Dates are written MM/dd/yyyy
                            ' between # signs, the form DataTable expressions read. With no
                            ' absences table, Faltas stays 0.
                            Where = "(fecha_ausentismo>=#" & Format(FIng, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                  "(tipo_ausentismo IN ('F','P','X','S'))"
                            Faltas = dtAusentismos.Select(Where).Length
                        End If
                        ' From 1 January to 31 March in a non-leap year gives 90 days, and 3
                        ' absences leave 87. With 15 bonus days a year that is 15 / 365 × 87 ≈
                        ' 3.575 days, and at a daily wage of 400 the bonus is about 1430.
                        Dias1 = DateDiff(DateInterval.Day, FIng, mFINIQUITO.FechaBaja) + 1
                        Dim Dias2 As Integer = Dias1 - Faltas
                        DiasAg = mTRABAJADOR.PrestacionAguinaldo / 365

                        Dim Dias3 As Integer = Dias2
                        AguinaldoProp = DiasAg * Dias3 * mTRABAJADOR.SueldoDiario

                        ' Cap1 keeps the bonus days and Total the amount.
                        .Item("30").Cap1 = (DiasAg * Dias3)
                        .Item("30").Total = AguinaldoProp

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        ' Uses the same years-of-service rule and factor lookup as the F09 branch
                        ' of p_20A_VacacionesProporcion, but reads AGUINALDO_DIF. Dias is an
                        ' Integer, so a fractional factor is converted to a whole number.
                        Dim AplicaAniversario As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        AplicaAniversario = AplicaAniversario \ 365
                        AplicaAniversario = Decimal.Truncate(AplicaAniversario)
                        AplicaAniversario = IIf(AplicaAniversario <= 0, 1, AplicaAniversario)
                        Dias = 0
                        Dim dtDIFE As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", AplicaAniversario)
                        Dim Factor As DataRow
                        If Not dtDIFE Is Nothing Then
                            Factor = dtDIFE.Rows(0)
                            Dias = IIf(Not IsDBNull(Factor("AGUINALDO_DIF")), Factor("AGUINALDO_DIF"), 0)
                        End If
                        .Item("30").Cap1 = Dias
                        .Item("30").Total = Dias * mTRABAJADOR.SueldoDiario
                    End If
                End If

                ' The ceiling is 30 daily bases, UMA or minimum wage by Exento_UMA, minus the EX30
                ' already accumulated this year, and it does not go below 0. A base of 100 gives
                ' 3000; with 1000 already exempt, 2000 remain, and a Total of 2500 is then split
                ' into 2000 exempt and 500 taxed.
                LimiteEx = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                LimiteEx -= mANUALES("EX30").AcumuladoAnual
                LimiteEx = IIf(LimiteEx < 0, 0, LimiteEx)

                If .Item("30").Total > LimiteEx And LimiteEx > 0 Then
                    .Item("EX30").Total = LimiteEx
                    .Item("30").Exento = LimiteEx
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total <= LimiteEx And LimiteEx > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf LimiteEx = 0 Then
                    ' A used-up ceiling leaves the whole bonus taxed.
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills indemnity concept 32. For any code other than F05 a captured value wins: Cap1 days at
    ''' the daily wage, else Cap2 or Cap3 as an amount. Without a capture the settlement record
    ''' decides, and the first non-zero field wins: AntiguedadMonto, then IndemnizacionMeses as
    ''' 30-day months, then IndeminizacionDias, then AntiguedadDias; with none set, Total is left as
    ''' it was. Code F05 ignores any capture, uses the same order, and takes Cap3 as the daily rate.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        '(F01) (F02) (F03) (F04) (F06) (F07)
        '32 - INDEMNIZACION   
        Try
            With mCONCEPTOS.Item("32")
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
                ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' Cap1 is backed out as days: 12000 at a daily wage of 400 is 30 days.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months count as 30 days: 3 months at 400 give 90 days and 36000.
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
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' For F05 the rate is whatever Cap3 already holds, so Cap3 must be set
                        ' before this method runs. With Cap3 at 0, the day-based totals come to 0.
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
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 32A from a captured pair (Cap1 years and Cap2 amount) or from AntiguedadDias
    ''' converted to years. The amount is recomputed only for code F03 or when the worker's
    ''' Antiguedad is 15 or more, and then it overrides a captured Cap2 too. The result is fully
    ''' taxed here.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        ' 32A - INDEMNIZACION (20 DIAS POR AÑO)
        Try
            Dim SalarioMin As Double = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim dAños As Double
            If mCONCEPTOS("32A").Capturado Then
                dAños = mCONCEPTOS("32A").Cap1
                mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
            Else
                dAños = mFINIQUITO.AntiguedadDias
                dAños = dAños / 365
                ' Years round up once the fraction reaches 0.49; otherwise the fraction is kept.
                ' 1000 days are 2.74 years and become 3; 900 days are 2.47 years and stay 2.47.
                If dAños - Decimal.Truncate(dAños) >= 0.49 Then
                    dAños = Decimal.Truncate(dAños) + 1
                Else
                    dAños = mFINIQUITO.AntiguedadDias / 365
                End If

            End If
            If dAños > 0 Then

                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    ' Cap1 is years × Antiguedad × 365: 3 years with an Antiguedad of 3 give 3 ×
                    ' 1095 = 3285, and Total is 3285 times the daily wage.
                    mCONCEPTOS("32A").Cap1 = dAños * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If

                ' This check is independent of the F03 one; when both hold, the second gives the
                ' same figures.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS("32A").Cap1 = dAños * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If

            End If
            ' Exento is reset and Gravado set on every path, including when dAños is 0 and Total
            ' keeps its earlier value.
            mCONCEPTOS("32A").Exento = 0
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 32B only takes a captured Cap1 as its amount. With no capture, its Total is left as
    ''' it was.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills seniority premium concept 33 using the daily wage capped at twice the daily base,
    ''' which is UMA when AplicaUma is SI and the minimum wage otherwise. A capture prices Cap1 days
    ''' at that capped wage or takes Cap2 as an amount. Without a capture it is computed only for
    ''' code F03 or a worker Antiguedad of 15 or more, as PrimaAntiguedad days per year times
    ''' rounded years; in other cases Total is left unchanged.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        '33 - PRIMA DE ANTIGUEDAD   

        Try
            Dim lSalarioMINIMO As Double = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS("33").Capturado Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    ' The cap applies only when the wage is strictly above twice the base. With a
                    ' base of 100 and a wage of 400, each day is priced at 200, so Cap1 12 gives
                    ' 2400.
                    If mTRABAJADOR.SueldoDiario > lSalarioMINIMO * 2 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (lSalarioMINIMO * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else
                Dim dAños As Double
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    ' Years come from the settlement's Antiguedad, rounded up when the fraction is
                    ' 0.49 or more and truncated otherwise: 4.6 becomes 5 and 4.3 becomes 4. With
                    ' PrimaAntiguedad 12 and a capped wage of 200, Total is 200 × 12 × 5 = 12000,
                    ' and Cap1 keeps the 12.
                    dAños = mFINIQUITO.Antiguedad
                    If dAños - Decimal.Truncate(dAños) >= 0.49 Then
                        dAños = Decimal.Truncate(dAños) + 1
                    Else
                        dAños = Decimal.Truncate(dAños)
                    End If
                    If mTRABAJADOR.SueldoDiario > lSalarioMINIMO * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = ((lSalarioMINIMO * 2) * mFINIQUITO.PrimaAntiguedad) * dAños
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * dAños
                    End If
                End If

                ' The trigger reads the worker's Antiguedad, but the years still come from the
                ' settlement's. When both F03 and this test hold, the figures are recomputed
                ' identically.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    dAños = mFINIQUITO.Antiguedad
                    If dAños - Decimal.Truncate(dAños) >= 0.49 Then
                        dAños = Decimal.Truncate(dAños) + 1
                    Else
                        dAños = Decimal.Truncate(dAños)
                    End If
                    If mTRABAJADOR.SueldoDiario > lSalarioMINIMO * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = ((lSalarioMINIMO * 2) * mFINIQUITO.PrimaAntiguedad) * dAños
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * dAños
                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " FINIQUITOS FALTAS ASISTENCIAS PREMIOS PUNTUALIDAD  "


    ''' <summary>
    ''' Concept 40B takes a captured Cap1. Either way, its current Total, which an earlier step may
    ''' have set, is added to PGR1 and taxed in full.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '40B PREMIO PUNTUALIDAD  
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado = True Then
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
    ''' When captured, concept 41A prefers Cap2 over Cap1 and copies the amount into 53E. Its
    ''' current Total is then added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '41A PREMIO ASISTENCIA  
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado = True Then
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
    ''' Concept 41C pays Cap1 days at the daily wage (2 days at 400 give 800) and is fully taxed.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '41C - PREMIO ASISTENCIA CON CONCEPTO DIARIO
        Try
            With mCONCEPTOS
                If .Item("41C").Capturado = True Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    ' The amount is added to 40B, which p_40B has already added to PGR1 (40B runs
                    ' before 41C). The amount reaches PGR1 through 41C's own addition below.
                    .Item("40B").Total = .Item("40B").Total + .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " FINIQUITOS PERCEPCIONES "

    ''' <summary>
    ''' Fund payout concept 44 is fully exempt. A capture takes the first non-zero Cap; otherwise
    ''' the amount is the 54 balance plus this period's concept 42. EX44 is assigned here and then
    ''' added to by p_44A_LiquidacionFondoAhorroEmpresa, so this method must run first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '44 - LIQUIDACION FONDO DE AHORRO TRABAJADOR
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
                    mCONCEPTOS("EX44").Total = .Exento
                Else
                    ' Without a 54 balance, Total and Exento are not reset, so the 42 amount is
                    ' added to whatever they held. With a balance of 5000 and 42 at 300, Total and
                    ' Exento are both 5300.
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
    ''' Mirrors p_44_LiquidacionFondoAhorroTrabajador for the 54A balance, also adding the full
    ''' concept 42 amount, and adds its exempt amount onto EX44 instead of replacing it.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '44A - LIQUIDACION FONDO DE AHORRO EMPRESA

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
    ''' Prices grocery voucher concept 45 and mirrors it into 49, which carries the exempt and taxed
    ''' split. Days come from DNOM when it is set, else from DVIG, plus SEPD and DPEND. A captured
    ''' Cap1 is taken as the amount and is wholly exempt. Otherwise the amount is wage × days × a
    ''' rate chosen by worker type, exempt up to one daily base per day.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '45 - VALES DE DESPENSA
        Dim Dias As Integer
        Dim ValesProp As Double
        Dim Vales As Double
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        Dim tra As Double = mTRABAJADOR.GetTrabajadorVigenteMesAnterior(.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        Dim trabact As Double = mTRABAJADOR.GetTrabajadorVigenteMesActual(.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)

                        ' With DVIG 10 and DNOM 15, the DNOM value 15 wins, and adding SEPD 2 and
                        ' DPEND 1 gives 18. If both are 0, Dias stays 0.
                        If mCONCEPTOS("DVIG").Total <> 0 And mCONCEPTOS("DNOM").Total = 0 Then
                            Dias = mCONCEPTOS("DVIG").Total
                        ElseIf mCONCEPTOS("DVIG").Total = 0 And mCONCEPTOS("DNOM").Total <> 0 Then
                            Dias = mCONCEPTOS("DNOM").Total
                        ElseIf mCONCEPTOS("DVIG").Total <> 0 And mCONCEPTOS("DNOM").Total <> 0 Then
                            Dias = mCONCEPTOS("DNOM").Total
                        End If
                        Dias = Dias + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                        ' The ceiling is a daily base times 30, divided by 30, times the days, so
                        ' in effect base × days: a base of 100 and 18 days give 1800.
                        ValesProp = IIf(mCONCEPTOS("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                        ValesProp = ValesProp / 30 * Dias
                        Vales = 0
                        mCONCEPTOS("45").Total = Vales

                        If mCONCEPTOS("45").Capturado Then
                            Vales = mCONCEPTOS("45").Cap1
                            mCONCEPTOS("45").Total = Vales
                            mCONCEPTOS("49").Total = mCONCEPTOS("45").Total
                            mCONCEPTOS("EX49").Total = Vales
                            mCONCEPTOS("49").Exento = Vales
                            mCONCEPTOS("49").Gravado = mCONCEPTOS("49").Total - mCONCEPTOS("49").Exento
                        Else
                            Dim sp As Double
                            ' Worker types beginning with S use ValesDespensaSp, and all others
                            ' use ValesDespensaCp. A wage of 400, 18 days and a rate of 0.1 give
                            ' 720, below the 1800 ceiling, so all of it is exempt. An amount of
                            ' 2000 would be split into 1800 exempt and 200 taxed.
                            If Mid(.TipoTrabajador.Trim, 1, 1) = "S" Then
                                sp = gPARAMS02.ValesDespensaSp
                            Else
                                sp = gPARAMS02.ValesDespensaCp
                            End If

                            Vales = .SueldoDiario * Dias * sp
                            mCONCEPTOS("45").Total = Vales
                            ' Modificación ejecutada el 15-03-2007
                            'Se agrego la lógica para calculo la exencion del concepto conforme a la vigencia actual y no anterior
                            ValesProp = IIf(mCONCEPTOS("45").Total <= ValesProp, mCONCEPTOS("45").Total, ValesProp)
                            ' Concept 45 keeps the gross amount, which d_53_VALES_DESPENSA_FIN
                            ' later deducts, while 49 and EX49 hold the tax split.
                            mCONCEPTOS("49").Total = mCONCEPTOS("45").Total
                            mCONCEPTOS("EX49").Total = ValesProp
                            mCONCEPTOS("49").Exento = ValesProp
                            mCONCEPTOS("49").Gravado = mCONCEPTOS("49").Total - mCONCEPTOS("49").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices complement concept 45A, which is fully taxed and added to PGR1. A captured Cap2 is
    ''' taken as is. A captured Cap1 is a monthly amount prorated over the paid days, only for
    ''' company 005 with branch 005 or 012 in a month-end period, and capped at a rounded 30-day
    ''' base. For other workers a Cap1-only capture leaves Total at 0.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' 45A - COMPLEMENTO VALES DE DESPENSA
        Try
            With mCONCEPTOS
                Dim DiasMes, Dias, DiasT As Double
                .Item("45A").Total = 0
                mTRABAJADOR.LoadKardexBasico()
                ' The number of days in the calendar month of the period's start date; it is the
                ' divisor for categories other than C.
                DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Paid days are DVIG, DVAC, SEPD and DPEND, less absence days DAUS, plus DIASO.
                ' DVAC holds the vacation days that p_20A_VacacionesProporcion copied in.
                Dias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                Dias -= .Item("DAUS").Total ' DIAS DE AUSENTISMO
                Dias += .Item("DIASO").Total ' DIAS DE PERMISO SOLIDARIO
                DiasT = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual
                DiasT -= mANUALES("DAUS").AcumuladoMensual ' DIAS DE AUSENTISMO
                DiasT += mANUALES("DIASO").AcumuladoMensual  ' DIAS DE PERMISO SOLIDARIO

                ' The ceiling is 30 daily bases rounded to a whole number: a base of 103.74 gives
                ' 3112.2, which rounds to 3112.
                Dim LimiteMaxVales As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                LimiteMaxVales = System.Math.Round(LimiteMaxVales, 0)

                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else ' Modificación ejecutada el 15-03-2007
                        If mTRABAJADOR.ClaveCompania.Trim = "005" And mPERIODO.IsMesFin = True And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                ' Category C prorates over 30 days and the others over the real
                                ' month. Cap1 900 and 20 days give 600 for category C, and 900 /
                                ' 31 × 20 ≈ 580.65 for the others in a 31-day month.
                                .Item("45A").Total = (.Item("45A").Cap1 / 30) * Dias
                            Else
                                .Item("45A").Total = (.Item("45A").Cap1 / DiasMes) * Dias
                            End If
                        End If
                        If mTRABAJADOR.ClaveCompania.Trim = "005" And mPERIODO.IsMesFin = True And mTRABAJADOR.ClaveSucursal.Trim = "012" Then
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                .Item("45A").Total = (.Item("45A").Cap1 / 30) * Dias
                            Else
                                .Item("45A").Total = (.Item("45A").Cap1 / DiasMes) * Dias
                            End If
                        End If
                        ' The ceiling applies only on the Cap1 path; a Cap2 amount is used
                        ' uncapped.
                        If .Item("45A").Total > LimiteMaxVales Then ' Limite Maximo de Vales 
                            .Item("45A").Total = LimiteMaxVales
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings payout 49Y takes the first non-zero captured Cap, else the 64 balance when one
    ''' exists. With neither, Total keeps its earlier value. No exempt split is made.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' 49Y LIQUIDACION DE Caja AHORRO 
        Try
            With mCONCEPTOS.Item("49Y")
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
                ElseIf mSALDOS("64") IsNot Nothing Then
                    .Total = mSALDOS("64").Saldo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Interest payout 49Z is set only from a captured Cap, using the first non-zero of Cap1, Cap2
    ''' and Cap3.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' 49Z LIQUIDACION DE INTERESES DE Caja

        Try
            With mCONCEPTOS.Item("49Z")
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
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

#End Region

#Region " DEDUCCIONES FINIQUITOS "
    ''' <summary>
    ''' Tax for the settlement is delegated to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC, with the
    ''' settlement's AplicaPagoSubs flag passed in by the caller. The method is Overridable, so a
    ''' derived class can replace it. ProcesarCalculoFiniquito calls it after the perception, exempt
    ''' and PGR1 totals are built.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        '51 - ISPT PROYECTADO MENSUAL SUBSIDIO+
        Try
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 53 takes a captured Cap1, else mirrors voucher concept 45, treating a negative 45
    ''' as 0. It must follow p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '53 - VALES DE DESPENSA          
        Try
            With mCONCEPTOS
                If .Item("53").Capturado = True Then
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
    ''' Deduction 54B takes the first non-zero captured Cap. Otherwise it is the 54 and 54A balances
    ''' plus twice this period's concept 42, minus the 54B already deducted this year: balances of
    ''' 5000 and 5000, 42 at 300 and 1000 already deducted give 9600. Without a 54 balance, Total is
    ''' left unchanged.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '54B DEVOLUCION FONDO AHORRO TRABAJADOR   
        Try
            Dim AcumuladoAnual As Double = mANUALES("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")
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
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo + mSALDOS("54A").Saldo + (mCONCEPTOS("42").Total * 2) - AcumuladoAnual
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union dues 58 start at 0 on each run, and a capture sets them from Cap1. Otherwise dues
    ''' apply only when DVIG is non-zero, under the company and branch rules below.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '58 - CUOTA SINDICAL
        Try
            With mTRABAJADOR
                Dim CuotaSind As Double = IIf(mCONCEPTOS("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                mCONCEPTOS("58").Total = 0
                If mCONCEPTOS("58").Capturado Then
                    mCONCEPTOS("58").Total = mCONCEPTOS("58").Cap1
                Else
                    If mCONCEPTOS("DVIG").Total <> 0 Then
                        ' And binds tighter than Or, so the fixed CuotaSindicalMonto applies in
                        ' two cases. The first is a category S worker of any company outside the
                        ' listed codes when the amount is non-zero. The second is company 005
                        ' outside branch 005, whatever the category or amount.
                        If .CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And _
                        (.ClaveCompania.Trim <> "001" And .ClaveCompania.Trim <> "002" And _
                        .ClaveCompania.Trim <> "003" And .ClaveCompania.Trim <> "004" And _
                        .ClaveCompania.Trim <> "006" And .ClaveCompania.Trim <> "012" And .ClaveCompania.Trim <> "009") _
                        Or (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim <> "005") Then
                            ' Modificacion  20-Abril-2006 
                            ' Se Modifico la rutina para el calculo de la cuota sindical  para que considerara las 
                            '  compañias y las Sucursales
                            mCONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
                        ' For other category S workers, company 003 pays 3% of the daily wage per
                        ' payroll day (400 × 0.03 × 15 = 180). Company 009 with payroll days pays
                        ' twice CuotaSindicalMonto less this month's 58A. Any other company keeps
                        ' 0.
                        ElseIf .CategoriaFactor.Trim = "S" Then
                            If .ClaveCompania.Trim = "003" Then
                                mCONCEPTOS("58").Total = ((.SueldoDiario * 0.03) * mCONCEPTOS("DNOM").Total)
                            End If

                            If .ClaveCompania.Trim = "009" And mCONCEPTOS("DNOM").Total > 0 Then
                                mCONCEPTOS("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - mANUALES("58A").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies to companies 009 and 012, category S, with at least one payroll day. A capture sets
    ''' Total from Cap1. Otherwise Total tops the month's 58A up to 69, so 40 already deducted gives
    ''' 29. At 69 or more, or for other workers, Total is left as it was.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' 58A SEGURO DE VIDA CROC

        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso (.CategoriaFactor.Trim = "S" And mCONCEPTOS("DNOM").Total >= 1) Then
                            If mCONCEPTOS("58A").Capturado Then
                                mCONCEPTOS("58A").Total = mCONCEPTOS("58A").Cap1
                            Else
                                If mANUALES("58A").AcumuladoMensual < 69 Then
                                    mCONCEPTOS("58A").Total = 69 - mANUALES("58A").AcumuladoMensual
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
    ''' Same rules as d_58A_SEGURO_VIDA_CROC_FIN_ with a monthly target of 5 on concept 58B: 2
    ''' already deducted gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' 58B OTROS DESCUENTOS SINDICALES CROC
        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso (.CategoriaFactor.Trim = "S" And mCONCEPTOS("DNOM").Total >= 1) Then
                            If mCONCEPTOS("58B").Capturado Then
                                mCONCEPTOS("58B").Total = mCONCEPTOS("58B").Cap1
                            Else
                                If mANUALES("58B").AcumuladoMensual < 5 Then
                                    mCONCEPTOS("58B").Total = 5 - mANUALES("58B").AcumuladoMensual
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
    ''' Deduction 66 applies only when concept 56 has a total; otherwise it is set to 0. A capture
    ''' takes the first non-zero Cap. Without a capture, it tops the bimester's accumulated 66 up to
    ''' PolizaSeguroInfonavit, and is 0 once that is reached. ProcesarCalculoFiniquito only calls it
    ''' when DVIG is positive.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '66 - SEGURO DE VIVIENDA
        Try
            With mCONCEPTOS
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        If mANUALES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES("66").AcumuladoBimestral
                        Else
                            .Item("66").Total = 0
                        End If
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 99 is set only from a captured Cap1.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '99 - SobreGiro
        Try
            With mCONCEPTOS
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " CAPTURA FINIQUITOS "

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim dtAusentismos As DataTable
                Dim Where As String
                Dim Faltas As Integer = 0
                Dim Fecha1, Fecha2 As Date
                If mCONCEPTOS("DINCAP").Capturado Then
                    mCONCEPTOS("DINCAP").Total = mCONCEPTOS("DINCAP").Cap1
                Else
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        Fecha1 = .FechaCorteInicial
                        Fecha2 = .FechaCorteFinal
                    Else
                        Fecha1 = .FechaInicial
                        Fecha2 = .FechaFinal
                    End If

                    If mTRABAJADOR.FechaUltimoMov >= Fecha1 And mTRABAJADOR.FechaUltimoMov <= Fecha2 Then
                        Fecha1 = mTRABAJADOR.FechaUltimoMov
                    End If

                    dtAusentismos = mTRABAJADOR.GetAusentismos
                    If Not dtAusentismos Is Nothing Then
                        Where = "(fecha_ausentismo>=#" & Format(Fecha1, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(Fecha2, "MM/dd/yyyy") & "#) AND " & _
                                "(tipo_ausentismo IN ('I'))"
                        Faltas = dtAusentismos.Select(Where).Length
                    End If
                    mCONCEPTOS("DINCAP").Total = Faltas
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fills DIASF from a captured Cap1 or, when PagoVigencia is NO, by counting the worker's rows
    ''' in gdtFALTAS matched on cve146, with single quotes doubled for the filter. The window dates
    ''' built here do not enter that filter. Workers of payroll type 1 are held to at most 6 days.
    ''' When PagoVigencia is not NO and nothing is captured, DIASF is left unchanged.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mPERIODO
                Dim Filtro As String
                Dim Faltas As Integer = 0
                Dim Fecha1, Fecha2 As Date
                If mCONCEPTOS("DIASF").Capturado Then
                    mCONCEPTOS("DIASF").Total = mCONCEPTOS("DIASF").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fecha1 = .FechaCorteInicial
                        Fecha2 = .FechaCorteFinal
                    Else
                        Fecha1 = .FechaInicial
                        Fecha2 = .FechaFinal
                    End If

                    If mTRABAJADOR.FechaUltimoMov >= Fecha1 And mTRABAJADOR.FechaUltimoMov <= Fecha2 Then
                        Fecha1 = mTRABAJADOR.FechaUltimoMov
                    End If

                    Filtro = "(cve146='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "')"
                    Faltas = gdtFALTAS.Select(Filtro).Length



                    If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Faltas > 6 Then
                        Faltas = 6
                    End If
                    mCONCEPTOS("DIASF").Cap1 = Faltas
                    mCONCEPTOS("DIASF").Total = Faltas

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVIG from Cap1 when Cap1 is non-zero or captured; otherwise it is days worked less
    ''' DVAC. When PagoConfianza is on, a worker whose type is not SA, in a month-end period of at
    ''' least 15 days and with more than 15 days worked, is held to 15 less DVAC. The result is
    ''' never below 0: 20 days worked with 3 vacation days gives 12 under that cap and 17 without
    ''' it.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' DVIG DIAS EN VIGENCIA
        Dim mTrab As CLS_TRABAJADORc
        Try
            mTrab = mTRABAJADOR
            With mCONCEPTOS
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado = True Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    If gPARAMS02.PagoConfianza = True Then
                        If mTrab.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
                            If mPERIODO.Dias >= 15 And mTrab.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = mTrab.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = mTrab.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = mTrab.DiasTrabajados - .Item("DVAC").Total
                    End If
                End If
                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE between the period's cut dates into DAUS,
    ''' then subtracts them from DVIG without letting it go below 0. It relies on DVIG already being
    ''' set.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'DAUS DIAS DE AUSENTISMOS
        Try
            With mPERIODO
                Dim mes As Integer = .FechaCorteFinal.Month.ToString - 1
                Dim year As Integer = .FechaCorteFinal.Year.ToString
                If mes <= 0 Then
                    mes = 12
                    year = year - 1
                End If
                Dim FechaFinal As Date = New Date(year, mes, 23)
                FechaFinal = New Date(.FechaCorteFinal.Year, .FechaCorteFinal.Month, 22)
                Dim dtAusentismos As DataTable
                Dim Where As String
                Dim Faltas As Integer = 0
                dtAusentismos = mTRABAJADOR.GetAusentismos
                If Not dtAusentismos Is Nothing Then
                    Where = "(fecha_ausentismo>=#" & Format(.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                            "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                    Faltas = dtAusentismos.Select(Where).Length
                End If
                mCONCEPTOS("DAUS").Total = 0
                mCONCEPTOS("DAUS").Total = Faltas
                mCONCEPTOS("DVIG").Total -= mCONCEPTOS("DAUS").Total
                If mCONCEPTOS("DVIG").Total < 0 Then
                    mCONCEPTOS("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay TOTA is perceptions less deductions, rounded to a whole unit with Math.Round's
    ''' default round-half-to-even. The cents difference goes to REDO and is added into DEDU, so
    ''' PERC − DEDU still equals TOTA. With PERC 10000.60 and DEDU 2000, TOTA is 8000.60 and rounds
    ''' to 8001; REDO is −0.40 and DEDU becomes 1999.60. A midpoint such as 8000.50 rounds to 8000.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'TOTA NOMINA EN EFECTIVO            
        Dim Redondeado As Double
        Dim RedodeoFinal As Double
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                Redondeado = Math.Round(.Item("TOTA").Total, 0)
                RedodeoFinal = .Item("TOTA").Total - Redondeado
                RedodeoFinal = Math.Round(RedodeoFinal, 2)
                .Item("REDO").Total = RedodeoFinal

                .Item("TOTA").Total = Redondeado
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Delegates the exempt split of the indemnity concepts to
    ''' MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_. ProcesarCalculoFiniquito runs it after concepts 32,
    ''' 32A, 32B and 33 are priced.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Runs the whole settlement in a fixed order over the same collections: day counters, then
    ''' each perception, then the PERC, EXEN and PGR1 totals, then balances, tax and other
    ''' deductions, then provisions and the final totals. Later steps read what earlier ones wrote,
    ''' so reordering changes results. Each step handles its own errors, so this outer Catch only
    ''' sees errors that escape a step, and such an error skips all remaining steps.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            ' Variables de trabajo
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Day counters come before any amount because the perceptions and deductions below
            ' read them, for example DVIG, DNOM, SEPD and DPEND in p_45_ValesDespensa_FIN.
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


            ' Seventh-day days are computed only for weekly periods whose payroll type is not 6.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
            ' Se saco la lógica de Finiquitos de la rutina de proceso de nominas de los Secuenciales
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
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The vacation steps run in this order because p_20A_VacacionesProporcion seeds
            ' concept 21 and DVAC, which p_21_PRIMA_VACACIONAL_FIN_ and
            ' p_45A_ComplementoVales_FIN_ then read.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Runs after the indemnity and seniority concepts are priced, so the exemption routine
            ' receives their totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Voucher concept 45 is priced before its complement and before
            ' d_53_VALES_DESPENSA_FIN, which deducts it.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The perception, exempt and taxed totals are built once all perceptions are in and
            ' before the tax step.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The credit deduction and the housing insurance step run only when DVIG is positive.
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC and DEDU are summed again after all deductions and provisions, before the final
            ' payment steps.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
