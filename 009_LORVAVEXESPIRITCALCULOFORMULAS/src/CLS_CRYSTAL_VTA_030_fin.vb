' Computes the concepts of a termination settlement for one worker on top of CLS_CRYSTAL_VTA_030.
' ProcesarCalculoFiniquito runs day counts, perceptions, summaries, deductions and provisions in a
' fixed order. Every method works on the same keyed CLS_COLLECTION_CONCEPTOS: it reads a concept's
' Capturado flag and its Cap1 to Cap3 captures, then writes Total and, where it applies, Exento
' and Gravado, keeping Gravado equal to Total minus Exento. Many methods also add into shared keys
' such as PGR1 and the EX-prefixed keys, or read totals that earlier steps wrote (DVIG, DNOM,
' DVAC, 42, 45, EX10), so moving a call changes results. Each method catches its own exceptions,
' shows them in a message box and leaves in place whatever it had already written.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Partial Public Class CLS_CRYSTAL_VTA_030_fin
    Inherits CLS_CRYSTAL_VTA_030

    Private OPERACION As String

    Public Sub New()
        MyBase.New()
    End Sub
#Region "PERCEPCIONES"

    ''' <summary>
    ''' Prices the captured overtime concepts 10, 11, 17 and 18. Each amount is split into an exempt
    ''' part, which is copied into the matching EX key, and a remainder that is added to PGR1;
    ''' workers at or below SalarioMinimoDf add nothing to PGR1. Concepts 10, 17 and 18 draw on one
    ''' cap of five daily UMA or minimum wages times CoefExtras, so 17 and 18 only get what 10 and
    ''' 17 left unused. The method is declared as a Function but returns no value, so all results
    ''' live in mCONCEPTOS.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim xTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR

                'inicializamos conceptos diferentes al actual
                .Item("10").Total = 0
                ' Resetting 10, 11 and EX10 lets a rerun start clean. It also means 10 ends at 0
                ' when Cap1 and Cap2 are both nonzero or both zero, because neither pricing branch
                ' then runs. Concepts 17, 18, EX17 and EX18 get no such reset and keep any earlier
                ' Total in that case.
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                'def coeficiente horas extras
                Dim CoefExtras As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                If .Item("10").Capturado Then
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then '-- Capturamos Horas dobles.
                        ' Hours are priced at SueldoDiario / 8 per hour, doubled. SueldoDiario 400
                        ' and Cap1 6 give 400 / 8 * 2 * 6 = 600.
                        .Item("10").Total = xTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If

                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then '-- Capturamos Horas monto.
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' With Exento_UMA set, UMA_Diario 100 and CoefExtras 1, the cap is 100 * 5 * 1
                    ' = 500.
                    Dim ExentoHE As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * CoefExtras
                    ' A worker at or below SalarioMinimoDf gets the whole amount exempt and
                    ' nothing is added to PGR1, whatever the cap.
                    If xTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ' When half the total fits under the cap, exactly half is exempt and the other
                    ' half goes to PGR1. A Total of 600 against a cap of 500 gives 300 exempt and
                    ' 300 to PGR1.
                    ElseIf .Item("10").Total / 2 <= ExentoHE Then
                        .Item("EX10").Total = .Item("10").Total / 2
                        .Item("PGR1").Total += .Item("10").Total / 2
                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise only the cap is exempt. A Total of 1200 against a cap of 500
                        ' gives Exento 500 and adds 700 to PGR1 and to Gravado.
                        .Item("EX10").Total = ExentoHE
                        .Item("PGR1").Total += .Item("10").Total - ExentoHE
                        .Item("10").Exento = ExentoHE
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If
                End If

                If .Item("11").Capturado Then
                    ' Concept 11 uses triple the hourly rate and has no exempt part. SueldoDiario
                    ' 400 with Cap1 2 gives 400 / 8 * 3 * 2 = 300, all of it added to PGR1.
                    .Item("11").Total = xTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    '------------------------------------------------------------------------------------
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If
                '--- Ex 10 + Gr 10 <= 5 UMAS POR SUS HORAS EXTRAS PASADAS -------
                '------------------------------------------------------------------------------------------------------
                ' horas extras pasadas Dobles / Monto
                '------------------------------------------------------------------------------------------------------
                If .Item("17").Capturado Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then '-- Capturamos Horas dobles.
                        ' Unlike concept 10, Cap1 here multiplies the full SueldoDiario with no
                        ' division by 8, then doubles it. SueldoDiario 400 and Cap1 3 give 2400.
                        .Item("17").Total = xTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If

                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then '-- Capturamos Horas monto.
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    ' The cap is rebuilt from item 17's Exento_UMA flag but keeps CoefExtras from
                    ' item 10, so 10 and 17 can have different caps when their flags differ.
                    Dim ExentoHE As Double = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * CoefExtras
                    If xTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    ElseIf (.Item("17").Total / 2 + .Item("EX10").Total <= ExentoHE) Then
                        .Item("EX17").Total = .Item("17").Total / 2
                        .Item("PGR1").Total += .Item("17").Total / 2
                        .Item("17").Exento = .Item("17").Total / 2
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        .Item("EX17").Total = ExentoHE - .Item("EX10").Total
                        .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                        .Item("17").Exento = ExentoHE - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                End If
                '------------------------------------------------------------------------------------------------------
                ' horas extras pasadas Dobles / Monto
                '------------------------------------------------------------------------------------------------------
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then '-- Capturamos Horas dobles.
                        .Item("18").Total = xTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If

                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then '-- Capturamos Horas monto.
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    Dim ExentoHE As Double = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * CoefExtras
                    If xTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    ElseIf (.Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= ExentoHE) Then
                        .Item("EX18").Total = .Item("18").Total / 2
                        .Item("PGR1").Total += .Item("18").Total / 2
                        .Item("18").Exento = .Item("18").Total / 2
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        .Item("EX18").Total = ExentoHE - .Item("EX10").Total - .Item("EX17").Total
                        .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                        .Item("18").Exento = ExentoHE - .Item("EX10").Total - .Item("EX17").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End If
                End If
            End With
        Catch Expecion As Exception
            ' The handler only reports the message. Concepts written before the failure keep their
            ' new values, and the caller carries on.
            MessageBox.Show("HORAS_EXTRAS_() : " & Expecion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices Sunday premium 19 from a count of Sundays: Cap2 when it is nonzero, otherwise Cap1.
    ''' Each Sunday pays SueldoDiario * PrimaDominical, and one daily UMA or minimum wage per Sunday
    ''' is exempt. Only the Cap1 path applies the worker exclusions; the Cap2 path pays regardless.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                ' If only Capturado is set and both captures are zero, neither inner branch runs
                ' and Total is left as it was.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                    If (.Item("19").Cap2 <> 0) Then
                        ' Cap2 2, SueldoDiario 400 and PrimaDominical 0.25 give a Total of 200. A
                        ' per-Sunday cap of 100 gives 200, and 200 is not greater than 200, so the
                        ' Else branch makes it all exempt.
                        .Item("19").Total = .Item("19").Cap2 * xTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim PrimaDomExen As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > PrimaDomExen * .Item("19").Cap2 Then
                            .Item("EX19").Total = PrimaDomExen * .Item("19").Cap2
                            .Item("PGR1").Total += .Item("19").Total - (PrimaDomExen * .Item("19").Cap2)
                            .Item("19").Exento = PrimaDomExen * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf (.Item("19").Cap1 <> 0) Then
                        ' InStr checks whether the trimmed worker value occurs anywhere inside the
                        ' configured exclusion string, so this is a substring match, not a list
                        ' lookup. A match clears Capturado and leaves the function without
                        ' touching Total, Exento or EX19.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, xTRABAJADOR.TipoTrabajador.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, xTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, xTRABAJADOR.ClavePuesto.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        ' Workers whose trimmed Descanso1 or Descanso2 is exactly DOMINGO are
                        ' excluded in the same way.
                        If (xTRABAJADOR.Descanso1.Trim = "DOMINGO" Or xTRABAJADOR.Descanso2.Trim = "DOMINGO") Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        ' Cap1 3, SueldoDiario 800 and PrimaDominical 0.25 give 600. Against a cap
                        ' of 100 * 3 = 300, the first branch sets EX19 to 300 and adds the other
                        ' 300 to PGR1.
                        .Item("19").Total = .Item("19").Cap1 * xTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim PrimaDomExen As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Above the cap, the exempt part is the cap times the Sundays and the
                        ' excess goes to PGR1. At or below it, everything is exempt and PGR1 is
                        ' untouched.
                        If .Item("19").Total > PrimaDomExen * .Item("19").Cap1 Then
                            .Item("EX19").Total = PrimaDomExen * .Item("19").Cap1
                            .Item("PGR1").Total += .Item("19").Total - (PrimaDomExen * .Item("19").Cap1)
                            .Item("19").Exento = PrimaDomExen * .Item("19").Cap1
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
    ''' Computes proportional vacation days 20A for the settlement. A capture wins; otherwise
    ''' ordinary settlement types use the proportion since the last anniversary, and type F09 uses a
    ''' table lookup by years of service. The days are also published into DVAC and seeded into
    ''' concept 21, so that p_21_PRIMA_VACACIONAL_FIN_, which runs later, prices the premium on
    ''' them.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        ' SE DETERMINAN LOS DIAS PROPORCIONALES AL TIEMPO LABORADO EN EL AÑO    .Item(“20”).Accion = 72    
        Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        With mCONCEPTOS
            Try
                ' In the captured path, Cap1 is days times SueldoDiario, otherwise Cap2 is an
                ' amount. The result is added to PGR1 with Exento 0.
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * xTRABAJADOR.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    .Item("PGR1").Total += .Item("20A").Total

                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    ' Both computed branches clear 21's Cap1 and Capturado. The seeding step at
                    ' the end then copies 20A's days into 21 whenever 21's Cap3 is 0.
                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False

                    Dim DifVacaciones As Double = 0
                    ' The window starts at the date fnUltimoAniversario returns for FechaIngreso.
                    ' If FechaBaja falls before that date, the window starts one year earlier
                    ' instead.
                    Dim dtAniversario As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If mFINIQUITO.FechaBaja < dtAniversario Then
                        dtAniversario = DateAdd(DateInterval.Year, -1, dtAniversario)
                    End If


                    Dim nDias As Integer
                    ' Both ends are counted, so a FechaBaja 145 days after the start of the window
                    ' gives 146 days.
                    nDias = DateDiff(DateInterval.Day, dtAniversario, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1

                    ' Days accrue at PrestacionVacaciones / 365 per calendar day. A 12-day benefit
                    ' over 146 days gives 12 / 365 * 146 = 4.8 days, which at SueldoDiario 400 is
                    ' 1920. DifVacaciones stays 0 and adds nothing.
                    Dim factorAplicar As Double = xTRABAJADOR.PrestacionVacaciones / 365
                    Dim NumeroDiasCalculados As Double = DifVacaciones
                    NumeroDiasCalculados += factorAplicar * nDias
                    Dim MontoVacaciones = NumeroDiasCalculados * xTRABAJADOR.SueldoDiario

                    .Item("20A").Cap1 = NumeroDiasCalculados
                    .Item("20A").Total = MontoVacaciones

                    ' This branch adds the amount to PGR1; the F09 branch below does not.
                    .Item("PGR1").Total += MontoVacaciones
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    'No es la Proporcion
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False

                    Dim LocAntiguedad As Integer
                    ' Inclusive days from FechaIngreso to FechaBaja are turned into whole years
                    ' below, raised to at least 1, and used to select the factor-table row.
                    LocAntiguedad = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                    ' Integer division drops the fraction: 547 days and 548 days both give 1.
                    ' Truncate then receives a number that is already whole.
                    LocAntiguedad = LocAntiguedad \ 365
                    LocAntiguedad = Convert.ToInt32(Decimal.Truncate(LocAntiguedad))
                    ' Service under 365 days gives 0 years, which is raised to 1 so the lookup
                    ' always asks for a row.
                    LocAntiguedad = IIf(LocAntiguedad <= 0, 1, LocAntiguedad)
                    Dim NumeroDiasCalculados As Double = 0
                    ' FactoresDiferentes is called with the fixed arguments SAE and SA, and only
                    ' the first row is read. A table with no rows makes Rows(0) throw, which lands
                    ' in this method's Catch with 20A left as already written.
                    Dim dt_datos As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", LocAntiguedad)

                    If Not dt_datos Is Nothing Then
                        Dim row As DataRow = dt_datos.Rows(0)
                        ' A DBNull VACACIONES_DIF counts as 0 days. With 7.5 days and SueldoDiario
                        ' 400, the Total below is 3000.
                        NumeroDiasCalculados = IIf(IsDBNull(row.Item("VACACIONES_DIF")) = False, row.Item("VACACIONES_DIF"), 0)
                    End If

                    .Item("20A").Cap1 = NumeroDiasCalculados
                    .Item("20A").Total = NumeroDiasCalculados * xTRABAJADOR.SueldoDiario


                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                End If

                'nElEMENTO PARA LA VARIABLE DE VACACIONES 
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1

                ''CASO DE VACACIONES PROPORCIONAL AGREGAR EN EL CONCEPTO 21 EL CORRESPONDIENTE CAP1 DE ESTE CONCEPTO
                If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    ' The inner test repeats the Capturado check and adds Cap1 = 0, so a concept
                    ' 21 with its own captured days or a Cap3 is never overwritten. Setting
                    ' Capturado to True here sends p_21_PRIMA_VACACIONAL_FIN_ down its captured
                    ' path with 20A's days.
                    If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                End If
            Catch Expecion As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " & Expecion.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Pays the remaining vacation balance as concept 20B. The balance is the captured Cap1 days
    ''' or, when the settlement's PagaVac is SI, the SALDO of the worker's first row in
    ''' gdtVACACIONESSALDOS. The amount is SueldoDiario times the balance, all of it Gravado, and
    ''' unlike 20A it is not added to PGR1 here.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        ' SE DETERMINAN LOS DIAS PROPORCIONALES AL TIEMPO LABORADO EN EL AÑO    .Item(“20”).Accion = 72        
        Try
            With mCONCEPTOS
                Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim xFINIQUITO As FINIQUITOS.CLS_FINIQUITO = mFINIQUITO
                Dim drvVacaciones As DataRow()
                ' These locals are Integer, so a fractional Cap1 or table value is rounded to a
                ' whole number before it is stored back or priced.
                Dim SaldoVacFiniquito As Integer = 0
                Dim PrestacionVacFiniquito As Integer = 0
                Dim AnioVacFiniquito As Integer = 0

                If .Item("20B").Capturado Then
                    SaldoVacFiniquito = .Item("20B").Cap1

                ElseIf xFINIQUITO.PagaVac = "SI" Then
                    ' The filter compares CLAVE_TRABAJADOR as a quoted string. When no row
                    ' matches, the balance stays 0 and Total becomes 0.
                    drvVacaciones = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & xFINIQUITO.ClaveTrabajador & "'")
                    If drvVacaciones.Length > 0 Then
                        SaldoVacFiniquito = drvVacaciones(0).Item("SALDO")
                        PrestacionVacFiniquito = drvVacaciones(0).Item("PRESTACION")
                        AnioVacFiniquito = drvVacaciones(0).Item("DURACION")
                        ' The row's PRESTACION and DURACION are kept in Cap2 and Cap3 as a record
                        ' of the settlement; only SALDO is priced.
                        .Item("20B").Cap1 = SaldoVacFiniquito
                        .Item("20B").Cap2 = PrestacionVacFiniquito
                        .Item("20B").Cap3 = AnioVacFiniquito
                    End If
                End If

                ''CASO DE VACACIONES PROPORCIONAL AGREGAR EN EL CONCEPTO 21 EL CORRESPONDIENTE CAP1 DE ESTE CONCEPTO
                ''Grabamos los datos Importantes del Finiquito
                .Item("20B").Cap1 = SaldoVacFiniquito
                ' Cap1 to Cap3 are always rewritten from the locals. In the captured path, Cap2
                ' and Cap3 therefore become 0, because those locals never leave their initial
                ' value.
                .Item("20B").Cap2 = PrestacionVacFiniquito
                .Item("20B").Cap3 = AnioVacFiniquito

                ' A balance of 6 days at SueldoDiario 400 gives a Total of 2400, all of it
                ' Gravado.
                .Item("20B").Total = SaldoVacFiniquito * xTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch Expecion As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & Expecion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sends vacation premium 21 to the captured routine when Capturado is True or Cap3 is nonzero,
    ''' and to the proportional routine otherwise. p_20A_VacacionesProporcion may set 21's Capturado
    ''' and Cap1 just before, so the route usually depends on that earlier step.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mperiodo1 As CLS_PERIODO = mPERIODO
            Dim mconceptos1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mconceptosAnuales1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            If mconceptos1.Item("21").Capturado = True Or mconceptos1.Item("21").Cap3 <> 0 Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(xTRABAJADOR, mperiodo1, mconceptos1, mconceptosAnuales1)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(xTRABAJADOR, mperiodo1, mconceptos1, mconceptosAnuales1)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 30 as one of three things: a captured amount; days accrued in FechaBaja's
    ''' year minus some absences, for ordinary types; or days from the factor table, for type F09.
    ''' Total is then split against an annual cap of 30 daily UMA or minimum wages, less the EX30
    ''' already accumulated in mANUALES. Nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
   mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Dim xTRABAJADOR As CLS_TRABAJADOR
        Dim LocExento As Double
        'DECLARACION DE AUSENTISMOS PARA PROCESO DE AGUINALDO EN FINIQUITO
        Dim dtAusentismos As DataTable
        Dim LocAusentismosfiltro As String
        Dim LocAusentismos As Integer
        Try
            With mCONCEPTOS
                xTRABAJADOR = mTRABAJADOR
                ' In the captured path, Cap1 and Cap2 are both amounts, not days, and Cap1 wins
                ' when it is nonzero.
                If .Item("30").Capturado Then
                    If .item("30").Cap1 <> 0 Then
                        .item("30").Total = .item("30").Cap1
                    ElseIf .item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        ' Day and month are both 01, so the string converts the same under
                        ' day-first and month-first cultures. The year is FechaBaja's.
                        Dim LocFechaInicial As Date = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                        Dim dias As Integer
                        ' When service began within that same year, the count starts at
                        ' FechaIngreso instead of January 1.
                        If mFINIQUITO.FechaIngreso >= LocFechaInicial Then
                            LocFechaInicial = mFINIQUITO.FechaIngreso
                        End If
                        '--no contar faltas, permisos y suspensiones para pago de aguinaldo

                        dtAusentismos = xTRABAJADOR.GetAusentismos
                        ' Only absence rows of types F, P, X and S between the start and FechaBaja
                        ' count, and each matching row removes one day. Without an absence table,
                        ' LocAusentismos keeps its default of 0.
                        If Not dtAusentismos Is Nothing Then
                            ' Dates are written as MM/dd/yyyy between # signs, the literal form
                            ' DataTable.Select parses independently of the current culture.
                            LocAusentismosfiltro = "(fecha_ausentismo>=#" & Format(LocFechaInicial, "MM/dd/yyyy") & "#) AND " &
                            "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " &
                             "(tipo_ausentismo IN ('F','P','X','S'))"

                            LocAusentismos = dtAusentismos.Select(LocAusentismosfiltro).Length
                        End If

                        ' Both ends count, so January 1 to March 31 in a non-leap year gives 90
                        ' days before absences.
                        dias = DateDiff(DateInterval.Day, LocFechaInicial, mFINIQUITO.FechaBaja,
                            FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1 - LocAusentismos

                        ' PrestacionAguinaldo 15 over 90 days gives Cap1 = 15 / 365 * 90 ≈ 3.70
                        ' days, and at SueldoDiario 400 a Total of about 1479.45.
                        Dim FactorAguinaldo As Double = xTRABAJADOR.PrestacionAguinaldo / 365

                        Dim NumeroDiasCalculados As Integer = dias
                        Dim MontoAguinaldo = FactorAguinaldo * NumeroDiasCalculados * xTRABAJADOR.SueldoDiario

                        .Item("30").Cap1 = FactorAguinaldo * NumeroDiasCalculados
                        .Item("30").Total = MontoAguinaldo
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        Dim LocAntiguedad As Integer
                        ' Same service-years lookup as the F09 vacation branch, but reading
                        ' AGUINALDO_DIF.
                        LocAntiguedad = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                        ' Same as in the vacation branch. Integer division drops the
                        ' fraction, so 548 days gives 1 year before Truncate runs.
                        LocAntiguedad = LocAntiguedad \ 365
                        LocAntiguedad = Convert.ToInt32(Decimal.Truncate(LocAntiguedad))
                        LocAntiguedad = IIf(LocAntiguedad <= 0, 1, LocAntiguedad)
                        ' NumeroDiasCalculados is Integer here, so a fractional AGUINALDO_DIF is
                        ' rounded to whole days, unlike the Double used for vacations.
                        Dim NumeroDiasCalculados As Integer = 0
                        Dim dt_datos As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", LocAntiguedad)

                        If Not dt_datos Is Nothing Then
                            Dim row As DataRow = dt_datos.Rows(0)
                            NumeroDiasCalculados = IIf(IsDBNull(row.Item("AGUINALDO_DIF")) = False, row.Item("AGUINALDO_DIF"), 0)
                        End If

                        .Item("30").Cap1 = NumeroDiasCalculados
                        ' With 15 table days and SueldoDiario 400, Total is 6000 before the exempt
                        ' split.
                        .Item("30").Total = NumeroDiasCalculados * xTRABAJADOR.SueldoDiario
                    End If
                End If
                'El total exento esta limitado a 30 UMAS.

                LocExento = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' With UMA_Diario 100 the cap is 3000. After 1000 already exempted this year, 2000
                ' remains, so a Total of 2500 splits into 2000 exempt and 500 Gravado. The next
                ' line clamps a negative remainder to 0.
                LocExento = LocExento - mANUALES.Item("EX30").AcumuladoAnual
                LocExento = IIf(LocExento < 0, 0, LocExento)

                ' Above the remaining cap only the cap is exempt; at or below it the whole amount is
                ' exempt; with no cap left everything is taxable.
                If .Item("30").Total > LocExento And LocExento > 0 Then
                    .Item("EX30").Total = LocExento
                    .Item("30").Exento = LocExento
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total <= LocExento And LocExento > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    'acumulado registrado
                ElseIf LocExento = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch Expecion As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & Expecion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes indemnity 32. For types other than F05, a capture wins: Cap1 days, or else a Cap2
    ''' or Cap3 amount. Without one, the first nonzero of AntiguedadMonto, IndemnizacionMeses (30
    ''' days each), IndeminizacionDias and AntiguedadDias sets days and amount at SueldoDiario. For
    ''' F05 the captured path is skipped and Cap3 replaces SueldoDiario as the daily rate. No exempt
    ''' split happens here; c_EXENTOS_INDEMNIZACION_ runs after it in the process.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Try
            With mCONCEPTOS.Item("32")
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
                        ' Captured Cap1 is days: 45 at SueldoDiario 400 gives 18000.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                    'dias por año 90
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' AntiguedadMonto is the amount, and Cap1 becomes its equivalent in days:
                        ' 12000 at SueldoDiario 400 gives 30.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        ' Three months give Cap1 90 and, at SueldoDiario 400, a Total of 36000.
                        .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        ' When all four settlement fields are 0, Cap1 and Total keep whatever they
                        ' held.
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else

                    'dias por año 90
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' For F05, Cap3 supplies the daily rate for all four sources:
                        ' AntiguedadMonto 12000 with Cap3 300 gives Cap1 40.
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
        Catch Expecion As Exception
            MessageBox.Show("p_32_Indemnizacion : " & Expecion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 32A from a years factor and the worker's Antiguedad, and leaves all of it
    ''' Gravado. Only settlement type F03 or an Antiguedad of 15 or more prices it. Otherwise Total
    ''' stays at the captured Cap2 or at whatever it held.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim LocExento As Double
        Dim LocDiasXAnio As Double
        Try
            ' LA PARTE PROPORCIONAL DE 20 DIAS POR AÑO
            LocExento = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS.Item("32A").Capturado Then
                LocDiasXAnio = mCONCEPTOS.Item("32A").Cap1
                ' A capture supplies the years factor in Cap1 and the amount in Cap2. Both are
                ' still overwritten below when the F03 or Antiguedad rule applies.
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                'con ello determinamos la aplicacion segun la cohesion
                LocDiasXAnio = mFINIQUITO.AntiguedadDias
                ' AntiguedadDias becomes years and is rounded up when the fraction is 0.49 or
                ' more. Otherwise the fractional value is kept, not truncated: 548 days gives
                ' 1.501, raised to 2, while 500 days stays at 1.370.
                LocDiasXAnio /= 365
                If (LocDiasXAnio - Convert.ToDouble(Decimal.Truncate(LocDiasXAnio))) >= 0.49 Then
                    LocDiasXAnio = Decimal.Truncate(LocDiasXAnio) + 1
                Else
                    LocDiasXAnio = mFINIQUITO.AntiguedadDias / 365
                End If

            End If

            If LocDiasXAnio > 0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    ' Cap1 = years factor * Antiguedad * 365, so a factor of 2 with Antiguedad 15
                    ' gives 10950, and Total is SueldoDiario times that. When both conditions
                    ' hold, the same formula simply runs twice.
                    mCONCEPTOS.Item("32A").Cap1 = LocDiasXAnio * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = LocDiasXAnio * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If


            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
        Catch Expecion As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & Expecion.Message)
        End Try

    End Function

    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch Expecion As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & Expecion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 33 on a daily base capped at twice the daily UMA or minimum wage.
    ''' Non-captured pricing is base * PrimaAntiguedad * rounded years. It runs only for type F03 or
    ''' a worker Antiguedad of 15 or more; otherwise Total is left as it was. No Exento or Gravado
    ''' is set here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            'Prima Antiguedad -- Exentos Max 2 UMAS....
            Dim LocExento As Double
            Dim LocAntiguedad As Double

            LocExento = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' Captured Cap1 is multiplied by the capped base. With UMA 100, SueldoDiario
                    ' 500 exceeds 200, so Cap1 10 gives 2000.
                    If mTRABAJADOR.SueldoDiario > LocExento * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (LocExento * 2)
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
                    LocAntiguedad = mFINIQUITO.Antiguedad

                    ' Years round up at a fraction of 0.49 or more and down otherwise, so 7.6
                    ' gives 8 and 7.3 gives 7.
                    If (LocAntiguedad - Convert.ToDouble(Decimal.Truncate(LocAntiguedad))) >= 0.49 Then
                        LocAntiguedad = Decimal.Truncate(LocAntiguedad) + 1
                    Else
                        LocAntiguedad = Decimal.Truncate(LocAntiguedad)
                    End If

                    If mTRABAJADOR.SueldoDiario > LocExento * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Base 200, PrimaAntiguedad 12 and 8 years give Total = 200 * 12 * 8 =
                        ' 19200. Cap1 records PrimaAntiguedad, not the total days.
                        mCONCEPTOS.Item("33").Total = LocExento * 2 * mFINIQUITO.PrimaAntiguedad * LocAntiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * LocAntiguedad
                    End If
                End If

                'solo la prima
                If mTRABAJADOR.Antiguedad >= 15 Then

                    'solo hasta 2 umas x ley 
                    LocAntiguedad = mFINIQUITO.Antiguedad

                    ' Same rounding and pricing as the F03 block. When both conditions hold, this
                    ' block runs second and produces the same result.
                    If (LocAntiguedad - Convert.ToDouble(Decimal.Truncate(LocAntiguedad))) >= 0.49 Then
                        LocAntiguedad = Decimal.Truncate(LocAntiguedad) + 1
                    Else
                        LocAntiguedad = Decimal.Truncate(LocAntiguedad)
                    End If

                    If mTRABAJADOR.SueldoDiario > LocExento * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = LocExento * 2 * mFINIQUITO.PrimaAntiguedad * LocAntiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * LocAntiguedad
                    End If
                End If
            End If
        Catch Expecion As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & Expecion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the captured Cap1 as concept 40B, or otherwise keeps the Total an earlier step wrote,
    ''' and adds it to PGR1 with no exempt part. p_41C_PREMIO_ASISTENCIA_CC_FIN_ may overwrite 40B's
    ''' Total later in the process, after this addition is already made.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If

                ' The PGR1 addition runs whether or not 40B was captured, so a Total left by an
                ' earlier step is added too.
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch Expecion As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & Expecion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 41A takes Cap2 when it is nonzero, else Cap1, and mirrors the amount into 53E. The
    ''' PGR1 addition and zero Exento apply even when 41A is not captured, using whatever Total it
    ''' already had.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
        Catch Expecion As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & Expecion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 41C is captured days times SueldoDiario and is copied into 40B with a zero exempt
    ''' part. 41C itself is added to PGR1; the copy in 40B is not.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * xTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If

                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch Expecion As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & Expecion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Liquidates concept 44 as fully exempt. A capture takes the first nonzero of Cap1 to Cap3;
    ''' otherwise the amount is the saldo 54 balance plus concept 42's current total. EX44 is
    ''' assigned here and only added to by p_44A_LiquidacionFondoAhorroEmpresa, so this method must
    ''' run first for EX44 to hold both.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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


                    ' When saldo 54 is missing, Total and Exento keep their previous values and
                    ' concept 42 is added on top of them.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If

                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total

                    mCONCEPTOS.Item("EX44").Total = .Exento

                End If
            End With
        Catch Expecion As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & Expecion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like concept 44 but for 44A, using saldo 54A and adding to EX44 instead of assigning
    ''' it. Both methods add concept 42's total, so when both run, EX44 includes it twice.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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


                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If

                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total

                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With
        Catch Expecion As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & Expecion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45 and mirrors it into 49, with the exempt split in 49 and EX49; 45 itself
    ''' gets no Exento. The day base is DNOM when it is nonzero, otherwise DVIG, plus SEPD and
    ''' DPEND. The exempt cap is one daily UMA or minimum wage per day.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim MExento As Double
        Try
            Dim xPERIODO As CLS_PERIODO = mPERIODO
            xTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                'se agregan las vacaciones  mas los dias pendientes de la quincena anterior a los dias pagados 
                'como retroactivo mensual
                Dim xTrabajadorVigenteMes1 = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(xTRABAJADOR.Clave.Trim, xPERIODO.Ejercicio, xPERIODO.MesAcumula)
                Dim xTrabajadorVigenteMes2 = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(xTRABAJADOR.Clave.Trim, xPERIODO.Ejercicio, xPERIODO.MesAcumula)
                Dim DiasCalcvale As Integer

                ' With both DVIG and DNOM at 0, no branch runs and the base starts at 0.
                ' DiasCalcvale is Integer, so fractional day totals are rounded.
                If (.Item("DVIG").Total <> 0) And (.Item("DNOM").Total = 0) Then
                    DiasCalcvale = .Item("DVIG").Total
                ElseIf (.Item("DVIG").Total = 0) And (.Item("DNOM").Total <> 0) Then
                    DiasCalcvale = .Item("DNOM").Total
                ElseIf (.Item("DVIG").Total <> 0) And (.Item("DNOM").Total <> 0) Then
                    DiasCalcvale = .Item("DNOM").Total
                End If

                DiasCalcvale += .Item("SEPD").Total + .Item("DPEND").Total

                'calculo de 6.4 gramas por smdf mensual , para exentos 
                MExento = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30

                ' Multiplying by 30 and dividing by 30 leaves one daily wage per day, so
                ' UMA_Diario 100 and 15 days give 1500.
                MExento = MExento / 30 * DiasCalcvale

                Dim ImporteValesDespensa As Double = 0
                .Item("45").Total = ImporteValesDespensa
                Dim ImporteCalculado As Double
                ' A captured Cap1 is taken as the amount and is fully exempt, with no cap applied.
                If .Item("45").Capturado Then
                    ImporteCalculado = .Item("45").Cap1
                    ImporteValesDespensa = ImporteCalculado
                    .Item("45").Total = ImporteValesDespensa
                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = ImporteCalculado


                    .Item("49").Exento = ImporteValesDespensa
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                Else
                    Dim ValeDespensaDiario As Double
                    ' Worker types whose trimmed value starts with S use ValesDespensaSp; all
                    ' others use ValesDespensaCp.
                    If Mid(xTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        ValeDespensaDiario = gPARAMS02.ValesDespensaSp
                    Else
                        ValeDespensaDiario = gPARAMS02.ValesDespensaCp
                    End If

                    ' SueldoDiario 400, 15 days and a rate of 0.1 give 600, which is under the
                    ' 1500 cap, so all 600 is exempt. At 2000, only 1500 would be.
                    ImporteCalculado = xTRABAJADOR.SueldoDiario * DiasCalcvale * ValeDespensaDiario
                    .Item("45").Total = ImporteCalculado
                    Dim C40BEx As Double = IIf(.Item("45").Total <= MExento, .Item("45").Total, MExento)

                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = C40BEx

                    .Item("49").Exento = C40BEx
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                End If

            End With
        Catch Expecion As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & xTRABAJADOR.Clave.Trim & "): " & Expecion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45A, which is nonzero only when captured. The amount is Cap2 as a fixed
    ''' amount or, for company 003, a proration of Cap1 over the month limited to 30 daily UMA or
    ''' minimum wages. Whatever results is added to PGR1 with no exempt part. LoadKardexBasico is
    ''' called on the worker before the day totals are read.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim xANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPERIODO1 As CLS_PERIODO = mPERIODO
                Dim LDias As Double
                Dim LDiasPeriodo As Double
                .Item("45A").Total = 0
                xTRABAJADOR.LoadKardexBasico()

                ' The number of days in the month of the period's FechaInicial, used as the
                ' divisor for categories other than C.
                LDiasPeriodo = DateTime.DaysInMonth(Year(mPERIODO1.FechaInicial), Month(mPERIODO1.FechaInicial))
                ' Payable days are DVIG + DVAC + SEPD + DPEND - DAUS + DIASO, so earlier steps
                ' must have set all of them.
                LDias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                LDias -= .Item("DAUS").Total
                LDias += .Item("DIASO").Total

                Dim LDiasAnuales As Double
                LDiasAnuales = xANUALES.Item("DVIG").AcumuladoMensual + xANUALES.Item("DVAC").AcumuladoMensual + xANUALES.Item("SEPD").AcumuladoMensual + xANUALES.Item("DPEND").AcumuladoMensual
                LDiasAnuales -= xANUALES.Item("DAUS").AcumuladoMensual
                LDiasAnuales += xANUALES.Item("DIASO").AcumuladoMensual

                Dim ExentoVales As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                ' The cap is rounded to whole units: UMA_Diario 100.4 gives 3012.
                ExentoVales = Math.Round(ExentoVales, 0)

                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Cap1 is prorated over 30 for category C and over the month length
                        ' otherwise. Cap1 3000 with 15 payable days gives 1500 for C, or 1451.61
                        ' in a 31-day month. Other companies leave Total at 0 unless Cap2 was
                        ' captured.
                        If xTRABAJADOR.ClaveCompania.Trim = "003" Then
                            If xTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                .Item("45A").Total = .Item("45A").Cap1 / 30 * LDias
                            Else
                                .Item("45A").Total = .Item("45A").Cap1 / LDiasPeriodo * LDias
                            End If
                        End If
                        ' The cap applies to the Cap1 path only; a Cap2 amount is not limited.
                        If .Item("45A").Total > ExentoVales Then .Item("45A").Total = ExentoVales
                    End If
                End If

                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch Expecion As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & Expecion.Message)
        End Try
    End Function

    '49Y

    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
     ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Concept 49Y takes the first nonzero capture, or else the saldo 64 balance when that
        ' saldo exists. With neither, Total keeps its previous value.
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
                    If Not mSALDOS.Item("64") Is Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch Expecion As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & Expecion.Message)
        End Try
    End Function

    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' Concept 49Z is set only when captured, from the first nonzero of Cap1 to Cap3.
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
        Catch Expecion As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & Expecion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the tax deduction to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC and passes along the
    ''' subsidy flag it receives. Being Overridable, a derived class can replace the whole
    ''' calculation. ProcesarCalculoFiniquito calls it after the PERC, EXEN and PGR1 summaries.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch Expecion As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & Expecion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 53 mirrors perception 45 unless captured, and a negative 45 total gives 0. It must
    ''' run after p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        Catch Expecion As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & Expecion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 54B as saldo 54 plus saldo 54A plus twice concept 42's total, minus what
    ''' mANUALES has accumulated for 54B this year: 5000 + 5000 + 2 * 200 - 1000 = 9400. This runs
    ''' only when saldo 54 exists; otherwise, unless captured, Total keeps its previous value.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
     ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim DevFondoAhorroAcomulado As Double = mANUALES.Item("54B").AcumuladoAnual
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
                        .Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + (mCONCEPTOS.Item("42").Total * 2) - DevFondoAhorroAcomulado
                    End If
                End If

            End With
        Catch Expecion As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & Expecion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 58 from a captured Cap1 or, only when DVIG is nonzero, from a rule chosen
    ''' by company, branch and CategoriaFactor. Total is reset to 0 first, so any case that matches
    ''' no rule ends at 0.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim SMG As Double = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS
                .Item("58").Total = 0
                ' CALCULADO POR EL PROCESO DE ASISTENCIA .Item(“DNOM”).Accion = 219
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1

                ElseIf .Item("DVIG").Total <> 0 Then


                    ' And binds tighter than Or. This reads as (category S, a nonzero
                    ' CuotaSindicalMonto and a company outside the listed ones) Or (company 005
                    ' with a branch other than 005). The second group alone is enough, whatever
                    ' the category or amount.
                    If xTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And
                        (xTRABAJADOR.ClaveCompania.Trim <> "001" And xTRABAJADOR.ClaveCompania.Trim <> "002" And
                    xTRABAJADOR.ClaveCompania.Trim <> "003" And xTRABAJADOR.ClaveCompania.Trim <> "004" And
                    xTRABAJADOR.ClaveCompania.Trim <> "006" And xTRABAJADOR.ClaveCompania.Trim <> "012" And xTRABAJADOR.ClaveCompania.Trim <> "009") Or
                    (xTRABAJADOR.ClaveCompania.Trim = "005" And xTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                    ElseIf xTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If xTRABAJADOR.ClaveCompania.Trim = "003" Then
                            ' Company 003 charges 3 percent of the daily wage per DNOM day, so
                            ' SueldoDiario 400 and 15 days give 180.
                            .Item("58").Total = xTRABAJADOR.SueldoDiario * (3 / 100) * .Item("DNOM").Total
                        End If
                        If xTRABAJADOR.ClaveCompania.Trim = "009" And .Item("DNOM").Total > 0 Then
                            ' Company 009 charges twice CuotaSindicalMonto minus the monthly
                            ' accumulation of 58A, not of 58.
                            .Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - xANUALES.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End With
        Catch Expecion As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & Expecion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 58A applies only to companies 009 and 012, category S, with at least one DNOM day.
    ''' When not captured, it tops the monthly accumulation up to 69: 40 already accumulated gives
    ''' 29. At 69 or more nothing is written and Total keeps its prior value.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim xANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If (xTRABAJADOR.ClaveCompania.Trim = "009" Or xTRABAJADOR.ClaveCompania.Trim = "012") _
                    AndAlso (xTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1) Then
                    If .Item("58A").Capturado Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        'cuota sindical
                        If xANUALES.Item("58A").AcumuladoMensual < 69 Then
                            .Item("58A").Total = 69 - xANUALES.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End With
        Catch Expecion As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & Expecion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 58A, for concept 58B with a ceiling of 5: 2 already accumulated gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim xANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If (xTRABAJADOR.ClaveCompania.Trim = "009" Or xTRABAJADOR.ClaveCompania.Trim = "012") _
                    AndAlso (xTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1) Then
                    If .Item("58B").Capturado Then
                        .Item("58B").Total = .Item("58B").Cap1
                    Else
                        'cuota sindical
                        If xANUALES.Item("58B").AcumuladoMensual < 5 Then
                            .Item("58B").Total = 5 - xANUALES.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End With
        Catch Expecion As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & Expecion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 66 is charged only while concept 56 has a nonzero total; otherwise it is set to 0.
    ''' When not captured, it tops the bimestral accumulation up to PolizaSeguroInfonavit: a policy
    ''' of 15 with 10 accumulated gives 5.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim xANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                If .Item("56").Total <> 0 Then
                    ' CALCULADO POR EL PROCESO DE INFONAVIT .Item(“56”).Accion = 205
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            ' With all three captures at 0, this falls back to Cap1, which is 0.
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        If xANUALES.Item("66").AcumuladoBimestral < (gPARAMS02.PolizaSeguroInfonavit) Then
                            .Item("66").Total = (gPARAMS02.PolizaSeguroInfonavit) - xANUALES.Item("66").AcumuladoBimestral
                        Else
                            .Item("66").Total = 0
                        End If
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With
        Catch Expecion As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & Expecion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 99 is written only when captured, from Cap1.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch Expecion As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & Expecion.Message)
        End Try
    End Function

#End Region

#Region "CONCEPTOS CALCULADOS"


    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dtaus As DataTable
        Dim filtro As String
        Try
            With mCONCEPTOS
                Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim LocFechaInicial As Date
                Dim LocFechaFinal As Date
                Dim LocIncapacidad As Integer = 0


                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else

                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        LocFechaInicial = mPERIODO.FechaCorteInicial
                        LocFechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        LocFechaInicial = mPERIODO.FechaInicial
                        LocFechaFinal = mPERIODO.FechaFinal
                    End If

                    'SI LA FECHA DEL ULTIMO MOVIMIENTO ESTA ENTRE EL RANGO DE FECHAS DEL CORTE ACTUAL...
                    'LA FECHA INCIAL ES SU FECHA DEL ULTIMO MOVIMIENTO (RAFAGA)
                    If xTRABAJADOR.FechaUltimoMov >= LocFechaInicial And xTRABAJADOR.FechaUltimoMov <= LocFechaFinal Then _
                        LocFechaInicial = xTRABAJADOR.FechaUltimoMov

                    '-- Busacar en la tabla de AUSENTISMOS --'
                    dtaus = xTRABAJADOR.GetAusentismos
                    If dtaus IsNot Nothing Then
                        filtro = "(fecha_ausentismo>=#" & Format(LocFechaInicial, "MM/dd/yyyy") & "#) AND " & _
                                "(fecha_ausentismo<=#" & Format(LocFechaFinal, "MM/dd/yyyy") & "#) AND " & _
                                "(tipo_ausentismo IN ('I'))"

                        LocIncapacidad = dtaus.Select(filtro).Length
                    End If
                    .Item("DINCAP").Total = LocIncapacidad

                End If
            End With
        Catch Expecion As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & Expecion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absence days from gdtFALTAS, but only when PagoVigencia is NO. Otherwise,
    ''' unless captured, DIASF is left untouched.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim filtro As String
        Try
            With mCONCEPTOS
                Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim LocFechaInicial As Date
                Dim LocFechaFinal As Date
                Dim LocFalta As Integer = 0


                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else

                    If gPARAMS02.PagoVigencia = "NO" Then

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            LocFechaInicial = mPERIODO.FechaCorteInicial
                            LocFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            LocFechaInicial = mPERIODO.FechaInicial
                            LocFechaFinal = mPERIODO.FechaFinal
                        End If

                        'SI LA FECHA DEL ULTIMO MOVIMIENTO ESTA ENTRE EL RANGO DE FECHAS DEL CORTE ACTUAL...
                        'LA FECHA INCIAL ES SU FECHA DEL ULTIMO MOVIMIENTO (RAFAGA)
                        If xTRABAJADOR.FechaUltimoMov >= LocFechaInicial And xTRABAJADOR.FechaUltimoMov <= LocFechaFinal Then _
                            LocFechaInicial = xTRABAJADOR.FechaUltimoMov

                        '-- Busacar en la tabla de FALTAS --'
                        filtro = "(cve146='" & xTRABAJADOR.Clave.Trim & "')"
                        ' The filter matches cve146 against the worker key only, so every
                        ' gdtFALTAS row for the worker counts whatever its date; the window
                        ' computed above is not part of it.
                        LocFalta = gdtFALTAS.Select(filtro).Length

                        ' Workers with ClaveTipoNomina 1 are limited to 6 days, so 8 rows give 6.
                        If xTRABAJADOR.ClaveTipoNomina.Trim = "1" And LocFalta > 6 Then
                            LocFalta = 6
                        End If

                        .Item("DIASF").Cap1 = LocFalta
                        .Item("DIASF").Total = LocFalta
                    End If
                End If
            End With
        Catch Expecion As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & Expecion.Message)
        End Try
    End Function

    'consideramos los dias de la quincena anterior
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes worked days DVIG. A nonzero or captured Cap1 wins. Otherwise the result is
        ' DiasTrabajados minus DVAC, except that with PagoConfianza, a non-SA worker in a
        ' month-end period of at least 15 days who worked more than 15 days is limited to 15 minus
        ' DVAC. DVAC must be set first.
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Try
            xTRABAJADOR = mTRABAJADOR
            Dim xPERIODO As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                ElseIf gPARAMS02.PagoConfianza = True Then 'CRITERIO PAGO DE CONFIANZA

                    'Si es Trabajador y es Fin de Mes...y
                    If xTRABAJADOR.TipoTrabajador.Trim <> "SA" And xPERIODO.IsMesFin = True Then
                        'Si los Dias Trabajador son >= 15 , Entonces suballa la condicion ....
                        If xPERIODO.Dias >= 15 And xTRABAJADOR.DiasTrabajados > 15 Then
                            ' DiasTrabajados 16 in a 16-day period with DVAC 3 gives 15 - 3 = 12.
                            ' The floor below turns any negative result into 0.
                            .Item("DVIG").Total = 15 - .Item("DVAC").Total
                        Else
                            .Item("DVIG").Total = xTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = xTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                    End If
                Else
                    .Item("DVIG").Total = xTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                End If

                'POR SEGURIDAD ...
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With
        Catch Expecion As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & xTRABAJADOR.Clave.Trim & "): " & Expecion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut dates into
    ''' DAUS, and subtracts them from DVIG with a floor of 0. Because it subtracts from the current
    ''' DVIG, it must run after DVIG is set and only once per calculation.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim xPERIODO As CLS_PERIODO = mPERIODO
                Dim mes As Integer = CInt(xPERIODO.FechaCorteFinal.Month.ToString) - 1
                Dim ejer As Integer = (xPERIODO.FechaCorteFinal.Year.ToString)

                ' January gives mes 0, which wraps to December of the previous year, so New Date
                ' receives a valid month.
                If mes <= 0 Then
                    mes = 12
                    ejer = ejer - 1
                End If

                Dim FecIni As Date = New Date(ejer, mes, 23)
                Dim FecFin As Date = New Date(xPERIODO.FechaCorteFinal.Year, xPERIODO.FechaCorteFinal.Month, 22)


                Dim LocFechaInicial As Date = xPERIODO.FechaCorteInicial
                Dim LocFechaFinal As Date = xPERIODO.FechaCorteFinal
                Dim dtaus As DataTable
                Dim filtro As String
                Dim LocAusentismos As Integer


                '-- Busacar en la tabla de AUSENTISMOS --'
                dtaus = xTRABAJADOR.GetAusentismos
                If dtaus IsNot Nothing Then

                    filtro = "(fecha_ausentismo>=#" & Format(LocFechaInicial, "MM/dd/yyyy") & "#) AND " & _
                             "(fecha_ausentismo<=#" & Format(LocFechaFinal, "MM/dd/yyyy") & "#) AND " & _
                             "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                    LocAusentismos = dtaus.Select(filtro).Length
                End If


                .Item("DAUS").Total = 0            'Dias de Ausentismo
                .Item("DAUS").Total = LocAusentismos   'Dias de Ausentismo
                ' DVIG 15 with 4 absence rows leaves 11. DVIG 3 with 4 rows goes to -1 and is then
                ' floored to 0.
                .Item("DVIG").Total -= .Item("DAUS").Total
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With
        Catch Expecion As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & Expecion.Message)
        End Try
    End Function

#End Region

#Region "SUMARIO - NOMINA FISCAL"

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' TOTA is net pay rounded to whole units. The difference goes into REDO and is
                ' added to DEDU, so PERC - DEDU equals the rounded TOTA. A net of 10234.56 gives
                ' TOTA 10235 and REDO -0.44, which lowers DEDU by 0.44.
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                ' Math.Round with no mode rounds halves to the even number, so 10234.50 gives
                ' 10234 and 10235.50 gives 10236.
                Dim LSup As Double = System.Math.Round(.Item("TOTA").Total, 0)
                Dim LRedo As Double = .Item("TOTA").Total - LSup
                LRedo = System.Math.Round(LRedo, 2)

                .Item("REDO").Total = LRedo
                .Item("TOTA").Total = LSup
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch Expecion As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & Expecion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the exempt split of the indemnity concepts to
    ''' MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_. ProcesarCalculoFiniquito calls it right after 32,
    ''' 32A, 32B and 33 are priced, so the split sees their final totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch Expecion As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & Expecion.Message)
        End Try
    End Function

#End Region
#Region "PROCESOS"
    ''' <summary>
    ''' Runs the whole settlement for one worker against one set of collections, in an order the
    ''' steps depend on. Day counts come first, then perceptions, then the PERC, EXEN and PGR1
    ''' summaries, deductions starting with tax, provisions, and final totals. Any exception that
    ''' reaches this handler shows its message and stops every remaining step.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO,
     ByVal LiqPrestamos As Boolean)

        Try

            ' Prenomina
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Day-count concepts come first because later perceptions read DVIG, DNOM, DVAC, DAUS
            ' and related totals.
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

            'INICIA EL PROCESO DEL FINIQUITO...

            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                ' p_45_ValesDespensa_FIN and p_45A_ComplementoVales_FIN_ add SEPD to their day
                ' bases, so in other kinds of period they use whatever SEPD already holds.
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
            'Sueldo ,7mo Dia,Falta Injust,Ausentismos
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
            'Horas Extras
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            'Compensaciones
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'FESTIVOS
            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Vacaciones
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'EN EL FINIQUITO SE APLICAN ESTOS DOS PROCESOS EN CASO DE QUE LA PRIMA EXISTA
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' p_20A_VacacionesProporcion, just above, must stay before p_21_PRIMA_VACACIONAL_FIN_,
            ' because it fills DVAC and seeds concept 21's Cap1 and Capturado.
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Pago Extraordinarios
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

            'ValesDespensa
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The indemnity concepts are all priced before c_EXENTOS_INDEMNIZACION_ runs.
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
            ' p_41C_PREMIO_ASISTENCIA_CC_FIN_ runs after p_40B_PREMIO_PUNTUALIDAD_A_FIN_, so a 40B
            ' total it writes is not the one p_40B added to PGR1.
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'Fondo Ahorro
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_45_ValesDespensa_FIN must precede d_53_VALES_DESPENSA_FIN, which copies concept
            ' 45's total. p_42_FondoAhorro above sets the concept 42 total that the savings
            ' liquidations read.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '--campo donde aparece si en Retro 
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'SOLO CAJA DE AHORRO Y SU LIQUIDACION
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            'AJUSTE SUELDOS NETOS
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'Acumular Percepciones
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'conceptos de sumarios de fiscal antes de los descuentos
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC, EXEN and PGR1 are summed here, before any deduction, so they are in place when
            ' the tax step runs. PERC is summed again near the end, after deductions.
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Descuentos
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' Tax is the first deduction after fnAplicaSaldoSyDeducciones, and the settlement's
            ' AplicaPagoSubs flag is passed straight through.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The housing credit and, below, concept 66 run only when DVIG is positive.
            ' d_66_SEGURO_VIVIENDA_FIN_ also requires concept 56 to be nonzero.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS.Item("DVIG").Total > 0 Then d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'ProvImss,ProvInfonavit
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'ProvAguinaldo, ProvVacaciones
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'prVariables,Conceptos total percepciones y deducciones,Conceptos de Prenomina
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC and DEDU are recomputed after all deductions and provisions and before the
            ' electronic payroll step.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        Catch Expecion As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & Expecion.Message)
        End Try
    End Sub
#End Region
End Class
