' Computes the concepts of a final settlement for one worker by writing Total, Cap1, Exento and
' Gravado on entries of a concept collection that are looked up by code. The inputs are the
' worker, the period, the settlement record, stored balances and annual accumulations. Most
' formulas check Capturado first: a captured concept takes its Cap1, Cap2 or Cap3, and otherwise
' the amount is derived from dates, daily pay and reference wages. Several formulas add into
' shared entries such as PGR1, PGR2, PGR3, EXEN and EX44, and later formulas read entries that
' earlier ones set (42, 45, 20A, EX10, DVIG), so ProcesarCalculoFiniquito fixes the call order
' alongside the routines inherited from CLS_ELLAVO. The settlement keys F09 and F05 switch
' vacation, bonus and indemnity to other rules.
#Region "Imports"
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports MinetraLogic
Imports MinetraCore
#End Region
Public Class CLS_ELLAVO_fin
    Inherits CLS_ELLAVO

    Dim OPERACION As String
    ''' <summary>
    ''' Prices the overtime concepts 10, 11, 17 and 18 and splits each into Exento and Gravado.
    ''' Concepts 10, 17 and 18 share one exempt ceiling, used in that order: the test for 17 counts
    ''' EX10, and the test for 18 counts EX10 and EX17, so each later concept gets only the room
    ''' left. Concept 11 is fully taxable. Taxable parts are added to PGR1 rather than assigned, so
    ''' running this twice on the same collection adds them twice.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
            , ByVal mPERIODO As CLS_PERIODO _
            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
            , ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Trabajador As CLS_TRABAJADOR = mTRABAJADOR
                ' Only 10, 11 and EX10 start from zero here, so an uncaptured 10 or 11 ends at
                ' zero. The entries 17, 18, EX17 and EX18 are written only inside their Capturado
                ' branches.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' This factor is read from concept 10's Cap1 before any Capturado check and is
                ' reused for 17 and 18. Fewer than 9 gives 1 and anything else gives 2, which
                ' doubles the exempt ceiling below. Example: Cap1 = 6 gives 1, and Cap1 = 10 gives
                ' 2.
                Dim hrsExtrasPor As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                'Horas extras dobles ------------------------------------------------
                If .Item("10").Capturado Then
                    ' Cap1 is hours and Cap2 an amount; the hourly rate is SueldoDiario / 8,
                    ' doubled. Example: SueldoDiario 400 gives 50 an hour, 100 doubled, and Cap1 =
                    ' 6 gives Total 600. When Cap1 and Cap2 are both non-zero, neither line
                    ' applies and Total stays at the zero set above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then .Item("10").Total = ((Trabajador.SueldoDiario / 8) * 2) * .Item("10").Cap1
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then .Item("10").Total = .Item("10").Cap2
                    ''LIMITES HRS EXTRAS
                    Dim SDiario As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The ceiling is the reference daily wage times 5 times the factor above. The
                    ' reference wage is UMA when the concept's Exento_UMA flag is set, otherwise
                    ' SalarioMinimoDf. Example: a reference of 100 with factor 1 gives 500, and
                    ' with factor 2 gives 1000.
                    Dim SDiarHRsExtras As Double = SDiario * 5 * hrsExtrasPor
                    'Sueldo diario  menor al salario minimo o UMA
                    If Trabajador.SueldoDiario <= SDiario Then
                        ' A worker whose daily pay is at or below the reference wage gets all of
                        ' concept 10 exempt, so Gravado is zero and nothing reaches PGR1.
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        'Horas extras dobles 
                        If .Item("10").Total / 2 <= SDiarHRsExtras Then
                            ' When half of the overtime fits under the ceiling, that half is
                            ' exempt and the other half is taxable. Example: Total 600 and ceiling
                            ' 500 give a half of 300, which fits, so EX10 = 300, PGR1 grows by 300
                            ' and Gravado = 300.
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += (.Item("10").Total / 2)
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' Otherwise the exempt part stops at the ceiling and the rest is
                            ' taxable. Example: Total 1200 and ceiling 500 give a half of 600,
                            ' which does not fit, so EX10 = 500, PGR1 grows by 700 and Gravado =
                            ' 700.
                            .Item("EX10").Total = SDiarHRsExtras
                            .Item("PGR1").Total += (.Item("10").Total - SDiarHRsExtras)
                            .Item("10").Exento = SDiarHRsExtras
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If
                'Horas extras triples ------------------------------------------------
                If .Item("11").Capturado Then
                    ' The triple rate is SueldoDiario / 8 times 3 per hour, only Cap1 is read, and
                    ' nothing is exempt. Example: SueldoDiario 400 and 2 hours give 150 × 2 = 300,
                    ' all of it added to PGR1.
                    .Item("11").Total = ((Trabajador.SueldoDiario / 8) * 3) * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ' Concept 17 multiplies SueldoDiario by 2 per unit of Cap1 with no division by 8,
                ' so Cap1 counts days here. Example: SueldoDiario 400 and Cap1 = 1 give 800. If
                ' Cap1 and Cap2 are both non-zero, Total keeps its earlier value, because 17 is
                ' not reset.
                If .Item("17").Capturado Then
                    'Horas extras triples ------------------------------------------------
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then .Item("17").Total = Trabajador.SueldoDiario * 2 * .Item("17").Cap1
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then .Item("17").Total = .Item("17").Cap2

                    'LIMITES HRS EXTRAS TRIPLES
                    Dim SDiario As Double = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The ceiling formula matches concept 10's but uses 17's own Exento_UMA flag.
                    ' The half-exempt test that follows adds EX10, so 10 and 17 together stay
                    ' within one ceiling.
                    Dim SDiarHRsExtras As Double = SDiario * 5 * hrsExtrasPor

                    'Sueldo diario  menor al salario minimo
                    If Trabajador.SueldoDiario <= SDiario Then
                        ' When daily pay is at or below the reference wage, all of 17 is exempt,
                        ' whatever the ceiling or EX10.
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        'Horas extras triples 
                        If .Item("17").Total / 2 + .Item("EX10").Total <= SDiarHRsExtras Then
                            ' Half of 17 plus EX10 fits in the ceiling, so half is exempt and half
                            ' goes to PGR1. Example: Total 400, EX10 200 and ceiling 500 give 200
                            ' + 200 = 400, which fits, so EX17 = 200.
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += (.Item("17").Total / 2)
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' Otherwise 17 gets only what EX10 left of the ceiling, and everything
                            ' above that is taxable. Example: ceiling 500, EX10 300 and Total 800
                            ' give 400 + 300, which exceeds 500, so EX17 = 200, PGR1 grows by 600
                            ' and Gravado = 600.
                            .Item("EX17").Total = SDiarHRsExtras - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = SDiarHRsExtras - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                ' Concept 18 follows the rules of 17, but its ceiling is now shared with both EX10
                ' and EX17.
                If .Item("18").Capturado Then
                    'Horas extras triples ------------------------------------------------
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then .Item("18").Total = Trabajador.SueldoDiario * 2 * .Item("18").Cap1
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then .Item("18").Total = .Item("18").Cap2

                    'LIMITES HRS EXTRAS TRIPLES
                    Dim SDiario As Double = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim SDiarHRsExtras As Double = SDiario * 5 * hrsExtrasPor

                    'Sueldo diario  menor al salario minimo
                    If Trabajador.SueldoDiario <= SDiario Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        'Horas extras triples 
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= SDiarHRsExtras Then
                            ' Half of 18 is exempt when it fits together with EX10 and EX17.
                            ' Example: ceiling 1000, EX10 300, EX17 200 and Total 400 give 200 +
                            ' 500 = 700, which fits, so EX18 = 200.
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += (.Item("18").Total / 2)
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' Otherwise 18 takes whatever ceiling EX10 and EX17 left. Example:
                            ' ceiling 500, EX10 300, EX17 200 and Total 400 leave nothing, so EX18
                            ' = 0, PGR1 grows by 400 and Gravado = 400.
                            .Item("EX18").Total = SDiarHRsExtras - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = SDiarHRsExtras - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' When the remaining room is zero or below, only EX18's Total is raised to
                        ' 0.01. The Exento and Gravado of 18 and the PGR1 addition keep the values
                        ' just computed. This floor applies only on the path above the reference
                        ' wage, and there is none for EX17.
                        If .Item("EX18").Total <= 0 Then
                            .Item("EX18").Total = 0.01
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            ' The exception is not passed on. Concepts keep whatever this method wrote before the
            ' failure, and the run moves on to the next formula.
            MessageBox.Show("HORAS_EXTRAS_() : " + ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Computes vacation pay for concept 20A. A captured entry takes Cap1 as days times
    ''' SueldoDiario, or Cap2 as an amount. Otherwise the days are the stored balance plus the share
    ''' accrued since the anniversary window start, or, for settlement key F09, come from a per-year
    ''' table. The last block hands the day count to concept 21, which is why this must run before
    ''' p_21_PRIMA_VACACIONAL_FIN_.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc _
            , ByVal mPERIODO As CLS_PERIODO _
            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
            , ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
        With mCONCEPTOS

            Try
                ' On the captured path Cap1 wins over Cap2, and both zero gives zero. Example:
                ' Cap1 = 5 and SueldoDiario 400 give 2000, fully taxable and added to PGR1.
                If .Item("20A").Capturado Then
                    'CAPTURADA EN MONTO O CAPTURADA EN DIAS
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * Trabajador.SueldoDiario
                    ElseIf .Item("20A").Cap2 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap2
                    Else
                        .Item("20A").Total = 0
                    End If
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else
                    'CALCULO POR FECHAS Y SALDOS DE VACACIONES 11/JUN/2015 
                    'VALIDACION PARA EL CASO FINIQUITO POR REEMPLAZO####
                    If mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then
                        'ASIGNADAS CALCULAR LOS PROPORCIONALES
                        Dim SALDO As Double = CLS_TRABAJADORc.GetSaldoDiasVacaciones(Trabajador.Clave.Trim())
                        ' The window starts at the date that fnUltimoAniversario returns for
                        ' FechaIngreso. When FechaBaja falls before that date, the start moves
                        ' back one year, so the day count below is not negative in that case.
                        Dim fecha_inicio As Date = fnUltimoAniversario(Trabajador.FechaIngreso)
                        If Trabajador.FechaBaja < fecha_inicio Then
                            fecha_inicio = DateAdd(DateInterval.Year, -1, fecha_inicio)
                        End If

                        ' Both end days are counted. Example: fecha_inicio on 1 March and
                        ' FechaBaja on 8 June of the same year give DateDiff 99, plus 1, so 100
                        ' days.
                        Dim dias As Integer = DateDiff(DateInterval.Day, fecha_inicio, Trabajador.FechaBaja, , ) + 1
                        ' The accrual per calendar day is PrestacionVacaciones / 365, added onto
                        ' the stored balance. Example: 12 days a year over 100 days gives about
                        ' 3.288, and a balance of 2 makes 5.288 days; with SueldoDiario 400 that
                        ' is about 2115.07.
                        Dim pvaca As Double = Trabajador.PrestacionVacaciones / 365
                        Dim DVAC As Double = SALDO
                        DVAC += (pvaca * dias)
                        Dim VAC As Double = (DVAC * Trabajador.SueldoDiario)
                        Dim PriPvac As Double = .Item("20A").Total * (Trabajador.PrestacionPrimaVacacional / 100)

                        ' Cap1 keeps the fractional day count, which the block at the end of this
                        ' method copies into concept 21.
                        .Item("20A").Cap1 = DVAC 'assignar el valor 
                        .Item("20A").Total = VAC 'assignar el valor 
                        .Item("PGR1").Total += VAC
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    Else 'VALIDACION PARA EL CASO FINIQUITO POR REEMPLAZO####
                        '####################GENERACION DE DIAS DE VACACIONES LABORADOS POR REEMPLAZO
                        If mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then
                            'RESTA LOS DIAS NATURALES
                            Dim Ddiffente As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, , ) + 1
                            ' Completed years come from integer division of the inclusive day
                            ' count. Example: 800 days give 2, and 300 days give 0, which the line
                            ' after next raises to 1 so the table is never asked for year zero.
                            Ddiffente = Ddiffente \ 365
                            Ddiffente = Convert.ToInt32(Decimal.Truncate(Ddiffente))
                            Ddiffente = IIf(Ddiffente <= 0, 1, Ddiffente)
                            Dim diasVacDif As Double = 0

                            ' The table is queried with the company, the fixed keys SAE and SA,
                            ' and the year count; when it comes back Nothing, the days stay 0. An
                            ' empty table makes Rows(0) throw, which the Catch below reports,
                            ' leaving 20A unchanged.
                            Dim vacDif As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Ddiffente)
                            If vacDif IsNot Nothing Then
                                Dim factor As DataRow = vacDif.Rows(0)
                                ' A NULL VACACIONES_DIF counts as 0 days.
                                diasVacDif = IIf(IsDBNull(factor("VACACIONES_DIF")) = False, factor("VACACIONES_DIF"), 0)
                            End If

                            .Item("20A").Cap1 = diasVacDif 'assignar el valor 
                            ' On this F09 path the amount is not added to PGR1, unlike the other
                            ' two paths.
                            .Item("20A").Total = diasVacDif * Trabajador.SueldoDiario 'assignar el valor 
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                        End If

                    End If

                End If
                '' ASIGNAR CAMBIO A CONCEPTO 21, RETROACTIVO DE VACACIONES 25/JUN/2015
                If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    ' If concept 21 has neither a capture nor a Cap1, it receives 20A's day count
                    ' and is marked Capturado. That sends p_21_PRIMA_VACACIONAL_FIN_ down its
                    ' captured branch. This runs after every path above, so a captured 20A with
                    ' Cap1 zero marks 21 as captured with 0 days.
                    mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            Catch ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " + ex.Message())
            End Try

        End With
    End Function

    ''' <summary>
    ''' Sends the vacation premium for concept 21 to one of two inherited routines, chosen by its
    ''' Capturado flag. When p_20A_VacacionesProporcion has flagged 21, the captured routine runs
    ''' with 20A's days in Cap1.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim Periodo As CLS_PERIODO = mPERIODO
                Dim COPAnual As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                If .Item("21").Capturado Then
                    ' Cap2 is overwritten with the worker's f_pvaca before the captured routine
                    ' runs, so any Cap2 typed for 21 does not survive.
                    .Item("21").Cap2 = Trabajador.f_pvaca
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(Trabajador, Periodo, mCONCEPTOS, COPAnual)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(Trabajador, Periodo, mCONCEPTOS, COPAnual)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " + ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Computes the amount for concept 30, then its exempt split. Captured entries take Cap1 or
    ''' Cap2 as an amount. Otherwise days accrue from 1 January of the exit year, or from the hire
    ''' date if later, minus certain absences; for key F09 the days come from the per-year table
    ''' instead. The exempt limit then applies to whichever amount was set, and the taxable part
    ''' goes to PGR2 rather than PGR1.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim Trabajador As CLS_TRABAJADOR = mTRABAJADOR
        With mCONCEPTOS


            Dim fecha_cal As Date
            Dim total_dias As Integer
            Dim factor_aguinaldo_diario As Double
            Dim factor_aguinaldo_dias As Integer
            Dim MontoAGUI As Double
            Try
                ' Unlike 20A, Cap1 here is an amount rather than days, and it takes precedence
                ' over Cap2.
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    'CALCULO POR FECHAS Y SALDOS DE VACACIONES 11/JUN/2015 
                    'VALIDACION PARA EL CASO FINIQUITO POR REEMPLAZO####
                    If mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then
                        ' The year is FechaBaja's. The string converts through the current
                        ' culture, and 01/01 reads the same day-first or month-first.
                        fecha_cal = "01/01/" + mFINIQUITO.FechaBaja.Year.ToString()
                        'Si la fecha de Ingreso es mayor a la fecha calculada (1/Enero/año)
                        'Utilizar la fecha de ingreso para calcular el aguinaldo proporcional
                        If Trabajador.FechaIngreso >= fecha_cal Then
                            ' Workers hired on or after 1 January of the exit year accrue from
                            ' their hire date instead.
                            fecha_cal = Trabajador.FechaIngreso
                        End If

                        'RESTA LAS FALTAS INJUSTIFICADAS QUE EL TRABAJADOR HAYA TENIDO 18/02/2021 Prevencion aguinaldo
                        Dim DatosAus As DataTable = Trabajador.GetAusentismos
                        Dim DiasAusenFaltasInjust As Integer = 0
                        Dim Condicion As String = ""
                        If DatosAus IsNot Nothing Then

                            ' This is a DataTable.Select filter; date literals between # are read
                            ' month first whatever the culture, hence the MM/dd/yyyy format. Each
                            ' row dated from fecha_cal through FechaBaja inclusive with type F, P,
                            ' X or S removes one day below.
                            Condicion = "(fecha_ausentismo>=#" + Format(fecha_cal, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(Trabajador.FechaBaja, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('F','P','X','S'))"

                            DiasAusenFaltasInjust = DatosAus.Select(Condicion).Length

                        End If

                        ' DateDiff leaves out the start day, then the absences come off. The exit
                        ' day is added back only when FechaBaja is not before fecha_cal; otherwise
                        ' the count becomes 0. Example: 1 January to 31 March in a non-leap year
                        ' gives 89, minus 3 absences gives 86, and plus 1 gives 87.
                        total_dias = DateDiff(DateInterval.Day, fecha_cal, Trabajador.FechaBaja, , ) 'RESTA LOS DIAS NATURALES
                        total_dias = total_dias - DiasAusenFaltasInjust 'RESTE LAS FALTAS QUE SALIERON EN EL QUERY ANTERIOR
                        If Trabajador.FechaBaja >= fecha_cal Then  '' NUEVO CODIGO 18/02/2021 PARA QUE TAMBIEN SUME EL DIA DE LA FECHA BAJA
                            total_dias = total_dias + 1
                        Else
                            total_dias = 0
                        End If

                        ' Days accrue at PrestacionAguinaldo / 365 per counted day. Example: 15
                        ' days a year over 87 days give about 3.575 days, and SueldoDiario 400
                        ' turns that into about 1430.14. Cap1 keeps the days.
                        factor_aguinaldo_diario = (Trabajador.PrestacionAguinaldo / 365)
                        factor_aguinaldo_dias = total_dias
                        MontoAGUI = (factor_aguinaldo_diario * factor_aguinaldo_dias) * Trabajador.SueldoDiario

                        .Item("30").Cap1 = (factor_aguinaldo_diario * factor_aguinaldo_dias)
                        .Item("30").Total = MontoAGUI

                    Else
                        '####################GENERACION DE DIAS DE AGUINALDO LABORADOS POR REEMPLAZO
                        If mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then
                            'RESTA LOS DIAS NATURALES
                            Dim Ddiffente As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, , ) + 1
                            ' The year count works as in p_20A_VacacionesProporcion: inclusive
                            ' days are integer-divided by 365, and zero is raised to 1.
                            Ddiffente = Ddiffente \ 365
                            Ddiffente = Convert.ToInt32(Decimal.Truncate(Ddiffente))
                            Ddiffente = IIf(Ddiffente <= 0, 1, Ddiffente)
                            ' This is declared Integer, so a fractional AGUINALDO_DIF is rounded
                            ' to whole days on assignment, unlike the Double used for vacations.
                            Dim diasAguiDif As Integer = 0

                            Dim aguiDif As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Ddiffente)
                            If aguiDif IsNot Nothing Then
                                Dim factor As DataRow = aguiDif.Rows(0)
                                diasAguiDif = IIf(IsDBNull(factor("AGUINALDO_DIF")) = False, factor("AGUINALDO_DIF"), 0)
                            End If

                            .Item("30").Cap1 = diasAguiDif 'assignar el valor 
                            .Item("30").Total = diasAguiDif * Trabajador.SueldoDiario
                        End If
                    End If

                End If

                'Limite exento Aguinaldo ------------------------------------------------
                Dim LimiteExento As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                ' The exempt room for the year is the reference wage from GetSalarioMinimo_ times
                ' 30, less the EX30 already accumulated this year, and never below 0. Example: 200
                ' × 30 = 6000, and with 1000 already exempt the room is 5000.
                LimiteExento = LimiteExento - mANUALES.Item("EX30").AcumuladoAnual
                LimiteExento = IIf(LimiteExento < 0, 0, LimiteExento)

                ' Above the room, only the room is exempt and the rest goes to PGR2. Example:
                ' Total 7000 with room 5000 gives EX30 = 5000 and adds 2000 to PGR2. At or below
                ' the room, the whole amount is exempt and PGR2 grows by 0.
                If .Item("30").Total > LimiteExento Then
                    .Item("EX30").Total = LimiteExento
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = LimiteExento
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            Catch ex As Exception
                MessageBox.Show("p_30_AguinaldoProporcion : " + ex.Message())
            End Try
        End With
    End Function
    ''' <summary>
    ''' Computes the indemnity for concept 32, setting only Cap1 and Total. Settlement key F05
    ''' ignores any capture and uses Cap3 as the daily rate instead of SueldoDiario. Uncaptured
    ''' entries try the settlement's amount, months, indemnity days and seniority days in that order
    ''' and use the first non-zero one; when all four are zero, Total is left as it was.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")
                '*******ERROR CUANDO EL TRABAJADOR ES DE REEMPLAZO EL SUELDO DIARIO ES 0 SE CALCULA POR DIAS *************
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' For a captured entry with a key other than F05, Cap1 is days times
                    ' SueldoDiario; after that, Cap2 and then Cap3 are taken as amounts.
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
                    'FECHAS**************************************
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' Cap1 becomes the amount expressed in days. Example: AntiguedadMonto
                            ' 12000 and SueldoDiario 400 give 30.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months count as 30 days each. Example: 3 months and SueldoDiario 400
                            ' give Cap1 = 90 and Total 36000.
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
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' For F05 the order is the same but Cap3 stands in for SueldoDiario,
                            ' so Cap3 has to hold the daily rate before this runs.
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
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " + ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Computes the indemnity for concept 32A. Captured entries take Cap1 or Cap2 as an amount.
    ''' Otherwise Cap1 is AntiguedadDias / 365 times Antiguedad × 365, which reduces to
    ''' AntiguedadDias × Antiguedad, and Total is that times SueldoDiario. Either way the whole
    ''' Total is added to PGR3 as fully taxable.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            With mCONCEPTOS
                Dim Retiro As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                If mCONCEPTOS.Item("32A").Capturado Then
                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If
                Else
                    ' Example: AntiguedadDias 20 and Antiguedad 3 give 20 / 365 × 1095 = 60 days,
                    ' and SueldoDiario 400 gives 24000.
                    mCONCEPTOS.Item("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                End If

                .Item("PGR3").Total += .Item("32A").Total
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            End With
        Catch ex As Exception
            ' Errors from 32A appear under the label p_32A_GRATIF_RETIRO_FIN_.
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " + ex.Message())
        End Try
    End Function

    'PROCEDIMIENTO 32B GRATIFICACION 3 MESES RETIRO FINAL
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then .Item("32B").Total = .Item("32B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " + ex.Message())
        End Try
    End Function

    'PROCEDIMIENTO 33 PRIMA DE ANTIGUEDAD
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim SDiario As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    'Manejo de tope enre 2 salarios minimos y el salarios diario Cap en ceros
                    If mTRABAJADOR.SueldoDiario > SDiario * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (SDiario * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = CType((mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario), Double)
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = CType(mCONCEPTOS.Item("33").Cap2, Double)
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                'Manejo de tope 2 salarios minimos a smd
                If mTRABAJADOR.SueldoDiario > SDiario * 2 Then
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = (SDiario * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = CType((mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad), Double)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " + ex.Message())
        End Try
    End Function

    'PROCEDIMIENTO 44	LIQUIDACION FONDO DE AHORRO---------------------------------------
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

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
                    'OBTENER SALDO
                    If mSALDOS.Item("54") IsNot Nothing Then
                        ' Example: a balance of 5000 and a 42 Total of 300 give Total, Exento and
                        ' EX44 of 5300.
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    ' When there is no 54 balance, Total and Exento are not reset, so the 42 Total
                    ' is added onto whatever the entry already held.
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + ex.Message())
        End Try
    End Function

    'PROCEDIMIENTO 44A	LIQUIDACION FONDO DE AHORRO---------------------------------------
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    'OBTENER SALDO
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
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + ex.Message())
        End Try
    End Function
    'PROCEDIMIENTO 45	VALES DESPENSA

    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
    , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Declared outside the Try so the Catch can include the worker's Clave in its message.
        Dim Trabajador As CLS_TRABAJADORc
        Try
            With mPERIODO


                Dim DMontoExento As Double
                Dim Dias_pagados As Double
                Dim factor_montos As Double
                Dim LimiteValesMixto As Double
                Dim pagos_aju As Integer
                Dim tipo_trabajador As String

                Trabajador = mTRABAJADOR
                With mCONCEPTOS

                    ' The days are the sum of two lookups for mPERIODO.MesAcumula, one for the
                    ' previous month and one for the current month. pagos_aju is their Integer
                    ' copy used in the amount, so fractional days are rounded.
                    Dias_pagados = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(Trabajador.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                    Dias_pagados += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(Trabajador.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)

                    pagos_aju = Dias_pagados

                    ' The cap is the reference wage times 30, rounded to a whole unit. Example:
                    ' 207.44 × 30 = 6223.2, rounded to 6223.
                    LimiteValesMixto = CDbl(GetSalarioMinimo_(Trabajador, mPERIODO)) * 30
                    LimiteValesMixto = System.Math.Round(LimiteValesMixto, 0)
                    DMontoExento = 0
                    ' Total is reset so that when neither a capture nor any days give an amount,
                    ' it ends at zero and no exempt or taxable part is written.
                    .Item("45").Total = 0
                    If .Item("45").Capturado Then

                        DMontoExento = .Item("45").Cap1
                    Else
                        If Dias_pagados <> 0 Then

                            ' Only the first character of the trimmed TipoTrabajador is compared:
                            ' S picks ValesDespensaSp, and any other value picks ValesDespensaCp.
                            ' Example: SueldoDiario 400, 30 days and a factor of 0.1 give 1200.
                            tipo_trabajador = Mid$(Trabajador.TipoTrabajador.Trim, 1, 1)
                            If tipo_trabajador = "S" Then
                                factor_montos = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ValesDespensaSp
                                DMontoExento = Trabajador.SueldoDiario * pagos_aju * factor_montos

                            Else

                                factor_montos = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ValesDespensaCp
                                DMontoExento = Trabajador.SueldoDiario * pagos_aju * factor_montos
                            End If

                        End If
                    End If

                    If DMontoExento <> 0 Then
                        ' The cap applies to captured amounts as well.
                        If DMontoExento > LimiteValesMixto Then DMontoExento = LimiteValesMixto
                        'ROUND VESION FINAL 
                        If (DMontoExento - Decimal.Truncate(DMontoExento)) > 0.5 Then
                            ' Only fractions strictly above 0.5 round up, so 1200.6 becomes 1201
                            ' and 1200.5 becomes 1200. Decimal.Truncate works on the value
                            ' converted to Decimal.
                            DMontoExento = Decimal.Add(Decimal.Truncate(DMontoExento), Decimal.One)

                        Else

                            DMontoExento = Decimal.Truncate(DMontoExento)

                        End If

                        .Item("45").Total = DMontoExento
                        '---------------------------------
                        Dim DMontoExentoX As Double = IIf(.Item("45").Total <= LimiteValesMixto, .Item("45").Total, LimiteValesMixto)
                        .Item("EX49").Total = DMontoExentoX
                        .Item("EXEN").Total += .Item("EX49").Total
                        .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)
                        .Item("45").Exento = DMontoExentoX
                        .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" + Trabajador.Clave.Trim() + "): " + ex.Message())
        End Try
    End Function

    'PROCEDIMIENTO 49y	LIQUIDACION CAJA AHORRO
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                    'OBTENER SALDO
                    If mSALDOS.Item("64") IsNot Nothing Then .Total = mSALDOS.Item("64").Saldo
                End If
            End With
        Catch ex As Exception
            ' Errors here appear under the label d_49Y_LiquidacionCajaAhorro.
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " + ex.Message())
        End Try
    End Function

    'PROCEDIMIENTO 49Z LIQUIDACION INTERESES CAJA DE AHORRO FINIQUITO
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " + ex.Message())
        End Try
    End Function
    'PROCEDIMIENTO 51   IMPUESTO SOBRE LA RENTA-------------------------------------------------------
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim Trabajador As CLS_TRABAJADORc
        Try
            Dim n_periodos As Integer

            Dim SaldoAFavor As Double

            Trabajador = mTRABAJADOR

            With mPERIODO

                Dim PERIODOS_MES As Double
                PERIODOS_MES = .SecuenciasMes
                Dim PERIODOS_REALIZADOS As Double
                PERIODOS_REALIZADOS = .SecuenciaActual
                n_periodos = PERIODOS_MES - PERIODOS_REALIZADOS + 1 'obtiene el no. de periodos faltantes para terminar el mes


                ' variables de impuestos y subsidios

                Dim mLI As Double 'limite inferior
                Dim mCF As Double 'cuota fija
                Dim mPE As Double 'porciento excedente
                Dim mEX As Double 'excedente
                Dim mDC As Double 'diferencia de cuotas

                Dim mSAFACF As Double 'cuota fija

                With mCONCEPTOS

                    'TOTAL GRAVADO AGREGAR EL GRAVACION MENSUAL
                    Dim GRAVADO As Double
                    ' A captured PGR1 replaces both this run's sum and the month's accumulation
                    ' with Cap1. Example without a capture: a PGR1 Total of 6000 plus 4000 already
                    ' accumulated this month gives GRAVADO 10000.
                    If .Item("PGR1").Capturado Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        GRAVADO = .Item("PGR1").Total
                    Else
                        GRAVADO = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                    End If


                    'MODIFICADA 28/SEP/2016 FUNCIONES Y TABLAS UNA SOLA FUNCION
                    'G113	TABLA ISPT. SOBRE NÓMINA TRABAJADORES EN GENERAL	
                    'G114	TABLA SUBSIDIO EMPLEO SOBRE NÓMINA TRABAJADORES EN GENERAL	

                    Dim impcf = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(GRAVADO)
                    Dim subcf = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(GRAVADO)
                    ' Bracket rows are looked up by GRAVADO: table 113 supplies the tax bracket
                    ' and table 115 the CuotaFija used for CRED.
                    Dim saldofav = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(GRAVADO)

                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else

                        'ISR (G.MENSUAL-LIM-INF-MENS)*PORC-EXED/100 + CUOTA-FIJA	

                        mLI = impcf.LimiteInferior
                        ' Tax is (GRAVADO − LimiteInferior) × Excedente / 100 + CuotaFija, less
                        ' the IMP1 already accumulated this month. Example: GRAVADO 10000, limit
                        ' 8000, 20 percent and a fixed 900 give 400 + 900 = 1300; with 500 already
                        ' taken, IMP1 is 800.
                        mCF = impcf.CuotaFija
                        mPE = impcf.Excedente / 100
                        mEX = (GRAVADO - mLI) * mPE
                        mDC = (mEX) + mCF

                        .Item("IMP1").Total = mDC - mANUALES.Item("IMP1").AcumuladoMensual

                    End If

                    'SUBSIDIOS -----------------------------------------------------------------------------------
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else

                        'SUBS CUOTA-FIJA	

                        mSAFACF = saldofav.CuotaFija

                        ' CRED is table 115's CuotaFija less the CRED already accumulated this
                        ' month. Example: 1000 with nothing accumulated gives 1000.
                        .Item("CRED").Total = mSAFACF - mANUALES.Item("CRED").AcumuladoMensual

                    End If


                    'STATUS DEL SALDO A FAVOR CALCULAR
                    SaldoAFavor = .Item("IMP1").Total - .Item("CRED").Total

                    .Item("IMP1").Total = .Item("IMP1").Total
                    .Item("CRED").Total = .Item("CRED").Total

                    ' When IMP1 exceeds CRED, the difference is tax to withhold in 51. Example:
                    ' IMP1 800 and CRED 300 give 51 = 500.
                    If SaldoAFavor > 0 Then
                        .Item("51").Total = SaldoAFavor
                        .Item("51A").Total = 0
                    Else

                        .Item("51").Total = 0
                        .Item("51A").Total = SaldoAFavor
                    End If

                    ' A negative difference is first placed in 51A and then cleared along with 51,
                    ' so both end at zero. Example: IMP1 800 and CRED 1000 give −200, and both
                    ' entries end at 0.
                    If .Item("51A").Total <> 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If

                    If .Item("51").Capturado Then
                        .Item("51").Total = .Item("51").Cap1
                        .Item("51A").Total = 0
                    End If

                    ' Captures override the computed split. 51A is checked last, so when both are
                    ' captured, 51A's Cap1 stands and 51 becomes 0.
                    If .Item("51A").Capturado Then
                        .Item("51A").Total = .Item("51A").Cap1
                        .Item("51").Total = 0
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" + Trabajador.Clave.Trim() + "): " + ex.Message())
        End Try
    End Function


    'PROCEDIMIENTO 53	VALES DESPENSA NOMINA
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message())
        End Try
    End Function

    ' NUEVA FORMULA
    'PROCEDIMIENTO 54B DEVOLUCION FONDO DE AHORRO TRABAJADOR
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim totalFonacot As Double = mANUALES.Item("54B").AcumuladoAnual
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
                        .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") IsNot Nothing, mSALDOS.Item("54A").Saldo, 0) + mCONCEPTOS.Item("42").Total * 2 - totalFonacot

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " + ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Concept 99 is set from Cap1 only when captured; otherwise it is left as it was.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " + ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Computes days worked (DVIG). A non-zero Cap1 or a capture sets Total to Cap1. Otherwise it
    ''' is DiasTrabajados less the DVAC Total. The exception is when PagoConfianza is on, the worker
    ''' type is not SA and the period ends a month: then a period of at least 15 days with more than
    ''' 15 days worked is capped at 15 before DVAC comes off. Negative results become 0. Example:
    ''' DiasTrabajados 16, DVAC 2 and a 16-day period give 13.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
    , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
    , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim Trabajador As CLS_TRABAJADORc
        Try
            Trabajador = mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    ' A non-zero Cap1 counts even when Capturado is False.
                    If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado = True Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    Else
                        If gPARAMS02.PagoConfianza Then
                            If Trabajador.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then  ' modificado 17/dic/2017
                                If mPERIODO.Dias >= 15 And Trabajador.DiasTrabajados > 15 Then ' modificado 17/dic/2017
                                    .Item("DVIG").Total = 15 - .Item("DVAC").Total
                                Else
                                    .Item("DVIG").Total = Trabajador.DiasTrabajados - .Item("DVAC").Total
                                End If
                            Else
                                .Item("DVIG").Total = Trabajador.DiasTrabajados - .Item("DVAC").Total 'PAGO DIARIO
                            End If
                        Else
                            .Item("DVIG").Total = Trabajador.DiasTrabajados - .Item("DVAC").Total 'PAGO DIARIO
                        End If
                    End If
                    If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + Trabajador.Clave.Trim() + "): " + ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Counts absence rows dated from the period's FechaCorteInicial through FechaCorteFinal with
    ''' type F, I, O, P, R, S or PE, and stores the count in DAUS. The count is then subtracted from
    ''' DVIG, floored at 0, so DVIG has to be set already. Example: DVIG 13 and 2 matching rows give
    ''' DAUS 2 and DVIG 11.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
    , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
    , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim ausentismos As DataTable
            Dim Condicion As String
            Dim result As Integer
            With mTRABAJADOR
                Dim Periodo As CLS_PERIODO = mPERIODO
                Dim Mes As Integer
                Dim Ano As Integer
                Dim fecha_corte As Date

                Dim fecha_inicial As Date

                Mes = CInt(Periodo.FechaCorteFinal.Month.ToString()) - 1
                Ano = CInt(Periodo.FechaCorteFinal.Year.ToString())
                If Mes <= 0 Then Mes = 12 : Ano = Ano - 1

                fecha_inicial = CDate("23" & "/" & Mes & "/" & Ano)

                fecha_corte = CDate("22/" & Periodo.FechaCorteFinal.Month.ToString() & "/" & Periodo.FechaCorteFinal.Year.ToString())

                ausentismos = .GetAusentismos

                If ausentismos IsNot Nothing Then

                    ' Uses the same month-first # literals as the filter in
                    ' p_30_AguinaldoProporcion. Both ends are inclusive, and each matching row
                    ' adds 1.
                    Condicion = "(fecha_ausentismo>=#" + Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") + _
                                "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                    result = ausentismos.Select(Condicion).Length

                End If
                mCONCEPTOS.Item("DAUS").Total = 0
                ' result stays 0 when the worker has no absence table, so DAUS becomes 0 and DVIG
                ' is unchanged.
                mCONCEPTOS.Item("DAUS").Total = result

                mCONCEPTOS.Item("DVIG").Total -= mCONCEPTOS.Item("DAUS").Total
                If mCONCEPTOS.Item("DVIG").Total < 0 Then mCONCEPTOS.Item("DVIG").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " + ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Sets net pay TOTA to PERC − DEDU rounded to a whole unit. The rounding difference goes into
    ''' REDO and is added to DEDU, so PERC − DEDU still equals TOTA afterwards. Example: 8500.40
    ''' gives TOTA 8500 and REDO 0.40; 8500.60 gives TOTA 8501 and REDO −0.40, which lowers DEDU.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                ' Math.Round without options rounds halves to the even number, so 8500.50 becomes
                ' 8500 and 8501.50 becomes 8502.
                Dim TotalEnt As Double = System.Math.Round(.Item("TOTA").Total)
                Dim TotalSob As Double = .Item("TOTA").Total - TotalEnt
                ' Rounded to cents so REDO does not carry floating-point residue from the
                ' subtraction.
                TotalSob = System.Math.Round(TotalSob, 2)
                .Item("REDO").Total = TotalSob
                .Item("TOTA").Total = TotalEnt
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " + ex.Message())
        End Try
    End Function



    'PROCESOS INDEMNIZACION
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Runs the settlement in a fixed order: day counters, perceptions, sums, balances, tax,
    ''' deductions, provisions, totals. Each step catches its own errors, so a failing step is
    ''' reported and the run continues with whatever it left; an error that p_01_Sueldo passes on
    ''' is shown and passed on to the caller. Dependencies in this order include
    ''' 20A before 21, 42 before 44 and 44A, 44 before 44A, and 45 before 53.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                , ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
                                 , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                , ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try

            'CONCEPTOS 
            c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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

            'PERCEPCIONES--------------------------------
            'DIAS NOMINA
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            '02 SEPTIMO DIA --------------------------------------------------------------------------------------
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'FALTAS INJUSTIFICADAS
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'INCAPACIDADES ENFERMEDAD GENERAL
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'INCAPACIDADES MATERNIDAD
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'INCAPACIDADES RIESGO DE TRABAJO
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'PERMISOS SOLIDARIOS
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'PERMISOS SIN SUELDO
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'RETARDOS
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'SUSPENDIDO
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'PERMISOS CON SUELDO
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            '04 CUARTOS EXTRAS
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            '05 DIAS PENDIENTES
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'destajos
            p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' 07 NIVELACION DE PUESTOS
            p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' 08 DESCUENTO DESPENSAS
            p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            '09 HORAS EXTRAS
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            '12 ANTICIPO
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            '13 GRATIFICACIONES--------------------
            'EVENTUALES
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '14 RETROACTIVO--------------------
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '15 TURNOS DOBLES--------------------
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '19 PRIMA DOMINICAL------------------
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '20 VACACIONES-----------------
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '' MODIFICADO 04/sep/2015
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)


            'PRIMA VACACIONAL----------------
            'DIAS VACACIONES PAGADOS PRIMA----------
            'PRIMAS VACACIONALES--------------------
            '' MODIFICADO 04/sep/2015
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            '2021 PRIMA VACACION EJERCICIO ANTERIOR
            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '22 PREMIOS x PRODUCTIVIDAD
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '30 AGUINALDO--------------------
            'PROPORCIONAL
            '' MODIFICADO 04/sep/2015
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            '31 PTU============================================================================

            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '32 INDEMNIZACION----------------------
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' 32A adds its Total to PGR3 at this point, and both 32 and 32A run before 33 and
            ' before the indemnity exemptions.
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            ' Runs once 32, 32A, 32B and 33 have their Totals, because this class's formulas for
            ' 32, 32B and 33 write no Exento of their own.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Concept 42 is set here so that 44, 44A and 54B can read its Total; the "F" argument
            ' is passed through to the inherited routine.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            ' 44 runs before 44A because 44 assigns EX44 and 44A adds to it.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            'FORMULA MODIFICADA 
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '01/06/2016 PRESTAMOS INFONAVIT
            'REMBOLSO INFONAVIT FINIQUITO. 26_jun_2015
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            '------------------------------------------------------------------------------------------------SUMATORIAS
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The sums come after every perception formula, and several of the formulas above have
            ' already added into PGR1 directly.
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'NUEVA apply SALDO A FAVOR
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            'NOMINA ISPT
            Select Case LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ISPTProyectaPeriodo
                ' ISPTProyectaPeriodo picks one income-tax routine, after the sums and
                ' fnAplicaSaldoSyDeducciones. The value 3 runs d_51_ISPT_ProyectaSUBSMen_FIN from
                ' this class, which reads PGR1, and a value other than 1, 2 or 3 runs none of
                ' them.
                Case 1 : d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 2 : d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 3 : d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End Select

            'PROYECCION AJUSTE AL SUBSIDIO
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            'FORMULA MODIFICADA
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'MODIFICADA 14/MAR/2016
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            'MODIFICADA 21/AGO/2014
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'MODIFICADA 01/06/2016
            d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'MODIFICADO 01/06/2016 AJUSTE AL INFONAVIT DIFERENCIAS
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            'MODIFICADA 02/09/2014
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'MODIFICADA 19/SEPT/2014 AGREGAR SALDO VIVIENDA ANUAL
            d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)


            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'PROVISIONES--------------------------------

            'PROV PROVISION IMSS
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'PROV PROVISION INFONAVIT
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'PROV AGUINALDO
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'PROV VACACIONES
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'PROV SAR
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'PROV PRIMA VACACIONAL
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC is summed again after the provisions, then DEDU, and only then the check
            ' amount, so the final totals include everything written above.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " + ex.Message())
            ' A bare Throw rethrows the same exception with its stack trace after the message is
            ' shown, so the caller also sees the failure.
            Throw
        End Try
    End Sub

End Class
