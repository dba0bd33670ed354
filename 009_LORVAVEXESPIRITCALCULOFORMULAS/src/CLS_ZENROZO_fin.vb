' Computes the concepts of one worker's final settlement (finiquito) by filling the shared
' CLS_COLLECTION_CONCEPTOS. The collection is keyed by concept code, and each concept carries
' Cap1, Cap2 and Cap3 inputs, a Capturado flag, and the Total, Exento and Gravado results. Methods
' starting with p_ fill perceptions, d_ deductions and c_ day counters or totals; most let
' captured values win and otherwise derive the amount from the worker's salary, the settlement's
' keys and dates, and gPARAMS02 limits based on the UMA or the minimum wage. Concepts share state:
' PGR1 accumulates taxable amounts, EX-prefixed concepts hold exempt shares, and DVIG, DNOM, DVAC
' and DAUS day counts feed later voucher and union calculations. ProcesarCalculoFiniquito fixes
' the calling order. Each concept method shows its error in a message box and goes on, while the
' driver shows the error and rethrows it.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.Strings
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO
Imports LORVAVEX.ESPIRIT.MOD_TABLAS


'FINIQUITO FINIQUITO
Partial Public Class CLS_ZENROZO_fin
    Inherits CLS_ZENROZO
    Private OPERACION As String
#Region "CONCEPTOS_FINIQUITO"
    'PERCEPCIONES

    Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                             mPERIODO As CLS_PERIODO,
                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes double-time hours (10), triple-time hours (11) and concepts 17 and 18,
        ' splitting each into exempt and taxable parts under one shared cap. EX10, EX17 and EX18
        ' hold the exempt amounts, so each later concept only gets the room the earlier ones left
        ' under Tope. Taxable parts are added to the running PGR1 sum.
        Try
            With mCONCEPTOS
                ' Resets 10, 11 and EX10 so a repeat run starts from zero; 17, 18, EX17 and EX18
                ' are not reset here and keep earlier values when not captured.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' iCuantas multiplies the cap: concept 10's Cap1 below 9 gives 1, and 9 or more
                ' gives 2. It is read only from concept 10, so it also scales the caps of 17 and
                ' 18.
                Dim iCuantas As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                Dim Tope As Double = 0

                'DOBLES
                If .Item("10").Capturado Then
                    ' Cap1 holds hours and Cap2 a ready amount, and each branch requires the other
                    ' to be 0. Hours are paid at daily salary / 8 times 2, so 4 hours at 400 a day
                    ' give 400 / 8 × 2 × 4 = 400. With both or neither set, Total stays at the
                    ' zero written above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then .Item("10").Total = ((mTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1)
                    'TRIPLES
                    If (.Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0) Then .Item("10").Total = .Item("10").Cap2
                    ' The cap is five days of UMA or minimum wage, chosen by Exento_UMA, times
                    ' iCuantas; with a rate of 100 and iCuantas 1 that is 500.
                    Tope = (IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * iCuantas
                    ' A worker earning the minimum wage or less has the whole amount exempt, and
                    ' nothing is added to PGR1.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ElseIf (.Item("10").Total / 2) <= Tope Then
                        .Item("EX10").Total = (.Item("10").Total / 2)
                        .Item("PGR1").Total += ((.Item("10").Total / 2))
                        .Item("10").Exento = (.Item("10").Total / 2)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' When half exceeds the cap, only Tope is exempt. For example, 1,200 paid
                        ' with a 500 cap gives 500 exempt and 700 added to PGR1.
                        .Item("EX10").Total = Tope
                        .Item("PGR1").Total += (.Item("10").Total - Tope)
                        .Item("10").Exento = Tope
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If
                End If
                If .Item("11").Capturado Then
                    ' Triple-time hours use the hourly rate times 3 with no exemption, so the
                    ' whole amount goes to PGR1.
                    .Item("11").Total = ((mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1)
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If
                ' Concepts 17 and 18 follow the pattern of 10, but each must also fit into
                ' whatever room the earlier concepts left under the same cap.
                If .Item("17").Capturado Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Unlike concept 10, Cap1 is multiplied by the full daily salary rather
                        ' than the hourly rate, so 2 units at 400 a day give 1,600.
                        .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    'TRIPLES
                    If (.Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0) Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    ' Same cap formula as concept 10, still scaled by concept 10's iCuantas.
                    Tope = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * iCuantas
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    ElseIf ((.Item("17").Total / 2) + .Item("EX10").Total) <= Tope Then
                        .Item("EX17").Total = (.Item("17").Total / 2)
                        .Item("PGR1").Total += .Item("17").Total / 2
                        .Item("17").Exento = (.Item("17").Total / 2)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The exempt part is what EX10 left of Tope. With Tope 500, EX10 200 and a
                        ' 17 Total of 1,000, EX17 is 300 and 700 goes to PGR1.
                        .Item("EX17").Total = Tope - .Item("EX10").Total
                        .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                        .Item("17").Exento = Tope - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                End If
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    'TRIPLES
                    If (.Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0) Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    ' Same cap again, now reduced by both EX10 and EX17.
                    Tope = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * iCuantas
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Three-way share of one cap: half of 18 plus what 10 and 17 already
                        ' exempted must fit under Tope.
                        If ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total) <= Tope Then
                            .Item("EX18").Total = (.Item("18").Total / 2)
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = (.Item("18").Total / 2)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = Tope - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = Tope - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' Floors EX18 at zero, since Tope minus EX10 and EX17 turns negative once
                        ' those two already use the whole cap.
                        If .Item("EX18").Total <= 0 Then .Item("EX18").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            ' The error is reported and swallowed, so the driver continues with whatever totals
            ' were written before the failure.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes Sunday premium 19 as days × daily salary × gPARAMS02.PrimaDominical. The exempt
    ''' part is capped at one UMA or minimum-wage day per Sunday, and the excess goes to PGR1.
    ''' Captured days in Cap2 win over counted days in Cap1, and only the Cap1 path applies the
    ''' exclusion lists.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                             mPERIODO As CLS_PERIODO,
                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJ As CLS_TRABAJADORc
            Dim mCONC As CLS_COLLECTION_CONCEPTOS
            Dim Tope As Double
            mTRABAJ = mTRABAJADOR
            mCONC = mCONCEPTOS
            'PRIMA DOMINICAL
            If mCONC.Item("19").Cap1 = 0 And mCONC.Item("19").Cap2 = 0 And mCONC.Item("19").Capturado = False Then Exit Function
            If (mCONC.Item("19").Cap2 <> 0) Then 'SI se captura en precuantas
                ' Example: 2 Sundays at a salary of 400 with PrimaDominical 0.25 give 200. With a
                ' rate of 100 the cap is 200, so Total is not greater and all of it is exempt.
                mCONC.Item("19").Total = (mCONC.Item("19").Cap2 * mTRABAJ.SueldoDiario * gPARAMS02.PrimaDominical)
                Tope = IIf(mCONC.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The test is strictly greater, so a Total equal to the cap stays fully exempt in
                ' the Else branch.
                If mCONC.Item("19").Total > (Tope * mCONC.Item("19").Cap2) Then
                    mCONC.Item("EX19").Total = Tope * mCONC.Item("19").Cap2
                    mCONC.Item("PGR1").Total += mCONC.Item("19").Total - (Tope * mCONC.Item("19").Cap2)
                    mCONC.Item("19").Exento = Tope * mCONC.Item("19").Cap2
                    mCONC.Item("19").Gravado = mCONC.Item("19").Total - mCONC.Item("19").Exento
                Else
                    mCONC.Item("EX19").Total = mCONC.Item("19").Total
                    mCONC.Item("19").Exento = mCONC.Item("19").Total
                    mCONC.Item("19").Gravado = mCONC.Item("19").Total - mCONC.Item("19").Exento
                End If
            ElseIf (mCONC.Item("19").Cap1 <> 0) Then 'NO se captura en precuantas
                ' Each code is searched between commas, as the payroll's p_19 does. An excluded
                ' worker gets Capturado = False, and 19 Total is not touched.
                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJ.TipoTrabajador.Trim & ",") <> 0 Then mCONC.Item("19").Capturado = False : Exit Function
                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJ.ClaveDepartamento.Trim & ",") <> 0 Then mCONC.Item("19").Capturado = False : Exit Function
                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJ.ClavePuesto.Trim & ",") <> 0 Then mCONC.Item("19").Capturado = False : Exit Function
                ' A worker with Sunday as either rest day gets no premium. The comparison is
                ' exact, so it matches only the trimmed uppercase text DOMINGO.
                If mTRABAJ.Descanso1.Trim = "DOMINGO" Or mTRABAJ.Descanso2.Trim = "DOMINGO" Then mCONC.Item("19").Capturado = False : Exit Function

                mCONC.Item("19").Total = (mCONC.Item("19").Cap1 * mTRABAJ.SueldoDiario * gPARAMS02.PrimaDominical)
                Tope = IIf(mCONC.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If mCONC.Item("19").Total > (Tope * mCONC.Item("19").Cap1) Then
                    mCONC.Item("EX19").Total = Tope * mCONC.Item("19").Cap1
                    mCONC.Item("PGR1").Total += mCONC.Item("19").Total - (Tope * mCONC.Item("19").Cap1)
                    mCONC.Item("19").Exento = Tope * mCONC.Item("19").Cap1
                    mCONC.Item("19").Gravado = mCONC.Item("19").Total - mCONC.Item("19").Exento
                Else
                    mCONC.Item("EX19").Total = mCONC.Item("19").Total
                    mCONC.Item("19").Exento = mCONC.Item("19").Total
                    mCONC.Item("19").Gravado = mCONC.Item("19").Total - mCONC.Item("19").Exento
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes proportional vacation pay 20A and seeds prima vacacional 21 from it. Captured
    ''' values win. Otherwise settlement key F09 reads a day factor from FactoresDiferentes by whole
    ''' years of service, and every other key accrues vacation days from the last anniversary to
    ''' FechaBaja. Cap1 ends as the vacation days, which are copied to DVAC and may seed 21.
    ''' </summary>
    Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc,
                                  mPERIODO As CLS_PERIODO,
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        'PROPORCION
        Dim mTRABAJ As CLS_TRABAJADORc = mTRABAJADOR
        Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            ' When captured, Cap1 is treated as days at the daily salary, otherwise Cap2 as a
            ' ready amount; either way the result is wholly taxable.
            If mCONC.Item("20A").Capturado = True Then
                If mCONC.Item("20A").Cap1 <> 0 Then
                    'VACACIONES PROPORCIONAL
                    mCONC.Item("20A").Total = mCONC.Item("20A").Cap1 * mTRABAJ.SueldoDiario
                Else
                    'VACACIONES PROPORCIONAL
                    mCONC.Item("20A").Total = mCONC.Item("20A").Cap2
                End If
                mCONC.Item("20A").Exento = 0
                mCONC.Item("20A").Gravado = mCONC.Item("20A").Total - mCONC.Item("20A").Exento


            Else
                ' Any key other than F09, compared after trimming, takes the accrual path.
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                    Dim PrimaVac As Double = 0
                    Dim FechaInicioConsulta As Date
                    Dim Dias As Integer
                    Dim CalculoDvac As Double
                    Dim CalculoDvac_2 As Double

                    ' The accrual window starts at the date fnUltimoAniversario returns for
                    ' FechaIngreso; if that date is after FechaBaja, the window starts one year
                    ' earlier.
                    FechaInicioConsulta = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If mFINIQUITO.FechaBaja < FechaInicioConsulta Then FechaInicioConsulta = DateAdd(DateInterval.Year, -1, FechaInicioConsulta)
                    ' Inclusive day count, so a FechaBaja on the start date gives 1.
                    Dias = DateDiff(DateInterval.Day, FechaInicioConsulta, mFINIQUITO.FechaBaja) + 1

                    ' Daily accrual of the yearly entitlement: 12 days a year over 146 days gives
                    ' 12 / 365 × 146 = 4.8 days, worth 1,920 at a salary of 400. PrimaVac is 0, so
                    ' CalculoDvac_2 is just the accrued days.
                    CalculoDvac = mTRABAJ.PrestacionVacaciones / 365
                    CalculoDvac_2 = PrimaVac
                    CalculoDvac_2 += (CalculoDvac) * Dias

                    Dim ImporteVac As Double = CalculoDvac_2 * mTRABAJ.SueldoDiario
                    Dim ImportePrimaVac As Double = mCONC.Item("20A").Total * (mTRABAJ.PrestacionPrimaVacacional / 100)

                    ' Cap1 keeps the fractional days rather than the amount, because DVAC and
                    ' concept 21 read it as days further down.
                    mCONC.Item("20A").Cap1 = CalculoDvac_2
                    mCONC.Item("20A").Total = ImporteVac
                    mCONC.Item("20A").Exento = 0
                    mCONC.Item("20A").Gravado = mCONC.Item("20A").Total - mCONC.Item("20A").Exento
                    ' Clearing 21 makes the block after the If seed 21 Cap1 with these days and
                    ' mark it captured, replacing any earlier 21 input on this path.
                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    Dim PrimaVac As Double = 0
                    Dim Dias As Integer
                    Dim CalculoDvac_2 As Double
                    Dim dtFiniquitosFactores As DataTable
                    Dim drFiniquitosFactores As DataRow

                    ' Years of service for F09 start from the inclusive days between FechaIngreso
                    ' and FechaBaja.
                    Dias = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    ' Integer division drops the fraction, so 550 inclusive days (1.51
                    ' years) and 540 (1.48) both store 1. The Truncate below then always
                    ' sees a whole number.
                    Dias = Dias \ 365
                    Dias = Decimal.Truncate(Dias)
                    ' Less than one full year still looks up the one-year factor row.
                    Dias = IIf(Dias <= 0, 1, Dias)

                    CalculoDvac_2 = 0
                    ' FactoresDiferentes is queried by company, the SAE and SA keys and whole
                    ' years. The first row's VACACIONES_DIF gives the vacation days; a DBNull
                    ' value or a Nothing table leaves 0 days and a zero Total.
                    dtFiniquitosFactores = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Dias)
                    If dtFiniquitosFactores IsNot Nothing Then
                        drFiniquitosFactores = dtFiniquitosFactores.Rows(0)
                        CalculoDvac_2 = IIf(Not IsDBNull(drFiniquitosFactores("VACACIONES_DIF")), drFiniquitosFactores("VACACIONES_DIF"), 0)
                    End If

                    mCONC.Item("20A").Cap1 = CalculoDvac_2
                    mCONC.Item("20A").Total = CalculoDvac_2 * mTRABAJ.SueldoDiario
                    mCONC.Item("20A").Exento = 0
                    mCONC.Item("20A").Gravado = mCONC.Item("20A").Total - mCONC.Item("20A").Exento
                End If

            End If

            ' DVAC carries the vacation days to later day-based concepts; p_45A adds it to its
            ' worked days.
            mCONCEPTOS.Item("DVAC").Total = mCONC.Item("20A").Cap1
            'PRIMA VACACIONAL

            If ((mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False)) Then
                If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    mCONCEPTOS.Item("21").Cap1 = mCONC.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the outstanding vacation balance 20B at the daily salary, all taxable. A captured Cap1
    ''' is the balance. Otherwise, when the settlement's PagaVac is "SI", the worker's first row in
    ''' gdtVACACIONESSALDOS supplies the balance, entitlement and duration.
    ''' </summary>
    Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc,
                                  mPERIODO As CLS_PERIODO,
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        'PROPORCION
        Try
            Dim mTRABAJ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mFINIQ As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO = mFINIQUITO
            Dim drvacs() As DataRow

            ' These locals are Integer. A captured Cap1 of 2.5 is converted with VB's half-to-even
            ' rounding to 2, so only whole days are paid.
            Dim SaldoVac As Integer = 0
            Dim PrestacionVac As Integer = 0
            Dim DuracionVac As Integer = 0

            'VACACIONES PRIMAS PROPORCIONAL
            If mCONC.Item("20B").Capturado = True Then
                SaldoVac = mCONC.Item("20B").Cap1
            ElseIf mFINIQ.PagaVac = "SI" Then
                drvacs = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQ.ClaveTrabajador & "'")
                ' Only the first matching row is used; with no match all three values stay 0.
                If drvacs.Length > 0 Then
                    SaldoVac = drvacs(0).Item("SALDO")
                    PrestacionVac = drvacs(0).Item("PRESTACION")
                    DuracionVac = drvacs(0).Item("DURACION")
                    mCONC.Item("20B").Cap1 = SaldoVac
                    mCONC.Item("20B").Cap2 = PrestacionVac
                    mCONC.Item("20B").Cap3 = DuracionVac
                End If
            End If

            ' Cap1 to Cap3 are written again on every path. A captured 20B gets Cap2 and Cap3 set
            ' to 0, and a settlement that pays no vacations ends with Cap1 and Total at 0.
            mCONC.Item("20B").Cap1 = SaldoVac
            mCONC.Item("20B").Cap2 = PrestacionVac
            mCONC.Item("20B").Cap3 = DuracionVac

            mCONC.Item("20B").Total = SaldoVac * mTRABAJ.SueldoDiario
            mCONC.Item("20B").Exento = 0
            mCONC.Item("20B").Gravado = mCONC.Item("20B").Total
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Chooses how prima vacacional 21 is computed. A captured 21, or one with pending days in
    ''' Cap3, goes to the captured routine after Cap2 is set from the worker's f_pvaca; anything
    ''' else goes to the proportional routine. p_20A's seeding of 21 decides which path a
    ''' non-captured settlement takes.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                  mPERIODO As CLS_PERIODO,
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCONCANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES


            'PRIMA VACACIONAL CAPTURADA O CON DIAS PENDIENTES(cuota de DIAS PENDIENTES)
            If mCONC.Item("21").Capturado = True Or mCONC.Item("21").Cap3 <> 0 Then
                mCONC.Item("21").Cap2 = mTRABAJ.f_pvaca
                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJ, mPER, mCONC, mCONCANUALES)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJ, mPER, mCONC, mCONCANUALES)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes proportional aguinaldo 30 and its exempt share. Captured Cap1 days or a Cap2 amount
    ''' win. Otherwise F09 reads AGUINALDO_DIF days from FactoresDiferentes, and other keys accrue
    ''' PrestacionAguinaldo for each day worked in the year of FechaBaja. The exempt room is 30 days
    ''' of UMA or minimum wage less the EX30 already accumulated this year.
    ''' </summary>
    Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Dim iAguinaldo As Double

        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJ As CLS_TRABAJADOR
        Dim FechaInicialAgui As Date
        Dim DiasTrab As Integer
        Dim PrestDiaria As Double
        ' CalculoAgui is Integer, so an AGUINALDO_DIF factor loses its fraction through VB
        ' rounding before it reaches Cap1.
        Dim CalculoAgui As Integer

        Try
            mCONC = mCONCEPTOS
            mTRABAJ = mTRABAJADOR

            If mCONC.Item("30").Capturado = True Then
                If mCONC.Item("30").Cap1 <> 0 Then
                    mCONC.Item("30").Total = mTRABAJ.SueldoDiario * (mCONC.Item("30").Cap1)
                ElseIf mCONC.Item("30").Cap2 <> 0 Then
                    mCONC.Item("30").Total = mCONC.Item("30").Cap2
                Else
                    mCONC.Item("30").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                    ' January 1 of the year of FechaBaja. 01/01 reads the same in day-first and
                    ' month-first cultures. A FechaIngreso later in that year moves the start to it.
                    FechaInicialAgui = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                    If mFINIQUITO.FechaIngreso >= FechaInicialAgui Then
                        FechaInicialAgui = mFINIQUITO.FechaIngreso
                    End If

                    ' Absences of types F, P, X and S between the start and FechaBaja are not paid
                    ' days, and each matching row counts as one day.
                    Dim dtAusentismos As DataTable = mTRABAJ.GetAusentismos
                    Dim filter As String
                    Dim dias As Integer = 0
                    If dtAusentismos IsNot Nothing Then
                        ' Dates between # signs in a DataTable filter are read month-first
                        ' whatever the culture, hence the fixed MM/dd/yyyy format.
                        filter = "(fecha_ausentismo>=#" + Format(FechaInicialAgui, "MM/dd/yyyy") + "#)" + _
                                 " AND (fecha_ausentismo<=#" + Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") + "#)" + _
                                 " AND (tipo_ausentismo IN ('F','P','X','S'))"
                        dias = dtAusentismos.Select(filter).Length
                    End If

                    ' Example: starting on the first of the year with FechaBaja on the 90th day
                    ' and 2 absences gives 90 − 2 = 88 days.
                    DiasTrab = DateDiff(DateInterval.Day, FechaInicialAgui, mFINIQUITO.FechaBaja) + 1
                    DiasTrab = DiasTrab - dias

                    If mFINIQUITO.FechaBaja >= FechaInicialAgui Then
                        ' The inclusive count stands, so a FechaBaja equal to the start gives
                        ' 1 day before absences. A FechaBaja before the start gives 0.
                    Else
                        DiasTrab = 0
                    End If

                    ' With 15 aguinaldo days a year: 15 / 365 × 88 = 3.616 days, worth 1,446.58 at
                    ' a salary of 400. Cap1 gets the days and Total the amount.
                    PrestDiaria = mTRABAJ.PrestacionAguinaldo / 365
                    CalculoAgui = DiasTrab

                    iAguinaldo = PrestDiaria * CalculoAgui * mTRABAJ.SueldoDiario
                    mCONC.Item("30").Cap1 = PrestDiaria * CalculoAgui
                    mCONC.Item("30").Total = iAguinaldo
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    Dim Dias As Integer
                    Dim dtFiniquitosFactores As DataTable
                    Dim drFiniquitosFactores As DataRow

                    ' Whole years of service, at least 1, select the factor row, as in the F09
                    ' path of p_20A.
                    Dias = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    ' Same integer division as in p_20A: 550 inclusive days become 1 year
                    ' before Truncate runs.
                    Dias = Dias \ 365
                    Dias = Decimal.Truncate(Dias)
                    Dias = IIf(Dias <= 0, 1, Dias)

                    CalculoAgui = 0
                    ' A Nothing table leaves CalculoAgui at 0 and so a zero Total.
                    dtFiniquitosFactores = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Dias)
                    If dtFiniquitosFactores IsNot Nothing Then
                        drFiniquitosFactores = dtFiniquitosFactores.Rows(0)
                        CalculoAgui = IIf(Not IsDBNull(drFiniquitosFactores("AGUINALDO_DIF")), drFiniquitosFactores("AGUINALDO_DIF"), 0)
                    End If

                    mCONC.Item("30").Cap1 = CalculoAgui
                    mCONC.Item("30").Total = CalculoAgui * mTRABAJ.SueldoDiario
                End If

            End If
            ' Exempt room is 30 days of the rate chosen by Exento_UMA, less EX30 already
            ' accumulated this year, floored at 0. A rate of 100 gives 3,000; with 1,000 already
            ' accumulated, 2,000 remains.
            Dim tope As Double = (IIf(mCONC.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30)
            tope = tope - mANUALES.Item("EX30").AcumuladoAnual
            tope = IIf(tope < 0, 0, tope)

            ' When Total equals a positive tope exactly, the whole Total is exempt.
            If mCONC.Item("30").Total > tope And tope > 0 Then
                ' With 2,000 of room and a Total of 2,500, 2,000 is exempt and 500 taxable. Unlike
                ' p_10, this method does not add to PGR1.
                mCONC.Item("EX30").Total = tope
                mCONC.Item("30").Exento = tope
                mCONC.Item("30").Gravado = mCONC.Item("30").Total - mCONC.Item("30").Exento
            ElseIf mCONC.Item("30").Total <= tope And tope > 0 Then
                mCONC.Item("EX30").Total = mCONC.Item("30").Total
                mCONC.Item("30").Exento = mCONC.Item("30").Total
                mCONC.Item("30").Gravado = mCONC.Item("30").Total - mCONC.Item("30").Exento
            ElseIf tope = 0 Then
                ' With no room left, the whole aguinaldo is taxable.
                mCONC.Item("EX30").Total = 0
                mCONC.Item("30").Exento = 0
                mCONC.Item("30").Gravado = mCONC.Item("30").Total - mCONC.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the indemnity 32 days in Cap1 and the amount in Total. Key F05 always reaches the last
    ''' branch, captured or not, and prices days at 32's Cap3. Other keys take captured Cap1 days or
    ''' a Cap2 amount, else the first nonzero settlement field, priced at the daily salary. Exento
    ''' and Gravado are left to c_EXENTOS_INDEMNIZACION_, which the driver runs afterwards. These
    ''' key comparisons are not trimmed.
    ''' </summary>
    Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc, _
                                      mPERIODO As CLS_PERIODO, _
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        Try
            Dim mCONC As CLS_CONCEPTO = mCONCEPTOS.Item("32")
            If mCONC.Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                If mCONC.Cap1 <> 0 Then
                    mCONC.Total = (mCONC.Cap1 * mTRABAJADOR.SueldoDiario)
                ElseIf mCONC.Cap2 <> 0 Then
                    mCONC.Total = (mCONC.Cap2)
                Else
                    mCONC.Total = 0
                End If
            ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                ' Priority is a fixed amount, then months, then indemnity days, then seniority
                ' days; when all four are 0, 32 keeps its earlier values.
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    ' A fixed amount is turned back into days: 36,000 at 400 a day gives Cap1 =
                    ' 90.
                    mCONC.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    mCONC.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    ' Months count as 30 days each, so 3 months at 400 a day give 90 days and
                    ' 36,000.
                    mCONC.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    mCONC.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    mCONC.Cap1 = mFINIQUITO.IndeminizacionDias
                    mCONC.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    mCONC.Cap1 = mFINIQUITO.AntiguedadDias
                    mCONC.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                End If
            Else
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    ' F05 uses the same inputs and order but prices them at the day rate held in
                    ' 32's Cap3 instead of the daily salary.
                    mCONC.Cap1 = mFINIQUITO.AntiguedadMonto / mCONC.Cap3
                    mCONC.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    mCONC.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    mCONC.Total = mFINIQUITO.IndemnizacionMeses * 30 * mCONC.Cap3
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    mCONC.Cap1 = mFINIQUITO.IndeminizacionDias
                    mCONC.Total = mFINIQUITO.IndeminizacionDias * mCONC.Cap3
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    mCONC.Cap1 = mFINIQUITO.AntiguedadDias
                    mCONC.Total = mFINIQUITO.AntiguedadDias * mCONC.Cap3
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the 20-days-per-year indemnity 32A, all taxable. Captured Cap1 days or a Cap2
    ''' amount win. Otherwise it is computed for key F03 and again whenever the worker's Antiguedad
    ''' is 15 or more, the second block overwriting the first with the same formula. Other cases
    ''' leave Total unchanged.
    ''' </summary>
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc, _
                                      mPERIODO As CLS_PERIODO, _
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        Try
            Dim iAntiguedad As Double
            '20 dias por cada año
            Dim iTope As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS.Item("32A").Capturado Then
                If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                Else
                    mCONCEPTOS.Item("32A").Total = 0
                End If
            Else

                '20 dias por cada año menor de 15 años de servicio
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    iAntiguedad = mFINIQUITO.AntiguedadDias
                    '365/365 = 1
                    iAntiguedad = iAntiguedad / 365
                    ' Years from AntiguedadDias round up when the fraction is 0.49 or more and
                    ' otherwise keep their fraction. For example, 2,010 days (5.507 years) become
                    ' 6, and 1,999 days (5.477 years) stay 5.477.
                    If iAntiguedad - Decimal.Truncate(iAntiguedad) >= 0.49 Then
                        iAntiguedad = Decimal.Truncate(iAntiguedad) + 1
                    Else
                        iAntiguedad = (mFINIQUITO.AntiguedadDias / 365)
                    End If

                    ' Cap1 is those years times mTRABAJADOR.Antiguedad × 365, and Total prices
                    ' Cap1 at the daily salary.
                    mCONCEPTOS.Item("32A").Cap1 = iAntiguedad * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If

                '20 dias por cada año de servicio
                If mTRABAJADOR.Antiguedad >= 15 Then
                    iAntiguedad = mFINIQUITO.AntiguedadDias
                    iAntiguedad = iAntiguedad / 365
                    If iAntiguedad - Decimal.Truncate(iAntiguedad) >= 0.49 Then
                        iAntiguedad = Decimal.Truncate(iAntiguedad) + 1
                    Else
                        iAntiguedad = (mFINIQUITO.AntiguedadDias / 365)
                    End If

                    mCONCEPTOS.Item("32A").Cap1 = iAntiguedad * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If

            End If
            ' Exento is set to 0 on every path, so the whole 32A is taxable here.
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only a captured Cap1 sets 32B; otherwise its Total is left as it was, and no exempt split is
    ''' made.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
                                     mPERIODO As CLS_PERIODO, _
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'GRATIFICACION POR RETIRO DE PERSONAL
            If mCONC.Item("32B").Capturado = True Then
                mCONC.Item("32B").Total = mCONC.Item("32B").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes seniority premium 33 with the daily base capped at twice the UMA or minimum wage,
    ''' chosen by AplicaUma "SI". Captured Cap1 days or a Cap2 amount win. Otherwise only key F03
    ''' computes it, from mFINIQUITO.Antiguedad and PrimaAntiguedad. No exempt split is made here.
    ''' </summary>
    Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim iSalarioMinimo As Double = (IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' Only a salary strictly above the cap uses the cap. With a rate of 100 and a
                    ' salary of 400 the base is 200, and a salary of exactly 200 gives the same
                    ' amount.
                    If mTRABAJADOR.SueldoDiario > (iSalarioMinimo * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (iSalarioMinimo * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = (mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario)
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            ElseIf mFINIQUITO.ClaveFiniquito = "F03" Then
                Dim iAniosCalculo As Double = mFINIQUITO.Antiguedad
                If mTRABAJADOR.SueldoDiario > (iSalarioMinimo * 2) Then
                    mCONCEPTOS.Item("33").Cap1 = iAniosCalculo
                    ' Example: a base of 200, PrimaAntiguedad 12 and 5 years give 200 × 12 × 5 =
                    ' 12,000, and Cap1 keeps the years.
                    mCONCEPTOS.Item("33").Total = (iSalarioMinimo * 2) * mFINIQUITO.PrimaAntiguedad * iAniosCalculo
                Else
                    mCONCEPTOS.Item("33").Cap1 = iAniosCalculo
                    mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * iAniosCalculo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces Total; otherwise the Total already present is kept, such as one
    ''' copied from 41C by p_41C. Either way it is added to PGR1 as wholly taxable, so a second run
    ''' adds it to PGR1 again.
    ''' </summary>
    Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         mSALDOS As CLS_SALDOS_COLLECTION,
                                         mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONC.Item("40B").Capturado = True Then
                mCONC.Item("40B").Total = mCONC.Item("40B").Cap1
            End If
            mCONC.Item("PGR1").Total += mCONC.Item("40B").Total
            mCONC.Item("40B").Exento = 0
            mCONC.Item("40B").Gravado = mCONC.Item("40B").Total - mCONC.Item("40B").Exento

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A Cap2 amount wins over Cap1, and the captured result is mirrored into 53E. The Total,
    ''' captured or not, is added to PGR1 as fully taxable.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         mSALDOS As CLS_SALDOS_COLLECTION,
                                         mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            'PREMIO DE ASISTENCIA A 
            If mCONC.Item("41A").Capturado = True Then
                If mCONC.Item("41A").Cap2 <> 0 Then
                    mCONC.Item("41A").Total = mCONC.Item("41A").Cap2
                Else
                    mCONC.Item("41A").Total = mCONC.Item("41A").Cap1
                End If
                mCONC.Item("53E").Total = mCONC.Item("41A").Total
            End If
            mCONC.Item("PGR1").Total += mCONC.Item("41A").Total
            mCONC.Item("41A").Exento = 0
            mCONC.Item("41A").Gravado = mCONC.Item("41A").Total - mCONC.Item("41A").Exento

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Captured Cap1 days are priced at the daily salary. The same amount replaces 40B's Total and
    ''' is also marked fully taxable. 41C is added to PGR1 here; 40B reaches PGR1 only if
    ''' p_40B_PREMIO_PUNTUALIDAD_A_FIN_ runs after this.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         mSALDOS As CLS_SALDOS_COLLECTION,
                                         mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            'PREMIO DE ASISTENCIA C /C
            If mCONC.Item("41C").Capturado = True Then
                mCONC.Item("41C").Total = (mCONC.Item("41C").Cap1 * mTRAB.SueldoDiario)
                mCONC.Item("40B").Total = mCONC.Item("41C").Total
                mCONC.Item("40B").Exento = 0
                mCONC.Item("40B").Gravado = mCONC.Item("40B").Total - mCONC.Item("40B").Exento
            End If
            mCONC.Item("PGR1").Total += mCONC.Item("41C").Total
            mCONC.Item("41C").Exento = 0
            mCONC.Item("41C").Gravado = mCONC.Item("41C").Total - mCONC.Item("41C").Exento

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Settles the worker's savings fund 44 as fully exempt and mirrors the exempt amount into
    ''' EX44. Captured values win in the order Cap1, Cap2, Cap3. Otherwise the fund balance 54 from
    ''' mSALDOS plus this period's contribution 42 is paid.
    ''' </summary>
    Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mCONC As CLS_CONCEPTO = mCONCEPTOS.Item("44")
            If mCONC.Capturado Then
                If mCONC.Cap1 <> 0 Then
                    mCONC.Total = mCONC.Cap1
                ElseIf mCONC.Cap2 <> 0 Then
                    mCONC.Total = mCONC.Cap2
                ElseIf mCONC.Cap3 <> 0 Then
                    mCONC.Total = mCONC.Cap3
                Else
                    mCONC.Total = 0
                End If
                ' Captured amounts are wholly exempt as well.
                mCONC.Exento = mCONC.Total
                mCONCEPTOS.Item("EX44").Total = mCONC.Exento
            Else
                ' Without a 54 balance, Total and Exento are not reset, so the 42 amount is added
                ' to whatever they already held.
                If mSALDOS.Item("54") IsNot Nothing Then
                    mCONC.Total = mSALDOS.Item("54").Saldo
                    mCONC.Exento = mSALDOS.Item("54").Saldo
                End If
                mCONC.Total += mCONCEPTOS.Item("42").Total
                mCONC.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total = mCONC.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rules as p_44 for the company's share, using balance 54A.
    ''' </summary>
    Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mCONC As CLS_CONCEPTO = mCONCEPTOS.Item("44A")
            If mCONC.Capturado Then
                If mCONC.Cap1 <> 0 Then
                    mCONC.Total = mCONC.Cap1
                ElseIf mCONC.Cap2 <> 0 Then
                    mCONC.Total = mCONC.Cap2
                ElseIf mCONC.Cap3 <> 0 Then
                    mCONC.Total = mCONC.Cap3
                Else
                    mCONC.Total = 0
                End If
                mCONC.Exento = mCONC.Total
                mCONCEPTOS.Item("EX44").Total = mCONC.Exento
            Else
                If mSALDOS.Item("54A") IsNot Nothing Then
                    mCONC.Total = mSALDOS.Item("54A").Saldo
                    mCONC.Exento = mSALDOS.Item("54A").Saldo
                End If
                mCONC.Total += mCONCEPTOS.Item("42").Total
                mCONC.Exento += mCONCEPTOS.Item("42").Total

                ' EX44 is added to here, so when p_44 ran first EX44 holds both shares; the
                ' captured branch above replaces EX44 instead.
                mCONCEPTOS.Item("EX44").Total += mCONC.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes grocery vouchers 45 for the days paid, together with their exempt part. The exempt
    ''' limit is one UMA or minimum-wage day per voucher day. Unless Cap2 is set, the amount is
    ''' capped against the month's accumulated 45, rounded to whole units, and split between EX49,
    ''' EXEN and PGR1.
    ''' </summary>
    Function p_45_ValesDespensa_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    mSALDOS As CLS_SALDOS_COLLECTION,
                                    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'VALES DE DESPENSA
        Dim mTRABAJ As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim Tope As Double
        Dim iProporHorasTiempo As Double
        Dim NoDiasVales As Integer

        Try
            mPER = mPERIODO
            mTRABAJ = mTRABAJADOR
            mCONC = mCONCEPTOS
            ANUALES = mANUALES

            CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJ.Clave.Trim, mPER.Ejercicio, mPER.MesAcumula)
            CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJ.Clave.Trim, mPER.Ejercicio, mPER.MesAcumula)

            ' DNOM wins when it is nonzero, DVIG is used only when DNOM is 0, and with both at 0
            ' the count starts at 0. NoDiasVales is Integer, so fractional day totals are rounded
            ' on assignment.
            If mCONC.Item("DVIG").Total <> 0 And mCONC.Item("DNOM").Total = 0 Then
                NoDiasVales = mCONC.Item("DVIG").Total
            ElseIf mCONC.Item("DVIG").Total = 0 And mCONC.Item("DNOM").Total <> 0 Then
                NoDiasVales = mCONC.Item("DNOM").Total
            ElseIf mCONC.Item("DVIG").Total <> 0 And mCONC.Item("DNOM").Total <> 0 Then
                NoDiasVales = mCONC.Item("DNOM").Total
            End If

            NoDiasVales = (NoDiasVales + mCONC.Item("SEPD").Total + mCONC.Item("DPEND").Total)

            ' Tope / 30 gives back the daily rate, so the limit is rate × days: 100 × 15 = 1,500.
            Tope = IIf(mCONC.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
            iProporHorasTiempo = Tope / 30 * NoDiasVales

            Dim iTotalADepositar As Double = 0
            mCONC.Item("45").Total = iTotalADepositar
            If mCONC.Item("45").Capturado = True Then
                iTotalADepositar = mCONC.Item("45").Cap1
            Else
                Dim dPorcionAguinaldo As Double
                ' Worker types starting with S use ValesDespensaSp and all others ValesDespensaCp,
                ' as a fraction of salary × days: 400 × 15 × 0.1 = 600.
                If Mid(mTRABAJ.TipoTrabajador.Trim, 1, 1) = "S" Then
                    dPorcionAguinaldo = gPARAMS02.ValesDespensaSp
                Else
                    dPorcionAguinaldo = gPARAMS02.ValesDespensaCp
                End If

                iTotalADepositar = (mTRABAJ.SueldoDiario * NoDiasVales) * dPorcionAguinaldo
            End If
            mCONC.Item("45").Total = iTotalADepositar
            ' A nonzero Cap2 skips capping, rounding and the exempt split, leaving 45 at the raw
            ' amount.
            If iTotalADepositar <> 0 And mCONC.Item("45").Cap2 = 0 Then
                If iProporHorasTiempo > 0 Then
                    ' If the amount plus the month's accumulated 45 exceeds the limit, the amount
                    ' becomes the whole limit. For example, 600 with 1,000 already accumulated
                    ' against 1,500 becomes 1,500.
                    If iTotalADepositar + ANUALES.Item("45").AcumuladoMensual > iProporHorasTiempo Then
                        iTotalADepositar = iProporHorasTiempo
                    End If
                End If
                'FORMULA Y SIN ROUND PARA REDONDEAR 
                If iTotalADepositar - Decimal.Truncate(iTotalADepositar) > 0.5 Then
                    iTotalADepositar = Decimal.Truncate(iTotalADepositar) + 1
                Else
                    iTotalADepositar = Decimal.Truncate(iTotalADepositar)
                End If
                mCONC.Item("45").Total = iTotalADepositar

                ' The whole amount is exempt while amount plus accumulated stays within the limit;
                ' otherwise the limit is exempt. The exempt part is added to EXEN and the rest to
                ' PGR1.
                Dim iExento As Double = IIf(mCONC.Item("45").Total + ANUALES.Item("45").AcumuladoMensual <= iProporHorasTiempo, mCONC.Item("45").Total, iProporHorasTiempo)
                mCONC.Item("EX49").Total = iExento
                mCONC.Item("EXEN").Total += mCONC.Item("EX49").Total
                mCONC.Item("PGR1").Total += mCONC.Item("45").Total - mCONC.Item("EX49").Total
                mCONC.Item("49").Exento = iExento
                mCONC.Item("49").Gravado = mCONC.Item("49").Total - mCONC.Item("49").Exento
            End If


        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN " & mTRABAJ.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes the voucher complement 45A only when captured: Cap2 as an amount, or Cap1 as a
    ''' monthly amount prorated over days worked and capped at 30 rounded UMA or minimum-wage days.
    ''' When not captured it stays 0. The result is wholly taxable and added to PGR1.
    ''' </summary>
    Function p_45A_ComplementoVales_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     mSALDOS As CLS_SALDOS_COLLECTION,
                                     mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mMANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPER As CLS_PERIODO = mPERIODO

            Dim DiasTrabajados As Double
            Dim AcumuladoAusentismos As Double
            Dim NumeroDias As Double
            Dim DiasTrabajadosAcumulados As Double

            'ValesDespensa 
            mCONC.Item("45A").Total = 0
            mTRABAJ.LoadKardexBasico()
            NumeroDias = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            ' Days worked are DVIG + DVAC + SEPD + DPEND − DAUS + DIASO, so DVAC from p_20A and
            ' DAUS must already be set.
            DiasTrabajados = mCONC.Item("DVIG").Total + mCONC.Item("DVAC").Total + mCONC.Item("SEPD").Total + mCONC.Item("DPEND").Total

            '*********************SE RESTAN DIAS INCAPACIDAD GENERAL PARA CALCULO DE VALES AL 29/MAR/2021 LUNES 
            AcumuladoAusentismos = mCONC.Item("DAUS").Total

            DiasTrabajados = DiasTrabajados - AcumuladoAusentismos
            DiasTrabajados = DiasTrabajados + mCONC.Item("DIASO").Total

            DiasTrabajadosAcumulados = (mMANUALES.Item("DVIG").AcumuladoMensual + mMANUALES.Item("DVAC").AcumuladoMensual +
                                        mMANUALES.Item("SEPD").AcumuladoMensual + mMANUALES.Item("DPEND").AcumuladoMensual)

            DiasTrabajadosAcumulados = DiasTrabajadosAcumulados - mMANUALES.Item("DAUS").AcumuladoMensual

            DiasTrabajadosAcumulados = DiasTrabajadosAcumulados + mMANUALES.Item("DIASO").AcumuladoMensual

            Dim iTope As Double
            iTope = (IIf(mCONC.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
            iTope = Math.Round(iTope, 0)

            If mCONC.Item("45A").Capturado = True Then
                If mCONC.Item("45A").Cap2 <> 0 Then
                    mCONC.Item("45A").Total = mCONC.Item("45A").Cap2
                Else
                    ' Example: Cap1 3,000 and 20 days give 3,000 / 30 × 20 = 2,000. With a rate of
                    ' 100 the cap is 3,000, so 2,000 stays. A Cap2 amount is never capped.
                    mCONC.Item("45A").Total = ((mCONC.Item("45A").Cap1) / 30) * DiasTrabajados
                    If mCONC.Item("45A").Total > iTope Then
                        mCONC.Item("45A").Total = iTope
                    End If
                End If
            End If
            mCONC.Item("PGR1").Total += mCONC.Item("45A").Total
            mCONC.Item("45A").Exento = 0
            mCONC.Item("45A").Gravado = mCONC.Item("45A").Total - mCONC.Item("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 wins. Otherwise, when mSALDOS has a 49Y entry, Total is the balance of saldo
    ''' 64. Without either, Total is left unchanged.
    ''' </summary>
    Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            If mCONCEPTOS.Item("49Y").Capturado Then
                mCONCEPTOS.Item("49Y").Total = mCONCEPTOS.Item("49Y").Cap1
            ElseIf mSALDOS.Item("49Y") IsNot Nothing Then
                mCONCEPTOS.Item("49Y").Total = mSALDOS.Item("64").Saldo
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets 49Z; otherwise its Total is left as it was.
    ''' </summary>
    Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS.Item("49Z").Capturado Then
                mCONCEPTOS.Item("49Z").Total = mCONCEPTOS.Item("49Z").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable hook for the settlement income tax. All the work is done in
    ''' CalculaISRFiniquitoIncisoC, which receives the settlement's AplicaPagoSubs flag.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        AplicaPagoSubs As Boolean)
        'ISPT PROYECTA
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deducts the vouchers: a captured Cap1, otherwise the 45 Total with negatives floored at 0.
    ''' The 45 amount must therefore be computed first.
    ''' </summary>
    Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'VALES DE DESPENSA FINIQUITO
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
    ''' Returns the savings fund: captured Cap1, Cap2 or Cap3 in that order. Otherwise, when a 54
    ''' balance exists, both fund balances 54 and 54A plus twice this period's 42 are returned, less
    ''' the 54B already accumulated this year. For example, 5,000 + 5,000 + 2 × 200 − 1,000 = 9,400.
    ''' </summary>
    Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, _
                                         mPERIODO As CLS_PERIODO, _
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim iAcumuladoAnual As Double = mANUALES.Item("54B").AcumuladoAnual
            Dim mCONC As CLS_CONCEPTO = mCONCEPTOS.Item("54B")

            'DEVOLUCION F.A. TRABAJADOR 
            If mCONC.Capturado = True Then
                If mCONC.Cap1 <> 0 Then
                    mCONC.Total = mCONC.Cap1
                ElseIf mCONC.Cap2 <> 0 Then
                    mCONC.Total = mCONC.Cap2
                ElseIf mCONC.Cap3 <> 0 Then
                    mCONC.Total = mCONC.Cap3
                Else
                    mCONC.Total = 0
                End If
            Else
                If mSALDOS.Item("54") IsNot Nothing Then
                    '**************SE SUMA EL F.A.E PARA CALCULO DEVOLUCION F.A.T AL 29/MAR/2021
                    mCONC.Total = mSALDOS.Item("54").Saldo + (mSALDOS.Item("54A").Saldo) + (mCONCEPTOS.Item("42").Total * 2) - iAcumuladoAnual
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union dues 58 start at 0 on each run, and a captured Cap1 wins. Otherwise only
    ''' CategoriaFactor "S" workers with nonzero DVIG pay, either the fixed CuotaSindicalMonto or 3%
    ''' of daily salary for each day of DVIG + DPEND − DAUS. For example, 400 × 0.03 × 11 = 132.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                mANUALES As CLS_COLLECTION_CONCEPTOS)

        ''CUOTA SINDICAL FINIQUITO 
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJ As CLS_TRABAJADORc = mTRABAJADOR
            Dim iSalarioMinimo As Double = (IIf(mCONC.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

            mCONC.Item("58").Total = 0
            If mCONC.Item("58").Capturado Then
                mCONC.Item("58").Total = mCONC.Item("58").Cap1
            ElseIf mCONC.Item("DVIG").Total <> 0 Then
                If mTRABAJ.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                    mCONC.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                ElseIf mTRABAJ.CategoriaFactor.Trim = "S" Then
                    Dim iDiasTrabajados As Double = mCONC.Item("DVIG").Total + mCONC.Item("DPEND").Total
                    iDiasTrabajados = iDiasTrabajados - mCONC.Item("DAUS").Total
                    mCONC.Item("58").Total = mTRABAJ.SueldoDiario * 0.03 * iDiasTrabajados
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to companies "009" and "012", category "S" and at least one DNOM day. A
    ''' captured Cap1 wins. Otherwise it tops the month's accumulated 58A up to 69, so 40 already
    ''' taken gives 29; at 69 or more the Total is left unchanged.
    ''' </summary>
    Function d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mTRABAJ As CLS_TRABAJADORc = mTRABAJADOR
            If (mTRABAJ.ClaveCompania.Trim = "009" Or mTRABAJ.ClaveCompania.Trim = "012") AndAlso mTRABAJ.CategoriaFactor.Trim = "S" And mCONC.Item("DNOM").Total >= 1 Then
                If mCONC.Item("58A").Capturado = True Then
                    mCONC.Item("58A").Total = mCONC.Item("58A").Cap1
                Else
                    'Cuota  Sindical 
                    If ANUALES.Item("58A").AcumuladoMensual < 69 Then
                        mCONC.Item("58A").Total = ((69 - ANUALES.Item("58A").AcumuladoMensual))
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same gating as d_58A, but the top-up target is 5, so 2 already taken this month gives 3.
    ''' </summary>
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mTRABAJ As CLS_TRABAJADORc = mTRABAJADOR
            If (mTRABAJ.ClaveCompania.Trim = "009" Or mTRABAJ.ClaveCompania.Trim = "012") AndAlso mTRABAJ.CategoriaFactor.Trim = "S" And mCONC.Item("DNOM").Total >= 1 Then
                If mCONC.Item("58B").Capturado = True Then
                    mCONC.Item("58B").Total = mCONC.Item("58B").Cap1
                Else
                    'OTROS DESCUENTOS SINDICAL
                    If ANUALES.Item("58B").AcumuladoMensual < 5 Then
                        mCONC.Item("58B").Total = ((5 - ANUALES.Item("58B").AcumuladoMensual))
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Housing insurance 66 applies only when credit 56 has a nonzero Total this period, so it must
    ''' follow the 56 calculation. A captured Cap1 wins. Otherwise the bimonthly accumulated 66 is
    ''' topped up to PolizaSeguroInfonavit, so a policy of 15 with 10 already taken gives 5; once
    ''' the policy is reached, 66 is 0.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   mANUALES As CLS_COLLECTION_CONCEPTOS)

        'SEGURO DE VIVIENDA
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES

            If mCONC.Item("56").Total <> 0 Then
                If mCONC.Item("66").Capturado = True Then
                    mCONC.Item("66").Total = mCONC.Item("66").Cap1
                ElseIf mANU.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                    mCONC.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANU.Item("66").AcumuladoBimestral
                Else
                    mCONC.Item("66").Total = 0
                End If
            Else
                mCONC.Item("66").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    Overridable Function c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim iDiasIncap As Integer = 0

            If mCONC.Item("DINCAP").Capturado Then
                mCONC.Item("DINCAP").Total = mCONC.Item("DINCAP").Cap1
            Else
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaInicial = mPER.FechaCorteInicial
                    FechaFinal = mPER.FechaCorteFinal
                Else
                    FechaInicial = mPER.FechaInicial
                    FechaFinal = mPER.FechaFinal
                End If

                'ACTUALIZA LA DE INICIO SI LA FECHA DE QUEDO "SIN SUELDO" ES MENOR A LA FECHA DE INICIO 
                If mTRABAJ.FechaUltimoMov >= FechaInicial And mTRABAJ.FechaUltimoMov <= FechaFinal Then FechaInicial = mTRABAJ.FechaUltimoMov

                Dim dtAusentismos As DataTable = mTRABAJ.GetAusentismos
                Dim filter As String
                If dtAusentismos IsNot Nothing Then
                    filter = "(fecha_ausentismo>=#" + Format(FechaInicial, "MM/dd/yyyy") + "#)" + _
                             " AND (fecha_ausentismo<=#" + Format(FechaFinal, "MM/dd/yyyy") + "#)" + _
                             " AND (tipo_ausentismo IN ('I'))"
                    ' Each matching row counts one day, and a Nothing absence table leaves 0.
                    iDiasIncap = dtAusentismos.Select(filter).Length
                End If
                mCONC.Item("DINCAP").Total = iDiasIncap
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unexcused absence days DIASF only when gPARAMS02.PagoVigencia is "NO"; with any other
    ''' value, and nothing captured, DIASF is left unchanged.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            Dim iDiasCalculo As Integer = 0

            If mCONC.Item("DIASF").Capturado Then
                mCONC.Item("DIASF").Total = mCONC.Item("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim FechaInicial As Date
                    Dim FechaFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = mPER.FechaCorteInicial
                        FechaFinal = mPER.FechaCorteFinal
                    Else
                        FechaInicial = mPER.FechaInicial
                        FechaFinal = mPER.FechaFinal
                    End If

                    'ACTUALIZA LA DE INICIO SI LA FECHA DE QUEDO "SIN SUELDO" ES MENOR A LA FECHA DE INICIO 
                    If mTRABAJ.FechaUltimoMov >= FechaInicial And mTRABAJ.FechaUltimoMov <= FechaFinal Then FechaInicial = mTRABAJ.FechaUltimoMov

                    ' The query matches cve146 against the trimmed worker key only, and each
                    ' gdtFALTAS row for the worker counts as one day.
                    Dim Query As String = "(cve146='" & mTRABAJ.Clave.Trim & "')"
                    iDiasCalculo = gdtFALTAS.Select(Query).Length

                    ' Payroll type "1" is capped at 6 days, so 8 rows count as 6.
                    If mTRABAJ.ClaveTipoNomina.Trim = "1" And iDiasCalculo > 6 Then
                        iDiasCalculo = 6
                    End If

                    mCONC.Item("DIASF").Cap1 = iDiasCalculo
                    mCONC.Item("DIASF").Total = iDiasCalculo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Days worked DVIG. A captured or nonzero Cap1 wins; otherwise it is the worker's
    ''' DiasTrabajados less vacation days DVAC, floored at 0.
    ''' </summary>
    Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    mSALDOS As CLS_SALDOS_COLLECTION,
                                    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABAJ As CLS_TRABAJADORc
        Try
            mTRABAJ = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'DIAS TRABAJADOS 
            If mCONC.Item("DVIG").Cap1 <> 0 Or mCONC.Item("DVIG").Capturado Then
                mCONC.Item("DVIG").Total = mCONC.Item("DVIG").Cap1
            ElseIf gPARAMS02.PagoConfianza Then
                ' Only month-end periods for worker types other than SA get the 15-day treatment;
                ' every other case subtracts DVAC from DiasTrabajados.
                If mTRABAJ.TipoTrabajador.Trim <> "SA" And mPER.IsMesFin Then
                    'SI LA QUINCENA O SEMANA NO TIENE EL DIA 31 SE DEBE TOMAR COMO 15 DIAS TRABAJADOS COMO SI SE HUBIESE TRABAJADO COMPLETA ****20/JULIO/2021*****
                    If mPER.Dias >= 15 And mTRABAJ.DiasTrabajados > 15 Then
                        ' Example: a 16-day month-end period with 16 days worked and 3 vacation
                        ' days gives 15 − 3 = 12, the same as a half-month with 15 days worked.
                        mCONC.Item("DVIG").Total = 15 - mCONC.Item("DVAC").Total
                    Else
                        mCONC.Item("DVIG").Total = mTRABAJ.DiasTrabajados - mCONC.Item("DVAC").Total
                    End If
                Else
                    mCONC.Item("DVIG").Total = mTRABAJ.DiasTrabajados - mCONC.Item("DVAC").Total
                End If
            Else
                mCONC.Item("DVIG").Total = mTRABAJ.DiasTrabajados - mCONC.Item("DVAC").Total
            End If
            ' A DVAC larger than the days worked would go negative, so DVIG is floored at 0.
            If mCONC.Item("DVIG").Total < 0 Then mCONC.Item("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJ.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE between FechaCorteInicial and
    ''' FechaCorteFinal into DAUS, then subtracts them from DVIG, floored at 0. Because it subtracts
    ''' from the DVIG already present, DVIG must be set first, and this must run only once per
    ''' calculation.
    ''' </summary>
    Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                      mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      mSALDOS As CLS_SALDOS_COLLECTION,
                                      mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DiasAusentismos As Integer
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim mPER As CLS_PERIODO = mPERIODO

            Dim mesfin As Integer
            Dim aniofin As Integer
            Dim diasfecha As Date
            Dim dtFecha As Date
            ' Month before the cut end; a January cut gives month 12 of the prior year.
            mesfin = mPER.FechaCorteFinal.Month.ToString - 1
            aniofin = mPER.FechaCorteFinal.Year.ToString
            If mesfin <= 0 Then
                mesfin = 12
                aniofin = aniofin - 1
            End If

            diasfecha = "23/" & mesfin & "/" & aniofin
            dtFecha = "22/" & mPER.FechaCorteFinal.Month.ToString & "/" & mPER.FechaCorteFinal.Year.ToString

            Dim dtAusentismos As DataTable = mTRAB.GetAusentismos

            If dtAusentismos IsNot Nothing Then
                Dim filter As String
                filter = "(fecha_ausentismo>=#" + Format(mPER.FechaCorteInicial, "MM/dd/yyyy") + "#)" + _
                         " AND (fecha_ausentismo<=#" + Format(mPER.FechaCorteFinal, "MM/dd/yyyy") + "#)" + _
                         " AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                ' Each matching row is one day, and a Nothing table leaves DiasAusentismos at 0.
                DiasAusentismos = dtAusentismos.Select(filter).Length
            End If

            'c.001 DIAS DE AUSENTISMO
            'FALTAS 
            mCONC.Item("DAUS").Total = 0
            mCONC.Item("DAUS").Total = DiasAusentismos

            mCONC.Item("DVIG").Total -= mCONC.Item("DAUS").Total

            If mCONC.Item("DVIG").Total < 0 Then mCONC.Item("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net cash TOTA = PERC − DEDU, rounded to a whole unit. The difference goes to REDO and into
    ''' DEDU, so PERC − DEDU still equals TOTA. For example, 1,234.56 rounds to 1,235, REDO is −0.44
    ''' and DEDU drops by 0.44. Math.Round rounds halves to even, so 1,234.50 gives 1,234 and REDO
    ''' 0.50.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'TOTAL EN EFECTIVO 
            mCONC.Item("TOTA").Total = mCONC.Item("PERC").Total - mCONC.Item("DEDU").Total
            Dim TotalEntero As Double = System.Math.Round(mCONC.Item("TOTA").Total, 0)
            Dim Redondeo As Double = mCONC.Item("TOTA").Total - TotalEntero
            Redondeo = System.Math.Round(Redondeo, 2)
            mCONC.Item("REDO").Total = Redondeo
            mCONC.Item("TOTA").Total = TotalEntero
            mCONC.Item("DEDU").Total += mCONC.Item("REDO").Total

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the indemnity exempt split to EXENTOS_INDEMNIZACION_G_; it must run after the 32,
    ''' 32A and 33 amounts are set.
    ''' </summary>
    Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the whole settlement in a fixed order. Day counters come first, then perceptions, then
    ''' the perception, exempt and taxable totals, then deductions and provisions, and last the
    ''' final totals and payment. Later steps read what earlier ones wrote, such as DVIG, DVAC,
    ''' PGR1, 45 and 56, so moving a call can change the results.
    ''' </summary>
    Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc, _
                         mPERIODO As CLS_PERIODO, _
                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         mSALDOS As CLS_SALDOS_COLLECTION, _
                         mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                         mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO, _
                         LiqPrestamos As Boolean)
        ' Day counters run first because perceptions and deductions read DVIG, DNOM, DVAC and the
        ' absence counts. The seventh-day counter runs only for SEMANAL periods. Vacation days 20A
        ' come before the 20B balance and prima 21, so 21's seed is in place. d_56 and d_66 run
        ' only when DVIG is above 0, and 66 follows 56 because it reads 56's Total.
        Try
            '----------------------CONCEPTOS DE FALTAS-POR SEGURIDAD ESTOS CORRERAN ANTES QUE LOS DEMAS---

            'c. 001
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'c. 003
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'c. 004
            'DIAS DE PERMISO SOLIDARIO
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'c. 005
            'DIAS PERMISO SIN SUELDO
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'c. 006
            'DIAS RETARDOS
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'c. 007
            'DIAS SUSPENDIDO 
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'c. 008
            'DIAS DE AUSENTISMOS
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'c. 009
            'DIAS PERMISO CON SUELDO 
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'c. 010
            'DIAS DESCANSO
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'c. 016
            'DIAS DE DESCANSO POR VACACIONES
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'c. 017
            ''DIAS DE VACACIONES
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'c. 018
            'DIAS TRABAJADOS 
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'c. 019
            'DIAS DE NOMINA 
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'SEPTIMO DIA PENDIENTE CUANDO ES SEMANAL
            If mPERIODO.Categoria.Trim = "SEMANAL" Then c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '---------------------FIN

            ' ----------------------------------------percepciones-------------------------------------
            'FINIQUITO
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            'SEPTIMO DIA
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'FALTA INJUSTIFICADA
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'INCAPACIDAD 
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'INCAPACIDAD 
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'INCAPACIDAD  
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'PERMISO SOLIDARIO 
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'PERMISO SIN SUELDO 
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'RETARDOS
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'SUSPENDIDO
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            'PERMISO CON SUELDO 
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'PERMISO POR PATERNIDAD
            p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'COMISIONES 
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            '4 PORTE DE CUARTOS EXTRAS 
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'DIAS PENDIENTES PARA PAGAR F09 (FACTORES POR EXCEL)                                                                        
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'REMBOLSO INFONAVIT 
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'HORAS EXTRAS 
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            'TURNOS DOBLES
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'PRIMA DOMINICAL 
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'VACACIONES FINIQUITO
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'VACACIONES PROPORCIONAL
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            'LIQ SALDO VACACIONES
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            'PRIMA VACACIONAL
            p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            'PREMIO X PRODUCTIVIDAD 
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'OTRAS PERCEPCIONES  
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            'AGUINALDO PROPORCIONAL 
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            'INDEMNIZACION 
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            '20 DIAS POR AÑO 
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            'GRATIFICACION POR RETIRO DE PERSONA 
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'PRIMA ANTIGUEDAD
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            'EXENTOS INDEMNIZA
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'PREMIO DE PUNTUALIDAD A 
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'PREMIO DE ASISTENCIA A 
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'FONDO DE AHORRO 
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            'VALES DE DESPENSA
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'SUBSIDIO INCAPACIDAD 
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'PREVISION SOCIAL 
            c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'LIQUIDACIONES
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            ' 49Z and 49Y each read only their own inputs and saldos, and both must precede the
            ' PERC total that follows.
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            'AJUSTE DE SUELDOS NETOS 
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Every amount that feeds the taxable base must be computed before the PERC, EXEN and
            ' PGR1 totals below, and those totals must precede d_51, which computes the tax. The
            ' "F" argument is the same flag given to p_01_Sueldo and p_42_FondoAhorro.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            '49A. TOTAL_OTRAS_PERCEPCIONES
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'TOTAL PERCEPCIONES
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'EXENTOS
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            'PERCEPCIONES GRAVADAS 
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'SaldoS Y DEDUCCIONES
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            '-----------------------------------DEDUCCIONES-------------------------------------

            'ISPT PROYECTA
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            'REGLAMENTO 86
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'REGLAMENTO 79
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            'FI 2023
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'VALES DE DESPENSA FINIQUITO
            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'LIQUIDACION F.A. TRABAJADOR
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            'PENSION ALIMENTICIA 
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ''CREDITO INFONAVIT 
            If mCONCEPTOS.Item("DVIG").Total > 0 Then d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'CUOTA SINDICAL 
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            'COMEDOR EMPLEADOS
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            'ANTICIPO DE SUELDO
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'SEGURO DE VIVIENDA
            If mCONCEPTOS.Item("DVIG").Total > 0 Then d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            'd_90Z Ajustes al final del Proceso
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '--------------------------------------PROVISIONES------------------------------------------
            'PROVISION IMSS
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'PROVISION INFONAVIT
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'AGUINALDO
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'PROVISION VACACIONES
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'PROVISION SAR
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'PROVISION PRIMA VACACIONAL
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ''PERCEPCIONES
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ''DEDUCCIONES
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ''CHEQUE
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '57MostrarDosPorCientoCalculoSN
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' Shows the error and then rethrows, so the caller sees the failure; the concept
            ' methods above only show theirs.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            Throw
        End Try
    End Sub



#End Region
End Class
