' Computes an employee's settlement payroll in one concept collection keyed by concept code. Each
' formula uses captured input (Capturado and Cap1 to Cap3) when present. Otherwise it derives
' Total from one of these sources: the daily wage, the settlement record, the period dates,
' balances in the saldo collection, or yearly accumulations in a second concept collection. Global
' parameters in gPARAMS02 supply the UMA and minimum-wage bases, fixed amounts and switches.
' Several formulas add their taxable part into PGR1 or fold their amount into another concept.
' ProcesarCalculoFiniquito runs everything as one pass: day counts, earnings, exempt and taxable
' totals, tax, deductions, provisions and the final percepciones and deducciones totals.
Imports LORVAVEX.ESPIRIT.ALERTAS
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Formulas used only for settlements, built on CLS_CRYSTAL_LANRANIA_512. Functions exchange results
''' only through keyed entries in the shared concept collection, so their call order in
''' ProcesarCalculoFiniquito is part of the logic. Each function shows its own errors in a message
''' box and returns Nothing, and the run continues with partial values.
''' </summary>
Public Class CLS_CRYSTAL_LANRANIA_512_fin
    Inherits CLS_CRYSTAL_LANRANIA_512

    Private OPERACION As String

    ''' <summary>
    ''' The constructor sets nothing; every formula works only on the collections and records passed
    ''' to it and on the gPARAMS02 parameters.
    ''' </summary>
    Public Sub New()

    End Sub

#Region "FORMULAS CONCEPTOS DE FINIQUITOS SOLO PARA FINIQUITOS postdatado 07022024"


#End Region

#Region "Percepciones"

#Region "inicio formulas nuevas postdatado 07022024"


    ''' <summary>
    ''' Prices overtime concepts 10 and 11 and the day-based concepts 17 and 18, then splits 10, 17
    ''' and 18 into Exento and Gravado against one shared cap, adding each taxable part to PGR1. The
    ''' cap is five days of UMA_Diario or SalarioMinimoDf, chosen per concept by its Exento_UMA
    ''' flag, and doubled when 10's Cap1 reaches 9. Concept 17 only gets what 10 left of that cap,
    ''' through EX10, and 18 gets what 10 and 17 left, through EX10 and EX17, so the blocks must
    ''' keep this order.
    ''' </summary>
    Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTRABAJADORL As CLS_TRABAJADOR
                mTRABAJADORL = mTRABAJADOR


                'CONCEPTOS A SUMAR EN EL ACUMULADO DE LA PREDEFINIDA PGR1 
                ' DETERMINACION DE 1 * FIN DE MARZO: NO SE SUMAN  PGR1 
                ' DETERMINACION DE 3 * FIN DE MARZO: NO SE SUMAN  PGR1 
                ' PAGO DOBLE:  NO SE SUMA A PREDEFINIDA PGR1 AUN CUANDO SI SE SUMA PEO NO SE CONSIDERA


                .Item("10").Total = 0
                ' Resetting 11 and EX10 here means a concept not captured this run ends at zero,
                ' and EX10 is zero when the 17 and 18 blocks subtract it from their cap.
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                'F= 1<9 Hrs extras dobles
                'F= 1>9 Hrs extras triples
                Dim iDobles As Integer
                ' iDobles multiplies every cap below: 10's Cap1 under 9 gives 1, and 9 or more
                ' gives 2, so Cap1 = 6 keeps a 500 cap at 500 while Cap1 = 12 lifts it to 1000. It
                ' is taken from 10 even when 10 is not captured, and 17 and 18 use the same
                ' factor.
                iDobles = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then
                    ' Hours mode: Cap1 holds hours and Cap2 is zero, paid at SueldoDiario / 8 per
                    ' hour, doubled; with SueldoDiario 400 and Cap1 3 that is 50 × 2 × 3 = 300.
                    ' When Cap1 and Cap2 are both nonzero, neither branch runs and Total stays at
                    ' the zero set above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = (mTRABAJADORL.SueldoDiario / 8) * 2 * .Item("10").Cap1


                    End If
                    ' Amount mode: Cap2 is taken as the finished amount, with no hourly rate
                    ' applied.
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then '***
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    Dim Uma As Double

                    ' Example: with Exento_UMA set and UMA_Diario 100, Uma is 500, and 1000 once
                    ' iDobles is 2. The Dim sits inside each If, so each of the three blocks
                    ' declares and fills its own Uma.
                    Uma = ((IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))) * 5
                    Uma = Uma * iDobles


                    ' A worker on the minimum wage or less has the whole amount exempt and Gravado
                    ' zero, EX10 equals Total, and nothing is added to PGR1.
                    If mTRABAJADORL.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total

                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                    Else


                        ' Half of the amount is exempt while that half fits under the cap. With
                        ' Total 300 and Uma 500, half is 150, so EX10 and Exento are 150, Gravado
                        ' is 150 and PGR1 rises by 150. With Total 1200 the half, 600, exceeds
                        ' 500, so the else branch exempts 500 and adds 700 to PGR1.
                        If (.Item("10").Total / 2) <= Uma Then

                            .Item("EX10").Total = (.Item("10").Total / 2)
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total / 2)
                            .Item("10").Exento = (.Item("10").Total / 2)

                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        Else

                            .Item("EX10").Total = Uma

                            ' Total minus Uma is the same figure as the Gravado set two statements
                            ' below, so PGR1 receives exactly the taxable part.
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total - Uma)
                            .Item("10").Exento = Uma

                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If

                    End If

                End If

                If .Item("11").Capturado Then

                    ' Triple hours use only Cap1, as hours at three times the hourly rate: 400 / 8
                    ' × 3 × 2 hours = 300. There is no amount mode and no exempt part, so the
                    ' whole Total goes to PGR1 and no EX entry is written.
                    .Item("11").Total = (mTRABAJADORL.SueldoDiario / 8) * 3 * .Item("11").Cap1

                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ' Unlike 10, concepts 17 and 18 multiply SueldoDiario itself rather than an hourly
                ' rate, so Cap1 counts days: 400 × 2 × 1.5 = 1200.
                If .Item("17").Capturado Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = mTRABAJADORL.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then '***
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    Dim Uma As Double
                    Uma = ((IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))) * 5
                    Uma = Uma * iDobles


                    If mTRABAJADORL.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                    Else
                        ' The cap already used by 10 counts against 17. Example: Uma 500, EX10 150
                        ' and a 17 Total of 800 give a half of 400. Because 400 + 150 = 550
                        ' exceeds 500, EX17 and Exento become 350, Gravado 450, and PGR1 rises by
                        ' 450.
                        If ((.Item("17").Total) / 2) + .Item("EX10").Total <= Uma Then

                            .Item("EX17").Total = (.Item("17").Total) / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total) / 2
                            .Item("17").Exento = (.Item("17").Total) / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                        Else
                            .Item("EX17").Total = Uma - .Item("EX10").Total
                            ' PGR1 receives 17's Total less its exempt part, the same figure
                            ' written to Gravado two statements below.
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = Uma - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If

                    End If

                End If
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = mTRABAJADORL.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then '***
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    Dim Uma As Double
                    Uma = ((IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))) * 5
                    Uma = Uma * iDobles
                    If mTRABAJADORL.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else

                        ' 18 sees the cap left after both EX10 and EX17. Continuing the example,
                        ' the 500 is already filled by 150 and 350, so any nonzero 18 amount takes
                        ' the else branch, with an exempt part of zero, and is fully taxable.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= Uma Then
                            .Item("EX18").Total = (.Item("18").Total / 2)
                            .Item("PGR1").Total = .Item("PGR1").Total + ((.Item("18").Total) / 2)
                            .Item("18").Exento = (.Item("18").Total / 2)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = Uma - .Item("EX10").Total - .Item("EX17").Total

                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = Uma - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sunday premium 19 is the number of Sundays times SueldoDiario times
    ''' gPARAMS02.PrimaDominical. One UMA_Diario or SalarioMinimoDf per Sunday is exempt, and the
    ''' excess is added to PGR1. Cap2 is a count that skips every eligibility check. Cap1 is a count
    ''' that first passes the worker-type, department, position and rest-day exclusions.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTRABAJADORL As CLS_TRABAJADORc
            mTRABAJADORL = mTRABAJADOR

            With mCONCEPTOS
                ' When Cap1, Cap2 and Capturado are all empty the concept is left exactly as it
                ' was; when Capturado is set but both counts are zero, neither inner branch runs
                ' either.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                    If .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim Uma As Double
                        Uma = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Example: SueldoDiario 400, PrimaDominical 0.25 and Cap2 2 give a Total
                        ' of 200. With a base of 100 the exempt ceiling is 200; Total is not
                        ' greater, so all 200 is exempt. At SueldoDiario 600 the Total is 300, of
                        ' which 200 is exempt and 100 goes to Gravado and PGR1.
                        If .Item("19").Total > (Uma * .Item("19").Cap2) Then
                            .Item("EX19").Total = (Uma * .Item("19").Cap2)
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (Uma * .Item("19").Cap2))
                            .Item("19").Exento = (Uma * .Item("19").Cap2)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then


                        'Note: Checamos que el tipo de trabajador pueda pagar prima.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) <> 0 Then
                            ' Excluded workers lose the Capturado flag and the function returns at
                            ' once; Total, Exento, Gravado and EX19 keep whatever values they held
                            ' before this call.
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        'Note: Checamos que el depto pueda pagar prima.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        'Note: Checamos que el puesto pueda pagar prima.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        ' The rest-day test compares the trimmed text of either rest day exactly
                        ' with DOMINGO.
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim Uma As Double
                        Uma = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > (Uma * .Item("19").Cap1) Then
                            .Item("EX19").Total = (Uma * .Item("19").Cap1)
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (Uma * .Item("19").Cap1))
                            .Item("19").Exento = (Uma * .Item("19").Cap1)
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
    ''' Proportional vacation 20A. Captured input wins: Cap1 days times SueldoDiario, or Cap2 as an
    ''' amount. Otherwise F09 settlements take days from the FactoresDiferentes table by completed
    ''' years. Every other key prorates PrestacionVacaciones over the days since the last
    ''' anniversary. Whatever Cap1 ends with is copied into DVACF. When 21 is free, that Cap1 also
    ''' goes into 21 with Capturado set, which routes p_21_PRIMA_VACACIONAL_FIN_ to its captured
    ''' formula.
    ''' </summary>
    Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        '***************************************************************************
        '* Proposito: Calcula Los VACACIONES PROPORCIONALES
        '* b Se toma el tiempo trabajadoen el periodo para hacer el pago
        '
        Dim mTRABAJADORL As CLS_TRABAJADORc
        mTRABAJADORL = mTRABAJADOR

        Dim mCONCEPTOSL As CLS_COLLECTION_CONCEPTOS
        mCONCEPTOSL = mCONCEPTOS


        Try

            ' The captured path leaves Exento zero and, unlike the prorated path, adds nothing to
            ' PGR1; it also leaves 21 untouched, so a prima vacacional captured by hand keeps its
            ' flag and values.
            If mCONCEPTOSL.Item("20A").Capturado Then
                If mCONCEPTOSL.Item("20A").Cap1 <> 0 Then
                    mCONCEPTOSL.Item("20A").Total = (mCONCEPTOSL.Item("20A").Cap1 * mTRABAJADORL.SueldoDiario)
                Else
                    mCONCEPTOSL.Item("20A").Total = mCONCEPTOSL.Item("20A").Cap2
                End If
                mCONCEPTOSL.Item("20A").Exento = 0
                mCONCEPTOSL.Item("20A").Gravado = mCONCEPTOSL.Item("20A").Total - mCONCEPTOSL.Item("20A").Exento
            Else
                '********************************************************
                '*PAGO VACACIONES PROPORCIONALES  OR AUT PAGO VACACIONES  
                '********************************************************

                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                    '----
                    mCONCEPTOS.Item("21").Cap1 = 0
                    ' Clearing 21 here is what lets the block after the If copy this run's
                    ' vacation days into it.
                    mCONCEPTOS.Item("21").Capturado = False
                    '--

                    Dim Vac_Dif As Double = 0
                    Dim UAniv As Date
                    ' fnUltimoAniversario gives an anniversary of FechaIngreso; when that date
                    ' lies after FechaBaja, the next statements step back one year so counting
                    ' starts at the anniversary before the leave date.
                    UAniv = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                    'Fecha de termino
                    If mFINIQUITO.FechaBaja < UAniv Then
                        UAniv = DateAdd(DateInterval.Year, -1, UAniv)
                    End If

                    Dim dDiasAño As Integer
                    ' Example: anniversary 10 March and leave 5 September of the same year give a
                    ' DateDiff of 179 days, plus 1 for the leave day itself, 180.
                    dDiasAño = DateDiff(DateInterval.Day, UAniv, mFINIQUITO.FechaBaja) + 1 'se incluye el ultimo dia

                    'NOTA SI NO TIENE DIAS NO PASA DE AQUI 
                    'VACACIONES PROPORCIONALES 


                    Dim Dias As Double
                    Dim Suma As Double

                    Dim VacDiv As Double
                    Dim Monto As Double
                    Dim PrimaVac As Double
                    Dim TotalAnterior As Double

                    ' Daily accrual: PrestacionVacaciones 12 gives 12 / 365 ≈ 0.0329 days per day
                    ' worked. Over 180 days that is about 5.918 days, and at SueldoDiario 400 a
                    ' Monto of about 2367.12.
                    VacDiv = mTRABAJADORL.PrestacionVacaciones / 365
                    Dias = dDiasAño     'Dias trabajados
                    ' Vac_Dif is declared zero and never changed, so Suma is only the prorated
                    ' share.
                    Suma = Vac_Dif      'vacaciones ya pagadas
                    Suma = Suma + (VacDiv * Dias)
                    Monto = Suma * mTRABAJADORL.SueldoDiario
                    TotalAnterior = mCONCEPTOSL.Item("20A").Total
                    PrimaVac = Monto * (mTRABAJADORL.PrestacionPrimaVacacional / 100)

                    ' Cap1 keeps the fractional day count, which is later copied to DVACF and 21;
                    ' Total is the money amount, added whole to PGR1 and fully taxable.
                    mCONCEPTOSL.Item("20A").Cap1 = Suma
                    mCONCEPTOSL.Item("20A").Total = Monto
                    mCONCEPTOSL.Item("PGR1").Total = mCONCEPTOSL.Item("PGR1").Total + Monto
                    mCONCEPTOSL.Item("20A").Exento = 0
                    mCONCEPTOSL.Item("20A").Gravado = mCONCEPTOSL.Item("20A").Total - mCONCEPTOSL.Item("20A").Exento


                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then 'VACACIONES PROPORCIONALES LIQUIDACION 
                    '----
                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False
                    '--

                    Dim dDiasAño As Integer

                    ' F09 counts whole years of service. The integer division truncates: 548 days
                    ' gives 1, and 730 days gives 2.
                    dDiasAño = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1 'se incluye el ultimo dia

                    dDiasAño = dDiasAño \ 365
                    dDiasAño = Convert.ToInt32((Decimal.Truncate(dDiasAño)))
                    ' At least one year is used for the table lookup, so a leave after 200 days of
                    ' service reads the row for year 1, the same as a leave after 400 days.
                    dDiasAño = IIf(dDiasAño <= 0, 1, dDiasAño)

                    Dim Monto As Double
                    Monto = 0
                    Dim dtf As DataRow
                    Dim dataf As DataTable
                    ' FactoresDiferentes is queried with the company key, the fixed codes SAE and
                    ' SA, and the year count, and only the first row is read. An empty table makes
                    ' Rows(0) throw, which the Catch reports, leaving 20A unchanged and DVACF
                    ' unset.
                    dataf = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", dDiasAño)
                    If dataf IsNot Nothing Then
                        dtf = dataf.Rows(0)
                        ' A null VACACIONES_DIF yields zero days. Monto is a day count here: Cap1
                        ' takes the days and Total is days times SueldoDiario, fully taxable.
                        ' Unlike the prorated branch, nothing is added to PGR1.
                        Monto = IIf(Not IsDBNull(dtf.Item("VACACIONES_DIF")), dtf.Item("VACACIONES_DIF"), 0)
                    End If

                    mCONCEPTOS.Item("20A").Cap1 = Monto
                    mCONCEPTOS.Item("20A").Total = Monto * mTRABAJADORL.SueldoDiario
                    mCONCEPTOS.Item("20A").Exento = 0
                    mCONCEPTOS.Item("20A").Gravado = mCONCEPTOS.Item("20A").Total - mCONCEPTOS.Item("20A").Exento

                End If 'clave f09
            End If
            ' DVACF mirrors 20A's Cap1 from whichever branch ran; in captured amount mode that
            ' Cap1 may be zero.
            mCONCEPTOS.Item("DVACF").Total = mCONCEPTOSL.Item("20A").Cap1
            ' 21 is seeded only when it has no Cap3, is not captured and has a zero Cap1. Both
            ' computed paths have just cleared 21, so there the seed applies unless Cap3 is set.
            ' The copied days, with Capturado True, then drive the captured prima vacacional
            ' formula.
            If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    mCONCEPTOS.Item("21").Cap1 = mCONCEPTOSL.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the remaining vacation balance as concept 20B: days times SueldoDiario, with no exempt
    ''' part and nothing added to PGR1. Days come from Cap1 when captured, or from the worker's
    ''' gdtVACACIONESSALDOS row when PagaVac is SI; otherwise the concept ends at zero.
    ''' </summary>
    Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim DiasLiqui As Integer = 0
        Dim PrestVaca As Integer = 0
        Dim dvac As Integer = 0

        Try
            With mCONCEPTOS

                If .Item("20B").Capturado Then
                    ' CInt rounds to the nearest whole day with halves to even, so a captured 2.5
                    ' pays 2 days and 3.5 pays 4. Cap2 and Cap3 are then rewritten to zero from
                    ' the untouched locals.
                    DiasLiqui = CInt(.Item("20B").Cap1)
                ElseIf mFINIQUITO.PagaVac = "SI" Then
                    Dim drr() As DataRow
                    ' Single quotes in the worker key are doubled so the filter expression stays
                    ' well formed; when several rows match only the first is used, and no match
                    ' leaves all three values at zero.
                    drr = MOD_TABLAS.gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                    If drr.Length > 0 Then
                        ' A DBNull in SALDO, PRESTACION or DURACION cannot convert to Integer and
                        ' throws, so the Catch reports it and 20B keeps its prior values.
                        DiasLiqui = drr(0).Item("SALDO")
                        PrestVaca = drr(0).Item("PRESTACION")
                        dvac = drr(0).Item("DURACION")
                        .Item("20B").Cap1 = DiasLiqui
                        .Item("20B").Cap2 = PrestVaca
                        .Item("20B").Cap3 = dvac ''SEGUN ESO NO HACE FALTA VERIFICAR EN ETVACSALD 

                    End If
                End If
                ' These assignments run on every path, so the balance lookup only fills the
                ' locals, and a captured Cap1 is replaced by its rounded form.
                .Item("20B").Cap1 = DiasLiqui 'SALDO_VACACIONES
                .Item("20B").Cap2 = PrestVaca
                .Item("20B").Cap3 = dvac
                .Item("20B").Total = DiasLiqui * mTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses between the captured and proportional prima vacacional formulas: captured when 21 is
    ''' flagged or has a Cap3. Because p_20A_VacacionesProporcion normally sets 21's Capturado, it
    ''' must run first for the proportional route to be skipped.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then '***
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
    ''' Proportional Christmas bonus (30) for the leave's calendar year, or table days for F09. It
    ''' is then split against the yearly exempt cap.
    ''' </summary>
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim mCONCEPTOSL As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOSL = mCONCEPTOS

            Dim mTRABAJADORL As CLS_TRABAJADOR
            mTRABAJADORL = mTRABAJADOR

            ' The captured path takes Cap1, else Cap2, as a finished amount, not as days, and
            ' still passes through the exempt split at the end.
            If mCONCEPTOSL.Item("30").Capturado Then
                If mCONCEPTOSL.Item("30").Cap1 <> 0 Then
                    mCONCEPTOSL.Item("30").Total = mCONCEPTOSL.Item("30").Cap1
                ElseIf mCONCEPTOSL.Item("30").Cap2 <> 0 Then
                    mCONCEPTOSL.Item("30").Total = mCONCEPTOSL.Item("30").Cap2
                Else
                    mCONCEPTOSL.Item("30").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    'AGUINALDO
                    Dim FechaInicio As Date
                    ' The year is FechaBaja's. The string 01/01 parses the same under day-first
                    ' and month-first cultures.
                    FechaInicio = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)

                    'antiguedad
                    If mFINIQUITO.FechaIngreso >= FechaInicio Then
                        ' For a worker hired during the leave year, counting starts at the hire
                        ' date instead of 1 January.
                        FechaInicio = mFINIQUITO.FechaIngreso
                    End If

                    'buscar faltas injust
                    Dim Faltas As Integer = 0
                    Dim dtaus As DataTable
                    Dim drausS() As DataRow
                    Dim sql As String
                    dtaus = mTRABAJADORL.GetAusentismos
                    If dtaus IsNot Nothing Then
                        ' Counts absence rows of types F, P, X and S dated from FechaInicio to
                        ' FechaBaja inclusive, each row taken as one day; when GetAusentismos
                        ' returns Nothing, no days are deducted.
                        sql = "(fecha_ausentismo>=#" & Format(FechaInicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        drausS = dtaus.Select(sql)
                        Faltas = drausS.Length
                    End If

                    Dim Dias As Integer
                    Dim DiasDec As Integer
                    Dim Suma As Double
                    Dim Monto As Double

                    ' Example: start 1 January and leave 31 March in a leap year give a DateDiff
                    ' of 90, plus the leave day 91, minus 2 absences 89. PrestacionAguinaldo 15
                    ' then gives 15 / 365 × 89 ≈ 3.658 days, and at SueldoDiario 400 a Monto of
                    ' about 1463.01.
                    Dias = CInt(DateDiff(DateInterval.Day, FechaInicio, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1 - Faltas)
                    Suma = (mTRABAJADORL.PrestacionAguinaldo / 365)
                    DiasDec = Dias
                    Monto = Suma * DiasDec * mTRABAJADORL.SueldoDiario

                    ' Cap1 keeps the fractional day count and Total the money; this path adds
                    ' nothing to PGR1.
                    mCONCEPTOSL.Item("30").Cap1 = Suma * DiasDec
                    mCONCEPTOSL.Item("30").Total = Monto

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    Dim dDiasAño As Integer
                    dDiasAño = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1 'se incluye el ultimo dia
                    dDiasAño = dDiasAño \ 365
                    dDiasAño = Convert.ToInt32((Decimal.Truncate(dDiasAño)))
                    dDiasAño = IIf(dDiasAño <= 0, 1, dDiasAño)

                    ' Monto is an Integer here, so the table's AGUINALDO_DIF is rounded to whole
                    ' days with halves to even: 6.5 becomes 6 and 7.5 becomes 8. The F09 branch of
                    ' 20A keeps the fraction in a Double.
                    Dim Monto As Integer = 0
                    Dim dtf As DataRow
                    Dim dataf As DataTable
                    dataf = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", dDiasAño)
                    If dataf IsNot Nothing Then
                        dtf = dataf.Rows(0)
                        Monto = IIf(Not IsDBNull(dtf.Item("AGUINALDO_DIF")), dtf.Item("AGUINALDO_DIF"), 0)
                    End If

                    mCONCEPTOSL.Item("30").Cap1 = Monto
                    mCONCEPTOSL.Item("30").Total = Monto * mTRABAJADORL.SueldoDiario

                End If
            End If

            Dim UMA_Aguinaldo As Double

            ' Exempt room is 30 days of UMA_Diario or SalarioMinimoDf, per Exento_UMA, less what
            ' EX30 already accumulated this year, floored at zero. Example: a base of 100 gives
            ' 3000, and with 1000 accumulated, 2000 remains. A Total of 1463.01 is then fully
            ' exempt, while 2500 would split into 2000 exempt and 500 taxable.
            UMA_Aguinaldo = IIf(mCONCEPTOSL.Item("30").Exento_UMA, (gPARAMS02.UMA_Diario * 30), (gPARAMS02.SalarioMinimoDf * 30))
            UMA_Aguinaldo = UMA_Aguinaldo - mANUALES.Item("EX30").AcumuladoAnual
            UMA_Aguinaldo = IIf(UMA_Aguinaldo < 0, 0, UMA_Aguinaldo)

            ' The floor keeps the room from going negative, so the three branches cover every
            ' case. The taxable part is left in Gravado only; this function does not add it to
            ' PGR1.
            If (mCONCEPTOSL.Item("30").Total > UMA_Aguinaldo) And (UMA_Aguinaldo > 0) Then
                mCONCEPTOSL.Item("EX30").Total = UMA_Aguinaldo
                mCONCEPTOSL.Item("30").Exento = UMA_Aguinaldo
                mCONCEPTOSL.Item("30").Gravado = mCONCEPTOSL.Item("30").Total - mCONCEPTOSL.Item("30").Exento
            ElseIf (mCONCEPTOSL.Item("30").Total <= UMA_Aguinaldo) And (UMA_Aguinaldo > 0) Then
                mCONCEPTOSL.Item("EX30").Total = mCONCEPTOSL.Item("30").Total
                mCONCEPTOSL.Item("30").Exento = mCONCEPTOSL.Item("30").Total
                mCONCEPTOSL.Item("30").Gravado = mCONCEPTOSL.Item("30").Total - mCONCEPTOSL.Item("30").Exento
            ElseIf UMA_Aguinaldo = 0 Then
                mCONCEPTOSL.Item("EX30").Total = 0
                mCONCEPTOSL.Item("30").Exento = 0
                mCONCEPTOSL.Item("30").Gravado = mCONCEPTOSL.Item("30").Total - mCONCEPTOSL.Item("30").Exento
            End If


        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Indemnity 32. Outside F05, a captured entry pays Cap1 days of SueldoDiario, or else takes
    ''' Cap2 or Cap3 as an amount. Without capture it uses the first nonzero of AntiguedadMonto,
    ''' IndemnizacionMeses, IndeminizacionDias and AntiguedadDias from the settlement. If all four
    ''' are zero, Cap1 and Total are left as they were. For F05, captured or not, those settlement
    ''' fields are priced at Cap3 as the daily rate. Exento and Gravado are not set here.
    ''' </summary>
    Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")
                'CALCULO DE INDEMIZACION
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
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

                    If mFINIQUITO.ClaveFiniquito <> "F05" Then


                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' A settlement amount is stored as Total and converted back to days
                            ' for Cap1: AntiguedadMonto 36000 at SueldoDiario 400 gives Cap1 90.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto

                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months count as 30 days each: 3 months at 400 a day give Cap1 90 and
                            ' Total 36000.
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario

                        End If
                    Else 'F05

                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' Cap3 must already hold the daily rate here: AntiguedadMonto 30000
                            ' with Cap3 500 gives Cap1 60.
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
    ''' Indemnity 32A. Years come from Cap1 when captured, with Cap2 as Total, or otherwise from
    ''' AntiguedadDias / 365. For F03 settlements, or workers with Antiguedad of 15 or more, Cap1 is
    ''' recomputed as Anos × Antiguedad × 365. Total then becomes that many days of SueldoDiario,
    ''' overwriting a captured Total. Otherwise the captured or prior Total stays, and the whole
    ''' Total is taxable.
    ''' </summary>
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try

            Dim Uma As Double
            Uma = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim Anos As Double

            If mCONCEPTOS.Item("32A").Capturado Then
                Anos = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                'ANTIGUEDAD_APROX
                Anos = mFINIQUITO.AntiguedadDias
                Anos = Anos / 365
                ' A fraction of 0.49 or more rounds the years up, while a smaller fraction keeps
                ' the exact value instead of truncating: 1000 days give 2.74, which becomes 3, and
                ' 900 days give 2.466, which stays 2.466.
                If Anos - Decimal.Truncate(Anos) >= 0.49 Then
                    Anos = Decimal.Truncate(Anos) + 1
                Else
                    Anos = mFINIQUITO.AntiguedadDias / 365
                End If
            End If

            'Note: Checamos que las antiguedades por intervalo sean mayores a cero
            If Anos > 0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    ' Example: Anos 3 and Antiguedad 20 make Cap1 3 × 20 × 365 = 21900 and Total
                    ' 21900 times SueldoDiario. When both conditions hold, the second block writes
                    ' the same values again.
                    mCONCEPTOS.Item("32A").Cap1 = (Anos * (mTRABAJADOR.Antiguedad * 365))
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
                'Note: Si la antiguedad es mayor o igual a 15 no checamos nada
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = (Anos * (mTRABAJADOR.Antiguedad * 365))
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If
            ' Exento is fixed at zero, so Gravado equals Total on every path that reaches here.
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 32B only prices a captured Cap1 as an amount; otherwise Total stays as it was, and Exento
    ''' and Gravado are never written.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Seniority premium 33. The daily base is SueldoDiario, capped at twice UmaComp, which is
    ''' UMA_Diario or SalarioMinimoDf by AplicaUma. Captured input prices Cap1 days at that base, or
    ''' takes Cap2 as an amount. Otherwise, for F03 settlements or workers with Antiguedad of 15 or
    ''' more, Total is base × PrimaAntiguedad × rounded years. No exempt split is made here.
    ''' </summary>
    Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim UmaComp As Double
            UmaComp = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' Example: UmaComp 100 makes the cap 200; SueldoDiario 400 exceeds it, so 10
                    ' captured days pay 2000, while SueldoDiario 150 would pay 1500.
                    If mTRABAJADOR.SueldoDiario > (UmaComp * 2) Then
                        mCONCEPTOS.Item("33").Total = (mCONCEPTOS.Item("33").Cap1) * (UmaComp * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                Dim Anos As Double
                If mFINIQUITO.ClaveFiniquito = "F03" Then

                    'ANTIGUEDAD_APROX
                    Anos = mFINIQUITO.Antiguedad

                    ' Years round up from a fraction of 0.49 and are truncated below it: 5.6
                    ' becomes 6 and 5.48 becomes 5. With a base of 200 and PrimaAntiguedad 12, 6
                    ' years pay 200 × 12 × 6 = 14400.
                    If Anos - Decimal.Truncate(Anos) >= 0.49 Then
                        Anos = Decimal.Truncate(Anos) + 1
                    Else
                        Anos = Decimal.Truncate(Anos)
                    End If

                    If mTRABAJADOR.SueldoDiario > (UmaComp * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((UmaComp * 2) * mFINIQUITO.PrimaAntiguedad) * Anos
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * Anos
                    End If

                End If

                'Note: Si la antiguedad es mayor o igual a 15 no checamos nada
                If mTRABAJADOR.Antiguedad >= 15 Then
                    ' The threshold reads the worker's Antiguedad while the years come from the
                    ' settlement's Antiguedad; an F03 worker over the threshold gets the identical
                    ' result written twice.
                    Anos = mFINIQUITO.Antiguedad

                    If Anos - Decimal.Truncate(Anos) >= 0.49 Then
                        Anos = Decimal.Truncate(Anos) + 1
                    Else
                        Anos = Decimal.Truncate(Anos)
                    End If

                    If mTRABAJADOR.SueldoDiario > (UmaComp * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((UmaComp * 2) * mFINIQUITO.PrimaAntiguedad) * Anos
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * Anos
                    End If

                End If

            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Punctuality bonus 40B: a captured Cap1 replaces Total; otherwise the Total already in the
    ''' collection is kept. Either way that Total is added to PGR1 and made fully taxable, so
    ''' running this twice in one pass adds it to PGR1 twice.
    ''' </summary>
    Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '40B.- PREMIO PUNTUALIDAD ASISTENCIA (A), SOLO CHECA  CONVENIO Y PERSONAL
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Attendance bonus 41A: when captured, Cap2 wins over Cap1 and the amount is copied into 53E.
    ''' The Total, captured or carried in, is added to PGR1 with no exempt part.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '41A.- PREMIO ASISTENCIA (A) 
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
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Attendance bonus 41C prices Cap1 days at SueldoDiario and folds that amount into 40B.
    ''' p_40B_PREMIO_PUNTUALIDAD_A_FIN_ has already added 40B to PGR1 by then, so the 41C amount
    ''' reaches PGR1 only once, through the addition below.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim mTRABAJADORL As CLS_TRABAJADORc
                mTRABAJADORL = mTRABAJADOR

                '41C.- PREMIO ASISTENCIA (C)
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADORL.SueldoDiario
                    ' This adds the 41C amount to 40B's Total and resets its split.
                    .Item("40B").Total = .Item("40B").Total + .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings-fund payout 44, fully exempt. Captured input takes the first nonzero of Cap1, Cap2
    ''' and Cap3 as the amount. Otherwise Total is saldo entry 54 plus concept 42's Total for this
    ''' run. EX44 is assigned here and p_44A_LiquidacionFondoAhorroEmpresa adds to it, so this
    ''' function must run first.
    ''' </summary>
    Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                    ' With no 54 saldo entry, Total and Exento keep their earlier values before 42
                    ' is added. Example: a saldo of 5000 and a 42 Total of 200 give Total, Exento
                    ' and EX44 of 5200.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    .Total = .Total + mCONCEPTOS.Item("42").Total

                    .Exento = .Exento + mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rules as 44, but it reads saldo entry 54A and increases EX44 instead of replacing it.
    ''' Continuing the example, 54A's 5000 plus 42's 200 lifts EX44 to 10400. Concept 42's Total is
    ''' added to both 44 and 44A.
    ''' </summary>
    Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                    mCONCEPTOS.Item("EX44").Total = mCONCEPTOS.Item("EX44").Total + .Exento
                Else
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    .Total = .Total + mCONCEPTOS.Item("42").Total

                    .Exento = .Exento + mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = mCONCEPTOS.Item("EX44").Total + .Exento

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vouchers 45, mirrored in 49 with its exempt split. Days are DVIG plus SEPD plus DPEND, so
    ''' those day counts must be filled first. A captured Cap1 is the amount and is fully exempt.
    ''' Otherwise, workers whose type starts with S get ValesDespensaSc prorated by the days in the
    ''' period's month, and others get SueldoDiario × days × ValesDespensaCp. Exemption is capped at
    ''' 30 days of UMA_Diario or SalarioMinimoDf.
    ''' </summary>
    Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '*************************************************************************
        '* Proposito: calcular los vales de despensa del finiquito.
        '**************************************************************************
        Dim mTRABAJADORL As CLS_TRABAJADORc
        Try


            Dim mPERIODOL As CLS_PERIODO
            Dim mCONCEPTOSL As CLS_COLLECTION_CONCEPTOS

            mPERIODOL = mPERIODO
            mTRABAJADORL = mTRABAJADOR
            mCONCEPTOSL = mCONCEPTOS

            '*****************************************************************************
            '*
            'Aun so consideran los dias de vacaciones para calcular los vales de despensa


            CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADORL.Clave.Trim, mPERIODOL.Ejercicio, mPERIODOL.MesAcumula)
            CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADORL.Clave.Trim, mPERIODOL.Ejercicio, mPERIODOL.MesAcumula)


            Dim DiasQuincena As Integer
            Dim DiasBase As Double 'Dias para el calculo de vales
            Dim Monto As Double 'Monto de los vales
            Dim MontoMax As Double 'Monto maximo del vale actual
            Dim PorVal As Double 'Porcentaje del vale


            '-----------------------------------------------------------
            Dim DiasMesReal As Integer 'son la cantidad de dias del mes
            DiasMesReal = System.DateTime.DaysInMonth(Microsoft.VisualBasic.Year(mPERIODOL.FechaInicial), Microsoft.VisualBasic.Month(mPERIODOL.FechaInicial))
            ' CInt rounds with halves to even, so a DVIG of 14.5 days counts as 14.
            DiasQuincena = CInt(mCONCEPTOSL.Item("DVIG").Total)
            ' SE LE DEBE SUMAR LOS DIAS PENDIENTES   DVIG
            '  Y AUSENTISMOS                           DAUS
            '  Y DIAS DE INCAPACIDADES                 DINCAP
            '  Y SEPTIMO DIA                           SEPD
            '  Y DIAS PENDIENTES                       DPEND
            '  Y VACACIONES                            DVAC
            '  Y DIAS DE PERMISO CONSUELDO             DIASC
            '  PERO SI SE ACUMULAN Y NO SE PAGA SE DESCUENTAN
            '               PERMISOS SOLIDARIOS        DIASO
            DiasQuincena = CInt(DiasQuincena + mCONCEPTOSL.Item("SEPD").Total + mCONCEPTOSL.Item("DPEND").Total)

            '-----------------------------------------------------------
            Monto = IIf(mCONCEPTOSL.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30


            DiasBase = 0
            mCONCEPTOSL.Item("45").Total = DiasBase

            If mCONCEPTOSL.Item("45").Capturado Then
                DiasBase = mCONCEPTOSL.Item("45").Cap1
                mCONCEPTOSL.Item("45").Total = DiasBase

                ' The captured amount is written to 45, 49 and EX49 with 49's Gravado zero; 45's
                ' own Exento and Gravado are not touched on this path.
                mCONCEPTOSL.Item("49").Total = mCONCEPTOSL.Item("45").Total
                mCONCEPTOSL.Item("EX49").Total = DiasBase
                mCONCEPTOSL.Item("49").Exento = DiasBase
                mCONCEPTOSL.Item("49").Gravado = mCONCEPTOSL.Item("49").Total - mCONCEPTOSL.Item("49").Exento

            Else

                If Mid(mTRABAJADORL.TipoTrabajador.Trim, 1, 1) = "S" Then
                    PorVal = gPARAMS02.ValesDespensaSp
                    ' Example: ValesDespensaSc 1500, a 30-day month and 15 days give 1500 / 30 ×
                    ' 15 = 750. For other types, SueldoDiario 400, 15 days and ValesDespensaCp 0.1
                    ' give 600.
                    DiasBase = gPARAMS02.ValesDespensaSc / DiasMesReal * DiasQuincena
                Else
                    PorVal = gPARAMS02.ValesDespensaCp
                    DiasBase = (mTRABAJADORL.SueldoDiario * DiasQuincena * PorVal)
                End If

                mCONCEPTOSL.Item("45").Total = DiasBase
                ' MontoMax is the exempt part, the smaller of the voucher amount and the 30-day
                ' cap: with a base of 100 the cap is 3000, so 750 is fully exempt.
                MontoMax = IIf(mCONCEPTOSL.Item("45").Total <= Monto, mCONCEPTOSL.Item("45").Total, Monto)


                mCONCEPTOSL.Item("49").Total = mCONCEPTOSL.Item("45").Total
                mCONCEPTOSL.Item("EX49").Total = MontoMax
                mCONCEPTOSL.Item("49").Exento = MontoMax
                mCONCEPTOSL.Item("49").Gravado = mCONCEPTOSL.Item("49").Total - mCONCEPTOSL.Item("49").Exento
                ' 45's Gravado copies 49's taxable part; 45's Exento is not written here.
                mCONCEPTOSL.Item("45").Gravado = mCONCEPTOSL.Item("49").Total - mCONCEPTOSL.Item("49").Exento


            End If
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADORL.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Voucher complement 45A is fully taxable and added to PGR1. It is zeroed first, so without
    ''' capture it stays zero. A captured Cap2 is the amount. Otherwise Cap1 is a 30-day amount
    ''' prorated over the base days and capped at 30 days of UMA_Diario or SalarioMinimoDf, rounded
    ''' to whole units.
    ''' </summary>
    Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                Dim mTRABAJADORL As CLS_TRABAJADORc
                mTRABAJADORL = mTRABAJADOR

                Dim mANUALESL As CLS_COLLECTION_CONCEPTOS
                mANUALESL = mANUALES

                Dim mPERIODOL As CLS_PERIODO
                mPERIODOL = mPERIODO


                .Item("45A").Total = 0

                'UPDATE
                mTRABAJADORL.LoadKardexBasico()


                Dim DiasQuincena As Double
                DiasQuincena = System.DateTime.DaysInMonth(Microsoft.VisualBasic.Year(mPERIODOL.FechaInicial), Microsoft.VisualBasic.Month(mPERIODOL.FechaInicial))

                Dim DiasBase As Double
                ' Base days add worked, vacation, seventh-day and pending days, remove absences
                ' and add DIASO days: 15 + 0 + 2 + 0 − 3 + 0 = 14.
                DiasBase = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                DiasBase = DiasBase - mCONCEPTOS.Item("DAUS").Total
                DiasBase = DiasBase + mCONCEPTOS.Item("DIASO").Total

                Dim DiasBaseAna As Double
                DiasBaseAna = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                DiasBaseAna = DiasBaseAna - mANUALES.Item("DAUS").AcumuladoMensual
                DiasBaseAna = DiasBaseAna + mANUALES.Item("DIASO").AcumuladoMensual


                Dim Monto As Double  'UMA O CON LA 45 Capturado

                Monto = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                Monto = Math.Round(Monto, 0)

                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Example: Cap1 900 over 14 base days gives 900 / 30 × 14 = 420, under a
                        ' cap of 3000.
                        .Item("45A").Total = ((.Item("45A").Cap1 / 30) * DiasBase)
                        If .Item("45A").Total > Monto Then
                            .Item("45A").Total = Monto
                        End If
                    End If
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings-box payout 49Y: captured input takes the first nonzero Cap as the amount, otherwise
    ''' Total is read from the saldo collection when its 49Y entry exists; no exempt or taxable
    ''' split is written.
    ''' </summary>
    Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                Else
                    If mSALDOS.Item("49Y") IsNot Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Interest 49Z is priced only from captured input, taking the first nonzero Cap; without
    ''' capture Total is left as it was.
    ''' </summary>
    Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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

    '05 16 2020 ¨POSTDATADO NOTA CONSERVAR PARA USO DE INFORMACION 
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        ' Hands every argument on to CalculaISRFiniquitoIncisoC; because the method is
        ' Overridable, a derived class can substitute its own settlement tax step.
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 53 is a captured Cap1, or else 45's Total with negatives clipped to zero, so it
    ''' must run after p_45_ValesDespensa_FIN.
    ''' </summary>
    Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    If .Item("45").Total < 0 Then
                        .Item("53").Total = 0
                    Else
                        .Item("53").Total = .Item("45").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings-fund return 54B. Without capture it is saldo 54, plus saldo 54A (zero when absent),
    ''' plus twice concept 42, less what 54B accumulated this year: 5000 + 5000 + 400 − 1000 = 9400.
    ''' With no 54 entry, Total stays as it was even if 54A exists.
    ''' </summary>
    Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mACUMULADO As Double
            mACUMULADO = mANUALES.Item("54B").AcumuladoAnual   'Finiquito07022024 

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
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") IsNot Nothing, mSALDOS.Item("54A").Saldo, 0) + (mCONCEPTOS.Item("42").Total * 2) - mACUMULADO
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union fee 58 is reset to zero first; a captured Cap1 wins, and otherwise nothing is charged
    ''' unless DVIG is nonzero.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTOSL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORL As CLS_TRABAJADORc = mTRABAJADOR
            Dim mANUALESL As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim GravaUMS As Double
            GravaUMS = IIf(mCONCEPTOSL.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            mCONCEPTOSL.Item("58").Total = 0
            If mCONCEPTOSL.Item("58").Capturado Then
                mCONCEPTOSL.Item("58").Total = mCONCEPTOSL.Item("58").Cap1
            Else
                ' The test below groups as (category S, a nonzero CuotaSindicalMonto and a company
                ' outside the listed keys) or (company 005 with a branch other than 005). The
                ' second group alone charges the flat amount, whatever the category.
                If mCONCEPTOSL.Item("DVIG").Total <> 0 Then
                    'debe de checar si el departamento no es n o d para pagar cuotas 
                    If mTRABAJADORL.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADORL.ClaveCompania.Trim <> "001" And mTRABAJADORL.ClaveCompania.Trim <> "002" And mTRABAJADORL.ClaveCompania.Trim <> "003" And mTRABAJADORL.ClaveCompania.Trim <> "004" And mTRABAJADORL.ClaveCompania.Trim <> "006" And mTRABAJADORL.ClaveCompania.Trim <> "012" And mTRABAJADORL.ClaveCompania.Trim <> "009") Or (mTRABAJADORL.ClaveCompania.Trim = "005" And mTRABAJADORL.ClaveSucursal.Trim <> "005") Then
                        mCONCEPTOSL.Item("58").Total = gPARAMS02.CuotaSindicalMonto

                    ElseIf mTRABAJADORL.CategoriaFactor.Trim = "S" Then
                        If mTRABAJADORL.ClaveCompania.Trim = "003" Then
                            ' Listed companies in category S fall here. Company 003 pays 3 percent
                            ' of a day's wage per payroll day: 400 × 0.03 × 15 = 180.
                            mCONCEPTOSL.Item("58").Total = mTRABAJADORL.SueldoDiario * 0.03 * mCONCEPTOSL.Item("DNOM").Total
                        End If
                        If mTRABAJADORL.ClaveCompania.Trim = "009" And mCONCEPTOSL.Item("DNOM").Total > 0 Then
                            ' Company 009 pays twice CuotaSindicalMonto less 58A's monthly
                            ' accumulation from mANUALES; other listed companies pay nothing.
                            mCONCEPTOSL.Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - mANUALESL.Item("58A").AcumuladoMensual
                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 58A applies only to companies 009 and 012, in category S, with at least one payroll
    ''' day. A captured Cap1 is used as is. Otherwise it tops the month up to 69, so 40 already
    ''' accumulated gives 29. At 69 or more, Total is left as it was, not zeroed.
    ''' </summary>
    Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try


            Dim mCONCEPTOSL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUALESL As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mTRABAJADORL As CLS_TRABAJADORc = mTRABAJADOR

            '*****************************************************************************

            If mTRABAJADORL.ClaveCompania.Trim = "009" Or mTRABAJADORL.ClaveCompania.Trim = "012" Then


                If mTRABAJADORL.CategoriaFactor.Trim = "S" And mCONCEPTOSL.Item("DNOM").Total >= 1 Then
                    If mCONCEPTOSL.Item("58A").Capturado Then
                        mCONCEPTOSL.Item("58A").Total = mCONCEPTOSL.Item("58A").Cap1
                    ElseIf mANUALESL.Item("58A").AcumuladoMensual < 69 Then
                        mCONCEPTOSL.Item("58A").Total = 69 - mANUALESL.Item("58A").AcumuladoMensual

                    End If
                End If 'Incidencias que debe tomar 
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rules as 58A with a monthly top-up to 5: 2 already accumulated gives 3.
    ''' </summary>
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTOSL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUALESL As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mTRABAJADORL As CLS_TRABAJADORc = mTRABAJADOR

            If mTRABAJADORL.ClaveCompania.Trim = "009" Or mTRABAJADORL.ClaveCompania.Trim = "012" Then
                If mTRABAJADORL.CategoriaFactor.Trim = "S" And mCONCEPTOSL.Item("DNOM").Total >= 1 Then
                    If mCONCEPTOSL.Item("58B").Capturado Then
                        mCONCEPTOSL.Item("58B").Total = mCONCEPTOSL.Item("58B").Cap1

                    ElseIf mANUALESL.Item("58B").AcumuladoMensual < 5 Then
                        mCONCEPTOSL.Item("58B").Total = 5 - mANUALESL.Item("58B").AcumuladoMensual
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Housing insurance 66 is charged only while concept 56 is nonzero, and the caller runs it
    ''' only when DVIG is positive. Captured input takes the first nonzero Cap, falling back to
    ''' Cap1, which is zero there. Otherwise it tops the bimonthly accumulation up to
    ''' PolizaSeguroInfonavit: 15 with 5 already taken gives 10, and nothing once reached.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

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
                        If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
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
    ''' Overdraft 99 is priced only from a captured Cap1; otherwise Total stays as it was.
    ''' </summary>
    Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORL As CLS_TRABAJADORc
        Dim mCONCEPTOSL As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOL As CLS_PERIODO

        Dim pdInicial As Date
        Dim pdFinal As Date
        Dim DtDatos As DataTable
        Dim DrDatos As DataRow()
        Dim Sql As String
        Dim ValFalta As Integer


        Try
            ValFalta = 0
            mTRABAJADORL = mTRABAJADOR
            mCONCEPTOSL = mCONCEPTOS
            mPERIODOL = mPERIODO

            'Note: GAP200210P13 capturado manualmente
            If mCONCEPTOSL.Item("DINCAP").Capturado Then
                mCONCEPTOSL.Item("DINCAP").Total = mCONCEPTOSL.Item("DINCAP").Cap1
            Else
                'Note: GAP200210P13 fechas usadas para buscar el ausentismo.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    pdInicial = mPERIODOL.FechaCorteInicial
                    pdFinal = mPERIODOL.FechaCorteFinal
                Else
                    pdInicial = mPERIODOL.FechaInicial
                    pdFinal = mPERIODOL.FechaFinal
                End If

                'OBTINENE FECHA SEGUN SU ESTATUS" "TERMINADO FECHA BAJA"
                If mTRABAJADORL.FechaUltimoMov >= pdInicial And mTRABAJADORL.FechaUltimoMov <= pdFinal Then
                    pdInicial = mTRABAJADORL.FechaUltimoMov
                End If

                DtDatos = mTRABAJADOR.GetAusentismos

                If DtDatos IsNot Nothing Then
                    Sql = "(fecha_ausentismo>=#" & Format(pdInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(pdFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))" ' TABLA ETAUSEN
                    DrDatos = DtDatos.Select(Sql)
                    ValFalta = DrDatos.Length
                End If


                mCONCEPTOSL.Item("DINCAP").Total = ValFalta

            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unexcused absences DIASF are a captured Cap1, or, only when PagoVigencia is NO, the number
    ''' of gdtFALTAS rows whose cve146 equals the worker key. That count is capped at 6 for
    ''' ClaveTipoNomina 1, so 8 rows count as 6. With another PagoVigencia value and no capture,
    ''' DIASF is left as it was.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORL As CLS_TRABAJADORc
        Dim mCONCEPTOSL As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOL As CLS_PERIODO

        Dim pdInicial As Date
        Dim pdFinal As Date
        Dim Sql As String
        Dim ValFalta As Integer
        Dim DrDatos As DataRow()

        Try
            ValFalta = 0
            mTRABAJADORL = mTRABAJADOR
            mCONCEPTOSL = mCONCEPTOS
            mPERIODOL = mPERIODO


            If mCONCEPTOSL.Item("DIASF").Capturado Then
                mCONCEPTOSL.Item("DIASF").Total = mCONCEPTOSL.Item("DIASF").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    'Note: GAP200210P13 fechas usadas para buscar el ausentismo.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        pdInicial = mPERIODOL.FechaCorteInicial
                        pdFinal = mPERIODOL.FechaCorteFinal
                    Else
                        pdInicial = mPERIODOL.FechaInicial
                        pdFinal = mPERIODOL.FechaFinal
                    End If

                    'OBTINENE FECHA SEGUN SU ESTATUS" "TERMINADO FECHA BAJA"

                    If mTRABAJADORL.FechaUltimoMov >= pdInicial And mTRABAJADORL.FechaUltimoMov <= pdFinal Then
                        pdInicial = mTRABAJADORL.FechaUltimoMov
                    End If

                    ' Single quotes in the worker key are doubled so the filter expression stays
                    ' valid.
                    Sql = "(cve146='" & Replace(mTRABAJADORL.Clave.Trim, "'", "''") & "')"

                    DrDatos = gdtFALTAS.Select(Sql)
                    ValFalta = DrDatos.Length
                    If mTRABAJADORL.ClaveTipoNomina.Trim = "1" And ValFalta > 6 Then
                        ValFalta = 6
                    End If


                    mCONCEPTOSL.Item("DIASF").Cap1 = ValFalta
                    mCONCEPTOSL.Item("DIASF").Total = ValFalta

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Days worked DVIG: Cap1 when captured or nonzero, otherwise DiasTrabajados less DVAC, so DVAC
    ''' must already be set. With PagoConfianza, a non-SA worker in a month-end period of 15 or more
    ''' days who worked over 15 days is held to 15 less DVAC. For example, 16 worked and 3 vacation
    ''' days give 12. Negative results become zero.
    ''' </summary>
    Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '*************************************************************************
        '* Proposito: Calcular los dias trabajados en el periodo.
        '**************************************************************************

        Dim mTRABAJADORL As CLS_TRABAJADORc
        Try
            mTRABAJADORL = mTRABAJADOR
            Dim mPERIODOL As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOSL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOSL.Item("DVIG").Cap1 <> 0 Or mCONCEPTOSL.Item("DVIG").Capturado Then
                mCONCEPTOSL.Item("DVIG").Total = mCONCEPTOSL.Item("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then
                    If mTRABAJADORL.TipoTrabajador.Trim <> "SA" And mPERIODOL.IsMesFin Then
                        If mPERIODOL.Dias >= 15 And mTRABAJADORL.DiasTrabajados > 15 Then
                            mCONCEPTOSL.Item("DVIG").Total = (15 - mCONCEPTOSL.Item("DVAC").Total)
                        Else
                            mCONCEPTOSL.Item("DVIG").Total = mTRABAJADORL.DiasTrabajados - mCONCEPTOSL.Item("DVAC").Total
                        End If
                    Else
                        mCONCEPTOSL.Item("DVIG").Total = mTRABAJADORL.DiasTrabajados - mCONCEPTOSL.Item("DVAC").Total
                    End If
                Else
                    mCONCEPTOSL.Item("DVIG").Total = mTRABAJADORL.DiasTrabajados - mCONCEPTOSL.Item("DVAC").Total
                End If
            End If
            ' SI ES MENOR A CERO ASIGNA CERO
            If mCONCEPTOSL.Item("DVIG").Total < 0 Then mCONCEPTOSL.Item("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADORL.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut-off dates into
    ''' DAUS, each row as one day, then subtracts DAUS from DVIG, floored at zero. It must follow
    ''' DVIG, and calling it twice subtracts the absences twice; there is no captured path.
    ''' </summary>
    Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '*************************************************************************
        '* Proposito: obtener los ausentismos del empleado.
        '**************************************************************************

        Dim mTRABAJADORL As CLS_TRABAJADORc
        Dim mCONCEPTOSL As CLS_COLLECTION_CONCEPTOS


        Dim ValFalta As Integer
        Dim mPERIODOL As CLS_PERIODO


        Dim mesCorte As Integer
        Dim add As Date
        Dim add2 As Date

        Dim dtAus As DataTable
        Dim drAus As DataRow()
        Dim sql As String

        Dim yearCorteQ As Integer

        Try

            mTRABAJADORL = mTRABAJADOR
            mCONCEPTOSL = mCONCEPTOS
            mPERIODOL = mPERIODO

            'FECHA DE CORTE ANTERIOR
            mesCorte = CInt(mPERIODOL.FechaCorteFinal.Month.ToString) - 1

            yearCorteQ = mPERIODOL.FechaCorteFinal.Year.ToString

            If mesCorte <= 0 Then
                mesCorte = 12
                yearCorteQ = yearCorteQ - 1
            End If

            add = "23/" & mesCorte & "/" & yearCorteQ
            add2 = "22/" & mPERIODOL.FechaCorteFinal.Month.ToString & "/" & mPERIODOL.FechaCorteFinal.Year.ToString

            Dim Faltas As Integer = 0

            dtAus = mTRABAJADOR.GetAusentismos

            If dtAus IsNot Nothing Then
                sql = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))" ' TABLA ETAUSEN
                drAus = dtAus.Select(sql)
                Faltas = drAus.Length
            End If

            ValFalta = 0

            mCONCEPTOSL.Item("DAUS").Total = 0

            mCONCEPTOSL.Item("DAUS").Total = Faltas

            mCONCEPTOSL.Item("DVIG").Total = mCONCEPTOSL.Item("DVIG").Total - mCONCEPTOSL.Item("DAUS").Total
            If mCONCEPTOSL.Item("DVIG").Total < 0 Then mCONCEPTOSL.Item("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds net pay PERC − DEDU to a whole amount and books the difference as REDO inside DEDU,
    ''' so PERC − DEDU comes back to the rounded net. Example: 1234.56 rounds to 1235, REDO is −0.44
    ''' and DEDU falls by 0.44, while 1234.40 gives REDO 0.40. Math.Round takes halves to even, so
    ''' 1234.50 becomes 1234.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTOSL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            mCONCEPTOSL.Item("TOTA").Total = mCONCEPTOSL.Item("PERC").Total - mCONCEPTOSL.Item("DEDU").Total
            Dim Entero As Double
            Dim Decimales As Double

            Entero = Math.Round(mCONCEPTOSL.Item("TOTA").Total, 0)
            Decimales = mCONCEPTOSL.Item("TOTA").Total - Entero
            Decimales = Math.Round(Decimales, 2)
            mCONCEPTOSL.Item("REDO").Total = Decimales
            mCONCEPTOSL.Item("TOTA").Total = Entero

            mCONCEPTOSL.Item("DEDU").Total = mCONCEPTOSL.Item("DEDU").Total + mCONCEPTOSL.Item("REDO").Total


        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the indemnity exempt split to EXENTOS_INDEMNIZACION_G_; the caller runs it after
    ''' 32, 32A, 32B and 33 are priced.
    ''' </summary>
    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Runs one settlement in a single pass over the shared collections: day counts, earnings,
    ''' exempt and PGR1 totals, balances and deductions, tax, further deductions, provisions and
    ''' final totals. Concepts 56 and 66 are skipped when DVIG is not positive. The seventh day is
    ''' computed only for weekly periods whose TipoNomina is not 6.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try

            '******************************************************************************
            '* Proposito: CALCULO DE NOINAS FINIQUITO´S POSTDATADOS 
            '******************************************************************************

            '--------------------------------------------------------------------------------------------
            '--------------------------------------------------------------------------------------------
            '* Esta parte no  se toma en cuenta en diciembre la primera parte se realiza alculos de faltas incapacidades diasnomina y diasvacaciones 
            '--------------------------------------------------------------------------------------------
            '--------------------------------------------------------------------------------------------

            Me.c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Day-count concepts are filled before any earning, with the absence and vacation
            ' counts ahead of DVIG and DNOM; the voucher formulas later read DVIG, DVAC, DAUS,
            ' SEPD and DPEND.
            Me.c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' For other periods SEPD is not recomputed here, so the voucher formulas read whatever
            ' SEPD already holds.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString().Trim <> "6" Then
                Me.c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            '--------------------------------------------------------------------------------------------
            '--------------------------------------------------------------------------------------------

            '-----ENTRADA Percepciones 
            Me.p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Me.p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Me.p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            ' Overtime adds its taxable parts to PGR1 during this earnings stage, before the
            ' percepciones and PGR1 totals further down are computed.
            Me.p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            '-------------------------------------------------------------------------

            Me.p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            Me.p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' 20A precedes 20B and p_21_PRIMA_VACACIONAL_FIN_ because it seeds 21's Cap1 and
            ' Capturado.
            Me.p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Me.p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            Me.p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Me.p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The Christmas bonus reads EX30 from mANUALES, the yearly accumulation, not from the
            ' current concepts.
            Me.p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            Me.p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The indemnity concepts 32, 32A, 32B and 33 are all priced before
            ' c_EXENTOS_INDEMNIZACION_ runs on them.
            Me.p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Me.p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            Me.p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            Me.c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 40B must precede 41C, which adds its amount to 40B's Total after 40B has already
            ' gone into PGR1.
            Me.p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Concept 42 is priced before 44 and 44A, which both read its Total; 44 precedes 44A
            ' because 44A adds to the EX44 that 44 assigns.
            Me.p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Me.p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Me.p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' Vouchers 45 precede 45A and the deduction d_53_VALES_DESPENSA_FIN, which copies 45's
            ' Total.
            Me.p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Me.p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Me.p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            Me.p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            Me.p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The percepciones total is computed here, ahead of the exempt and PGR1 totals, and
            ' again near the end after the deductions.
            Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            '------------------------------------------------------------------------

            Me.fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ''Proceso de ISR, subsidio y reglamento
            Me.d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)


            ' The reglamento steps follow the settlement tax call, which in turn runs after the
            ' saldo and deduction step and the exempt and PGR1 totals.
            Me.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            'Deducciones
            Me.d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ' d_53 reads the 45 Total set during the earnings stage.
            Me.d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.d_53D_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' 56 runs only with a positive DVIG; 66, gated the same way below, also charges
            ' nothing unless 56 is nonzero.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                Me.d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            Me.d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' 58 for company 009 reads 58A's monthly accumulation from mANUALES, not the 58A
            ' charged just after it, so these three do not feed one another.
            Me.d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Me.d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Me.d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            Me.d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Note: SEGURO DE VIVIENDA.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                Me.d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            Me.d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Provisiones este para el final sin activarse
            Me.c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The provision formulas run after all earnings and deductions and before the final
            ' totals.
            Me.c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)



            ' Percepciones and deducciones are totalled once more so both totals include every
            ' adjustment and deduction computed after the first PERC pass.
            Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'cfdi/53
            Me.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'EM2 NUEVO AGREGADO
            Me.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' An exception escaping any called step lands here and ends the pass, so the steps
            ' after it do not run and their concepts keep earlier values.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

#End Region
#End Region

End Class
