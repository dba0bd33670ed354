' Computes the concept amounts of a finiquito run on top of the inherited CLS_RENBERO formulas.
' Each formula receives the worker, the period and a concept collection keyed by code, and writes
' Total, Exento, Gravado and the Cap fields of those concepts. Captured values (Capturado, Cap1 to
' Cap3) take precedence over computed ones, EX-keyed concepts mirror exempt parts, and many
' taxable parts are added onto PGR1. ProcesarCalculoFiniquito runs day counters, perceptions,
' aggregate totals, tax, deductions and provisions in a fixed order, so later formulas read what
' earlier ones left. Each formula catches its own errors, shows them in a message box and keeps
' whatever it had already written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Imports LORVAVEX.BLL.[Interface]
Imports Procnasa

''' <summary>
''' Adds the finiquito versions of the concept formulas to the inherited ones and defines the order
''' in which both kinds run for one worker.
''' </summary>
Public Class CLS_RENBERO_fin   'Herreda Explicación: necesito la heredad para obtener mis formulas iniciales
    Inherits CLS_RENBERO

#Region " ATRIBUTOS "

    Private OPERACION As String

#End Region

#Region " METODOS "

    ''' <summary>
    ''' Splits captured overtime into exempt and taxable parts. Concepts 10, 17 and 18 share one
    ''' exempt cap, and 11 is fully taxable. Each taxable part is added onto PGR1 and each exempt
    ''' part is mirrored into EX10, EX17 or EX18. Concept 17 subtracts what EX10 already used of the
    ''' cap, and 18 subtracts both EX10 and EX17, so the three blocks must run in this order.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Integer

        Dim cDoble As Double
        Dim oCONCEPTO As CLS_CONCEPTO

        Try
            With mCONCEPTOS
                ' Only 10, 11 and EX10 are reset here. Concepts 17, 18, EX17 and EX18 keep their
                ' earlier values until their own block writes them, and the 18 block reads EX17 as
                ' it stands.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' The multiplier is 1 when Cap1 of concept 10 is below 9 and 2 otherwise, which
                ' doubles the cap. It is taken before the Capturado check and is reused for 17 and
                ' 18 whatever hours they carry.
                Dim CONCEPTO10 As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                If .Item("10").Capturado Then 'OJO
                    ' Cap1 is treated as hours at twice the hourly rate (SueldoDiario / 8). Cap2
                    ' is treated as a direct amount. If both are nonzero or both are zero, Total
                    ' stays at the 0 set above. Example: SueldoDiario 400 and Cap1 3 give 50 * 2 *
                    ' 3 = 300.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' The cap is a daily base times 5 times the multiplier. The base is UMA_Diario
                    ' when the concept is flagged Exento_UMA, and SalarioMinimoDf otherwise. With
                    ' a base of 100 and multiplier 1 the cap is 500.
                    cDoble = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * CONCEPTO10
                    ' A worker at or below SalarioMinimoDf gets the whole amount as exempt, and
                    ' nothing is added to PGR1.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ElseIf (.Item("10").Total / 2) <= cDoble Then
                        .Item("EX10").Total = .Item("10").Total / 2
                        oCONCEPTO = .Item("PGR1")
                        oCONCEPTO.Total = oCONCEPTO.Total + .Item("10").Total / 2
                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        .Item("EX10").Total = cDoble
                        oCONCEPTO = .Item("PGR1")
                        oCONCEPTO.Total = oCONCEPTO.Total + (.Item("10").Total - cDoble)
                        .Item("10").Exento = cDoble
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If
                End If
                If .Item("11").Capturado Then 'OJO
                    ' Cap1 hours are paid at three times the hourly rate. The whole amount is
                    ' taxable and goes onto PGR1. Example: SueldoDiario 400 and 2 hours give 50 *
                    ' 3 * 2 = 300.
                    .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    oCONCEPTO = .Item("PGR1")
                    oCONCEPTO.Total = oCONCEPTO.Total + .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If
                ' For 17 and 18, Cap1 counts days at twice SueldoDiario rather than hours. Their
                ' Total is not reset, so when both captures are set, or both are zero, the earlier
                ' value is what gets split.
                If .Item("17").Capturado Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    cDoble = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * CONCEPTO10
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    ElseIf (.Item("17").Total / 2 + .Item("EX10").Total) <= cDoble Then
                        .Item("EX17").Total = .Item("17").Total / 2
                        oCONCEPTO = .Item("PGR1")
                        oCONCEPTO.Total = oCONCEPTO.Total + .Item("17").Total / 2
                        .Item("17").Exento = .Item("17").Total / 2
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        .Item("EX17").Total = cDoble - .Item("EX10").Total
                        oCONCEPTO = .Item("PGR1")
                        oCONCEPTO.Total = oCONCEPTO.Total + (.Item("17").Total - .Item("EX17").Total)
                        .Item("17").Exento = cDoble - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                End If
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    cDoble = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * CONCEPTO10
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    ElseIf (.Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total) <= cDoble Then
                        .Item("EX18").Total = .Item("18").Total / 2
                        oCONCEPTO = .Item("PGR1")
                        oCONCEPTO.Total = oCONCEPTO.Total + .Item("18").Total / 2
                        .Item("18").Exento = .Item("18").Total / 2
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        .Item("EX18").Total = cDoble - .Item("EX10").Total - .Item("EX17").Total
                        oCONCEPTO = .Item("PGR1")
                        oCONCEPTO.Total = oCONCEPTO.Total + (.Item("18").Total - .Item("EX18").Total)
                        .Item("18").Exento = cDoble - .Item("EX10").Total - .Item("EX17").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays the Sunday premium when concept 19 has any capture. Cap2 takes precedence and skips the
    ''' exclusion checks. Cap1 is paid only after the worker passes the type, department, position
    ''' and rest-day exclusions. Each path caps the exempt part at one daily base per Sunday and
    ''' adds the excess to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer

        Dim cDoble As Double
        Dim oCONCEPTO As CLS_CONCEPTO

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        ' Validar como bloque de concepto
                        If .Item("19").Cap2 <> 0 Then
                            ' Total is Sundays times SueldoDiario times the PrimaDominical factor.
                            ' Example: 2 Sundays, SueldoDiario 400 and a factor of 0.25 give 200.
                            ' Against a base of 100 the cap is 200, so the whole 200 is exempt.
                            ' With SueldoDiario 600 the total is 300, so 200 is exempt and 100
                            ' goes to PGR1.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            cDoble = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (cDoble * .Item("19").Cap2) Then
                                .Item("EX19").Total = cDoble * .Item("19").Cap2
                                oCONCEPTO = .Item("PGR1")
                                oCONCEPTO.Total = oCONCEPTO.Total + (.Item("19").Total - (cDoble * .Item("19").Cap2))
                                .Item("19").Exento = cDoble * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total ' prima dominical Exenta,
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' InStr tests whether the worker's code appears anywhere inside the
                            ' parameter string. A hit clears Capturado and leaves the method
                            ' without writing Total, EX19, Exento or Gravado. The checks run in
                            ' this order: type, department, position, rest day.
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
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' Same split as the Cap2 path, with Cap1 as the count of Sundays. A
                            ' total exactly equal to the cap is treated as fully exempt.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            cDoble = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (cDoble * .Item("19").Cap1) Then
                                .Item("EX19").Total = cDoble * .Item("19").Cap1
                                oCONCEPTO = .Item("PGR1")
                                oCONCEPTO.Total = oCONCEPTO.Total + (.Item("19").Total - (cDoble * .Item("19").Cap1))
                                .Item("19").Exento = cDoble * .Item("19").Cap1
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
    ''' Pays proportional vacation through three exclusive paths: a captured value, a computation
    ''' from the last anniversary for keys other than F09, or a lookup of factor days for F09.
    ''' Afterwards DVAC takes the days in 20A.Cap1, and prima vacacional (21) is seeded with the
    ''' same days unless 21 was captured independently.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO) As Integer
        'Vacaciones Proporcionales

        'annos se multiplican por 365
        'Annos.Mes   Dia
        '0.11           24    
        '1.5            180

        Dim FechaUltimoAniversario As Date
        Dim DifDias As Integer
        Dim DasePrestacionDia, CalcVacDif As Double

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20A").Capturado Then
                        If .Item("20A").Cap1 <> 0 Then '20A opreación
                            ' Cap1 counts days at SueldoDiario, and Cap2 is a direct amount.
                            ' Either way the amount is added to PGR1 and is fully taxable. When
                            ' Cap2 is used, Cap1 may be 0, and DVAC and 21 then receive 0 days.
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario

                        Else
                            .Item("20A").Total = .Item("20A").Cap2 'Cantidad en el formato
                        End If
                        With mCONCEPTOS.Item("PGR1")
                            .Total = .Total + mCONCEPTOS.Item("20A").Total
                        End With
                        .Item("20A").Exento = 0 'OJO se agrego el 13 junio
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        ' Clearing 21 here lets the seeding step at the end refill its Cap1 with
                        ' the proportional days computed below.
                        mCONCEPTOS.Item("21").Cap1 = 0 'OJO
                        mCONCEPTOS.Item("21").Capturado = False 'OJO
                        Dim AcumuladoMes As Double = 0
                        FechaUltimoAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        ' If the leaving date falls before that anniversary, the anniversary moves
                        ' back one year, so the counting window always starts on or before
                        ' FechaBaja.
                        If mFINIQUITO.FechaBaja < FechaUltimoAniversario Then FechaUltimoAniversario = DateAdd(DateInterval.Year, -1, FechaUltimoAniversario)
                        ' The count is inclusive, so an anniversary and leaving date on the same
                        ' day count as 1 day.
                        DifDias = DateDiff(DateInterval.Day, FechaUltimoAniversario, mFINIQUITO.FechaBaja) + 1
                        ' Days earned per calendar day is PrestacionVacaciones / 365. Example: 12
                        ' vacation days and a 73-day window give 12 / 365 * 73 = 2.4 days. With
                        ' SueldoDiario 500 that is 1200, which is added to PGR1 as fully taxable.
                        DasePrestacionDia = (mTRABAJADOR.PrestacionVacaciones / 365)
                        CalcVacDif = AcumuladoMes
                        CalcVacDif += (DasePrestacionDia * DifDias)
                        Dim Total20A As Double = CalcVacDif * mTRABAJADOR.SueldoDiario
                        Dim PVac As Double = mCONCEPTOS.Item("20A").Total
                        Dim PVacPor As Double = mTRABAJADOR.PrestacionPrimaVacacional / 100

                        'Cap1 = Factor de vacaciones
                        mCONCEPTOS.Item("20A").Cap1 = CalcVacDif
                        ' Cap1 keeps the fractional days because DVAC and concept 21 are later
                        ' filled from it.
                        mCONCEPTOS.Item("20A").Total = Total20A
                        mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + Total20A
                        mCONCEPTOS.Item("20A").Exento = 0 'OJO 050620
                        mCONCEPTOS.Item("20A").Gravado = mCONCEPTOS.Item("20A").Total - mCONCEPTOS.Item("20A").Exento
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        mCONCEPTOS.Item("21").Cap1 = 0 'OJO
                        mCONCEPTOS.Item("21").Capturado = False 'OJO
                        ' Completed years of service come from integer division of the inclusive
                        ' day count by 365, with a minimum of 1. Examples: 800 days give 2, and
                        ' 200 days give 0, which is raised to 1. The Truncate step changes
                        ' nothing, since the value is already whole.
                        Dim diferencia As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        diferencia = diferencia \ 365
                        diferencia = Convert.ToInt32(Decimal.Truncate(diferencia))
                        diferencia = IIf(diferencia <= 0, 1, diferencia)

                        Dim DiasVacDif As Double = 0
                        ' The first row returned for the company, the fixed "SAE"/"SA" arguments
                        ' and the years supplies VACACIONES_DIF, with a null column read as 0.
                        ' When no table comes back the days stay 0. When the table has no rows,
                        ' Rows(0) throws, and the catch skips DVAC and the 21 seeding.
                        Dim dtFacDif = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", diferencia)
                        If dtFacDif IsNot Nothing Then
                            Dim row As DataRow = dtFacDif.Rows(0)
                            DiasVacDif = IIf(Not IsDBNull(row.Item("VACACIONES_DIF")), row.Item("VACACIONES_DIF"), 0)
                        End If
                        ' Unlike the other two paths, this path does not add its amount onto PGR1.
                        mCONCEPTOS.Item("20A").Cap1 = DiasVacDif
                        mCONCEPTOS.Item("20A").Total = DiasVacDif * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("20A").Exento = 0 'OJO 050620
                        mCONCEPTOS.Item("20A").Gravado = mCONCEPTOS.Item("20A").Total - mCONCEPTOS.Item("20A").Exento
                    End If

                    'Se define DVAC para igualarlo mas adelante
                    mCONCEPTOS.Item("DVAC").Total = mCONCEPTOS.Item("20A").Cap1

                    ' The block runs only when 21 has no Cap3 and is not captured. It copies the
                    ' 20A days into 21.Cap1 and marks 21 captured, which makes p_21 later take its
                    ' captured path. Example: 2.4 proportional days become 21.Cap1 = 2.4.
                    If mCONCEPTOS.Item("21").Cap3 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                        If mCONCEPTOS.Item("21").Cap1 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                            mCONCEPTOS.Item("21").Cap1 = mCONCEPTOS.Item("20A").Cap1
                            mCONCEPTOS.Item("21").Capturado = True
                        End If
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the outstanding vacation balance. The days come from Cap1 when captured. Otherwise,
    ''' when PagaVac is "SI", they come from the first matching row of gdtVACACIONESSALDOS. Cap1 to
    ''' Cap3 are always rewritten from the locals, so a captured Cap2 or Cap3 becomes 0, and no
    ''' match leaves all three at 0. The result is fully taxable and is not added to PGR1.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim aRows As DataRow()
                    Dim Saldo As Integer = 0
                    Dim FactorPres As Integer = 0
                    Dim Duracion As Integer = 0
                    If .Item("20B").Capturado Then
                        Saldo = .Item("20B").Cap1
                    Else
                        If mFINIQUITO.PagaVac = "SI" Then
                            ' Apostrophes in the worker key are doubled so the filter expression
                            ' stays well formed.
                            aRows = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                            If aRows.Length > 0 Then

                                ' The three locals are Integer, so fractional balances, factors or
                                ' durations in the row are rounded to whole numbers on assignment.
                                Saldo = aRows(0).Item("SALDO")
                                FactorPres = aRows(0).Item("PRESTACION")
                                Duracion = aRows(0).Item("DURACION")

                                .Item("20B").Cap1 = Saldo
                                .Item("20B").Cap2 = FactorPres
                                .Item("20B").Cap3 = Duracion
                            End If
                        End If
                    End If

                    .Item("20B").Cap1 = Saldo
                    .Item("20B").Cap2 = FactorPres
                    .Item("20B").Cap3 = Duracion
                    ' Example: a balance of 6 days with SueldoDiario 450 gives 2700.
                    .Item("20B").Total = Saldo * mTRABAJADOR.SueldoDiario

                    .Item("20B").Exento = 0
                    .Item("20B").Gravado = .Item("20B").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Dispatches prima vacacional to the inherited captured or proportional formula. Capturado may
    ''' have been set by p_20A's seeding, so p_20A has to run before this method for the
    ''' proportional days to reach the captured path.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Integer

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    Else
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays proportional aguinaldo and then splits it into exempt and taxable parts against an
    ''' annual cap. The amount is captured, or computed from the start of the leaving year for keys
    ''' other than F09, or looked up as factor days for F09. The amount is not added to PGR1 here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO) As Integer

        Dim FechaUltimoAniversario As Date
        Dim DifDias As Integer
        Dim DasePrestacionDia As Double
        Dim PrestacionesMes As Double
        Dim PrestacionesAño As Double
        Dim CalcAgui As Double
        Dim ExentoHiddend As Double
        Dim dFechaIngreso As Date
        Dim dtFaltas As DataTable
        Dim DiasFaltas As Integer

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("30").Capturado Then
                        If .Item("30").Cap1 <> 0 Then
                            ' In the captured path both Cap1 and Cap2 are amounts, with Cap1
                            ' taking precedence. This differs from 20A, where Cap1 counts days.
                            .Item("30").Total = .Item("30").Cap1
                        ElseIf .Item("30").Cap2 <> 0 Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0
                        End If
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        ' The start of the calendar year of the leaving date. Day and month are
                        ' both 1, so the culture's date order does not matter.
                        dFechaIngreso = "01/01/" + mFINIQUITO.FechaBaja.Year.ToString
                        ' The window starts at the later of January 1 of the leaving year and the
                        ' hire date.
                        If mFINIQUITO.FechaIngreso >= dFechaIngreso Then
                            dFechaIngreso = mFINIQUITO.FechaIngreso
                        End If

                        ' Each absence row of type F, P, X or S inside the window removes one day
                        ' from the count. DiasFaltas stays 0 when the worker has no absence table.
                        dtFaltas = mTRABAJADOR.GetAusentismos
                        If dtFaltas IsNot Nothing Then
                            ' Dates are written month first between # signs because DataTable
                            ' filter expressions read date literals that way.
                            Dim FiltroFaltas As String = "(fecha_ausentismo>=#" & Format(dFechaIngreso, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            DiasFaltas = dtFaltas.Select(FiltroFaltas).Length
                        End If

                        DifDias = DateDiff(DateInterval.Day, dFechaIngreso, mFINIQUITO.FechaBaja) + 1 - DiasFaltas

                        ' Example: PrestacionAguinaldo 15, a 150-day window and 4 absences give
                        ' 146 days. Then 15 / 365 * 146 = 6 days, and with SueldoDiario 300 the
                        ' amount is 1800. Cap1 keeps the 6 days.
                        DasePrestacionDia = (mTRABAJADOR.PrestacionAguinaldo / 365)

                        PrestacionesMes = DasePrestacionDia * DifDias
                        CalcAgui = PrestacionesMes * mTRABAJADOR.SueldoDiario
                        .Item("30").Cap1 = PrestacionesMes
                        .Item("30").Total = CalcAgui

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        ' The years are computed as in 20A with a minimum of 1. AGUINALDO_DIF is
                        ' stored in an Integer, so fractional factor days are rounded.
                        Dim diferencia As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        diferencia = diferencia \ 365
                        diferencia = Convert.ToInt32(Decimal.Truncate(diferencia))
                        diferencia = IIf(diferencia <= 0, 1, diferencia)

                        Dim DiasAguinaldoDif As Integer = 0
                        Dim dtFacDif = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", diferencia)
                        If dtFacDif IsNot Nothing Then
                            Dim row As DataRow = dtFacDif.Rows(0)
                            DiasAguinaldoDif = IIf(Not IsDBNull(row.Item("AGUINALDO_DIF")), row.Item("AGUINALDO_DIF"), 0)
                        End If
                        mCONCEPTOS.Item("30").Cap1 = DiasAguinaldoDif
                        mCONCEPTOS.Item("30").Total = DiasAguinaldoDif * mTRABAJADOR.SueldoDiario
                    End If

                    ' The cap is 30 daily bases minus the exempt aguinaldo already accumulated
                    ' this year, floored at 0. Example: a base of 100 gives 3000. With 1000
                    ' already accumulated, 2000 remains. A total of 1800 is then fully exempt,
                    ' while 2500 splits into 2000 exempt and 500 taxable.
                    ExentoHiddend = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                    'Se resta con el acumulado del exento
                    ExentoHiddend = ExentoHiddend - mANUALES.Item("EX30").AcumuladoAnual
                    'validando que no dé negativo
                    ExentoHiddend = IIf(ExentoHiddend < 0, 0, ExentoHiddend)

                    ' A total exactly equal to a positive cap matches none of the branches, so
                    ' EX30, Exento and Gravado keep their earlier values.
                    If .Item("30").Total > ExentoHiddend And ExentoHiddend > 0 Then
                        .Item("EX30").Total = ExentoHiddend
                        .Item("30").Exento = ExentoHiddend
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf .Item("30").Total < ExentoHiddend And ExentoHiddend > 0 Then
                        .Item("EX30").Total = .Item("30").Total
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf ExentoHiddend = 0 Then
                        .Item("EX30").Total = 0
                        .Item("30").Exento = 0
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the indemnity. For keys other than F05, a captured value is used when present.
    ''' Otherwise the first nonzero of AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias and
    ''' AntiguedadDias is converted at SueldoDiario. F05 uses the same priority but takes Cap3 as
    ''' the daily rate, whether or not the concept was captured.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO) As Integer

        Try
            Dim oCONCEPTO As CLS_CONCEPTO
            oCONCEPTO = mCONCEPTOS.Item("32")

            If oCONCEPTO.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                ' Captured Cap1 counts days at SueldoDiario, while Cap2 and Cap3 are taken as
                ' amounts.
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If

            ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then

                ' Cap1 always ends up holding days. A fixed amount is converted back into days,
                ' and months count as 30 days each. Example with SueldoDiario 400: 3 months give
                ' Cap1 90 and Total 36000, and an AntiguedadMonto of 20000 gives Cap1 50. When all
                ' four sources are zero, the concept is left untouched.
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    oCONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    oCONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    oCONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    oCONCEPTO.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    oCONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                    oCONCEPTO.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    oCONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                    oCONCEPTO.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                End If
            Else

                ' Captured Cap1 and Cap2 are ignored here, and Cap1 is overwritten. Example: Cap3
                ' 350 and 60 indemnity days give Total 21000.
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    oCONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / oCONCEPTO.Cap3
                    oCONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    oCONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    oCONCEPTO.Total = mFINIQUITO.IndemnizacionMeses * 30 * oCONCEPTO.Cap3
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    oCONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                    oCONCEPTO.Total = mFINIQUITO.IndeminizacionDias * oCONCEPTO.Cap3
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    oCONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                    oCONCEPTO.Total = mFINIQUITO.AntiguedadDias * oCONCEPTO.Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the 32A amount, always fully taxable. A capture supplies the year count in Cap1 and
    ''' the amount in Cap2. Otherwise the years come from AntiguedadDias. The amount is recomputed
    ''' only for key F03, or when the worker's Antiguedad is at least 15.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim SueldoMinUMA As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Dias, DiasT, DiasF As Double
            If mCONCEPTOS.Item("32A").Capturado Then
                Dias = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                ' Years are AntiguedadDias / 365. A fraction of 0.49 or more rounds up to the next
                ' whole year; a smaller fraction is kept as is. Examples: 1000 days give 2.74,
                ' which becomes 3, while 900 days give 2.47, which stays 2.47.
                Dias = mFINIQUITO.AntiguedadDias
                Dias /= 365
                Dim diaentero = Convert.ToDouble(Decimal.Truncate(Dias))
                Dim decimales = Dias - diaentero
                If decimales >= 0.49 Then
                    Dias = diaentero + 1
                Else
                    Dias = mFINIQUITO.AntiguedadDias / 365
                End If
            End If

            ' Both conditions can hold, and the second rewrites the same result. Cap1 = years *
            ' Antiguedad * 365, and Total = SueldoDiario * Cap1. Example: 3 years with Antiguedad
            ' 3 give 3 * 1095 = 3285. These writes also replace captured values. When neither
            ' condition holds, Total stays at the captured Cap2 or at its earlier value.
            If Dias > 0 Then

                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS.Item("32A").Cap1 = Dias * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If

                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = Dias * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If

            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured value is paid. Otherwise Total keeps what it had.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Según Dirección de Finanzas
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
    ''' Pays the seniority premium with the daily base capped at twice the UMA or minimum-wage
    ''' amount, chosen by AplicaUma = "SI". Captured Cap1 counts days and captured Cap2 is an
    ''' amount. Uncaptured, the premium is computed only for key F03 or a worker Antiguedad of at
    ''' least 15.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO) As Integer
        Try
            Dim SueldoMinUMA As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS
                If .Item("33").Capturado Then
                    If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                        ' Validar como bloque de concepto
                        If mTRABAJADOR.SueldoDiario > (SueldoMinUMA * 2) Then
                            mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (SueldoMinUMA * 2)
                        Else
                            mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                    Else
                        mCONCEPTOS.Item("33").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        ' Years of service from the finiquito are rounded up at a fraction of 0.49
                        ' or more and truncated otherwise. So 4.6 becomes 5 and 4.3 becomes 4.
                        Dim Antiguedad As Double = mFINIQUITO.Antiguedad
                        Dim diaentero = Convert.ToDouble(Decimal.Truncate(Antiguedad))
                        Dim decimales = Antiguedad - diaentero
                        If decimales >= 0.49 Then
                            Antiguedad = diaentero + 1
                        Else
                            Antiguedad = Convert.ToDouble(Decimal.Truncate(Antiguedad))
                        End If
                        ' Total = capped daily base * PrimaAntiguedad * years, and Cap1 records
                        ' PrimaAntiguedad. Example: 200 * 12 * 5 = 12000.
                        If mTRABAJADOR.SueldoDiario > (SueldoMinUMA * 2) Then
                            mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS.Item("33").Total = (SueldoMinUMA * 2) * mFINIQUITO.PrimaAntiguedad * Antiguedad
                        Else
                            mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                        End If
                    End If

                    ' The threshold reads the worker's Antiguedad, while the years come from the
                    ' finiquito's. An F03 worker with 15 or more years runs the same computation
                    ' twice with the same result.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        Dim Antiguedad As Double = mFINIQUITO.Antiguedad
                        Dim diaentero = Convert.ToDouble(Decimal.Truncate(Antiguedad))
                        Dim decimales = Antiguedad - diaentero
                        If decimales >= 0.49 Then
                            Antiguedad = diaentero + 1
                        Else
                            Antiguedad = Convert.ToDouble(Decimal.Truncate(Antiguedad))
                        End If
                        If mTRABAJADOR.SueldoDiario > (SueldoMinUMA * 2) Then
                            mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS.Item("33").Total = (SueldoMinUMA * 2) * mFINIQUITO.PrimaAntiguedad * Antiguedad
                        Else
                            mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces Total. Whatever Total the concept then holds is added onto PGR1 as
    ''' fully taxable. p_41C runs later in ProcesarCalculoFiniquito and can overwrite 40B's Total
    ''' after this addition.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer

        Dim oCONCEPTO As CLS_CONCEPTO
        Dim oCONCEPTOTEMP As CLS_CONCEPTO

        Try
            With mCONCEPTOS
                Dim oCON As CLS_CONCEPTO = .Item("40B")
                If oCON.Capturado Then
                    oCON.Total = oCON.Cap1
                End If
                oCONCEPTO = .Item("PGR1")
                oCONCEPTO.Total = oCONCEPTO.Total + .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured Cap2 takes precedence over Cap1 and is copied into 53E. The total, captured or
    ''' earlier, is added onto PGR1 as fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer

        Dim oCONCEPTO As CLS_CONCEPTO
        Dim oCONCEPTOTEMP As CLS_CONCEPTO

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
                With mCONCEPTOS.Item("PGR1")
                    .Total = .Total + mCONCEPTOS.Item("41A").Total
                End With
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 counts days at SueldoDiario, and the amount is also written into 40B with no
    ''' exempt part. The 41C total is added onto PGR1.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer

        Dim oCONCEPTO As CLS_CONCEPTO

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("41C").Capturado Then
                        .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("40B").Total = .Item("41C").Total 'Lineas2150
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                    oCONCEPTO = .Item("PGR1")
                    oCONCEPTO.Total = oCONCEPTO.Total + .Item("41C").Total
                    .Item("41C").Exento = 0
                    .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Liquidates the worker's savings fund as a fully exempt amount. A captured value uses the
    ''' first nonzero of Cap1, Cap2 and Cap3. Otherwise the amount is the balance of 54 plus the
    ''' current total of 42. EX44 is assigned here and p_44A adds onto it, so this method must run
    ''' first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer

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
                    ' When no 54 balance exists, the 42 amount is added onto whatever Total and
                    ' Exento already hold rather than onto 0.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento 'se carga la exenta para bif y saldos
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same liquidation for the company's fund, using balance 54A plus the 42 total. EX44
    ''' accumulates both funds. Example: 44 exempt at 5200 and 44A exempt at 5200 leave EX44 at
    ''' 10400.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer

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
                    mCONCEPTOS.Item("EX44").Total += .Exento 'se corrige formula
                Else

                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total 'se corrige formula
                    mCONCEPTOS.Item("EX44").Total += .Exento 'se corrige formula
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the food voucher amount and its exempt part, writing the split into 49 and EX49
    ''' while 45 keeps only the Total. The days come from DVIG or DNOM plus SEPD and DPEND. The
    ''' exempt cap is one daily base per day.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer

        Dim pValor As Double

        Try
            Dim mActual As CLS_PERIODO = mPERIODO
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            'Buscamos los factores vigentes del quincena anterior
            Dim vMes As Integer = oTrabajador.GetTrabajadorVigenteMesAnterior(oTrabajador.Clave.Trim, mActual.Ejercicio, mActual.MesAcumula)
            'Factores Vigentes del Trabajadores
            Dim vMesActual As Integer = oTrabajador.GetTrabajadorVigenteMesActual(oTrabajador.Clave.Trim, mActual.Ejercicio, mActual.MesAcumula)

            Dim DiasPorMes As Integer
            ' DNOM wins whenever it is nonzero. DVIG is used only when DNOM is 0, and both zero
            ' leave 0. Example: DNOM 15 plus SEPD 2 gives 17 days.
            If oConceptos.Item("DVIG").Total <> 0 And oConceptos.Item("DNOM").Total = 0 Then
                DiasPorMes = oConceptos.Item("DVIG").Total
            ElseIf oConceptos.Item("DVIG").Total = 0 And oConceptos.Item("DNOM").Total <> 0 Then
                DiasPorMes = oConceptos.Item("DNOM").Total
            ElseIf oConceptos.Item("DVIG").Total <> 0 And oConceptos.Item("DNOM").Total <> 0 Then
                DiasPorMes = oConceptos.Item("DNOM").Total
            End If
            DiasPorMes = DiasPorMes + oConceptos.Item("SEPD").Total + oConceptos.Item("DPEND").Total
            ' Multiplying by 30 and then dividing by 30 cancels out, so the cap is one daily base
            ' per day. A base of 100 over 17 days gives 1700.
            Dim ValeDespensa As Double = IIf(oConceptos.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
            ValeDespensa = ValeDespensa / 30 * DiasPorMes
            pValor = 0
            With mCONCEPTOS
                .Item("45").Total = pValor
                ' A captured Cap1 is taken as the amount and is fully exempt, with no cap applied.
                If .Item("45").Capturado Then
                    pValor = .Item("45").Cap1
                    .Item("45").Total = pValor 'Capturado en el formato de captura de incidencias
                    .Item("49").Total = .Item("45").Total 'Lines 5452
                    .Item("EX49").Total = pValor
                    .Item("49").Exento = pValor
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                Else
                    Dim PrestacionVale As Double
                    ' Workers whose type starts with "S" use the ValesDespensaSp rate, and all
                    ' others use ValesDespensaCp.
                    If Mid(oTrabajador.TipoTrabajador.Trim, 1, 1) = "S" Then
                        PrestacionVale = gPARAMS02.ValesDespensaSp
                    Else
                        PrestacionVale = gPARAMS02.ValesDespensaCp
                    End If

                    ' Example: SueldoDiario 500, 17 days and a rate of 0.1 give 850, under the
                    ' 1700 cap, so all of it is exempt. With SueldoDiario 1500 the amount is 2550,
                    ' so 1700 is exempt and 850 taxable.
                    pValor = oTrabajador.SueldoDiario * DiasPorMes * PrestacionVale
                    .Item("45").Total = pValor
                    'se agrego la validacion al exento
                    Dim ExentoInc45 = IIf(.Item("45").Total <= ValeDespensa, .Item("45").Total, ValeDespensa)

                    .Item("49").Total = .Item("45").Total 'Lines 5495
                    .Item("EX49").Total = ExentoInc45
                    .Item("49").Exento = ExentoInc45
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the voucher complement as a fully taxable amount added to PGR1. It starts from 0,
    ''' so without a capture it stays 0. A captured Cap2 is taken as is. A captured Cap1 is prorated
    ''' over the days worked only for company "003" and then limited to the rounded cap.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer
        'Complemento de vales enero de 2007.

        Try
            With mCONCEPTOS
                Dim oCONCEPTO As CLS_CONCEPTO
                Dim TrabajadorTemp As CLS_TRABAJADORc = mTRABAJADOR
                Dim mANUALESTEMP As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim iActual As CLS_PERIODO = mPERIODO
                .Item("45A").Total = 0

                TrabajadorTemp.LoadKardexBasico()

                'Se cambio de FechaFinal a FechaInicial, ya que la variable FechaFinal no existe
                Dim DiasDelMes As Double = Date.DaysInMonth(DateAndTime.Year(iActual.FechaInicial), DateAndTime.Month(iActual.FechaInicial))
                ' Days are DVIG + DVAC + SEPD + DPEND - DAUS + DIASO. DVAC at this point holds the
                ' days p_20A wrote. Example: DVIG 10, DVAC 2.4 and DAUS 1 give 11.4.
                Dim DiasAcumulado As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                DiasAcumulado -= .Item("DAUS").Total
                DiasAcumulado += .Item("DIASO").Total 'se agrega este día
                Dim DiasAcumuladoAnual As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                DiasAcumuladoAnual -= mANUALES.Item("DAUS").AcumuladoMensual
                DiasAcumuladoAnual += mANUALES.Item("DIASO").AcumuladoMensual

                ' The cap is 30 daily bases rounded to whole units.
                Dim ExentoComplV As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                ExentoComplV = Math.Round(ExentoComplV, 0)
                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Category "C" prorates Cap1 over 30 days, and other categories prorate
                        ' over the days in the month of the period start. Example: Cap1 900 over
                        ' 11.4 days in category "C" gives 342. Companies other than "003" keep 0.
                        If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                .Item("45A").Total = .Item("45A").Cap1 / 30 * DiasAcumulado
                            Else
                                .Item("45A").Total = .Item("45A").Cap1 / DiasDelMes * DiasAcumulado
                            End If
                        End If
                        'Si dá mas del exento, este se queda.
                        If .Item("45A").Total > ExentoComplV Then
                            .Item("45A").Total = ExentoComplV
                        End If

                    End If
                End If
                oCONCEPTO = .Item("PGR1")
                oCONCEPTO.Total = oCONCEPTO.Total + .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Liquidates the savings bank with the first nonzero captured Cap, or else with the balance of
    ''' 64 when one exists. No exempt or taxable split is written.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer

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
                    If mSALDOS.Item("64") IsNot Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured value is paid. Otherwise 49Z keeps what it had. ProcesarCalculoFiniquito
    ''' calls this before p_49Y.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer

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
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the tax to the inherited CalculaISRFiniquitoIncisoC. It is Overridable so derived
    ''' classes can replace it. AplicaPagoSubs comes from the finiquito.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors the food voucher amount of 45 as a deduction, with a negative amount turned into 0.
    ''' It depends on p_45 having run earlier in the same pass.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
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
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns both savings funds. A captured value uses the first nonzero of Cap1 to Cap3.
    ''' Otherwise the sum of the two balances and the contributions is reduced by what 54B already
    ''' accumulated this year.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer

        Dim AcumuladoAnual As Double
        Dim oCONCEPTO As CLS_CONCEPTO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            AcumuladoAnual = mANUALES.Item("54B").AcumuladoAnual
            oCONCEPTO = mCONCEPTOS.Item("54B")
            oCONCEPTOS = mCONCEPTOS

            With mCONCEPTOS.Item("54B")
                If oCONCEPTO.Capturado Then
                    If oCONCEPTO.Cap1 <> 0 Then
                        oCONCEPTO.Total = oCONCEPTO.Cap1
                    ElseIf oCONCEPTO.Cap2 <> 0 Then
                        oCONCEPTO.Total = oCONCEPTO.Cap2
                    ElseIf oCONCEPTO.Cap3 <> 0 Then
                        oCONCEPTO.Total = oCONCEPTO.Cap3
                    Else
                        oCONCEPTO.Total = 0
                    End If
                Else
                    ' The 42 contribution is counted twice, once for each fund. Example: balances
                    ' of 5000 and 5000 with 42 at 200 give 10400, or 7400 after 3000 already
                    ' accumulated. Without a 54 balance, Total is left unchanged even when 54A
                    ' exists.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        'devolucion de fondo de ahorro emp y tra
                        .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") IsNot Nothing, mSALDOS.Item("54A").Saldo, 0) + oCONCEPTOS.Item("42").Total * 2 - AcumuladoAnual
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the union fee after resetting it to 0. A captured Cap1 is used as is. Otherwise a
    ''' fee is computed only when DVIG is nonzero. The flat-fee condition is tested first, and then
    ''' the company-specific formulas for category "S".
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Integer

        Try
            Dim SueldoMinUMA As Double = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS
                .Item("58").Total = 0
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                ElseIf .Item("DVIG").Total <> 0 Then

                    ' And binds tighter than Or. The flat fee therefore applies either to category
                    ' "S" with a nonzero CuotaSindicalMonto outside the listed companies, or to
                    ' company "005" with a branch other than "005" regardless of category or fee
                    ' amount.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012" And mTRABAJADOR.ClaveCompania.Trim <> "009") Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto  'sin formula
                    ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                            ' Company "003" pays 3% of SueldoDiario per payroll day. Example: 400
                            ' * 0.03 * 15 = 180.
                            .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total
                        End If
                        If mTRABAJADOR.ClaveCompania.Trim = "009" And .Item("DNOM").Total > 0 Then
                            ' Company "009" pays twice CuotaSindicalMonto minus what 58A
                            ' accumulated this month.
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - mANUALES.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' For companies "009" and "012", category "S" and at least one payroll day, takes Cap1 when
    ''' captured. Otherwise it tops the monthly accumulation up to 69. Example: 40 already
    ''' accumulated gives 29. At 69 or more, Total is left as it was rather than set to 0.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Integer

        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                            If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then
                                If mCONCEPTOS.Item("58A").Capturado Then
                                    mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                ElseIf mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                    mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                End If
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same top-up rule as 58A with a ceiling of 5. Example: 2 already accumulated gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Integer

        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                            If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then
                                If mCONCEPTOS.Item("58B").Capturado Then
                                    mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                ElseIf mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                    mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                                End If
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Charges the housing insurance only when concept 56 has a nonzero total, and otherwise sets
    ''' it to 0. A captured value uses the first nonzero Cap. Otherwise the bimonthly accumulation
    ''' is topped up to PolizaSeguroInfonavit, or set to 0 once reached. ProcesarCalculoFiniquito
    ''' calls it only when DVIG is positive.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Integer

        Try
            With mCONCEPTOS
                With mANUALES
                    If mCONCEPTOS.Item("56").Total <> 0 Then
                        If mCONCEPTOS.Item("66").Capturado Then
                            If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                            ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                            ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                            Else
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                            End If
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
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 is applied. Otherwise 99 keeps its earlier Total.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer

        Try
            With mCONCEPTOS
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " + ex.Message)
        End Try

    End Function

#End Region

#Region " METODOS GENERALES "

    ''' <summary>
    ''' Counts incapacity days as absence rows of type 'I' within a cut window, one day per row,
    ''' unless DINCAP was captured.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Esta en la validacion de consistencias
            Dim mTrabajadorN As CLS_TRABAJADORc = mTRABAJADOR
            Dim mConceptosN As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPeriodoN As CLS_PERIODO = mPERIODO
            Dim FechaCorteInicial, FechaCorteFinal As Date
            Dim FiltroAusentismos As String
            Dim dtAusenismos As DataTable
            Dim DiasIncapacidad As Integer = 0

            If mConceptosN.Item("DINCAP").Capturado Then
                mConceptosN.Item("DINCAP").Total = mConceptosN.Item("DINCAP").Cap1
            Else
                ' TipoCorteIncapacidades "A" selects the period's cut dates, and any other value
                ' selects its start and end dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaCorteInicial = mPeriodoN.FechaCorteInicial
                    FechaCorteFinal = mPeriodoN.FechaCorteFinal
                Else
                    FechaCorteInicial = mPeriodoN.FechaInicial
                    FechaCorteFinal = mPeriodoN.FechaFinal
                End If

                ' When the worker's last movement falls inside the window, counting starts there,
                ' so earlier days are not counted.
                If mTrabajadorN.FechaUltimoMov >= FechaCorteInicial And mTrabajadorN.FechaUltimoMov <= FechaCorteFinal Then
                    FechaCorteInicial = mTrabajadorN.FechaUltimoMov
                End If

                dtAusenismos = mTrabajadorN.GetAusentismos
                If dtAusenismos IsNot Nothing Then
                    FiltroAusentismos = "(fecha_ausentismo>=#" & Format(FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                    DiasIncapacidad = dtAusenismos.Select(FiltroAusentismos).Length
                End If

                mConceptosN.Item("DINCAP").Total = DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts unjustified absences unless DIASF was captured. The count is made only when
    ''' PagoVigencia is "NO", and any other setting leaves DIASF unchanged. Each row of gdtFALTAS
    ''' whose cve146 matches the worker key counts as one day.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        Try
            Dim mTrabajadorN As CLS_TRABAJADORc = mTRABAJADOR
            Dim mConceptosN As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPeriodoN As CLS_PERIODO = mPERIODO
            Dim FechaCorteInicial, FechaCorteFinal As Date
            Dim aRows As DataRow()
            Dim Filtro As String
            Dim DiasFaltas As Integer = 0

            If mConceptosN.Item("DIASF").Capturado Then
                mConceptosN.Item("DIASF").Total = mConceptosN.Item("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaCorteInicial = mPeriodoN.FechaCorteInicial
                        FechaCorteFinal = mPeriodoN.FechaCorteFinal
                    Else
                        FechaCorteInicial = mPeriodoN.FechaInicial
                        FechaCorteFinal = mPeriodoN.FechaFinal
                    End If

                    If mTrabajadorN.FechaUltimoMov >= FechaCorteInicial And mTrabajadorN.FechaUltimoMov <= FechaCorteFinal Then
                        FechaCorteInicial = mTrabajadorN.FechaUltimoMov
                    End If

                    Filtro = "(cve146='" & mTrabajadorN.Clave.Trim.Replace("'", "''") & "')"
                    DiasFaltas = gdtFALTAS.Select(Filtro).Length

                    'las faltas en quincenales llegan a llevarar a 7 por eso se aumenta la validacion
                    If mTrabajadorN.ClaveTipoNomina.Trim = "1" And DiasFaltas > 6 Then
                        DiasFaltas = 6
                    End If

                    mConceptosN.Item("DIASF").Cap1 = DiasFaltas
                    mConceptosN.Item("DIASF").Total = DiasFaltas
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVIG from Cap1 when it is captured or nonzero. Otherwise it is DiasTrabajados minus
    ''' vacation days. Under PagoConfianza, at month end, for types other than "SA", it is capped at
    ''' 15 minus vacation days when both the period and the days worked exceed the limits. The
    ''' result is floored at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer

        Dim TrabajadorTemp As CLS_TRABAJADORc
        Try
            TrabajadorTemp = mTRABAJADOR
            Dim oActuales As CLS_PERIODO = mPERIODO 'Herencia FINIQUITO
            Dim mConceptosN As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mConceptosN.Item("DVIG").Cap1 <> 0 Or mConceptosN.Item("DVIG").Capturado Then
                mConceptosN.Item("DVIG").Total = mConceptosN.Item("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then
                    'crashea cuando no hay quincena del mes siguiente
                    If TrabajadorTemp.TipoTrabajador.Trim <> "SA" And oActuales.IsMesFin Then
                        ' Example: a 16-day period, 16 days worked and 3 vacation days give 15 - 3
                        ' = 12.
                        If oActuales.Dias >= 15 And TrabajadorTemp.DiasTrabajados > 15 Then
                            mConceptosN.Item("DVIG").Total = 15 - mConceptosN.Item("DVAC").Total
                        Else
                            mConceptosN.Item("DVIG").Total = TrabajadorTemp.DiasTrabajados - mConceptosN.Item("DVAC").Total
                        End If
                    Else
                        mConceptosN.Item("DVIG").Total = TrabajadorTemp.DiasTrabajados - mConceptosN.Item("DVAC").Total
                    End If

                Else
                    mConceptosN.Item("DVIG").Total = TrabajadorTemp.DiasTrabajados - mConceptosN.Item("DVAC").Total
                End If  'lineas 10077
            End If

            If mConceptosN.Item("DVIG").Total < 0 Then
                mConceptosN.Item("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TrabajadorTemp.Clave.Trim & "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE in the period's cut window and subtracts
    ''' them from DVIG, floored at 0. DVIG must already hold its days, and each call subtracts
    ''' again.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer

        Dim AcumBimestre As Double = 0
        Dim DAUS As Integer
        Dim MesInicial, AnoInicialMes As Integer
        Dim dtAusenismos As DataTable
        Dim FiltroAusentismos As String
        Dim FechaInicialCorte, FechaFinalCorte As Date
        Try
            Dim mTrabajadorN As CLS_TRABAJADORc = mTRABAJADOR
            Dim mConceptosN As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPeriodoN As CLS_PERIODO = mPERIODO
            'en vez de traer el mes actual se resta 1 mes

            MesInicial = CInt(mPeriodoN.FechaCorteFinal.Month.ToString) - 1
            AnoInicialMes = mPeriodoN.FechaCorteFinal.Year.ToString
            ' The month before the cut end wraps around the year, so month 1 becomes month 12 of
            ' the previous year.
            If MesInicial <= 0 Then

                MesInicial = 12
                AnoInicialMes = AnoInicialMes - 1

            End If

            FechaInicialCorte = CDate("23" & "/" & MesInicial & "/" & AnoInicialMes)
            FechaFinalCorte = CDate("22" & "/" & mPeriodoN.FechaCorteFinal.Month.ToString & "/" & mPeriodoN.FechaCorteFinal.Year.ToString)

            'se cambio la query para que sume de acuerdo a la fecha corte del periodo
            dtAusenismos = mTrabajadorN.GetAusentismos

            If dtAusenismos IsNot Nothing Then
                FiltroAusentismos = "(fecha_ausentismo>=#" & Format(mPeriodoN.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPeriodoN.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                DAUS = dtAusenismos.Select(FiltroAusentismos).Length
            End If

            mConceptosN.Item("DAUS").Total = 0
            mConceptosN.Item("DAUS").Total = DAUS
            mConceptosN.Item("DVIG").Total = mConceptosN.Item("DVIG").Total - mConceptosN.Item("DAUS").Total

            If mConceptosN.Item("DVIG").Total < 0 Then
                mConceptosN.Item("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets the net pay as perceptions minus deductions rounded to whole units. The rounding
    ''' difference goes into REDO and onto the deductions, so PERC - DEDU equals the rounded net.
    ''' Example: 10000.40 - 1200.15 = 8800.25 gives TOTA 8800, REDO 0.25 and DEDU 1200.40.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer

        Dim Redondeo As Double
        Dim vRedondeo As Double

        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                ' Math.Round rounds halves to the nearest even value, so 8800.5 becomes 8800. When
                ' the net rounds up, REDO is negative and DEDU decreases.
                Redondeo = Math.Round(.Item("TOTA").Total, 0)
                vRedondeo = .Item("TOTA").Total - Redondeo
                vRedondeo = Math.Round(vRedondeo, 2)
                .Item("REDO").Total = vRedondeo
                .Item("TOTA").Total = Redondeo
                .Item("DEDU").Total = .Item("DEDU").Total + .Item("REDO").Total
            End With

            Return 0
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Wraps the inherited indemnity exemption. The process calls it after 32, 32A, 32B and 33 have
    ''' set their totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs one worker's finiquito over shared collections in a fixed order. Day counters come
    ''' first, then the perceptions, aggregation of perceptions with their exempt and taxable
    ''' totals, and deductions with balances. Tax, social security, union and housing deductions
    ''' follow, and then provisions and final totals. An exception that escapes a step stops every
    ''' step after it.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, LiqPrestamos As Boolean)
        Try

            'Metodos Generales del CLS_RENBERO
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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
            ' The seventh-day counter runs only for weekly payrolls other than type "6". Otherwise
            ' SEPD keeps its earlier value, which p_45 and p_45A still add in.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then 'Si es PTS no se requiere los 7mos ni DFIS
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            'Lamado a métodos calculo Ordinario
            '01 Sueldo Pagado por quincena , Dias trabajados en la quincena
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
            ' p_20A runs after c_DVAC and overwrites DVAC with its proportional days. It also runs
            ' before p_21, which depends on the 21 seeding.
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
            ' The aguinaldo exemption reads annual accumulations, so mANUALES must already be
            ' loaded.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_41C runs after p_40B, so the 40B amount it writes is not added to PGR1 by p_40B.
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' p_45 runs before d_53, which mirrors its total. p_45A runs after p_20A so that DVAC
            ' holds the proportional days.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Once every single perception is set, percepciones are applied, and PERC, EXEN and
            ' PGR1 are computed before any tax or deduction reads them.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' The tax runs after PGR1 is final, with the finiquito's AplicaPagoSubs flag.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The housing credit is deducted only while the worker still has worked days in the
            ' period.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Se corrigio el Infonavit para que no se retenga cuando se da de Baja el trabajador.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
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
            ' Perceptions and deductions are totalled again after provisions and every deduction,
            ' so the final amount uses the complete figures.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

#End Region


End Class
