' Computes an employee's termination settlement by filling entries of a concept collection keyed
' by codes such as "10", "30", "PGR1" or "EX30". Each calculation sets a concept's Total and,
' where it applies, its Exento and Gravado split, and several add to shared running totals such as
' PGR1 and PERC. Captured values (Capturado, Cap1 to Cap3) generally take precedence over computed
' ones. ProcesarCalculoFiniquito runs the steps in a fixed order, so later steps read totals that
' earlier ones wrote. Each calculation reports exceptions in a message box and carries on, while
' the orchestrator rethrows.
Imports LORVAVEX.Datos.Constantes
Imports LORVAVEX.Datos.DTS
Imports LORVAVEX.Datos
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

Partial Public Class CLS_WELREVO_fin
    Inherits CLS_WELREVO
    ''' <summary>
    ''' Adds no setup of its own. Every calculation works only on the collections and objects passed
    ''' in, plus shared parameters such as gPARAMS02.
    ''' </summary>
    Public Sub New()
    End Sub
#Region " PERCEPCIONES "
#Region "10. TIEMPOS EXTRAS "
    ''' <summary>
    ''' Aplica los calculos de horas extras dobles, triples y de domingo,
    ''' con un tope exento de 5 veces el salario minimo o la UMA diaria
    ''' </summary> 
    Public Overrides Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Any exception is shown in a message box and swallowed. The function then returns Nothing
        ' and the concepts may be left partly updated. Most calculations below follow the same
        ' pattern.
        Try
            With mCONCEPTOS
                ' Only 10, 11 and EX10 are cleared at the start. 17, 18, EX17 and EX18 keep any
                ' earlier Total unless their own branch below assigns it.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' The cap multiplier comes from concept 10's Cap1: under 9 gives 1, and 9 or more
                ' gives 2. For example, Cap1 = 6 gives 1 and Cap1 = 12 gives 2. It is computed
                ' even when 10 is not captured, and it is reused for the caps of 17 and 18.
                Dim HorasdobleMaxLunes As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                ' Cap1 is read as a count of hours and Cap2 as a fixed amount. When both are
                ' non-zero, or both are zero, neither branch runs and Total stays at the 0 set
                ' above.
                If .Item("10").Capturado Then
                    ' The hourly rate is the daily wage over 8, doubled. With SueldoDiario = 400
                    ' and Cap1 = 3: 400 / 8 = 50, times 2 = 100, times 3 = 300.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        'Importe de percepción doble hasta 9 hrs
                        .Item("10").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        'Importe Capturado de percepción doble
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' Exempt cap = daily base (UMA when Exento_UMA is set, otherwise
                    ' SalarioMinimoDf) × 5 × the multiplier. With a base of 100 the cap is 500 for
                    ' multiplier 1 and 1000 for multiplier 2.
                    Dim TopeExenta As Double = CDbl(IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * HorasdobleMaxLunes

                    ' The at-or-under-minimum test always uses SalarioMinimoDf, even when the cap
                    ' uses the UMA. In that case the whole amount is exempt, Gravado ends at 0 and
                    ' nothing is added to PGR1.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        'PD TOPE COMPARACION 
                        If .Item("10").Total / 2 <= TopeExenta Then
                            ' Half of the double-time amount is exempt while that half fits under
                            ' the cap, and the other half goes to PGR1. Total 300 with cap 500
                            ' gives 150 exempt and 150 added to PGR1.
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' Past the cap only the cap itself is exempt and the rest is taxed.
                            ' Total 1400 with cap 500 gives a half of 700 > 500, so EX10 = 500 and
                            ' PGR1 grows by 900.
                            .Item("EX10").Total = TopeExenta
                            .Item("PGR1").Total += (.Item("10").Total - TopeExenta)
                            .Item("10").Exento = TopeExenta
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If

                End If

                ' Triple time has no exempt part and, unlike 10, reads only Cap1 with no
                ' captured-amount option. SueldoDiario 400 and Cap1 = 2 give 400 / 8 × 3 × 2 =
                ' 300, all of it added to PGR1.
                If .Item("11").Capturado Then
                    'Importe de percepción triple
                    .Item("11").Total = mTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total 'Percepciones gravadas
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                '17 tiempo domingo normal
                If .Item("17").Capturado Then

                    ' Here Cap1 multiplies the full daily wage rather than an hourly rate, so
                    ' SueldoDiario 400 and Cap1 = 1 give 800. Cap2 works as a fixed amount, as in
                    ' concept 10.
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        'Importe de percepción doble
                        .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        'Importe Capturado de percepción doble
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    ' The cap uses 17's own Exento_UMA flag but the multiplier taken from concept
                    ' 10's Cap1.
                    Dim TopeExenta As Double = CDbl(IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * HorasdobleMaxLunes
                    ' Same minimum-wage rule as concept 10: the whole amount is exempt and PGR1 is
                    ' left untouched.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        'PD TOPE COMPARACION
                        If .Item("17").Total / 2 + .Item("EX10").Total <= TopeExenta Then
                            ' The cap is shared with concept 10, so the EX10 already used counts
                            ' against it. Cap 500, EX10 150 and Total 600 give 300 + 150 = 450,
                            ' which fits, so 300 is exempt and 300 goes to PGR1.
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += (.Item("17").Total / 2)
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' Only what is left of the cap after EX10 is exempt, and everything
                            ' else is taxed. Cap 500, EX10 150 and Total 800 give 400 + 150 = 550
                            ' > 500, so EX17 = 350 and PGR1 grows by 450.
                            .Item("EX17").Total = TopeExenta - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = TopeExenta - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                '18 tiempo domingo Saltado
                If .Item("18").Capturado Then

                    ' Concept 18 repeats the rules of 17: Cap1 is paid at twice the full daily
                    ' wage, or Cap2 is used as a fixed amount.
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        'Importe de percepción doble
                        .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        'Importe Capturado de percepción doble
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    ' The cap comes from 18's own Exento_UMA flag and concept 10's multiplier, as
                    ' for 17.
                    Dim TopeExenta As Double = CDbl(IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * HorasdobleMaxLunes
                    ' Minimum-wage earners again get the whole amount exempt, with nothing added
                    ' to PGR1.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        'PD TOPE COMPARACION
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= TopeExenta Then
                            ' The cap is shared by 10, 17 and 18 together. Cap 500, EX10 150, EX17
                            ' 200 and Total 200 give 100 + 350 = 450, which fits, so 100 is exempt
                            ' and 100 is taxed.
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += (.Item("18").Total / 2)
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' Only the remainder of the cap after EX10 and EX17 is exempt. With
                            ' cap 500, EX10 150 and EX17 350 the remainder is 0, so the whole 18
                            ' amount goes to PGR1.
                            .Item("EX18").Total = TopeExenta - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = TopeExenta - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' The floor at zero applies to EX18's Total only. 18's Exento and Gravado
                        ' keep the values computed in the branch above.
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
#End Region
#Region "20. VACACIONES"
    ''' <summary>
    ''' Calcula el importe de las vacaciones proporcionales 
    ''' TG = PrestacionVacaciones / 365 * DiasProporcionales
    ''' TD = TG * SueldoDiario 
    ''' </summary> 
    Public Function p_20_VACACIONES_prop_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO) As Object
        ' Day-based captured entries are paid at SueldoDiario. The captured path sets only Total
        ' and leaves Exento, Gravado and PGR1 untouched.
        Try
            'Si alguien capturo el concepto 20, solo se procesa
            'el total sin mas calculo
            If mCONCEPTOS.Item("20").Capturado Then
                'Si se capturo dias
                If mCONCEPTOS.Item("20").Cap1 <> 0 Then
                    ' Precedence is Cap1, then Cap2, then Cap3, and the first non-zero value wins.
                    ' Cap1 = 4.5 with SueldoDiario 400 gives 1800 whatever Cap2 holds.
                    mCONCEPTOS.Item("20").Total = mCONCEPTOS.Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("20").Cap2 <> 0 Then
                    'Si capturaron importe
                    mCONCEPTOS.Item("20").Total = mCONCEPTOS.Item("20").Cap2
                ElseIf mCONCEPTOS.Item("20").Cap3 <> 0 Then
                    'Si capturaron importe
                    mCONCEPTOS.Item("20").Total = mCONCEPTOS.Item("20").Cap3

                Else
                    'Si no capturaron nada, se pone el total en cero
                    mCONCEPTOS.Item("20").Total = 0
                End If
            Else
                ' fnUltimoAniversario locates the anniversary relative to today's date, not
                ' relative to FechaBaja.
                Dim FechaCortePeriodoInicial As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                If mFINIQUITO.FechaBaja < FechaCortePeriodoInicial Then
                    'SI EL PERSONAL FUE DADO DE BAJA ANTES DEL ANIVERSARIO SE TOMA LA FECHA DE INICIO DEL PERIODO DE ANIVERSARIO ANTERIOR
                    FechaCortePeriodoInicial = DateAdd(DateInterval.Year, -1, FechaCortePeriodoInicial)
                End If
                ' Both ends are counted, so a start 30 days before FechaBaja gives 30 + 1 = 31
                ' days.
                Dim DiasProporcionales As Integer = DateDiff(DateInterval.Day, FechaCortePeriodoInicial, mFINIQUITO.FechaBaja) + 1
                ' Vacation days accrue linearly over 365 days. PrestacionVacaciones 12 and 31 days
                ' give 12 / 365 × 31 ≈ 1.019 days, which at SueldoDiario 400 is about 407.67.
                Dim VacacionesAnivarioMaxima As Double = mTRABAJADOR.PrestacionVacaciones / 365 * DiasProporcionales
                Dim IMPORTE = VacacionesAnivarioMaxima * mTRABAJADOR.SueldoDiario
                Dim IMPORTEDEV = mCONCEPTOS.Item("20").Total
                Dim PorcPrimaVacacional = mTRABAJADOR.PrestacionPrimaVacacional / 100
                ' Cap1 is overwritten with the computed days, so later readers of 20's Cap1 see
                ' the accrued days rather than a captured value.
                mCONCEPTOS.Item("20").Cap1 = VacacionesAnivarioMaxima
                mCONCEPTOS.Item("20").Total = IMPORTE
                ' The whole amount is taxable and is added to PGR1. Any Total an earlier step set
                ' for 20 is replaced, not added to.
                mCONCEPTOS.Item("PGR1").Total += IMPORTE
                mCONCEPTOS.Item("20").Exento = 0
                mCONCEPTOS.Item("20").Gravado = mCONCEPTOS.Item("20").Total - mCONCEPTOS.Item("20").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_WELREVO_fin.p_20_VACACIONES_prop_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Pays the remaining vacation balance. Days come from 20B's Cap1 when captured, otherwise from
    ''' the employee's row in gdtVACACIONESSALDOS when PagaVac is "SI". The result is days ×
    ''' SueldoDiario and is fully taxable; unlike concept 20, it is not added to PGR1.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO) As Object
        Try
            With mCONCEPTOS
                ' All three stay 0 when nothing is captured, when PagaVac is not "SI", or when no
                ' saldo row exists, so Total then ends at 0.
                Dim DiasProporcionales As Double = 0
                Dim PorcPrima As Integer = 0
                Dim DiasPrima As Integer = 0
                Dim dr_VACACIONES() As DataRow
                If .Item("20B").Capturado Then
                    DiasProporcionales = .Item("20B").Cap1
                Else
                    If mFINIQUITO.PagaVac = "SI" Then
                        ' Single quotes in the worker key are doubled so the DataTable filter
                        ' expression stays well formed.
                        dr_VACACIONES = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                        ' Only the first matching row is read when several exist.
                        If dr_VACACIONES.Length > 0 Then
                            ' The row columns arrive as Object and are converted implicitly: SALDO
                            ' keeps its fraction, while PRESTACION and DURACION are converted to
                            ' Integer. A DBNull value makes the conversion throw, and the Catch
                            ' reports it.
                            DiasProporcionales = dr_VACACIONES(0)("SALDO")
                            PorcPrima = dr_VACACIONES(0)("PRESTACION")
                            DiasPrima = dr_VACACIONES(0)("DURACION")
                            .Item("20B").Cap1 = DiasProporcionales
                            .Item("20B").Cap2 = PorcPrima
                            .Item("20B").Cap3 = DiasPrima
                        End If
                    End If
                End If
                ' These writes always run, so a captured 20B ends with Cap2 and Cap3 reset to 0.
                ' DiasProporcionales is a Double, so fractional captured days are kept as they
                ' are.
                .Item("20B").Cap1 = DiasProporcionales
                .Item("20B").Cap2 = PorcPrima
                .Item("20B").Cap3 = DiasPrima
                ' For example, 6.5 days at SueldoDiario 400 give 2600, all of it Gravado.
                .Item("20B").Total = DiasProporcionales * mTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)

        End Try
    End Function
#End Region
#Region "30. AGUINALDO"
    ''' <summary>
    ''' Calcula el importe proporcional de aguinaldo
    ''' ******************************************************************
    ''' 1. Se calcula la fecha del 1er dia del periodo de cálculo del Finiquito:
    ''' FechaAguinaldo = 01/01/YYYY
    ''' 2. Si la fecha de ingreso es mayor o igual al 01/01/YYYY se debera tomar como inicio
    ''' FechaAguinaldo = FechaIngreso
    ''' 3. Si existe ausentismo sin goce u otro que no genera suedo se le descuentan los dias 
    ''' DiasFaltasSinGoce = No. de dias sin goce de sueldo
    ''' 4.  Si existe incapacidad que no genere sueldo se le descuntan los dias
    ''' DiasIncapacidad=Cantidad de dias de incapacidad que no generan sueldo
    ''' *******************************************************************
    ''' Dias:  Total de dias hasta la fecha de baja
    ''' PRO = PrestacionAguinaldo/365
    ''' TG = PRO * Dias
    ''' TD = TG * SueldoDiario     
    ''' </summary> 
    Public Overloads Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO) As Object
        ' Captured entries skip the day count but still go through the exempt split below.
        Try
            With mTRABAJADOR

                ' Unlike concept 20, Cap1 here is an amount, not days. Cap2 is the fallback
                ' amount, and both zero give 0.
                If mCONCEPTOS.Item("30").Capturado Then
                    If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                        mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1
                    ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                        mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                    Else
                        mCONCEPTOS.Item("30").Total = 0
                    End If
                Else 'AGUINALDO DE REINGRESO
                    ' The start is 1 January of the termination year. It moves to the hire date
                    ' when the employee joined later that year.
                    Dim FechaInicio As Date = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                    If mFINIQUITO.FechaIngreso >= FechaInicio Then
                        FechaInicio = mFINIQUITO.FechaIngreso
                    End If
                    Dim PRO As Double
                    Dim Dias As Integer
                    Dim IMPORTE As Double
                    Dim DiasFaltasSinGoce As Integer = 0
                    Dim DiasIncapacidad As Integer = 0
                    'CONSULTAR FALTAS
                    Dim dtAusentismos As DataTable = mTRABAJADOR.GetAusentismos()
                    Dim select_ As String

                    If Not (dtAusentismos Is Nothing) Then
                        ' Counts rows of types F, P, X and S whose date lies in the inclusive
                        ' range from the start to FechaBaja, one day per row. The dates are
                        ' written in the # MM/dd/yyyy form that DataTable filter expressions
                        ' parse.
                        select_ = "(fecha_ausentismo>=#" & Format(FechaInicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        DiasFaltasSinGoce = dtAusentismos.Select(select_).Length
                    End If

                    'CONSULTAR INCAPACIDADES
                    If gdtINCAPACIDADES IsNot Nothing Then ' si existe la tabla
                        ' Incapacities come from the shared gdtINCAPACIDADES table, filtered by
                        ' worker key (with quotes doubled) and by fecha between the start and
                        ' FechaBaja, written as dd/MM/yyyy strings. Every matching row counts as
                        ' one day.
                        select_ = "(CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave, "'", "''") & "') and (fecha>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"
                        DiasIncapacidad = gdtINCAPACIDADES.Select(select_).Length
                    End If

                    ' Inclusive day count minus unpaid days. A start 89 days before FechaBaja
                    ' gives 90 days, and 2 absences plus 3 incapacities leave 85.
                    Dias = CInt(DateDiff(DateInterval.Day, FechaInicio, mFINIQUITO.FechaBaja) + 1) - (DiasFaltasSinGoce + DiasIncapacidad)
                    ' Daily accrual: PrestacionAguinaldo 15 and 85 days give 15 / 365 × 85 ≈ 3.493
                    ' days, which are stored in Cap1. At SueldoDiario 400 the Total is about
                    ' 1397.26.
                    PRO = .PrestacionAguinaldo / 365
                    Dias = Dias
                    IMPORTE = PRO * Dias * .SueldoDiario
                    mCONCEPTOS.Item("30").Cap1 = PRO * Dias
                    mCONCEPTOS.Item("30").Total = IMPORTE

                End If


                ' The exempt allowance is 30 days of the base (UMA or SalarioMinimoDf, per
                ' Exento_UMA) less the EX30 already accumulated this year, floored at 0. A base of
                ' 100 gives 3000, and 1200 already exempt leaves 1800.
                Dim TopeExento As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                TopeExento -= mANUALES.Item("EX30").AcumuladoAnual '  ANTERIORES EN LA EMPRESA 
                TopeExento = IIf(TopeExento <= 0, 0, TopeExento)

                ' Three cases. A Total above the remaining allowance gets only the allowance
                ' exempt (2500 against 1800 gives 1800 exempt and 700 taxed). A Total within it is
                ' fully exempt. A used-up allowance makes everything taxable. Nothing is added to
                ' PGR1 here.
                If mCONCEPTOS.Item("30").Total > TopeExento And TopeExento > 0 Then
                    mCONCEPTOS.Item("EX30").Total = TopeExento
                    mCONCEPTOS.Item("30").Exento = TopeExento
                    mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
                ElseIf mCONCEPTOS.Item("30").Total <= TopeExento And TopeExento > 0 Then
                    mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                    mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                    mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
                ElseIf TopeExento = 0 Then
                    mCONCEPTOS.Item("EX30").Total = 0
                    mCONCEPTOS.Item("30").Exento = 0
                    mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)

        End Try
    End Function
#End Region
#Region "32. GRATIFICACION POR RETIRO"
    ''' <summary>
    ''' Calcula el importe de la gratificación por retiro
    ''' a partir del monto, los meses o los dias de indemnizacion del finiquito
    ''' </summary> 
    Public Function p_32_GRATIFICACION_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO) As Object
        Try
            With mTRABAJADOR

                ' Captured entries: Cap1 is days paid at SueldoDiario, Cap2 is a fixed amount, and
                ' both zero give 0.
                If mCONCEPTOS.Item("32").Capturado Then
                    If mCONCEPTOS.Item("32").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32").Total = mCONCEPTOS.Item("32").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf mCONCEPTOS.Item("32").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32").Total = mCONCEPTOS.Item("32").Cap2
                    Else
                        mCONCEPTOS.Item("32").Total = 0
                    End If
                Else

                    'Calcular Anio-Dias
                    If mFINIQUITO.IndemnizacionMonto <> 0 Then
                        ' Sources are tried in the order amount, months, days, and the first
                        ' non-zero one wins. A fixed amount is turned back into days for Cap1, so
                        ' 12000 at SueldoDiario 400 gives 30. A SueldoDiario of 0 makes this
                        ' Double division yield Infinity or NaN rather than throw.
                        mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("32").Total = mFINIQUITO.IndemnizacionMonto
                    Else
                        If mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months count as 30 days each, so 3 months at SueldoDiario 400 give
                            ' Cap1 = 90 and Total = 36000.
                            mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            mCONCEPTOS.Item("32").Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario

                        Else
                            ' When amount, months and days are all zero, 32 keeps whatever Total
                            ' and Cap1 it already had.
                            If mFINIQUITO.IndeminizacionDias <> 0 Then
                                mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndeminizacionDias
                                mCONCEPTOS.Item("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "32A. INDEMNIZACIONES"
    ''' <summary>
    ''' Calcula el importe de la indemnizacion por antigüedad
    ''' a partir del monto, los meses o los dias de antigüedad del finiquito
    ''' </summary> 
    Public Function p_32A_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO) As Object
        Try
            With mTRABAJADOR

                ' Captured entries follow the same rule as concept 32: Cap1 is days and Cap2 is an
                ' amount.
                If mCONCEPTOS.Item("32A").Capturado Then
                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If
                Else
                    'Calcular Anio-Dias
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' A fixed amount is tried first and converted back to days, as in concept
                        ' 32.
                        mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("32A").Total = mFINIQUITO.AntiguedadMonto
                    Else
                        If mFINIQUITO.AntiguedadMeses <> 0 Then
                            ' Months count as 30 days each and are paid at SueldoDiario with no
                            ' Antiguedad factor.
                            mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadMeses * 30
                            mCONCEPTOS.Item("32A").Total = mFINIQUITO.AntiguedadMeses * 30 * mTRABAJADOR.SueldoDiario
                        Else
                            If mFINIQUITO.AntiguedadDias <> 0 Then
                                ' Only this days branch multiplies by Antiguedad. 20 days,
                                ' Antiguedad 5 and SueldoDiario 400 give 20 × 5 × 400 = 40000,
                                ' while Cap1 keeps just the 20.
                                mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadDias
                                'EL CALCULO DE INDEMNIZACION DEBE INCLUIR LA ANTIGUEDAD
                                mCONCEPTOS.Item("32A").Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.Antiguedad * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If


                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "33. PRIMA DE ANTIGUEDAD"
    ''' <summary>
    ''' Calcula la prima de antigüedad
    ''' TD = SueldoDiario * PrimaAntiguedad * Antiguedad
    ''' ************************************************************************************************************************
    ''' NOTA: SE DEBERÁ APLICAR EL TOPE PARA LA PRIMA COMO SIGUE:
    ''' SI EL SUELDO DIARIO ES MENOR O IGUAL AL DOBLE DEL TOPE (UMA O SALARIO MINIMO) APLICARA SIN NINGUNA VALIDACION
    ''' SI EL SUELDO ES MAYOR SE TOMARA EL DOBLE DEL TOPE EN LUGAR DEL SUELDO DIARIO
    ''' </summary> 
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO) As Object
        Try
            ' Here the base is chosen by the AplicaUma string being "SI", not by the Exento_UMA
            ' flag used elsewhere. The pay rate for the prima is SueldoDiario capped at twice this
            ' base.
            Dim TopeExento As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' Captured days are also paid at the capped rate. Base 100, SueldoDiario 400 >
                    ' 200 and Cap1 12 give 12 × 200 = 2400.
                    If mTRABAJADOR.SueldoDiario > TopeExento * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (TopeExento * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                ' Total = capped rate × PrimaAntiguedad × Antiguedad. Base 100, SueldoDiario 400,
                ' PrimaAntiguedad 12 and Antiguedad 5 give 200 × 12 × 5 = 12000. Exento and
                ' Gravado are not set here; c_EXENTOS_INDEMNIZACION_ runs after this step in
                ' ProcesarCalculoFiniquito.
                If mTRABAJADOR.SueldoDiario > TopeExento * 2 Then
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    'PRIMA DE ANTIGUEDAD******************************************
                    mCONCEPTOS.Item("33").Total = (TopeExento * 2 * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad)
                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    'PRIMA DE ANTIGUEDAD *****************************************
                    mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)

        End Try
    End Function
#End Region
#Region "40. PREMIO DE PUNTUALIDAD"
    ''' <summary>
    ''' Calcula el total del premio de puntualidad
    ''' sobre el sueldo y los dias pendientes segun el tipo de trabajador
    ''' </summary> 
    Public Overrides Function p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Workers in the listed departments, or with the single listed worker key, skip
                ' the premium entirely, and 40 keeps any earlier values.
                If mTRABAJADOR.ClaveDepartamento.Trim <> "0801" And mTRABAJADOR.ClaveDepartamento.Trim <> "0901" And mTRABAJADOR.ClaveDepartamento.Trim <> "1301" And mTRABAJADOR.Clave.Trim <> "1375" Then

                    '*******************************************************************************************
                    'FECHA: 20/01/2016 
                    'se ajusta según el layou Adecuaci`n prestaciones y confidenciales directores.
                    '******************************************************************************************
                    'Aceptación de percepciones para el cálculo de premios.
                    'Los meses de confidenciales que tengan carátula 08, 09 y 20, aceptaran percepciones para cálculo de premio  de puntualidad, asistencia y productividad.
                    'Asalariados (SA)
                    'Confianza A (CAA)
                    'Operadores de Almacén (CBC)
                    'Confianza Medios Chicos (CDA)
                    'Inmuebles (CFA) y
                    'Rama D (CG)
                    '******************************************************************************************
                    'Los meses de confidenciales que tengan carátula 08 y 09, aceptaran sólo sueldos y cuartos para cálculo de premio de puntualidad, asistencia y productividad.
                    'Confianza B (CB)
                    'Dueños (CBB)
                    'Personal 18% C y D(CC)
                    'Alto Rendimiento 12%(CD)
                    'Personal Preoperativo (CE)
                    'Confianza Otros rubros(CF)
                    '******************************************************************************************
                    '20/022015 / SE DETERMINA QUE NO SE SE DA PREMIO DE PUNTUALIDAD Y ASISTENCIA A 
                    'DVIGENCIA DIAS PENDIENTER PAGADAS
                    '******************************************************************************************

                    If .Item("40").Capturado Then
                        ' A captured premium uses Cap1 as the amount and is fully taxable.
                        .Item("40").Total = .Item("40").Cap1
                        .Item("PGR1").Total += .Item("40").Total
                        .Item("PERC").Total += .Item("40").Total
                        .Item("40").Exento = 0
                        .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
                    Else

                        Dim TopeExento As Double = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' First group of worker types: premium = (01 + 05) × PremioPuntualidadCp,
                        ' with no absence check. For example, (6000 + 400) × 0.1 = 640.
                        If mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CAA" Or mTRABAJADOR.TipoTrabajador.Trim = "CBC" Or mTRABAJADOR.TipoTrabajador.Trim = "CDA" Or mTRABAJADOR.TipoTrabajador.Trim = "CFA" Or mTRABAJADOR.TipoTrabajador.Trim = "CG" Or mTRABAJADOR.TipoTrabajador.Trim = "CH" Or mTRABAJADOR.TipoTrabajador.Trim = "CI" Then
                            .Item("40").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioPuntualidadCp
                        ElseIf mTRABAJADOR.TipoTrabajador.Trim = "CB" Or mTRABAJADOR.TipoTrabajador.Trim = "CBB" Or mTRABAJADOR.TipoTrabajador.Trim = "CC" Or mTRABAJADOR.TipoTrabajador.Trim = "CD" Or mTRABAJADOR.TipoTrabajador.Trim = "CE" Or mTRABAJADOR.TipoTrabajador.Trim = "CF" Then
                            ' Second group: same formula, but paid only with fewer than 2 absences
                            ' counted over the period's cut dates. Otherwise Total keeps whatever
                            ' it held.
                            If (fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) < 2) Then
                                .Item("40").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioPuntualidadCp
                            End If

                        End If
                        ' SA and SB are tested in a separate If. They need zero absences and are
                        ' paid per DVIG day: 6.66 for the two listed positions and 4 otherwise, so
                        ' DVIG 10 gives 66.6 or 40. Worker types in no group leave Total as it
                        ' was.
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                            If (fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) = 0) Then

                                If mTRABAJADOR.ClavePuesto.Trim = "0605" Or mTRABAJADOR.ClavePuesto.Trim = "0626" Then
                                    .Item("40").Total = 6.66 * .Item("DVIG").Total
                                Else
                                    .Item("40").Total = 4 * .Item("DVIG").Total
                                End If
                            End If
                        End If
                        ' Whatever Total now holds is added to both PGR1 and PERC and treated as
                        ' fully taxable.
                        .Item("PGR1").Total += .Item("40").Total
                        .Item("PERC").Total += .Item("40").Total
                        .Item("40").Exento = 0
                        .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)

        End Try
    End Function
#End Region

#Region "41. PREMIO DE ASISTENCIA"
    ''' <summary>
    ''' Calcula el total del premio de asistencia
    ''' sobre el sueldo y los dias pendientes segun el tipo de trabajador
    ''' </summary> 
    Public Overrides Function p_41_PREMIO_ASISTENCIA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' The same departments and worker key are excluded as for the punctuality premium.
                If mTRABAJADOR.ClaveDepartamento.Trim <> "0801" And mTRABAJADOR.ClaveDepartamento.Trim <> "0901" And mTRABAJADOR.ClaveDepartamento.Trim <> "1301" And mTRABAJADOR.Clave.Trim <> "1375" Then

                    '*******************************************************************************************
                    'FECHA: 20/01/2016 
                    'se ajusta según el layou Adecuaci`n prestaciones y confidenciales directores.
                    '******************************************************************************************
                    'Aceptación de percepciones para el cálculo de premios.
                    'Los meses de confidenciales que tengan carátula 08, 09 y 20, aceptaran percepciones para cálculo de premio  de puntualidad, asistencia y productividad.
                    'Asalariados (SA)
                    'Confianza A (CAA)
                    'Operadores de Almacén (CBC)
                    'Confianza Medios Chicos (CDA)
                    'Inmuebles (CFA) y
                    'Rama D (CG)
                    '******************************************************************************************
                    'Los meses de confidenciales que tengan carátula 08 y 09, aceptaran sólo sueldos y cuartos para cálculo de premio de puntualidad, asistencia y productividad.
                    'Confianza B (CB)
                    'Dueños (CBB)
                    'Personal 18% C y D(CC)
                    'Alto Rendimiento 12%(CD)
                    'Personal Preoperativo (CE)
                    'Confianza Otros rubros(CF)
                    '******************************************************************************************
                    '20/022015 / SE DETERMINA QUE NO SE SE DA PREMIO DE PUNTUALIDAD Y ASISTENCIA A 
                    'DVIGENCIA DIAS PENDIENTER PAGADAS
                    '******************************************************************************************

                    If .Item("41").Cap1 <> 0 Or .Item("41").Capturado Then
                        ' Capturado or a non-zero Cap1 leads to this first branch, so a captured
                        ' entry with Cap1 = 0 gets Total 0 even if Cap2 or Cap3 is set. Cap2 and
                        ' Cap3 are reached only when the entry is not captured.
                        .Item("41").Total = .Item("41").Cap1
                        .Item("PGR1").Total += .Item("41").Total
                        .Item("PERC").Total += .Item("41").Total
                        .Item("41").Exento = 0
                        .Item("41").Gravado = .Item("41").Total - .Item("41").Exento

                    ElseIf .Item("41").Cap2 <> 0 Then
                        .Item("41").Total = .Item("41").Cap2
                        .Item("PGR1").Total += .Item("41").Total
                        .Item("PERC").Total += .Item("41").Total
                        .Item("41").Exento = 0
                        .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                    ElseIf .Item("41").Cap3 <> 0 Then
                        .Item("41").Total = .Item("41").Cap3
                        .Item("PGR1").Total += .Item("41").Total
                        .Item("PERC").Total += .Item("41").Total
                        .Item("41").Exento = 0
                        .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                    Else
                        Dim TopeExento As Double = IIf(.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CAA" Or mTRABAJADOR.TipoTrabajador.Trim = "CBC" Or mTRABAJADOR.TipoTrabajador.Trim = "CDA" Or mTRABAJADOR.TipoTrabajador.Trim = "CFA" Or mTRABAJADOR.TipoTrabajador.Trim = "CG" Or mTRABAJADOR.TipoTrabajador.Trim = "CH" Or mTRABAJADOR.TipoTrabajador.Trim = "CI" Then
                            ' Same worker groups as the punctuality premium, but with
                            ' PremioAsistenciaCp as the factor.
                            .Item("41").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioAsistenciaCp
                        ElseIf mTRABAJADOR.TipoTrabajador.Trim = "CB" Or mTRABAJADOR.TipoTrabajador.Trim = "CBB" Or mTRABAJADOR.TipoTrabajador.Trim = "CC" Or mTRABAJADOR.TipoTrabajador.Trim = "CD" Or mTRABAJADOR.TipoTrabajador.Trim = "CE" Or mTRABAJADOR.TipoTrabajador.Trim = "CF" Then
                            If (fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) < 2) Then
                                .Item("41").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioAsistenciaCp
                            End If

                        End If
                        ' SA and SB need zero absences and, unlike the punctuality premium, are
                        ' paid (01 + 05) × PremioAsistenciaSp rather than a per-DVIG-day amount.
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                            If (fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) = 0) Then
                                .Item("41").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioAsistenciaSp
                            End If
                        End If
                        ' Every branch above ends by adding the Total to PGR1 and PERC with
                        ' nothing exempt.
                        .Item("PGR1").Total += .Item("41").Total
                        .Item("PERC").Total += .Item("41").Total
                        .Item("41").Exento = 0
                        .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)

        End Try
    End Function
#End Region
#Region "44. PRESTAMO DEL FONDO DE AHORRO"
    ''' <summary>
    ''' Calcula el importe de la liquidación del Fondo de ahorro del trabajador
    ''' </summary> 
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            ' Savings-fund payout: the whole amount is exempt and is mirrored into EX44.
            With mCONCEPTOS.Item("44")
                ' Captured: the first non-zero of Cap1, Cap2 and Cap3 becomes Total, and Total is
                ' added onto whatever Exento already held. EX44 then takes that Exento.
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
                    .Exento += .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' Without capture the payout is the balance of saldo 54 plus this period's 42
                    ' contribution, so saldo 5000 and 42 = 300 give 5300, all exempt. With no 54
                    ' saldo, Total and Exento keep their earlier values before 42 is added.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    ' EX44 is assigned here and then added to by the company-fund step, so this
                    ' step must run before p_44A_LiquidacionFondoAhorroEmpresa, as it does in
                    ' ProcesarCalculoFiniquito.
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)

        End Try
    End Function
#End Region
#Region "44A. LIQUIDACION FONDO DE EMPRESA"
    ''' <summary>
    ''' Calcula el importe de la liquidación del Fondo de ahorro de la empresa
    ''' </summary> 
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            ' Mirror of concept 44 for the company fund, reading saldo 54A.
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
                    .Exento += .Total
                    ' In the captured case too, the exemption is added onto the EX44 left by
                    ' concept 44.
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    ' Concept 42's Total is added here as well as in concept 44.
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    ' EX44 ends as the worker and company exemptions together: 5300 from concept
                    ' 44 plus 5300 here gives 10600.
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)

        End Try
    End Function
#End Region
#Region "45. VALES DE DESPENSA"
    ''' <summary>
    ''' Calcula los vales de despensa del finiquito
    ''' </summary> 
    Public Function p_45_VALES_DESPENSA_fin_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mAnuales As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim DiasPagar, ImporteVales, TopeExcento As Double
                Dim ValesDesp As Double
                ' Voucher days are the DVIG, DIAS and DPEND counts added together.
                DiasPagar = .Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total
                ' Monthly cap: 30 times the base, rounded to whole units with Math.Round's default
                ' round-half-to-even. For example, 103.3 × 30 = 3099.
                TopeExcento = CDbl(IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                TopeExcento = Math.Round(TopeExcento, 0)
                ' A captured voucher takes Cap1 as the amount before rounding.
                If .Item("45").Capturado Then
                    ImporteVales = .Item("45").Cap1
                Else
                    Dim mDespensaValeDiarioSc As Double
                    ' CategoriaFactor "S" selects ValesDespensaSc, and any other value selects
                    ' ValesDespensaCc. The chosen value is spread over the days of the period's
                    ' starting month, so 1500 / 30 × 20 days = 1000. A rate of 0 leaves the amount
                    ' at 0.
                    If mTRABAJADOR.CategoriaFactor = "S" Then
                        mDespensaValeDiarioSc = gPARAMS02.ValesDespensaSc
                    Else
                        mDespensaValeDiarioSc = gPARAMS02.ValesDespensaCc
                    End If
                    If mDespensaValeDiarioSc <> 0 Then
                        Dim DiasMeses As Double = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        ImporteVales = (mDespensaValeDiarioSc / DiasMeses) * DiasPagar
                    End If
                End If

                ' Rounds to a whole amount. A fraction above one half goes up, and exactly one
                ' half or less goes down, so 1000.6 becomes 1001 and 1000.5 becomes 1000. The
                ' Double passes through implicit Decimal conversions.
                If ImporteVales - (Decimal.Truncate(ImporteVales)) > 5 / 10 Then
                    ImporteVales = Decimal.Add(Decimal.Truncate(ImporteVales), 1)
                Else
                    ImporteVales = Decimal.Truncate(ImporteVales)
                End If

                .Item("45").Total = ImporteVales

                ' The whole voucher is exempt when it fits, together with this month's
                ' accumulation, under the cap. Otherwise only what is left of the cap after this
                ' month's accumulation is exempt, never below zero.
                ValesDesp = IIf(.Item("45").Total + mAnuales.Item("45").AcumuladoMensual <= TopeExcento, .Item("45").Total, Math.Max(0.0, TopeExcento - mAnuales.Item("45").AcumuladoMensual))
                ' For example, cap 3099, 2500 already accumulated this month and a voucher of 1001
                ' give 3501 > 3099, so 599 is exempt and 402 is taxed.
                .Item("EX49").Total = ValesDesp
                ' EXEN and PGR1 are assigned, not added to, so they replace whatever earlier steps
                ' put there. c_EXEN_EXENTOS_NOMINA_ and c_PGR1_PERCEPCION_GRAVADA_ run later in
                ' ProcesarCalculoFiniquito.
                .Item("EXEN").Total = .Item("EX49").Total
                .Item("PGR1").Total = .Item("45").Total - .Item("EX49").Total

                .Item("45").Exento = ValesDesp
                .Item("45").Gravado = .Item("45").Total - .Item("45").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_fin_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)

        End Try
    End Function
#End Region
#Region "70. DIFERENCIA POR TIPO DE CAMBIO"
    ''' <summary>
    ''' Obtiene la diferencia por tipo de cambio cuando llegan a cambiar
    ''' </summary> 
    Public Function p_70_Diferencia_TipoCambio_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Only a captured entry sets Total from Cap1; otherwise the Total already present
                ' is kept. Either way, it is added to PGR1 as fully taxable.
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
                .Item("PGR1").Total += .Item("70").Total
                .Item("70").Exento = 0
                .Item("70").Gravado = .Item("70").Total - .Item("70").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_70_Diferencia_TipoCambio_ : " & ex.Message)

        End Try
    End Function
#End Region
#End Region
#Region " DEDUCCIONES "
#Region "51. IMPUESTO SOBRE LA RENTA (ISPT)"
    ''' <summary>
    ''' This is the ISR entry point that ProcesarCalculoFiniquito calls. It hands everything, plus
    ''' the settlement's AplicaPagoSubs flag, to CalculaISRFiniquitoIncisoC.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, AplicaPagoSubs As Boolean) As Object
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try


    End Function
    'CON PROMEDIOS
    Public Overrides Function d_51_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        ' Monthly ISR on taxable pay: builds the month-to-date taxable base, looks up the bracket
        ' and subtracts the tax already accumulated this month. At month end it turns a negative
        ' result into a refund or clears it.
        Try
            With mCONCEPTOS
                ' A captured 51, and failing that a captured 51A, skips the calculation. A
                ' captured entry with Cap1 = 0 keeps its current Total.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    End If
                ElseIf .Item("51A").Capturado Then
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    End If
                Else
                    Dim DiasTotales As Double

                    ' DiasTotales is used only to average a captured PGR1; zero days make that
                    ' division give Infinity or NaN.
                    DiasTotales = .Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total
                    Dim DiasVigAcum As Double = mANUALES.Item("DVIG").AcumuladoMensual
                    Dim DiasPendAcum As Double = mANUALES.Item("DPEND").AcumuladoMensual
                    Dim DiasDominicales As Double = mANUALES.Item("DIAS").AcumuladoMensual
                    Dim Percepciones01 As Double
                    ' In the first month of the period the base is just this run's PGR1. Otherwise
                    ' the month's earlier taxable pay is added, so tax is figured on the whole
                    ' month so far.
                    If mPERIODO.IsMesInicio Then
                        Percepciones01 = .Item("PGR1").Total
                    Else
                        Percepciones01 = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                    End If

                    ' A captured PGR1 replaces the base with a daily average scaled to 30.4166
                    ' days: Cap1 6000 over 15 days gives 400 × 30.4166 = 12166.64. Accumulated pay
                    ' is not added in this case.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        Percepciones01 = .Item("PGR1").Total / DiasTotales * 30.4166
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        Percepciones01 = .Item("PGR1").Total / DiasTotales * 30.4166
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        Percepciones01 = .Item("PGR1").Total / DiasTotales * 30.4166
                    End If
                    Dim TablasIsr As CLS_TABLAS_IMPUESTOS
                    Dim LimInf As Double
                    Dim CuoFija As Double
                    Dim Excedent As Double
                    Dim ImpMarg As Double
                    ' Bracket math on the table row chosen for the base. A lower limit of 10000, a
                    ' fixed fee of 800 and 20 % on the excess give (12166.64 − 10000) × 0.20 + 800
                    ' ≈ 1233.33.
                    TablasIsr = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Percepciones01)
                    LimInf = TablasIsr.LimiteInferior
                    CuoFija = TablasIsr.CuotaFija
                    Excedent = TablasIsr.Excedente / 100
                    ImpMarg = ((Percepciones01 - LimInf) * Excedent + CuoFija)
                    ' Outside the first month, the tax already accumulated this month is
                    ' subtracted, leaving only the increment, which can be negative.
                    If mPERIODO.IsMesInicio Then
                        .Item("IMP1").Total = ImpMarg
                    Else
                        .Item("IMP1").Total = ImpMarg - mANUALES.Item("IMP1").AcumuladoMensual
                    End If
                    Dim TotalIsr As Double
                    TotalIsr = .Item("IMP1").Total
                    ' Only a positive increment becomes withholding in 51. Zero or negative leaves
                    ' 51 and 51A at 0, while IMP1 keeps the negative value for the month-end step.
                    If TotalIsr > 0 Then
                        .Item("51").Total = TotalIsr
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = 0

                    End If

                    If mPERIODO.IsMesFin Then
                        ' Days in the month of the period's FechaInicial, used to prorate CRED.
                        Dim DiasMensuales As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim MaxPremios As Double = 0.0
                        ' Paid days for the month: current plus accumulated DVIG, SEPD, DPEND and
                        ' DIAS, minus absences and the magnitude of incapacity days.
                        MaxPremios += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIAS").Total
                        ' The IIf takes the absolute value, so DINCAP lowers the count whether it
                        ' is stored as positive or negative.
                        MaxPremios -= .Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, (.Item("DINCAP").Total * -1), .Item("DINCAP").Total)
                        MaxPremios += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DIAS").AcumuladoMensual
                        MaxPremios -= mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, (mANUALES.Item("DINCAP").AcumuladoMensual * -1), mANUALES.Item("DINCAP").AcumuladoMensual)

                        ' Refund path: 800 receives the negative IMP1 as a positive amount, and
                        ' 51A becomes minus CRED prorated by paid days. For example, CRED 400, a
                        ' 30-day month and 15 paid days give −200. If PERC is zero or less, IMP1,
                        ' CRED and 800 are cleared while 51A keeps its value.
                        If mTRABAJADOR.Aplica_Dev_ISR = True And .Item("IMP1").Total < 0 Then
                            .Item("800").Total = .Item("IMP1").Total * -1
                            .Item("51").Total = 0
                            .Item("51A").Total = (.Item("CRED").Total / DiasMensuales * MaxPremios) * -1
                            If .Item("PERC").Total <= 0 Then
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("800").Total = 0
                            End If
                        ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then
                            ' Without refund rights, a negative result is simply cleared.
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("51").Total = 0
                            .Item("51A").Total = 0
                        End If

                    End If
                End If
                ' A captured IMP1 overrides the computed value last, after 51 was already derived
                ' from it, so 51 is not recalculated from the override.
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
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)

        End Try
    End Function
#End Region
#Region "51X. ISPT REGLAMENTO 113"

    ''' <summary>
    ''' Calcula el ISR aplicando el reglamento 113, Se aplica dependiendo de que concepto se aplica
    ''' </summary> 
    Public Overrides Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Three tax objects: one for salary alone, and one each for salary plus the projected
        ' aguinaldo (30) and salary plus the projected vacation premium (21).
        Dim mImpuestosPerceMensual As New CLS_IMPUESTOS
        Dim mImpuestosPere30 As New CLS_IMPUESTOS
        Dim mImpuestosPere21 As New CLS_IMPUESTOS

        Try
            With mCONCEPTOS

                'Conseguir dias del mes
                Dim DiasMensual As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                'Calcular el sueldo diario mensual
                Dim mPercepcionesMensual As Double = mTRABAJADOR.SueldoDiario * DiasMensual

                'Calculo el ISR solo con el sueldo mensual
                mImpuestosPerceMensual.CalculoReglamento113_(mPercepcionesMensual)


                ' Each item is taxed at its marginal rate. Its taxable part is spread over a month
                ' as part / 365 × 30.4, tax is computed on salary plus that slice, and the rise
                ' over salary-only tax divided by the slice gives a rate, applied to the whole
                ' part. For example, taxable 3650 gives a 304 slice; if tax rises from 1000 to
                ' 1060, the rate is 60 / 304 ≈ 0.197 and the tax is about 720.39.
                Dim mPremio30ISR As Double
                Dim mPremio30Gravado As Double
                Dim mPremio30ProyectadoPeriodo, mPremio30ProyectadoMes As Double
                Dim TasaISPT As Double
                Dim ISPT_Premio30 As Double

                'PROCESO DE AGUINALDO**********************

                'obtener el importe a proyectar
                If mCONCEPTOS.Item("30").Reglamento = 86 Then
                    'Obtener la base gravada (Aguinaldo - Exento Obtenido del calculo normal)
                    mPremio30Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total

                    'CONVIERTO AL MES ESE IMPORTE
                    mPremio30ProyectadoPeriodo = (mPremio30Gravado / 365) * 30.4

                    'PROYECTAR ESE IMPORTE CALCULADO AL MES
                    mPremio30ProyectadoMes = mPercepcionesMensual + mPremio30ProyectadoPeriodo

                    'Obtiene el ISR tomando en cuenta el aguinaldo proyectado
                    mImpuestosPere30.CalculoReglamento113_(mPremio30ProyectadoMes)

                    'Conseguir la diferencia de ISR (Impuesto Proyectado-ISR Mensual)
                    mPremio30ISR = mImpuestosPere30.ISPT - mImpuestosPerceMensual.ISPT

                    'Sacar diferencia del impuesto anterior entre el importe proyectado
                    If mPremio30ProyectadoPeriodo <> 0 Then
                        ' A zero slice, for example when the aguinaldo is fully exempt, would
                        ' divide by zero, so the tax is set to 0 instead.
                        TasaISPT = mPremio30ISR / mPremio30ProyectadoPeriodo

                        'Sacar el impuesto del aguinaldo
                        ISPT_Premio30 = mPremio30Gravado * TasaISPT
                    Else
                        ISPT_Premio30 = 0
                    End If

                Else
                    'Inicializar la variable
                    ISPT_Premio30 = 0
                End If
                'FIN PROCESO DE AGUINALDO****************************

                'PROCESO DE VACACIONES***************************
                Dim mPercep21Gravado As Double
                Dim mPercep21Proyectado, mPercep21ProyectadoMes As Double
                Dim mPercep21ISR As Double
                Dim TasaISPT2 As Double
                Dim ISPT_Percep21 As Double

                ' Concept 21 gets the same treatment, using EX21 as its exempt part, only when its
                ' Reglamento is 86. Both results are then added onto 51's existing Total, so this
                ' step must run after the main ISR step.
                If mCONCEPTOS.Item("21").Reglamento = 86 Then
                    mPercep21Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("EX21").Total
                    mPercep21Proyectado = (mPercep21Gravado / 365) * 30.4
                    mPercep21ProyectadoMes = mPercepcionesMensual + mPercep21Proyectado
                    mImpuestosPere21.CalculoReglamento113_(mPercep21ProyectadoMes)
                    mPercep21ISR = mImpuestosPere21.ISPT - mImpuestosPerceMensual.ISPT
                    If mPercep21Proyectado <> 0 Then
                        TasaISPT2 = mPercep21ISR / mPercep21Proyectado
                        ISPT_Percep21 = mPercep21Gravado * TasaISPT2
                    Else
                        ISPT_Percep21 = 0
                    End If
                Else
                    ISPT_Percep21 = 0
                End If

                'FIN PROCESO DE VACACIONES***********************

                .Item("51").Total += (ISPT_Premio30 + ISPT_Percep21)

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Calcula el ISPT de las percepciones PGR3 aplicando la tasa efectiva del ISR del sueldo mensual
    ''' </summary> 
    Public Overrides Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Applies the salary's effective rate to PGR3: salary-only monthly tax divided by salary,
        ' times PGR3. Salary 12000 with tax 1200 gives 10 %, so PGR3 2000 yields 200 in 51C.
        Dim DiasMensual As Integer
        Dim mPercepcionesMensual As Double
        Dim TasaISPT As Double = 0
        Dim ISPT_Percep As Double
        Dim mImpuestosPerceMensual As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                'Conseguir dias del mes
                DiasMensual = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                'Calcular el sueldo diario mensual
                mPercepcionesMensual = mTRABAJADOR.SueldoDiario * DiasMensual

                'Calculo el ISR solo con el sueldo mensual
                mImpuestosPerceMensual.CalculoReglamento113_(mPercepcionesMensual)

                ' With no positive salary tax, 51C is left as it was.
                If mImpuestosPerceMensual.ISPT > 0 Then
                    TasaISPT = mImpuestosPerceMensual.ISPT / mPercepcionesMensual
                    ISPT_Percep = .Item("PGR3").Total * TasaISPT
                    .Item("51C").Total = ISPT_Percep
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)

        End Try
    End Function
  
#End Region
#Region "71 DEVOLUCION DE FONDO DE AHORRO"
    ''' <summary>
    ''' Se devuelve el fondo de ahorro del trabajador
    ''' </summary>   
    Public Function d_71_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADOR, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mACUMULADOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Priority is captured or non-zero Cap1, then Cap2, then Cap3. Otherwise the amount is
        ' twice the year's accumulated 54, plus accumulated 71, plus twice this run's 54. For
        ' example, 3000, 500 and 200 give 6000 + 500 + 400 = 6900.
        Try
            With mCONCEPTOS
                If .Item("71").Cap1 <> 0 Or .Item("71").Capturado Then
                    .Item("71").Total = .Item("71").Cap1
                ElseIf .Item("71").Cap2 <> 0 Then
                    .Item("71").Total = .Item("71").Cap2
                ElseIf .Item("71").Cap3 <> 0 Then
                    .Item("71").Total = .Item("71").Cap3
                Else
                    .Item("71").Total = (mACUMULADOS.Item("54").AcumuladoAnual * 2) + (mACUMULADOS.Item("71").AcumuladoAnual)
                    .Item("71").Total += (.Item("54").Total * 2)
                End If

                ' Positive totals are made negative, so 6900 becomes −6900; zero or negative ones
                ' stay as they are.
                If .Item("71").Total > 0 Then
                    .Item("71").Total = .Item("71").Total * -1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)

        End Try
    End Function
#End Region
#End Region
#Region " CONCEPTOS CALCULADOS GENERICOS"
    ''' <summary>
    ''' Wrapper over EXENTOS_INDEMNIZACION_G_ that adds only the message-box error handling.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)

        End Try
    End Function
    Public Function c_TOTA_FINI_NOMINA_EN_EFECTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            ' The net FINI = PERC − DEDU is set only when the trimmed, uppercased TipoPago is
            ' EFECTIVO. Any other value leaves FINI untouched.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("FINI").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_FINI_NOMINA_EN_EFECTIVO_ : " & ex.Message)

        End Try
    End Function
    Public Function c_CHEQ_FINI_NOMINA_ELECTRONICA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            ' Same net calculation, for the TARJETA or CHEQUE payment types.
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
    ''' <summary>
    ''' Returns the hire date's anniversary in the current calendar year if DateDiff puts it at
    ''' least one day before now, otherwise the anniversary in the previous year. The anchor is
    ''' Date.Now, so the result depends on the day the calculation runs, not on a termination date.
    ''' </summary>
    Private Function fnUltimoAniversario(FechaIngreso As Date) As Date


        Dim sFecha As String
        Dim fechaUltimoAniversario As Date
        Dim fechaUltimoAniversarioAnterior As Date
        Dim mes As Integer
        Dim dia As Integer

        mes = FechaIngreso.Month
        dia = FechaIngreso.Day

        If mes = 2 And dia = 29 Then 'LAS PERSONAS QUE INGRESARON EL 29 DE FEBRERO, SU ANIVERSARIO SERA EL 28 DE FEBRERO EN AQUELLOS AÑOS QUE NO EXISTA 29 DE FEBRERO
            If System.DateTime.IsLeapYear(Date.Now.Year) Then
                sFecha = (dia) & "/" & mes & "/" & Date.Now.Year.ToString
            Else
                sFecha = (dia - 1) & "/" & mes & "/" & Date.Now.Year.ToString
            End If

        Else
            ' The year always comes from the system clock.
            sFecha = (dia) & "/" & mes & "/" & Date.Now.Year.ToString
        End If

        ' The string is built as day/month/year and parsed with that exact pattern, so the result
        ' does not depend on the culture setting.
        fechaUltimoAniversario = DateTime.ParseExact(sFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        ' Only a positive day difference keeps this year's date. Otherwise the previous year's
        ' anniversary is built the same way.
        If DateDiff(DateInterval.Day, fechaUltimoAniversario, Date.Now) > 0 Then

            Return fechaUltimoAniversario
        Else

            If mes = 2 And dia = 29 Then 'LAS PERSONAS QUE INGRESARON EL 29 DE FEBRERO, SU ANIVERSARIO SERA EL 28 DE FEBRERO EN AQUELLOS AÑOS QUE NO EXISTA 29 DE FEBRERO
                ' The leap test here uses the previous year, keeping 29 February only when that
                ' year has one.
                If System.DateTime.IsLeapYear(Date.Now.Year - 1) Then
                    sFecha = (dia) & "/" & mes & "/" & Date.Now.Year - 1
                Else
                    sFecha = (dia - 1) & "/" & mes & "/" & Date.Now.Year - 1
                End If

            Else
                sFecha = (dia) & "/" & mes & "/" & Date.Now.Year - 1
            End If

            fechaUltimoAniversarioAnterior = DateTime.ParseExact(sFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            Return fechaUltimoAniversarioAnterior
        End If

    End Function

    'PROCESO GENERICO DE CALCULO DE FINIQUITOS
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        ' Runs the settlement steps in dependency order. Day counts come first, since later steps
        ' read DVIG, DIAS, DPEND, DAUS and DINCAP. Then come perceptions, exemptions and the PERC,
        ' EXEN and PGR1 totals, then deductions and the ISR steps that read those totals, and
        ' finally the net and summary concepts.
        Try
            c_DIAS_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "F")
            p_03_BONIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_06_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The regular vacation step runs first. When 20 is not captured, the proportional step
            ' then replaces 20's Total and Cap1 and adds its amount to PGR1.
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_prop_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            ' The balance payout goes to its own concept, 20B, after the proportional vacation.
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Aguinaldo needs mANUALES for the exempt amount already used this year.
            p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            p_32_GRATIFICACION_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            ' Runs after 32, 32A, 32B and 33 have their totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The 42 contribution is computed before both fund payouts, which add its Total.
            p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_45_VALES_DESPENSA_fin_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_70_Diferencia_TipoCambio_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Perception totals are built once all perception steps have run, including the
            ' voucher step that assigns EXEN and PGR1 directly.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' The main ISR step runs before the two Reglamento steps, which add to 51 and set 51C.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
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
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC is built again after the deductions, followed by DEDU, before the net concepts.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("CLS_WELREVO_fin.ProcesarCalculoFiniquito : " & ex.Message)
            ' Unlike the individual steps, the orchestrator rethrows after the message, so its
            ' caller sees the failure. Throw without an argument keeps the original stack trace.
            Throw

        End Try
    End Sub

End Class
