' Calculates a worker's final settlement by running concept formulas in a fixed order over one
' shared concept collection, with ProcesarCalculoFiniquito as the entry point that drives every
' step. Day counters such as DVIG, DVAC, DNOM and DAUS are filled first because later perceptions
' multiply by them. Perceptions follow, then the PERC, EXEN and PGR1 totals, then tax and the
' other deductions, then provisions and the final totals. Taxable remainders are accumulated into
' PGR1 with +=, and exempt parts are mirrored into EX-prefixed concepts that later formulas read
' back as allowance already used. Limits come from the global gPARAMS02 parameters and lookups
' from the global MOD_TABLAS tables, so results depend on both being loaded before a run.
Imports System.Data
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.MOD_FUNCIONES_FINIQUITO
Imports LORVAVEX.ESPIRIT.CALCULO.PRIMA_VACACIONAL.MOD_FUNCIONES

''' <summary>
''' Adds the settlement variants of the payroll formulas of CLS_TORMEVIO. Every method works
''' by changing entries of the concept collection it receives, keyed by concept code, and keeps
''' Gravado = Total - Exento. When Capturado is set, Cap1 to Cap3 hold entered values that take
''' precedence over the computed ones. The Functions declare no return type and never assign one, so
''' callers get Nothing. Each method catches its own exceptions and shows a message box, so a
''' failing step leaves its concepts as they were and the pipeline goes on.
''' </summary>
Public Class CLS_TORMEVIO_fin
    Inherits CLS_TORMEVIO

    ''' <summary>
    ''' Operation flag passed to the inherited formulas that take one (p_01_Sueldo,
    ''' p_05_DiasPendientes, p_42_FondoAhorro, fnAplicaPercepciones, fnAplicaSaldoSyDeducciones,
    ''' d_52_Imss), so each of them receives "F" on every settlement run.
    ''' </summary>
    Const OPERACION As String = "F"

    ''' <summary>
    ''' Prices overtime concepts 10 and 11 and concepts 17 and 18 from captured quantities. Concepts
    ''' 10, 17 and 18 are split into exempt and taxable parts that share one allowance: 17 may only
    ''' use what EX10 left, and 18 only what EX10 and EX17 left, so the three blocks must stay in
    ''' this order. Concept 11 is fully taxable. A concept whose Capturado flag is off is not
    ''' computed, and mCONCEPTOSHrs is not read.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        'OK
        Try

            Dim colConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTrab As CLS_TRABAJADOR
            mTrab = mTRABAJADOR

            ' Only 10, 11 and EX10 are cleared up front; 17, 18, EX17 and EX18 keep whatever they
            ' held unless their own block below runs.
            colConceptos("10").Total = 0
            colConceptos("11").Total = 0
            colConceptos("EX10").Total = 0

            ' The number of allowance units depends only on the hours captured in concept 10 and
            ' is reused for 17 and 18: 8 hours give 1, 9 or more give 2. IIf returns Object, which
            ' is converted to Integer here.
            Dim CantHorasExentas As Integer = IIf(colConceptos("10").Cap1 < 9, 1, 2)
            Dim Exento As Double = 0

            If colConceptos("10").Capturado Then
                ' Cap1 is a number of hours priced at double the hourly rate (daily wage over 8),
                ' and Cap2 is an amount entered directly. Example: SueldoDiario 400 and Cap1 3
                ' give 400 / 8 * 2 * 3 = 300. When both or neither are non-zero, neither If
                ' matches and Total stays at the 0 set above.
                If colConceptos("10").Cap1 <> 0 And colConceptos("10").Cap2 = 0 Then
                    colConceptos("10").Total = mTrab.SueldoDiario / 8 * 2 * colConceptos("10").Cap1
                End If
                If colConceptos("10").Cap1 = 0 And colConceptos("10").Cap2 <> 0 Then
                    colConceptos("10").Total = colConceptos("10").Cap2
                End If

                ' The allowance is five daily bases per unit. The base is the UMA or the minimum
                ' wage, chosen by the concept's Exento_UMA flag. Example: base 100 and
                ' CantHorasExentas 2 give 1,000.
                Exento = (IIf(colConceptos("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * CantHorasExentas

                ' A worker earning the minimum wage or less has the whole amount exempt, and
                ' nothing is added to PGR1.
                If mTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    colConceptos("EX10").Total = colConceptos("10").Total
                    colConceptos("10").Exento = colConceptos("10").Total
                    colConceptos("10").Gravado = colConceptos("10").Total - colConceptos("10").Exento
                ElseIf colConceptos("10").Total / 2 <= Exento Then
                    colConceptos("EX10").Total = colConceptos("10").Total / 2
                    colConceptos("PGR1").Total += colConceptos("10").Total / 2
                    colConceptos("10").Exento = colConceptos("10").Total / 2
                    colConceptos("10").Gravado = colConceptos("10").Total - colConceptos("10").Exento
                Else
                    ' When half the amount exceeds the allowance, only the allowance is exempt.
                    ' Example: Total 1,400 and allowance 500 give EX10 500, Gravado 900, and PGR1
                    ' grows by 900.
                    colConceptos("EX10").Total = Exento
                    colConceptos("PGR1").Total += (colConceptos("10").Total - Exento)
                    colConceptos("10").Exento = Exento
                    colConceptos("10").Gravado = colConceptos("10").Total - colConceptos("10").Exento
                End If
            End If

            ' Concept 11 is Cap1 hours at triple the hourly rate and is entirely taxable. Example:
            ' 400 / 8 * 3 * 2 = 300 is added to PGR1. Unlike concept 10, Cap2 is not consulted.
            If colConceptos("11").Capturado Then
                colConceptos("11").Total = mTrab.SueldoDiario / 8 * 3 * colConceptos("11").Cap1
                colConceptos("PGR1").Total += colConceptos("11").Total
                colConceptos("11").Exento = 0
                colConceptos("11").Gravado = colConceptos("11").Total - colConceptos("11").Exento
            End If

            If colConceptos("17").Capturado Then
                ' For 17, Cap1 counts days, not hours: the full daily wage is doubled for each
                ' day. Example: 400 * 2 * 1 = 800.
                If colConceptos("17").Cap1 <> 0 And colConceptos("17").Cap2 = 0 Then
                    colConceptos("17").Total = mTrab.SueldoDiario * 2 * colConceptos("17").Cap1
                End If
                If colConceptos("17").Cap1 = 0 And colConceptos("17").Cap2 <> 0 Then
                    colConceptos("17").Total = colConceptos("17").Cap2
                End If

                Exento = (IIf(colConceptos("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * CantHorasExentas

                If mTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    colConceptos("EX17").Total = colConceptos("17").Total
                    colConceptos("17").Exento = colConceptos("17").Total
                    colConceptos("17").Gravado = colConceptos("17").Total - colConceptos("17").Exento
                ElseIf colConceptos("17").Total / 2 + colConceptos("EX10").Total <= Exento Then
                    colConceptos("EX17").Total = colConceptos("17").Total / 2
                    colConceptos("PGR1").Total += colConceptos("17").Total / 2
                    colConceptos("17").Exento = colConceptos("17").Total / 2
                    colConceptos("17").Gravado = colConceptos("17").Total - colConceptos("17").Exento
                Else
                    ' Only what is left of the allowance after EX10 is exempt. Continuing the
                    ' example: EX17 = 500 - 150 = 350, and PGR1 grows by 800 - 350 = 450.
                    colConceptos("EX17").Total = Exento - colConceptos("EX10").Total
                    colConceptos("PGR1").Total += (colConceptos("17").Total - colConceptos("EX17").Total)
                    colConceptos("17").Exento = Exento - colConceptos("EX10").Total
                    colConceptos("17").Gravado = colConceptos("17").Total - colConceptos("17").Exento
                End If
            End If

            If colConceptos("18").Capturado Then
                If colConceptos("18").Cap1 <> 0 And colConceptos("18").Cap2 = 0 Then
                    colConceptos("18").Total = mTrab.SueldoDiario * 2 * colConceptos("18").Cap1
                End If
                If colConceptos("18").Cap1 = 0 And colConceptos("18").Cap2 <> 0 Then
                    colConceptos("18").Total = colConceptos("18").Cap2
                End If

                Exento = (IIf(colConceptos("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * CantHorasExentas

                If mTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    colConceptos("EX18").Total = colConceptos("18").Total
                    colConceptos("18").Exento = colConceptos("18").Total
                    colConceptos("18").Gravado = colConceptos("18").Total - colConceptos("18").Exento
                ElseIf colConceptos("18").Total / 2 + colConceptos("EX10").Total + colConceptos("EX17").Total <= Exento Then
                    colConceptos("EX18").Total = colConceptos("18").Total / 2
                    colConceptos("PGR1").Total += colConceptos("18").Total / 2
                    colConceptos("18").Exento = colConceptos("18").Total / 2
                    colConceptos("18").Gravado = colConceptos("18").Total - colConceptos("18").Exento
                Else
                    colConceptos("EX18").Total = Exento - colConceptos("EX10").Total - colConceptos("EX17").Total
                    colConceptos("PGR1").Total += (colConceptos("18").Total - colConceptos("EX18").Total)
                    colConceptos("18").Exento = Exento - colConceptos("EX10").Total - colConceptos("EX17").Total
                    colConceptos("18").Gravado = colConceptos("18").Total - colConceptos("18").Exento
                End If
            End If

        Catch ex As Exception
            ' Any failure is reported in a message box and swallowed, and values assigned before
            ' the error stay in the collection.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sunday premium. The amount is days times the daily wage times gPARAMS02.PrimaDominical, and
    ''' the exempt part is capped at one daily base per day. Cap2 days are paid without the
    ''' exclusion checks. Cap1 days are paid only after the worker passes every exclusion.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim colConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The block runs when either day count is non-zero or the concept is marked captured;
            ' otherwise 19 and EX19 are left untouched.
            If colConceptos("19").Cap1 <> 0 Or colConceptos("19").Cap2 <> 0 Or colConceptos("19").Capturado Then
                ' Cap2 wins over Cap1 when both are set. Example: Cap2 2, SueldoDiario 500 and a
                ' PrimaDominical of 0.25 give 250. With a base of 100 the cap is 200, so EX19 is
                ' 200 and 50 goes to PGR1.
                If colConceptos("19").Cap2 <> 0 Then
                    colConceptos("19").Total = colConceptos("19").Cap2 * mTrab.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim Exento As Double = (IIf(colConceptos("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    If colConceptos("19").Total > Exento * colConceptos("19").Cap2 Then
                        colConceptos("EX19").Total = Exento * colConceptos("19").Cap2
                        colConceptos("PGR1").Total += (colConceptos("19").Total - (Exento * colConceptos("19").Cap2))
                        colConceptos("19").Exento = Exento * colConceptos("19").Cap2
                        colConceptos("19").Gravado = colConceptos("19").Total - colConceptos("19").Exento
                    Else
                        ' At or below the cap the whole premium is exempt. Example: a wage of 400
                        ' gives 200, equal to the cap, so all 200 is exempt.
                        colConceptos("EX19").Total = colConceptos("19").Total
                        colConceptos("19").Exento = colConceptos("19").Total
                        colConceptos("19").Gravado = colConceptos("19").Total - colConceptos("19").Exento
                    End If
                ElseIf colConceptos("19").Cap1 <> 0 Then
                    '------------------ NO aplica p_19 en caso de: ----------------------
                    'No pagar prima dominical a JEFES y SENIOR
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTrab.TipoTrabajador.Trim) <> 0 Then
                        ' Clearing Capturado and leaving before the amount is computed means this
                        ' call does not touch Total, EX19 or PGR1; any values they already hold
                        ' stay.
                        colConceptos("19").Capturado = False
                        Exit Function
                    End If
                    'No pagar prima dominical a puestos en sucursales
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTrab.ClaveDepartamento.Trim) <> 0 Then
                        colConceptos("19").Capturado = False
                        Exit Function
                    End If
                    'No pagar prima dominical a puestos en sucursales
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTrab.ClavePuesto.Trim) <> 0 Then
                        colConceptos("19").Capturado = False
                        Exit Function
                    End If
                    'Si el trabajador descansa en "Domingo" no se paga P19
                    If mTrab.Descanso1.Trim = "DOMINGO" Or mTrab.Descanso2.Trim = "DOMINGO" Then
                        colConceptos("19").Capturado = False
                        Exit Function
                    End If
                    '--------------------------------------------------------------------
                    colConceptos("19").Total = colConceptos("19").Cap1 * mTrab.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim Exento As Double = (IIf(colConceptos("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    If colConceptos("19").Total > Exento * colConceptos("19").Cap1 Then
                        colConceptos("EX19").Total = Exento * colConceptos("19").Cap1
                        colConceptos("PGR1").Total += (colConceptos("19").Total - (Exento * colConceptos("19").Cap1))
                        colConceptos("19").Exento = Exento * colConceptos("19").Cap1
                        colConceptos("19").Gravado = colConceptos("19").Total - colConceptos("19").Exento
                    Else
                        colConceptos("EX19").Total = colConceptos("19").Total
                        colConceptos("19").Exento = colConceptos("19").Total
                        colConceptos("19").Gravado = colConceptos("19").Total - colConceptos("19").Exento
                    End If

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
Salida:
    End Function

    ''' <summary>
    ''' Pays the vacation days owed for the current service year as concept 20A, and links that day
    ''' count to the vacation premium (21) and to the DVAC counter. Captured values win. Otherwise,
    ''' settlement key F09 takes the days from a factor table by completed years, and any other key
    ''' prorates the yearly vacation entitlement over the days since the last anniversary.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
        Dim colConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try

            If colConceptos("20A").Capturado Then
                ' Cap1 is a day count priced at the daily wage; with Cap1 zero, Cap2 is taken as
                ' the amount. The whole amount is taxable and is added to PGR1.
                If colConceptos("20A").Cap1 <> 0 Then
                    colConceptos("20A").Total = colConceptos("20A").Cap1 * mTrab.SueldoDiario
                Else
                    colConceptos("20A").Total = colConceptos("20A").Cap2
                End If
                colConceptos("PGR1").Total += colConceptos("20A").Total
                colConceptos("20A").Exento = 0
                colConceptos("20A").Gravado = colConceptos("20A").Total - colConceptos("20A").Exento

            Else

                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    'Calculo si se pagan Vacaciones PROPORCIONALES
                    mCONCEPTOS("21").Cap1 = 0
                    mCONCEPTOS("21").Capturado = False
                    Dim DiasVacTrabajador As Double = 0
                    Dim DiasVacProp As Double, PagoVac As Double, ImportePrimaVac As Double

                    Dim FechaAniv As DateTime = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    'Si el ultimo aniversario es despues de la baja. se descuenta un periodo
                    If mFINIQUITO.FechaBaja < FechaAniv Then FechaAniv = DateAdd(DateInterval.Year, -1, FechaAniv)
                    ' The count includes both the anniversary and the termination day. Example:
                    ' anniversary 1 March and termination 31 March give 30 + 1 = 31 days.
                    Dim Dias As Integer = DateDiff(DateInterval.Day, FechaAniv, mFINIQUITO.FechaBaja) + 1
                    'Calculos 1 - Días de Vac Proporcionales
                    DiasVacProp = mTrab.PrestacionVacaciones / 365
                    DiasVacProp = DiasVacTrabajador + (DiasVacProp * Dias)
                    PagoVac = DiasVacProp * mTrab.SueldoDiario
                    ImportePrimaVac = colConceptos("20A").Total * mTrab.PrestacionPrimaVacacional / 100

                    colConceptos("20A").Cap1 = DiasVacProp
                    colConceptos("20A").Total = PagoVac

                    colConceptos("PGR1").Total += PagoVac
                    colConceptos("20A").Exento = 0
                    colConceptos("20A").Gravado = colConceptos("20A").Total - colConceptos("20A").Exento
                Else
                    'Calculo si se pagan Vacaciones PROPORCIONALES
                    mCONCEPTOS("21").Cap1 = 0
                    mCONCEPTOS("21").Capturado = False
                    Dim Anos As Integer
                    Dim DiasVacProp As Double
                    Dim Dt As DataTable
                    Dim dR As DataRow

                    ' Anos is Integer, so the day count is divided by 365 with integer division,
                    ' which drops the fraction. For example, 547 days and 548 days both give 1, so
                    ' the Truncate on the next line has no fraction left to cut.
                    Anos = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    Anos \= 365
                    Anos = Convert.ToInt32(Math.Truncate(CDec(Anos)))
                    ' A service of under one year is treated as one year for the table lookup.
                    Anos = CInt(IIf(Anos <= 0, 1, Anos))

                    DiasVacProp = 0
                    ' Only the first returned row is used, and a null VACACIONES_DIF gives 0 days.
                    ' An empty table makes Rows(0) throw, which the Catch reports. This branch
                    ' sets Total but, unlike the other two, adds nothing to PGR1.
                    Dt = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Anos)
                    If Not Dt Is Nothing Then
                        dR = Dt.Rows(0)
                        DiasVacProp = IIf(Not IsDBNull(dR("VACACIONES_DIF")), dR("VACACIONES_DIF"), 0)
                    End If

                    colConceptos("20A").Cap1 = DiasVacProp
                    colConceptos("20A").Total = DiasVacProp * mTrab.SueldoDiario
                    colConceptos("20A").Exento = 0
                    colConceptos("20A").Gravado = colConceptos("20A").Total - colConceptos("20A").Exento
                End If
            End If

            ' DVAC receives the day count from Cap1. In the captured branch this is whatever was
            ' entered, and it may be 0 when an amount was captured in Cap2.
            colConceptos("DVAC").Total = colConceptos("20A").Cap1
            ' When concept 21 has no Cap3, no capture and no days, it receives the 20A days and is
            ' marked captured. That sends p_21_PRIMA_VACACIONAL_FIN_ down its captured path, so
            ' this method must run before that one. The inner test repeats the Capturado check, so
            ' in effect only Cap3 and Cap1 being zero decide.
            If mCONCEPTOS("21").Cap3 = 0 And mCONCEPTOS("21").Capturado = False Then
                If mCONCEPTOS("21").Cap1 = 0 And mCONCEPTOS("21").Capturado = False Then
                    mCONCEPTOS("21").Cap1 = colConceptos("20A").Cap1
                    mCONCEPTOS("21").Capturado = True
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays the remaining vacation balance as concept 20B. The days come from Cap1 when captured,
    ''' or, when the settlement's PagaVac is SI, from the first row for the worker in the global
    ''' vacation-balance table. The amount is days times the daily wage, is entirely taxable, and is
    ''' not added to PGR1.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        'OK
        Try
            Dim colConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim Finiq As CLS_FINIQUITO = mFINIQUITO

            ' These counts are Integers, so a fractional Cap1 or table value is rounded when
            ' assigned, by VB's round-half-to-even (6.5 becomes 6).
            Dim DiasVacaciones As Integer = 0, DiasVacacionesPpc As Integer = 0, DiasVacacionesDur As Integer = 0
            If colConceptos("20B").Capturado Then
                DiasVacaciones = colConceptos("20B").Cap1
            Else
                If Finiq.PagaVac = "SI" Then
                    Dim Rows As DataRow()

                    ' Select filters the table by worker key. With no matching row, all three
                    ' counts stay 0 and the concept pays nothing.
                    Rows = MOD_TABLAS.gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Finiq.ClaveTrabajador & "'")

                    If Rows.Length > 0 Then

                        Dim mSALDO As Integer = Rows(0)("SALDO")
                        Dim mPRESTACION As Integer = Rows(0)("PRESTACION")
                        Dim mDURACION As Integer = Rows(0)("DURACION")

                        DiasVacaciones = mSALDO
                        DiasVacacionesPpc = mPRESTACION
                        DiasVacacionesDur = mDURACION

                        colConceptos("20B").Cap1 = DiasVacaciones
                        colConceptos("20B").Cap2 = DiasVacacionesPpc
                        colConceptos("20B").Cap3 = DiasVacacionesDur

                    End If
                End If
            End If
            ' These writes run on every path. In the captured case they reset Cap2 and Cap3 to 0,
            ' and in the table case they write the same values again.
            colConceptos("20B").Cap1 = DiasVacaciones
            colConceptos("20B").Cap2 = DiasVacacionesPpc
            colConceptos("20B").Cap3 = DiasVacacionesDur

            ' Example: a balance of 6 days at a SueldoDiario of 400 gives 2,400, all of it
            ' Gravado.
            colConceptos("20B").Total = DiasVacaciones * mTrab.SueldoDiario
            colConceptos("20B").Exento = 0
            colConceptos("20B").Gravado = colConceptos("20B").Total

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
Salida:
    End Function

    ''' <summary>
    ''' Chooses how the vacation premium is computed. A capture flag or a non-zero Cap3 on concept
    ''' 21 sends it to the captured routine; otherwise the proportional routine computes it. Both
    ''' routines come from the imported prima-vacacional module. p_20A_VacacionesProporcion may set
    ''' 21.Capturado and 21.Cap1, so the choice depends on that method having run first.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'PRIMA VACACIONAL PROPORCIONAL
        'OK
        Try
            Dim colConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim colANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            If colConceptos("21").Capturado Or colConceptos("21").Cap3 <> 0 Then
                '------------ Verifica si se capturo prima vacacional y/o dias de vacaciones 
                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTrab, mPer, colConceptos, colANUALES)
            Else
                '---------Calcula Prima Vacacional
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTrab, mPer, colConceptos, colANUALES)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
Salida:
    End Function

    ''' <summary>
    ''' Computes the year-end bonus owed at termination as concept 30. Captured amounts are taken as
    ''' they are. F09 reads days from the factor table by completed years. Other keys prorate the
    ''' yearly entitlement over the days since 1 January or the hire date, minus some absences. The
    ''' amount is split against a yearly allowance of 30 daily bases, less what EX30 has already
    ''' exempted this year, and is not added to PGR1.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                             , ByVal mPERIODO As CLS_PERIODO _
                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                             , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                             , ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim colConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTrab As CLS_TRABAJADOR = mTRABAJADOR
            Dim DiasAguinaldo As Integer, DiasAguinaldoProp As Double
            Dim PagoAguinaldo As Double

            If colConceptos("30").Capturado Then
                ' Here Cap1 and Cap2 are both amounts, not days. The first non-zero one is used,
                ' and both zero give 0.
                If colConceptos("30").Cap1 <> 0 Then
                    colConceptos("30").Total = colConceptos("30").Cap1
                ElseIf colConceptos("30").Cap2 <> 0 Then
                    colConceptos("30").Total = colConceptos("30").Cap2
                Else
                    colConceptos("30").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    ' The year start is built from the termination year. The string "01/01/yyyy"
                    ' reads as 1 January whichever day/month order the culture uses.
                    Dim mFechaInicioAguinaldo As Date = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                    ' A worker hired during the termination year is counted from the hire date
                    ' instead.
                    If mFINIQUITO.FechaIngreso >= mFechaInicioAguinaldo Then mFechaInicioAguinaldo = mFINIQUITO.FechaIngreso
                    'Dias de falta y vacaciones dentro del periodo
                    Dim dtAUSENTISMOS As DataTable = CType(mTrab.GetAusentismos, DataTable)
                    Dim filter As String
                    Dim mRowsAusentismosFVDentroDePeriodo As Integer
                    If Not dtAUSENTISMOS Is Nothing Then
                        ' Only absences of types F, P, X and S within the counting window reduce
                        ' the day count, and each matching row counts as one day. With no absence
                        ' table the reduction is 0.
                        filter = "(fecha_ausentismo>=#" + Format(mFechaInicioAguinaldo, "MM/dd/yyyy") + "#)" _
                              & " AND (fecha_ausentismo<=#" + Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") + "#)" _
                              & " AND (tipo_ausentismo IN ('F','P','X','S'))"
                        mRowsAusentismosFVDentroDePeriodo = dtAUSENTISMOS.Select(filter).Length
                    End If
                    ' Example: 1 January to 30 June gives 180 + 1 = 181 days, and 3 matching
                    ' absences leave 178.
                    Dim Dias As Integer = DateDiff(DateInterval.Day, mFechaInicioAguinaldo, mFINIQUITO.FechaBaja) + 1 - mRowsAusentismosFVDentroDePeriodo
                    'Calculo 1 - Dias de Aguinaldo Proporcional
                    DiasAguinaldoProp = mTrab.PrestacionAguinaldo / 365
                    DiasAguinaldo = Dias
                    PagoAguinaldo = DiasAguinaldoProp * DiasAguinaldo * mTrab.SueldoDiario
                    colConceptos("30").Cap1 = DiasAguinaldoProp * Dias
                    colConceptos("30").Total = PagoAguinaldo
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    Dim Anos As Integer
                    Dim Dt As DataTable
                    Dim dR As DataRow

                    Anos = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    Anos \= 365
                    Anos = Convert.ToInt32(Math.Truncate(CDec(Anos)))
                    Anos = CInt(IIf(Anos <= 0, 1, Anos))

                    DiasAguinaldo = 0
                    Dt = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Anos)
                    If Not Dt Is Nothing Then
                        dR = Dt.Rows(0)
                        ' Same first-row table lookup as in p_20A_VacacionesProporcion, reading
                        ' AGUINALDO_DIF. The days are held as an Integer, so a fractional table
                        ' value is rounded.
                        DiasAguinaldo = IIf(Not IsDBNull(dR("AGUINALDO_DIF")), dR("AGUINALDO_DIF"), 0)
                    End If

                    colConceptos("30").Cap1 = DiasAguinaldo
                    colConceptos("30").Total = DiasAguinaldo * mTrab.SueldoDiario
                End If
            End If

            ' Example: a base of 100 gives 3,000, and with 1,000 already exempted this year 2,000
            ' remain. A Total of 2,926.03 then yields EX30 2,000 and Gravado 926.03. A negative
            ' remainder is raised to 0 two lines below.
            Dim Exento As Double = (IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30))
            Exento -= mANUALES("EX30").AcumuladoAnual
            Exento = IIf(Exento < 0, 0, Exento)

            ' Above the remaining allowance only the allowance is exempt; at or below it the whole
            ' amount is exempt; with no allowance left it is all taxable.
            If (colConceptos("30").Total > Exento) And Exento > 0 Then
                colConceptos("EX30").Total = Exento
                colConceptos("30").Exento = Exento
                colConceptos("30").Gravado = colConceptos("30").Total - colConceptos("30").Exento
            ElseIf (colConceptos("30").Total <= Exento) And Exento > 0 Then
                colConceptos("EX30").Total = colConceptos("30").Total
                colConceptos("30").Exento = colConceptos("30").Total
                colConceptos("30").Gravado = colConceptos("30").Total - colConceptos("30").Exento
            ElseIf Exento = 0 Then
                colConceptos("EX30").Total = 0
                colConceptos("30").Exento = 0
                colConceptos("30").Gravado = colConceptos("30").Total - colConceptos("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
Salida:
    End Function

    ''' <summary>
    ''' Sets Cap1 (days) and Total of severance concept 32; the exempt and taxable parts are not
    ''' assigned here. Settlement key F05 always takes the Else route, even when the concept is
    ''' captured. On that route days are priced at mCto.Cap3 instead of the worker's daily wage.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        'OK
        Try

            Dim mCto As CLS_CONCEPTO = mCONCEPTOS("32")

            If mCto.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                ' Captured: Cap1 days at the daily wage, else Cap2 or Cap3 as an amount, else 0.
                If mCto.Cap1 <> 0 Then
                    mCto.Total = mCto.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCto.Cap2 <> 0 Then
                    mCto.Total = mCto.Cap2
                ElseIf mCto.Cap3 <> 0 Then
                    mCto.Total = mCto.Cap3
                Else
                    mCto.Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' The first non-zero source on the settlement wins, in this order: a fixed
                    ' amount (with Cap1 backed out as amount over daily wage), months at 30 days
                    ' each, severance days, then seniority days. Example: IndemnizacionMeses 3
                    ' gives Cap1 90 and, at 400 a day, a Total of 36,000. If all four are zero,
                    ' Cap1 and Total are left unchanged.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        mCto.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        mCto.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        mCto.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        mCto.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        mCto.Cap1 = mFINIQUITO.IndeminizacionDias
                        mCto.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        mCto.Cap1 = mFINIQUITO.AntiguedadDias
                        mCto.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' Same order of sources, but Cap3 is the daily rate, so Cap3 must hold that
                    ' rate before this runs.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        mCto.Cap1 = mFINIQUITO.AntiguedadMonto / mCto.Cap3
                        mCto.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        mCto.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        mCto.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mCto.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        mCto.Cap1 = mFINIQUITO.IndeminizacionDias
                        mCto.Total = mFINIQUITO.IndeminizacionDias * mCto.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        mCto.Cap1 = mFINIQUITO.AntiguedadDias
                        mCto.Total = mFINIQUITO.AntiguedadDias * mCto.Cap3
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 32A as a day count in Cap1 times the daily wage, all of it taxable. The
    ''' years come from Cap1 when captured (Cap2 then being the amount) or from the settlement's
    ''' seniority days. The amount is recalculated whenever the years are positive and either the
    ''' settlement key is F03 or the worker's Antiguedad is at least 15; this also replaces a
    ''' captured amount.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try

            Dim AFact As Double = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Anos As Double

            If mCONCEPTOS("32A").Capturado Then
                Anos = mCONCEPTOS("32A").Cap1
                mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
            Else
                'Cantidad de dias de antiguedad del finiquito
                Anos = mFINIQUITO.AntiguedadDias
                ' Example: 1,000 days give 2.74 years, and the 0.74 fraction rounds up to 3. 900
                ' days give 2.47 years; that fraction is below 0.49, so the unrounded 2.47 is
                ' kept.
                Anos = Anos / 365 'Calcula los años de antiguedad
                'Si la fraccion es de 0.49 o mas redondea hacia arriba
                Dim dAnos As Double = Anos - Math.Truncate(CDec(Anos))
                If dAnos >= 0.49 Then
                    Anos = Math.Truncate(CDec(Anos)) + 1
                Else
                    Anos = mFINIQUITO.AntiguedadDias / 365
                End If
            End If

            If Anos > 0 Then
                ' Both conditions apply the same formula, so the result is the same when both
                ' hold. Example: 3 years and an Antiguedad of 2 give Cap1 = 3 * 730 = 2,190 and,
                ' at 400 a day, a Total of 876,000.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS("32A").Cap1 = Anos * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If

                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS("32A").Cap1 = Anos * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If
            End If

            ' Exento is set to 0 on every path, so all of 32A is taxable.
            mCONCEPTOS("32A").Exento = 0
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
Salida:
    End Function

    ''' <summary>
    ''' Concept 32B is set only from a capture, taking Cap1 as the amount; otherwise its Total is
    ''' left as it was.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim colConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If colConceptos("32B").Capturado Then
                colConceptos("32B").Total = colConceptos("32B").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
Salida:
    End Function

    ''' <summary>
    ''' Computes the seniority premium, concept 33, with the daily wage capped at twice a base (the
    ''' UMA when AplicaUma is SI, else the minimum wage). Captured: Cap1 days at the capped rate,
    ''' else Cap2 as an amount. Otherwise it is computed only for settlement key F03 or a worker
    ''' Antiguedad of at least 15, as rate times PrimaAntiguedad times whole years. Neither Exento
    ''' nor Gravado is set here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        'OK
        Try

            Dim AFact As Double = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS("33").Capturado Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    ' Example: a base of 100 caps the rate at 200. A wage of 400 therefore pays
                    ' 200 a day, and Cap1 12 gives 2,400; a wage of 150 pays 150 a day.
                    If mTRABAJADOR.SueldoDiario > (AFact * 2) Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (AFact * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else
                Dim Antig As Double

                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    Antig = mFINIQUITO.Antiguedad
                    ' Years round up when the fraction is 0.49 or more and are truncated
                    ' otherwise, so 4.6 becomes 5 and 4.3 becomes 4. Unlike p_32A, the lower case
                    ' drops the fraction.
                    Dim dAnos As Double = Antig - Math.Truncate(CDec(Antig))
                    If dAnos >= 0.49 Then
                        Antig = Math.Truncate(CDec(Antig)) + 1
                    Else
                        Antig = Math.Truncate(CDec(Antig))
                    End If

                    If mTRABAJADOR.SueldoDiario > (AFact * 2) Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Example: rate 200, PrimaAntiguedad 12 and 5 years give 12,000. Cap1
                        ' records PrimaAntiguedad, not the day total.
                        mCONCEPTOS("33").Total = (AFact * 2) * mFINIQUITO.PrimaAntiguedad * Antig
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antig
                    End If

                End If

                ' This block repeats the F03 calculation with identical inputs, so when both
                ' conditions hold it writes the same values again.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    Antig = mFINIQUITO.Antiguedad
                    Dim dAnos As Double = Antig - Math.Truncate(CDec(Antig))
                    If dAnos >= 0.49 Then
                        Antig = Math.Truncate(CDec(Antig)) + 1
                    Else
                        Antig = Math.Truncate(CDec(Antig))
                    End If

                    If mTRABAJADOR.SueldoDiario > (AFact * 2) Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (AFact * 2) * mFINIQUITO.PrimaAntiguedad * Antig
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antig
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
Salida:
    End Function

    ''' <summary>
    ''' Punctuality bonus 40B, entirely taxable and not added to PGR1. Captured: Cap1 is the amount.
    ''' Otherwise only workers with TipoFactor SAO are paid, and any other worker keeps the Total
    ''' the concept held on entry. p_41C_PREMIO_ASISTENCIA_CC_FIN_ runs later and replaces this
    ''' concept when 41C is captured.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_( _
                               mTRABAJADOR As CLS_TRABAJADORc _
                             , mPERIODO As CLS_PERIODO _
                             , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                             , mANUALES As CLS_COLLECTION_CONCEPTOS _
                             , mSALDOS As CLS_SALDOS_COLLECTION _
                             , mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                              )

        Try
            Dim colConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR

            If colConceptos("40B").Capturado Then
                colConceptos("40B").Total = colConceptos("40B").Cap1
            Else
                If mTrab.TipoFactor.Trim = "SAO" Then
                    ' Paid days are DVIG plus DPEND minus DAUS, so those day counters must already
                    ' be filled. Example: with a factor of 0.1, 400 * 0.1 * (15 + 0 - 1) = 560.
                    colConceptos("40B").Total = mTrab.SueldoDiario * gPARAMS02.PremioPuntualidadSp * (colConceptos("DVIG").Total + colConceptos("DPEND").Total - colConceptos("DAUS").Total)
                End If
            End If
            colConceptos("40B").Exento = 0
            colConceptos("40B").Gravado = colConceptos("40B").Total - colConceptos("40B").Exento

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
Salida:
    End Function

    ''' <summary>
    ''' Attendance bonus 41A, entirely taxable. A captured Cap2 amount wins over Cap1. Without
    ''' capture, only SAO workers are paid: the daily wage times PremioAsistenciaSp times the paid
    ''' days (DVIG + DPEND - DAUS). Other workers keep the Total held on entry.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                       , ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                       , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                       , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                       , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim colConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR

            If colConceptos("41A").Capturado Then
                If colConceptos("41A").Cap2 <> 0 Then
                    colConceptos("41A").Total = colConceptos("41A").Cap2
                Else
                    colConceptos("41A").Total = colConceptos("41A").Cap1
                End If
            Else
                If mTrab.TipoFactor.Trim = "SAO" Then
                    colConceptos("41A").Total = mTrab.SueldoDiario * gPARAMS02.PremioAsistenciaSp * (colConceptos("DVIG").Total + colConceptos("DPEND").Total - colConceptos("DAUS").Total)
                End If
            End If
            colConceptos("41A").Exento = 0
            colConceptos("41A").Gravado = colConceptos("41A").Total - colConceptos("41A").Exento

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
Salida:
    End Function

    ''' <summary>
    ''' Attendance bonus 41C. When captured, Cap1 days at the daily wage (e.g. 2 * 400 = 800) become
    ''' its amount and also replace concept 40B's amount, with no exempt part. The current Total is
    ''' added to PGR1 whether or not it was captured, so a non-captured concept contributes whatever
    ''' value it already held.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                       , ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                       , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                       , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                       , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'OK

        Try
            Dim colConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR

            If colConceptos("41C").Capturado Then
                colConceptos("41C").Total = colConceptos("41C").Cap1 * mTrab.SueldoDiario

                colConceptos("40B").Total = colConceptos("41C").Total
                colConceptos("40B").Exento = 0
                colConceptos("40B").Gravado = colConceptos("40B").Total - colConceptos("40B").Exento
            End If

            colConceptos("PGR1").Total += colConceptos("41C").Total
            colConceptos("41C").Exento = 0
            colConceptos("41C").Gravado = colConceptos("41C").Total - colConceptos("41C").Exento

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
Salida:
    End Function

    ''' <summary>
    ''' Savings-fund payout 44, entirely exempt. Captured: the first non-zero of Cap1, Cap2 and Cap3
    ''' is the amount. Otherwise the amount is the previous balance under saldo key 54, when one
    ''' exists, plus this run's concept 42. Example: a balance of 5,000 and 42 of 300 give 5,300.
    ''' EX44 is assigned here and then increased by p_44A_LiquidacionFondoAhorroEmpresa, so this
    ''' method must run first or the company part is lost.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        '-------- Pago de la liquidacion de Prestamos Vigentes del Trabajador recibido 
        '          en el Fondo de Ahorro del Mes Anterior a la Liquidacion
        Try
            Dim ConceptoPrestaAlFondoAhorro As CLS_CONCEPTO
            ConceptoPrestaAlFondoAhorro = mCONCEPTOS("44")

            If ConceptoPrestaAlFondoAhorro.Capturado Then
                If ConceptoPrestaAlFondoAhorro.Cap1 <> 0 Then
                    ConceptoPrestaAlFondoAhorro.Total = ConceptoPrestaAlFondoAhorro.Cap1
                ElseIf ConceptoPrestaAlFondoAhorro.Cap2 <> 0 Then
                    ConceptoPrestaAlFondoAhorro.Total = ConceptoPrestaAlFondoAhorro.Cap2
                ElseIf ConceptoPrestaAlFondoAhorro.Cap3 <> 0 Then
                    ConceptoPrestaAlFondoAhorro.Total = ConceptoPrestaAlFondoAhorro.Cap3
                Else
                    ConceptoPrestaAlFondoAhorro.Total = 0
                End If
                ConceptoPrestaAlFondoAhorro.Exento = ConceptoPrestaAlFondoAhorro.Total
                mCONCEPTOS("EX44").Total = ConceptoPrestaAlFondoAhorro.Exento
            Else
                If mSALDOS("54") IsNot Nothing Then ' Saldo de concepto del mes anterior (47)
                    ConceptoPrestaAlFondoAhorro.Total = mSALDOS("54").Saldo
                    ConceptoPrestaAlFondoAhorro.Exento = mSALDOS("54").Saldo
                End If
                ConceptoPrestaAlFondoAhorro.Total += mCONCEPTOS("42").Total 'Deducion por prestaFondoAhorro 15 - 20
                ConceptoPrestaAlFondoAhorro.Exento += mCONCEPTOS("42").Total
                mCONCEPTOS("EX44").Total = ConceptoPrestaAlFondoAhorro.Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
Salida:
    End Function

    ''' <summary>
    ''' Company side of the savings-fund payout, concept 44A. It is built like
    ''' p_44_LiquidacionFondoAhorroTrabajador but from saldo key 54A, and its exempt amount is added
    ''' to EX44 rather than replacing it.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        '-------- Pago de la liquidacion de Prestamos Vigentes de la Empresa recibido
        '          en el Fondo de Ahorro del Mes Anterior a la Liquidacion
        Try

            Dim ConceptoPagoPrestamoEmpresa As CLS_CONCEPTO
            ConceptoPagoPrestamoEmpresa = mCONCEPTOS("44A")

            If ConceptoPagoPrestamoEmpresa.Capturado Then
                If ConceptoPagoPrestamoEmpresa.Cap1 <> 0 Then
                    ConceptoPagoPrestamoEmpresa.Total = ConceptoPagoPrestamoEmpresa.Cap1
                ElseIf ConceptoPagoPrestamoEmpresa.Cap2 <> 0 Then
                    ConceptoPagoPrestamoEmpresa.Total = ConceptoPagoPrestamoEmpresa.Cap2
                ElseIf ConceptoPagoPrestamoEmpresa.Cap3 <> 0 Then
                    ConceptoPagoPrestamoEmpresa.Total = ConceptoPagoPrestamoEmpresa.Cap3
                Else
                    ConceptoPagoPrestamoEmpresa.Total = 0
                End If
                ConceptoPagoPrestamoEmpresa.Exento = ConceptoPagoPrestamoEmpresa.Total
                mCONCEPTOS("EX44").Total += ConceptoPagoPrestamoEmpresa.Exento
            Else
                If mSALDOS("54A") IsNot Nothing Then ' Saldo de concepto del mes anterior (48)
                    ConceptoPagoPrestamoEmpresa.Total = mSALDOS("54A").Saldo
                    ConceptoPagoPrestamoEmpresa.Exento = mSALDOS("54A").Saldo
                End If
                ConceptoPagoPrestamoEmpresa.Total += mCONCEPTOS("42").Total 'DeduccionDeFondoAhorro 15 - 20
                ConceptoPagoPrestamoEmpresa.Exento += mCONCEPTOS("42").Total
                mCONCEPTOS("EX44").Total += ConceptoPagoPrestamoEmpresa.Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
Salida:
    End Function

    ''' <summary>
    ''' Grocery vouchers: concept 45 holds the amount and concept 49 carries its exempt/taxable
    ''' split, with the exempt part capped at one daily base per paid day. Captured: Cap1 is the
    ''' amount, and all of it is exempt on 49. Otherwise the amount is base times a type-dependent
    ''' factor times paid days, and worker types other than CER, CJL, CAQ and SAO get 0.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                            , ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mTrab As CLS_TRABAJADORc
        Dim DiasTrabArion As Integer
        Dim CantConcep As Double

        Try

            Dim mPer As CLS_PERIODO = mPERIODO

            mTrab = mTRABAJADOR

            Dim colConceptos As CLS_COLLECTION_CONCEPTOS
            colConceptos = mCONCEPTOS

            CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTrab.Clave.Trim, mPer.Ejercicio, mPer.MesAcumula)
            CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTrab.Clave.Trim, mPer.Ejercicio, mPer.MesAcumula)

            'Se calculan los dias trabajados en funcion de los dias del mes, porque puede haber incapacidades o faltas reportadas en nomina de arion
            If colConceptos("DVIG").Total <> 0 And colConceptos("DNOM").Total = 0 Then
                DiasTrabArion = colConceptos("DVIG").Total
            ElseIf colConceptos("DVIG").Total = 0 And colConceptos("DNOM").Total <> 0 Then
                DiasTrabArion = colConceptos("DNOM").Total
            ElseIf colConceptos("DVIG").Total <> 0 And colConceptos("DNOM").Total <> 0 Then
                DiasTrabArion = colConceptos("DNOM").Total
            End If
            DiasTrabArion = DiasTrabArion + colConceptos("SEPD").Total + colConceptos("DPEND").Total

            Dim Exento As Double, TotalExentado As Double
            Exento = IIf(colConceptos("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Multiplying by 30 and then dividing by 30 cancels out, leaving base times paid days.
            ' Example: a base of 100 and 15 days give a cap of 1,500.
            TotalExentado = Exento * 30
            TotalExentado = TotalExentado / 30 * DiasTrabArion

            Dim CantFac As Double = 0

            'Reinicializo los datos
            colConceptos("45").Total = CantFac 'Reinicializo eltotal de la percepcion

            If colConceptos("45").Capturado Then
                CantFac = colConceptos("45").Cap1
                colConceptos("45").Total = CantFac
                colConceptos("49").Total = colConceptos("45").Total
                colConceptos("EX49").Total = CantFac
                colConceptos("49").Exento = CantFac
                colConceptos("49").Gravado = colConceptos("49").Total - colConceptos("49").Exento

            Else

                ' CER, CJL and CAQ use the ValesDespensaCp factor, and SAO uses ValesDespensaSp.
                ' Example: base 100, factor 0.4 and 15 days give 600, which is below the 1,500 cap
                ' and so entirely exempt.
                Select Case mTRABAJADOR.TipoTrabajador.Trim
                    Case "CER"
                        CantFac = gPARAMS02.ValesDespensaCp
                        CantConcep = Exento * CantFac * DiasTrabArion

                    Case "CJL"
                        CantFac = gPARAMS02.ValesDespensaCp
                        CantConcep = Exento * CantFac * DiasTrabArion

                    Case "CAQ"
                        CantFac = gPARAMS02.ValesDespensaCp
                        CantConcep = Exento * CantFac * DiasTrabArion

                    Case "SAO"
                        CantFac = gPARAMS02.ValesDespensaSp
                        CantConcep = Exento * CantFac * DiasTrabArion
                End Select
                CantFac = CantConcep
                Dim TotalConcep As Double
                colConceptos("45").Total = CantFac
                ' The exempt part is the smaller of the amount and the cap. Example: an amount of
                ' 1,800 against a cap of 1,500 leaves 300 taxable on 49. Concept 45 itself gets no
                ' Exento or Gravado.
                TotalConcep = IIf(colConceptos("45").Total <= TotalExentado, colConceptos("45").Total, TotalExentado)
                colConceptos("49").Total = colConceptos("45").Total
                colConceptos("EX49").Total = TotalConcep
                colConceptos("49").Exento = TotalConcep
                colConceptos("49").Gravado = colConceptos("49").Total - colConceptos("49").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" + mTrab.Clave.Trim() + "): " & ex.Message)
        End Try
Salida:
    End Function

    ''' <summary>
    ''' Voucher complement 45A, entirely taxable and added to PGR1. It is reset to 0 first, so
    ''' without a capture it pays nothing. Captured: a Cap2 amount is used as it is. Otherwise Cap1
    ''' is a monthly amount prorated over 30 days by the days paid this period, and capped at 30
    ''' daily bases rounded to a whole number.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                , ByVal mPERIODO As CLS_PERIODO _
                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim colConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim colANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPer As CLS_PERIODO = mPERIODO

            colConceptos("45A").Total = 0
            mTrab.LoadKardexBasico()


            Dim DiasMes As Double = DateTime.DaysInMonth(Year(mPer.FechaInicial), Month(mPer.FechaInicial))
            ' Days paid are DVIG, DVAC, SEPD, DPEND and DIASO minus DAUS, so all of those counters
            ' must be filled before this runs.
            Dim DiasTrab As Double = colConceptos("DVIG").Total + colConceptos("DVAC").Total + colConceptos("SEPD").Total + colConceptos("DPEND").Total
            DiasTrab -= colConceptos("DAUS").Total
            DiasTrab += colConceptos("DIASO").Total
            Dim DiasAcum As Double = colANUALES("DVIG").AcumuladoMensual + colANUALES("DVAC").AcumuladoMensual + colANUALES("SEPD").AcumuladoMensual + colANUALES("DPEND").AcumuladoMensual
            DiasAcum -= colANUALES("DAUS").AcumuladoMensual
            DiasAcum += colANUALES("DIASO").AcumuladoMensual
            Dim MaxDias As Double = (IIf(colConceptos("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
            MaxDias = Round(MaxDias, 0)

            If colConceptos("45A").Capturado Then
                If colConceptos("45A").Cap2 <> 0 Then
                    colConceptos("45A").Total = colConceptos("45A").Cap2
                Else
                    ' Example: Cap1 3,000 and 15 days give 1,500. With a base of 100 the cap is
                    ' 3,000, so 1,500 stands. A Cap2 amount skips the cap.
                    colConceptos("45A").Total = ((colConceptos("45A").Cap1 / 30) * DiasTrab)
                    If colConceptos("45A").Total > MaxDias Then
                        colConceptos("45A").Total = MaxDias
                    End If
                End If
            End If

            colConceptos("PGR1").Total += colConceptos("45A").Total
            colConceptos("45A").Exento = 0
            colConceptos("45A").Gravado = colConceptos("45A").Total - colConceptos("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
Salida:
    End Function

    ''' <summary>
    ''' Savings-box payout 49Y. Captured: the first non-zero Cap. Otherwise: the balance under saldo
    ''' key 64, when one exists. No exempt or taxable split is set.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim ConceptoPrestamo As CLS_CONCEPTO
            ConceptoPrestamo = mCONCEPTOS("49Y")
            If ConceptoPrestamo.Capturado Then
                If ConceptoPrestamo.Cap1 <> 0 Then
                    ConceptoPrestamo.Total = ConceptoPrestamo.Cap1
                ElseIf ConceptoPrestamo.Cap2 <> 0 Then
                    ConceptoPrestamo.Total = ConceptoPrestamo.Cap2
                ElseIf ConceptoPrestamo.Cap3 <> 0 Then
                    ConceptoPrestamo.Total = ConceptoPrestamo.Cap3
                Else
                    ConceptoPrestamo.Total = 0
                End If
            Else
                If mSALDOS("64") IsNot Nothing Then
                    ConceptoPrestamo.Total = mSALDOS("64").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Interest on the savings box, concept 49Z, is set only from a capture, taking the first
    ''' non-zero Cap or 0; otherwise its Total is left as it was.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim ConceptoPrestamo As CLS_CONCEPTO
            ConceptoPrestamo = mCONCEPTOS("49Z")
            If ConceptoPrestamo.Capturado Then
                If ConceptoPrestamo.Cap1 <> 0 Then
                    ConceptoPrestamo.Total = ConceptoPrestamo.Cap1
                ElseIf ConceptoPrestamo.Cap2 <> 0 Then
                    ConceptoPrestamo.Total = ConceptoPrestamo.Cap2
                ElseIf ConceptoPrestamo.Cap3 <> 0 Then
                    ConceptoPrestamo.Total = ConceptoPrestamo.Cap3
                Else
                    ConceptoPrestamo.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Income-tax step for the settlement, delegated entirely to
    ''' MOD_FUNCIONES.CalculaISRFiniquitoIncisoC with the settlement's AplicaPagoSubs flag. It is
    ''' Overridable, so a subclass can replace it. The pipeline calls it after the perception,
    ''' exempt and taxable totals.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                              , ByVal mPERIODO As CLS_PERIODO _
                                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                              , ByVal AplicaPagoSubs As Boolean)
        Try
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Voucher deduction 53 copies the amount of concept 45, set earlier by p_45_ValesDespensa_FIN,
    ''' and never goes below 0. A capture replaces it with Cap1.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                            , ByVal mPERIODO As CLS_PERIODO _
                                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim colConceptos As CLS_COLLECTION_CONCEPTOS
            colConceptos = mCONCEPTOS

            If colConceptos("53").Capturado Then
                colConceptos("53").Total = colConceptos("53").Cap1
            Else
                If colConceptos("45").Total < 0 Then
                    colConceptos("53").Total = 0
                Else
                    colConceptos("53").Total = colConceptos("45").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings-fund refund 54B. Captured: the first non-zero Cap. Otherwise, only when a 54 balance
    ''' exists, the amount is the 54 and 54A balances plus twice this run's concept 42, minus what
    ''' 54B has accumulated this year. Example: 5,000 + 5,000 + 2 * 300 - 1,000 = 9,600. A missing
    ''' 54A balance counts as 0.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                , ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        'OK
        Try
            Dim AcumuladoPrepago As Double = mANUALES("54B").AcumuladoAnual
            Dim ConceptoRembolsoTrabajador As CLS_CONCEPTO = mCONCEPTOS("54B")
            Dim colConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If ConceptoRembolsoTrabajador.Capturado Then
                If ConceptoRembolsoTrabajador.Cap1 <> 0 Then
                    ConceptoRembolsoTrabajador.Total = ConceptoRembolsoTrabajador.Cap1
                ElseIf ConceptoRembolsoTrabajador.Cap2 <> 0 Then
                    ConceptoRembolsoTrabajador.Total = ConceptoRembolsoTrabajador.Cap2
                ElseIf ConceptoRembolsoTrabajador.Cap3 <> 0 Then
                    ConceptoRembolsoTrabajador.Total = ConceptoRembolsoTrabajador.Cap3
                Else
                    ConceptoRembolsoTrabajador.Total = 0
                End If
            Else
                If mSALDOS("54") IsNot Nothing Then
                    ConceptoRembolsoTrabajador.Total = mSALDOS("54").Saldo + If(mSALDOS("54A") IsNot Nothing, mSALDOS("54A").Saldo, 0) + colConceptos("42").Total * 2 - AcumuladoPrepago
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union dues 58: reset to 0, then taken from Cap1 when captured; otherwise computed only when
    ''' DVIG is non-zero.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                            , ByVal mPERIODO As CLS_PERIODO _
                                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim colConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim colANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim Exento As Double = IIf(colConceptos("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            colConceptos("58").Total = 0

            If colConceptos("58").Capturado Then
                colConceptos("58").Total = colConceptos("58").Cap1
            Else
                If colConceptos("DVIG").Total <> 0 Then
                    ' VB evaluates And before Or, so this reads as (category S, a non-zero flat
                    ' amount and a company outside the listed keys) or (company 005 with a branch
                    ' other than 005). The second part alone grants the flat amount, whatever the
                    ' category or parameter value.
                    If mTrab.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 _
                    And (mTrab.ClaveCompania.Trim <> "001" And mTrab.ClaveCompania.Trim <> "002" And mTrab.ClaveCompania.Trim <> "003" And mTrab.ClaveCompania.Trim <> "004" _
                    And mTrab.ClaveCompania.Trim <> "006" And mTrab.ClaveCompania.Trim <> "012" And mTrab.ClaveCompania.Trim <> "009") _
                    Or (mTrab.ClaveCompania.Trim = "005" And mTrab.ClaveSucursal.Trim <> "005") Then
                        colConceptos("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf mTrab.CategoriaFactor.Trim = "S" Then
                        If mTrab.ClaveCompania.Trim = "003" Then
                            colConceptos("58").Total = mTrab.SueldoDiario * (3 / 100) * colConceptos("DNOM").Total
                        End If
                        If mTrab.ClaveCompania.Trim = "009" And colConceptos("DNOM").Total > 0 Then
                            colConceptos("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - colANUALES("58A").AcumuladoMensual
                        End If
                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
Salida:
    End Function

    ''' <summary>
    ''' Life-insurance deduction 58A, only for companies 009 and 012, category S and at least one
    ''' payroll day. Captured: Cap1. Otherwise it tops this month's accumulated 58A up to 69, so 20
    ''' already deducted gives 49. Once 69 is reached, the Total is left as it was.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                            , ByVal mPERIODO As CLS_PERIODO _
                                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim colConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim colANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR

            If mTrab.ClaveCompania.Trim = "009" Or mTrab.ClaveCompania.Trim = "012" Then
                If mTrab.CategoriaFactor.Trim = "S" And colConceptos("DNOM").Total >= 1 Then
                    If colConceptos("58A").Capturado Then
                        colConceptos("58A").Total = colConceptos("58A").Cap1
                    ElseIf colANUALES("58A").AcumuladoMensual < 69 Then 'Importe de Seguro de Vida CROC
                        colConceptos("58A").Total = 69 - colANUALES("58A").AcumuladoMensual
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
Salida:
    End Function

    ''' <summary>
    ''' Same rule as d_58A_SEGURO_VIDA_CROC_FIN_ for concept 58B, with a monthly ceiling of 5: an
    ''' accumulation of 2 gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                            , ByVal mPERIODO As CLS_PERIODO _
                                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim colConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim colANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR

            If mTrab.ClaveCompania.Trim = "009" Or mTrab.ClaveCompania.Trim = "012" Then

                If mTrab.CategoriaFactor.Trim = "S" And colConceptos("DNOM").Total >= 1 Then
                    If colConceptos("58B").Capturado Then
                        colConceptos("58B").Total = colConceptos("58B").Cap1
                    ElseIf colANUALES("58B").AcumuladoMensual < 5 Then  'Importe de Otros descuentos sindicales
                        colConceptos("58B").Total = 5 - colANUALES("58B").AcumuladoMensual
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
Salida:
    End Function

    ''' <summary>
    ''' Housing-insurance deduction 66, charged only when concept 56 has a non-zero Total; otherwise
    ''' it is 0. Captured: the first non-zero Cap, with all zero giving 0 through the final Cap1.
    ''' Otherwise it tops the bimonthly accumulation up to gPARAMS02.PolizaSeguroInfonavit: a policy
    ''' of 15 with 10 accumulated gives 5, and nothing is charged once the policy is reached.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                            , ByVal mPERIODO As CLS_PERIODO _
                                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim colConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim colANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            'Si hay el concepto IMSSPATRO se calcula el Infonavit, se pone en esta condicional para simplificar
            If colConceptos("56").Total <> 0 Then
                If colConceptos("66").Capturado Then
                    If colConceptos("66").Cap1 <> 0 Then
                        colConceptos("66").Total = colConceptos("66").Cap1
                    ElseIf colConceptos("66").Cap2 <> 0 Then
                        colConceptos("66").Total = colConceptos("66").Cap2
                    ElseIf colConceptos("66").Cap3 <> 0 Then
                        colConceptos("66").Total = colConceptos("66").Cap3
                    Else
                        colConceptos("66").Total = colConceptos("66").Cap1
                    End If
                Else
                    'Verificacion de tope de cotizaciones bimestrales
                    If colANUALES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        colConceptos("66").Total = gPARAMS02.PolizaSeguroInfonavit - colANUALES("66").AcumuladoBimestral
                    Else
                        colConceptos("66").Total = 0
                    End If
                End If
            Else
                colConceptos("66").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
Salida:
    End Function

    ''' <summary>
    ''' Overdraft deduction 99 is set only from a capture (Cap1); otherwise its Total is left as it
    ''' was.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim colConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If colConceptos("99").Capturado Then
                colConceptos("99").Total = colConceptos("99").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim colConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mFechaInicio As DateTime
            Dim mFechaFin As DateTime
            Dim dtAUSENTISMOS As DataTable
            Dim filter As String
            Dim mCANTIDAD As Integer = 0

            If colConceptos("DINCAP").Capturado Then
                colConceptos("DINCAP").Total = colConceptos("DINCAP").Cap1
            Else
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    mFechaInicio = mPer.FechaCorteInicial
                    mFechaFin = mPer.FechaCorteFinal
                Else
                    mFechaInicio = mPer.FechaInicial
                    mFechaFin = mPer.FechaFinal
                End If

                'Las fechas se ciclan con las de ausentismos, ya que
                '     para nomina catorcenal pudiera ocurrir que se hubiese dado de alta en otra sucursal o compania en la segunda
                '     quincena y el manejo de los ausentismos es diferente, los descuentos se hacen en el momento de la captura no en
                '     la nomina catorcenal o quincenal normal, pero las incapacidades si deben de ir con el periodo de corte correspondiente
                '     a la compania de donde fueron expedidas.
                If (mTrab.FechaUltimoMov >= mFechaInicio And mTrab.FechaUltimoMov <= mFechaFin) Then
                    mFechaInicio = mTrab.FechaUltimoMov
                End If

                dtAUSENTISMOS = mTrab.GetAusentismos

                If Not dtAUSENTISMOS Is Nothing Then
                    ' Dates go into the DataTable filter between # marks in month/day/year order,
                    ' which is the order DataTable expressions expect for date literals.
                    filter = "(fecha_ausentismo>=#" + Format(mFechaInicio, "MM/dd/yyyy") + "#)" _
                          & " AND (fecha_ausentismo<=#" + Format(mFechaFin, "MM/dd/yyyy") + "#)" _
                          & " AND (tipo_ausentismo IN ('I'))"
                    mCANTIDAD = dtAUSENTISMOS.Select(filter).Length
                End If

                colConceptos("DINCAP").Total = mCANTIDAD

            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unjustified-absence days DIASF. Captured: Cap1. Otherwise they are counted only when
    ''' gPARAMS02.PagoVigencia is NO; with any other value the concept keeps what it held. It is
    ''' Overridable.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'OK
        'DIAS FALTAS

        Try
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim colConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim CantFac As Integer = 0

            'DiasFaltas
            If colConceptos("DIASF").Capturado Then
                colConceptos("DIASF").Total = colConceptos("DIASF").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim mFechaInicio As DateTime
                    Dim mFechaFin As DateTime
                    Dim filter As String

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicio = mPer.FechaCorteInicial
                        mFechaFin = mPer.FechaCorteFinal
                    Else
                        mFechaInicio = mPer.FechaInicial
                        mFechaFin = mPer.FechaFinal
                    End If

                    'Las fechas se ciclan con las de ausentismos, ya que
                    '     para nomina catorcenal pudiera ocurrir que se hubiese dado de alta en otra sucursal o compania en la segunda
                    '     quincena y el manejo de los ausentismos es diferente, los descuentos se hacen en el momento de la captura no en
                    '     la nomina catorcenal o quincenal normal, pero las incapacidades si deben de ir con el periodo de corte correspondiente
                    '     a la compania de donde fueron expedidas.
                    If (mTrab.FechaUltimoMov >= mFechaInicio And mTrab.FechaUltimoMov <= mFechaFin) Then
                        mFechaInicio = mTrab.FechaUltimoMov
                    End If

                    ' The count is the number of rows in the global gdtFALTAS table whose cve146
                    ' column equals the trimmed worker key.
                    filter = "(cve146='" & mTrab.Clave().Trim() & "')"
                    CantFac = MOD_TABLAS.gdtFALTAS.Select(filter).Length

                    ' Workers on payroll type 1 are capped at 6 days, so a count of 8 becomes 6.
                    ' Cap1 is written too, so later steps see the computed count.
                    If mTrab.ClaveTipoNomina.Trim = "1" And CantFac > 6 Then
                        CantFac = 6
                    End If

                    colConceptos("DIASF").Cap1 = CantFac
                    colConceptos("DIASF").Total = CantFac

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worked days DVIG for a settlement. Otherwise it is the worker's DiasTrabajados minus
    ''' vacation days DVAC, never below 0. With PagoConfianza on, a non-SA worker in a month-end
    ''' period of 15 or more days who worked more than 15 days is held to 15 minus DVAC; for
    ''' example, 16 worked and 2 on vacation give 13.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                              , ByVal mPERIODO As CLS_PERIODO _
                                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                              , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                              , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Expresa los dias que el trabajador estuvo laborando Del periodo de corte para Funciones CON Finiquito
        Dim mTrab As CLS_TRABAJADORc
        Try
            mTrab = mTRABAJADOR
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim colConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Any non-zero Cap1 is treated as a capture even when Capturado is off.
            If colConceptos("DVIG").Cap1 <> 0 Or colConceptos("DVIG").Capturado Then
                colConceptos("DVIG").Total = colConceptos("DVIG").Cap1
            Else
                'NO aplica al grupo de CROC en FORANEOS  --OJO Los terminos se dejaron sin uso, pues el finiquito no se en entra en foraneos 
                'al menos por 28 de marzo del 2015
                If gPARAMS02.PagoConfianza Then
                    If mTrab.TipoTrabajador.Trim <> "SA" And
                           mPer.IsMesFin() Then
                        If mPer.Dias >= 15 And mTrab.DiasTrabajados > 15 Then
                            colConceptos("DVIG").Total = 15 - colConceptos("DVAC").Total
                        Else
                            colConceptos("DVIG").Total = mTrab.DiasTrabajados - colConceptos("DVAC").Total
                        End If
                    Else
                        colConceptos("DVIG").Total = mTrab.DiasTrabajados - colConceptos("DVAC").Total
                    End If

                Else
                    colConceptos("DVIG").Total = mTrab.DiasTrabajados - colConceptos("DVAC").Total

                End If
                If colConceptos("DVIG").Total < 0 Then colConceptos("DVIG").Total = 0

            End If


        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + mTrab.Clave().Trim() + "): " & ex.Message)

        End Try
Salida:
    End Function

    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE in the cut-off period into DAUS and
    ''' subtracts them from DVIG, flooring DVIG at 0. DVIG must therefore be filled first, and a
    ''' second call would subtract again. Example: DVIG 15 and 3 matching rows give DAUS 3 and DVIG
    ''' 12.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                               , ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                               , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                               , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                               , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Expresa los dias que el trabajador esta ausentado TODAS LAS AUSENCIAS MOVER EL C-DIAS DEVIG, 
        '-ES EL ULTIMO DE LOS TRABAJADOS
        Try
            Dim mTrab As CLS_TRABAJADORc
            Dim mPer As CLS_PERIODO
            Dim colConceptos As CLS_COLLECTION_CONCEPTOS
            mTrab = mTRABAJADOR
            colConceptos = mCONCEPTOS
            mPer = mPERIODO


            Dim mes As Integer = CInt(mPer.FechaCorteFinal.Month.ToString) - 1
            Dim ano As Integer = mPer.FechaCorteFinal.Year.ToString
            If mes <= 0 Then
                mes = 12
                ano -= 1
            End If
            Dim iniMes As Date = "23" & "/" & mes & "/" & ano
            Dim finMes As Date = "22" & "/" & mPer.FechaCorteFinal.Month.ToString & "/" & mPer.FechaCorteFinal.Year.ToString

            'Dias de ausentismos del periodo de corte
            Dim dtAUSENTISMOS As DataTable = mTrab.GetAusentismos
            Dim filter As String
            Dim mCANTIDAD As Integer = 0

            If Not dtAUSENTISMOS Is Nothing Then
                filter = "(fecha_ausentismo>=#" & Format(mPer.FechaCorteInicial, "MM/dd/yyyy") & "#)" _
                       & " AND (fecha_ausentismo<=#" & Format(mPer.FechaCorteFinal, "MM/dd/yyyy") & "#)" _
                       & " AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                mCANTIDAD = dtAUSENTISMOS.Select(filter).Length
            End If

            'Reseteo el total
            colConceptos("DAUS").Total = 0
            Dim Total As Double 'Variable Temporal de Dias
            Total = mCANTIDAD
            colConceptos("DAUS").Total = Total
            colConceptos("DVIG").Total -= colConceptos("DAUS").Total
            If colConceptos("DVIG").Total < 0 Then
                colConceptos("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds net pay (PERC minus DEDU) to a whole amount and books the difference as rounding
    ''' deduction REDO, so PERC minus the new DEDU equals TOTA. Example: 10,000.40 - 2,000 =
    ''' 8,000.40 gives TOTA 8,000, REDO 0.40 and DEDU 2,000.40. A net of 8,000.60 rounds up to
    ''' 8,001, giving REDO -0.40.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim colConceptos As CLS_COLLECTION_CONCEPTOS
            colConceptos = mCONCEPTOS

            colConceptos("TOTA").Total = CDbl(colConceptos("PERC").Total) - _
                                            CDbl(colConceptos("DEDU").Total)

            ' Math.Round without a mode rounds halves to the even number. A net of 8,000.50 gives
            ' 8,000 and REDO 0.50, while 8,001.50 gives 8,002 and REDO -0.50.
            Dim TotalNomRed As Double = CDbl(System.Math.Round(colConceptos("TOTA").Total, 0))
            Dim Redondeo As Double = CDbl(colConceptos("TOTA").Total) - TotalNomRed
            Redondeo = System.Math.Round(Redondeo, 2)

            colConceptos("REDO").Total = Redondeo
            colConceptos("TOTA").Total = TotalNomRed
            colConceptos("DEDU").Total += colConceptos("REDO").Total  'DEDUCCIONES
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' The exempt parts of the severance concepts are worked out entirely by
    ''' MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_; a failure there is only reported.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                              , ByVal mPERIODO As CLS_PERIODO _
                                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Runs the whole settlement over the shared collections in a fixed order. Failures inside a
    ''' formula are reported there and the run continues. This method, unlike the formulas, rethrows
    ''' after reporting, so a failure that reaches its Catch stops the run and goes to the caller.
    ''' LiqPrestamos is passed only to fnAplicaSaldoSyDeducciones. mFINIQUITO supplies dates, keys
    ''' and AplicaPagoSubs to the settlement formulas.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)

        Try

            '                                               --------------- FIN --------------
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The day counters come first because the perceptions below multiply by DVIG, DVAC,
            ' DNOM, DAUS, SEPD or DPEND.
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '---------------------- AQUI ASIGNA SEPTIMO DIA y/o DI------------------------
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

            ' The seventh-day counter is computed only for weekly payrolls whose TipoNomina is not
            ' 6. Otherwise SEPD keeps its prior value, which p_45 and p_45A still add to paid
            ' days.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            '---------------------- SUELDOS Y SALARIOS -----------------------------
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, OPERACION)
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
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, OPERACION)
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Overtime runs after the base perceptions. Like p_19, p_20A, p_41C and p_45A further
            ' down, it adds taxable parts to PGR1 with +=.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            '----------------------OTRAS PERCEPCIONES---------------------------
            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_20A must run before p_21_PRIMA_VACACIONAL_FIN_ because it may mark concept 21 as
            ' captured and hand it the vacation days. It also overwrites DVAC with its own day
            ' count.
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

            'Ayuda ayuda escolar
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' p_30 reads the yearly EX30 accumulation from mANUALES to know how much of the bonus
            ' allowance is left.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Severance concepts 32 through 33 all have their amounts before
            ' c_EXENTOS_INDEMNIZACION_, which runs next.
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            '----------------------PERCEPCIONES EXENTAS--------------------------
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_41C comes after p_40B because a captured 41C overwrites concept 40B.
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, OPERACION)
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_45 fills concepts 45 and 49 before d_53_VALES_DESPENSA_FIN copies 45 into
            ' deduction 53.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            '------------------------------------------------------------------
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, OPERACION)

            '                                               --------------- INI --------------
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The perception, exempt and taxable totals are built here, after every perception;
            ' the saldo, deduction and tax steps below run after them.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, OPERACION)

            '-----> Debe Ir despues de INI, para que calcule despues de todas las percepciones y exentos
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)


            '-----> IMSS
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, OPERACION)

            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The housing-credit and housing-insurance deductions run only when there are worked
            ' days. d_66 also checks concept 56's Total, so it relies on 56 holding this run's
            ' value by the time it is reached.
            If mCONCEPTOS("DVIG").Total > 0 Then d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'seguros
            If mCONCEPTOS("DVIG").Total > 0 Then d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'PROVISIONES
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC is recalculated after the provisions and deductions, before DEDU and the final
            ' pay figures.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            ' Throw with no argument rethrows the same exception, stack trace included, after the
            ' message.
            Throw
        End Try
    End Sub

End Class
