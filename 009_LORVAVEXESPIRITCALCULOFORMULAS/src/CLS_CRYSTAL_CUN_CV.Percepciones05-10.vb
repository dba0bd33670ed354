' Computes several payroll perceptions for one worker by writing Total, Cap1, Exento and Gravado
' on entries of a concept collection keyed by code. Each public function either takes a captured
' value or derives one from worker data, period data and the global parameters in gPARAMS02. Some
' functions also add to the accumulator concepts PGR1, PGR2 and EXEN. The overtime function merges
' time records by week and splits each week into double and triple hours. It then prices each kind
' through private helpers that return arrays of pay, exempt, taxable and running exempt, all drawn
' against a per-week exempt cap. Accumulators are increased rather than set, so their starting
' values come from the caller, and 08A reads concept 31's total, so 31 must be computed first.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_CUN_CV
    Implements I_FORMULARIO


    ''' <summary>
    ''' Computes pending days (DPEND) and their pay (05). A captured DPEND count wins, then a
    ''' captured 05 amount, and only for operation "N" are days derived from an entry or re-entry
    ''' date in the previous period. Results are written into the concept items; the function itself
    ''' returns nothing.
    ''' </summary>
    Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try

            ' Only the totals are zeroed; 05.Cap1 keeps its incoming value in every path that does
            ' not assign it.
            With mCONCEPTOS
                .Item("DPEND").Total = 0
                .Item("05").Total = 0


                'Concepto Capturado
                If .Item("DPEND").Capturado Then

                    'DIAS
                    If .Item("DPEND").Cap1 <> 0 Then
                        ' Captured DPEND.Cap1 is a day count; 05 mirrors it in Cap1 and pays it at
                        ' the daily salary, e.g. 3 days at 250 gives 750.
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf .Item("05").Capturado Then

                    ' Here 05.Cap1 is taken as the amount itself, not as days; a zero capture
                    ' leaves the total at 0.
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If

                Else

                    If Operacion.Trim = "N" Then
                        ' Derivation requires no perceptions in the previous period and a last
                        ' movement of A or R (compared untrimmed), and the movement date must fall
                        ' inside the previous period's range.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            'Esta activo o provisional

                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                'Se hizo reingreso
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                ' DateDiff counts days from the movement date to the start of the
                                ' current period, e.g. a movement on the 10th and a period
                                ' starting the 16th give 6 days; a negative count is clamped to 0.
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0

                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If

                        ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                            ' Same calculation when there is no recorded movement, using the hire
                            ' date instead.
                            If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                'Se hizo ingreso
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0

                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If

                        End If

                    End If

                End If

                ' Pending-day pay is fully taxable, whichever branch set the total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With

        Catch ex As Exception

            ' On error the message is shown, and whatever was already written to the items stays.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Reimbursement concept 06 takes the captured amount, otherwise keeps the total it already
    ''' held, and treats all of it as exempt.
    ''' </summary>
    Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("06").Capturado Then .Item("06").Total = .Item("06").Cap1

                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With

        Catch ex As Exception

            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Compensation 07 takes the captured amount or keeps its existing total, adds it to the PGR1
    ''' accumulator, and is fully taxable. PGR1 is increased, so a second call adds the amount
    ''' again.
    ''' </summary>
    Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then .Item("07").Total = .Item("07").Cap1

                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With

        Catch ex As Exception

            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 07 for concept 08, also feeding PGR1.
    ''' </summary>
    Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then .Item("08").Total = .Item("08").Cap1

                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With

        Catch ex As Exception

            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Compensation 08A tops concept 31 up to a fixed base for active workers whose CategoriaFactor
    ''' is S. The result is added to PGR2 and is fully taxable.
    ''' </summary>
    Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("08A").Total = 0
                ' Worker kardex data is loaded before Activo and CategoriaFactor are read below.
                mTRABAJADOR.LoadKardexBasico()


                'VALIDAR SI ES CONSEJERO EXTERNO PARA PAGAR CCT 2020 MAS INFO EN CONTRATO CCT
                If .Item("08A").Capturado Then
                    .Item("08A").Total = (.Item("08A").Cap1)

                ElseIf mTRABAJADOR.Activo And mTRABAJADOR.CategoriaFactor = "S" Then
                    Dim MontoUMA As Double

                    ' The base is the daily UMA when AplicaUma is SI, otherwise the minimum wage,
                    ' times 16; e.g. a daily value of 100 gives 1600.
                    MontoUMA = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16

                    ' Relies on concept 31 having been computed before this call. With a 1600 base
                    ' and a 31 total of 1200 the compensation is 400; a 31 total above the base
                    ' gives a negative amount, and a zero 31 total leaves 08A at 0.
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = MontoUMA - .Item("31").Total
                    End If

                End If

                'CONTRATO ACTUAL
                .Item("PGR2").Total += .Item("08A").Total

                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Merges time records by week and splits weekly hours into double and triple. It then prices
    ''' double hours, triple hours, holidays, rest days and fixed hours, spending a per-week exempt
    ''' cap across them. Exempt amounts collect in EX10, EX17 and EX18 and are finally added to
    ''' EXEN.
    ''' </summary>
    Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Without time records nothing is touched, not even the resets below.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try

            With mPERIODO
                With mCONCEPTOS
                    'Inicializando Objetos
                    .Item("10").Total = 0
                    ' Only the totals of 10, EX10 and 11 are reset. Their Cap1 and Exento, and
                    ' every field of 17, 18, 10C, EX17 and EX18, keep their incoming values and
                    ' are added to.
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0

                    Dim SemanaAnt As Integer

                    Dim nExentos As Double = 0
                    Dim AcumEx As Double = 0

                    Dim myTIEMPOS As New CLS_TIEMPoEXTRA_COLLECTION
                    Dim myOBJ As CLS_TIEMPoEXTRA
                    Dim myOBJNew As CLS_TIEMPoEXTRA

                    ' Counts every record, not distinct weeks; the value is passed to the helpers
                    ' as nExentos.
                    Dim CountSemanas As Integer = 0
                    For Each myOBJ In mCONCEPTOSHrs

                        CountSemanas += 1
                        ' Grouping relies on a week's records being adjacent. A week change opens
                        ' a new group keyed by the week number as text; otherwise the group
                        ' already in myTIEMPOS is fetched and added to. SemanaAnt starts at 0, so
                        ' the first record opens a group unless its week is 0.
                        If myOBJ.Semana <> SemanaAnt Then
                            myOBJNew = New CLS_TIEMPoEXTRA
                            myOBJNew.ClaveConcepto = myOBJ.Semana.ToString

                        Else
                            myOBJNew = myTIEMPOS(myOBJ.Semana.ToString)

                        End If

                        With myOBJ
                            With myOBJNew
                                .DescansoActuales += myOBJ.DescansoActuales
                                .DescansoAnteriores += myOBJ.DescansoAnteriores
                                .DescansoTotal += myOBJ.DescansoTotal

                                .FestivoActual += myOBJ.FestivoActual
                                .FestivoAnteriores += myOBJ.FestivoAnteriores
                                .FestivoTotal += myOBJ.FestivoTotal

                                .HorasExtraActuales += myOBJ.HorasExtraActuales
                                .HorasExtraAnteriores += myOBJ.HorasExtraAnteriores
                                .HorasExtraTotales += myOBJ.HorasExtraTotales
                                .HorasExtra_fijas += myOBJ.HorasExtra_fijas
                                ' A group is truncated if any of its records is.
                                .IsSemanaTrunca = .IsSemanaTrunca Or myOBJ.IsSemanaTrunca

                                .ClavePeriodo = myOBJ.ClavePeriodo
                                .Semana = myOBJ.Semana
                            End With

                            ' The new group is added after its first record has been summed in;
                            ' later records of the week update it through the same reference.
                            If myOBJ.Semana <> SemanaAnt Then myTIEMPOS.Add(myOBJNew)
                        End With


                        SemanaAnt = myOBJ.Semana

                    Next

                    SemanaAnt = 0
                    Dim DatExent As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim nHorasTrip As Integer
                    Dim nHorasPagDobl As Integer
                    Dim ResuDobl As Double()
                    Dim ResuTrip As Double()
                    Dim ResuFest As Double()
                    Dim ResuDesc As Double()
                    Dim ResuHorasFijas As Double()

                    Dim MontoExDob As Double
                    Dim MontoAnt As Double

                    For Each myOBJ In myTIEMPOS

                        ' Exempt cap per week is 10 daily base amounts when the period category
                        ' starts with Q, otherwise 5. It is recomputed for each group, so every
                        ' week starts with a full cap, e.g. a base of 100 gives 500.
                        nHorasTrip = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        MontoExDob = DatExent * nHorasTrip

                        ' Adjacent groups differ in week, so the running exempt AcumEx restarts
                        ' for each group, except a first group whose week is 0.
                        If myOBJ.Semana <> SemanaAnt Then
                            AcumEx = 0
                        End If

                        nExentos = CountSemanas

                        nHorasPagDobl = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                        ' Current overtime hours up to 9 (18 for Q periods) are double and the
                        ' rest triple; e.g. 12 hours in a weekly period give 9 double and 3
                        ' triple.
                        myOBJ.HorasExtraDobles += IIf(myOBJ.HorasExtraActuales >= nHorasPagDobl, nHorasPagDobl, myOBJ.HorasExtraActuales)
                        myOBJ.HorasExtraTriples += IIf(myOBJ.HorasExtraActuales >= nHorasPagDobl, myOBJ.HorasExtraActuales - nHorasPagDobl, 0)

                        'ES SEMANA TRUNCA?
                        If Not myOBJ.IsSemanaTrunca Then

                            'HORAS DOBLES ACUMULATIVO
                            ResuDobl = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, myOBJ.HorasExtraDobles, 0, nExentos, AcumEx, .Item("10").Exento_UMA)

                            ' Truncated weeks skip doubles, triples, holidays and rest days; only
                            ' fixed hours below are priced for them. The doubles helper returns
                            ' pay (0), exempt (1), taxable (2) and running exempt (3).
                            .Item("10").Cap1 += myOBJ.HorasExtraDobles
                            .Item("10").Total += ResuDobl(0)
                            AcumEx += ResuDobl(3)

                            'HORAS EXTRAS DOBLES
                            MontoAnt = ResuDobl(1)
                            ' If the exempt part reaches the remaining cap, only the cap is
                            ' exempted and the cap is used up; nothing is added to PGR1 in this
                            ' branch.
                            If MontoAnt >= MontoExDob Then
                                .Item("EX10").Total += MontoExDob
                                .Item("10").Exento += MontoExDob
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                MontoExDob = 0
                            Else
                                ' Otherwise the exempt part is taken in full, the taxable part
                                ' goes to PGR1, and the cap shrinks. Example: daily salary 400,
                                ' base 100 and 9 hours give pay 900, exempt 450 and taxable 450,
                                ' and the cap drops from 500 to 50.
                                .Item("EX10").Total += ResuDobl(1)
                                .Item("PGR1").Total += ResuDobl(2)
                                .Item("10").Exento += ResuDobl(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                MontoExDob -= ResuDobl(1)
                                MontoExDob = IIf(MontoExDob <= 0, 0, MontoExDob)
                            End If

                            'HORAS EXTRAS TRIPLES
                            ResuTrip = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, myOBJ.HorasExtraTriples)

                            ' Triple hours are fully taxable; 11.Exento is set to 0 on each pass,
                            ' so Gravado equals the accumulated total.
                            .Item("11").Cap1 += myOBJ.HorasExtraTriples
                            .Item("11").Total += ResuTrip(0)
                            .Item("PGR1").Total += ResuTrip(2)

                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            'DIAS FESTIVOS
                            ResuFest = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, myOBJ.FestivoActual, 0, nExentos, AcumEx, .Item("17").Exento_UMA)

                            .Item("17").Cap1 += myOBJ.FestivoActual
                            .Item("17").Total += ResuFest(0)
                            AcumEx += ResuFest(3)
                            MontoAnt = ResuFest(1)
                            ' Holiday exemption applies when the exempt part (index 1) reaches the
                            ' cap, or when cap remains and there is holiday pay for holiday days.
                            ' In that case the whole index-1 amount is exempted while cap remains,
                            ' and then the cap is used up.
                            If MontoAnt >= MontoExDob Or (MontoExDob > 0 And .Item("17").Total <> 0 And myOBJ.FestivoActual > 0) Then

                                If MontoExDob > 0 Then
                                    .Item("EX17").Total += ResuFest(1)
                                    .Item("17").Exento += ResuFest(1)
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                    MontoExDob = 0

                                ' With no cap left nothing is exempted; only Gravado is refreshed
                                ' and the cap stays at 0.
                                ElseIf .Item("17").Total <> 0 And MontoAnt > 0 Then
                                    .Item("EX17").Total += 0
                                    .Item("17").Exento += 0
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                    MontoExDob = 0

                                End If

                            Else
                                ' Below the cap, a nonzero exempt part is exempted and subtracted
                                ' from the cap, floored at 0.
                                If MontoAnt <> 0 Then
                                    .Item("EX17").Total += MontoAnt
                                    .Item("17").Exento += MontoAnt
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                    MontoExDob -= MontoAnt
                                    MontoExDob = IIf(MontoExDob <= 0, 0, MontoExDob)
                                ElseIf .Item("17").Total <> 0 And MontoAnt > 0 Then
                                    .Item("EX17").Total += 0
                                    .Item("17").Exento += 0
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                    MontoExDob = 0

                                End If

                            End If

                            'DIAS DE DESCANSO-------------------
                            ResuDesc = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, myOBJ.DescansoActuales, 0, nExentos, AcumEx, .Item("18").Exento_UMA)

                            .Item("18").Cap1 += myOBJ.DescansoActuales
                            .Item("18").Total += ResuDesc(0)
                            AcumEx += ResuDesc(3)

                            ' Rest days compare the helper's index 3 against the cap but exempt
                            ' either the cap or index 1.
                            MontoAnt = ResuDesc(3)
                            ' Exempts the remaining cap when index 3 reaches it. In the middle
                            ' case index 1 is exempted and the cap reduced; once the cap is gone,
                            ' only Gravado is refreshed.
                            If MontoAnt >= MontoExDob And MontoExDob > 0 Then
                                .Item("EX18").Total += MontoExDob
                                .Item("18").Exento += MontoExDob
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                MontoExDob = 0

                            ElseIf MontoAnt > 0 And MontoExDob > 0 And MontoAnt < MontoExDob Then
                                .Item("EX18").Total += ResuDesc(1)
                                .Item("18").Exento += ResuDesc(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                MontoExDob -= ResuDesc(1)
                                MontoExDob = IIf(MontoExDob <= 0, 0, MontoExDob)

                            ElseIf .Item("18").Total <> 0 And MontoAnt >= 0 Then
                                .Item("EX18").Total += 0
                                .Item("18").Exento += 0
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                MontoExDob = 0

                            End If

                        End If

                        'HORAS EXTRAS FIJAS -------------------
                        ResuHorasFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, myOBJ.HorasExtra_fijas, 0, nExentos, AcumEx, .Item("10C").Exento_UMA)

                        ' Fixed hours are priced for every group, truncated or not. Their exempt
                        ' part (index 1) is added to AcumEx and to EX10, which is shared with
                        ' double hours, while Exento and Gravado belong to 10C.
                        .Item("10C").Cap1 += myOBJ.HorasExtra_fijas
                        .Item("10C").Total += ResuHorasFijas(0)
                        AcumEx += ResuHorasFijas(1)

                        MontoAnt = ResuHorasFijas(1)
                        ' Same three-way split against the remaining cap as for rest days.
                        If MontoAnt >= MontoExDob And MontoExDob > 0 Then
                            .Item("EX10").Total += MontoExDob
                            .Item("10C").Exento += MontoExDob
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                            MontoExDob = 0
                        ElseIf MontoAnt > 0 And MontoExDob > 0 And MontoAnt < MontoExDob Then
                            .Item("EX10").Total += ResuHorasFijas(1)
                            .Item("10C").Exento += ResuHorasFijas(1)
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                            MontoExDob -= ResuHorasFijas(1)
                            MontoExDob = IIf(MontoExDob <= 0, 0, MontoExDob)
                        ElseIf .Item("10C").Total <> 0 And MontoAnt >= 0 Then
                            .Item("EX10").Total += 0
                            .Item("10C").Exento += 0
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                            MontoExDob = 0

                        End If

                        SemanaAnt = myOBJ.Semana
                    Next

                    ' EXEN is increased by the three exempt accumulators; because EX17 and EX18
                    ' are not reset here, their incoming values are included.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With
            End With

        Catch ex As Exception

            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Triple-hour pay is the daily salary over 8 hours, times 3, times hours, all of it taxable
    ''' (index 2), while index 1 stays 0. For zero or negative hours a zeroed four-element array is
    ''' returned; on an exception the message is shown and Nothing is returned.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim mResult(3) As Double

        Try

            With mTRABAJADOR
                If Horas > 0 Then
                    mResult(0) = .SueldoDiario / 8 * 3 * Horas
                    mResult(2) = mResult(0)
                    mResult(2) = mResult(0)
                End If
            End With

            Return mResult
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes double-hour pay and its exempt split. Returns five slots: pay, exempt, taxable,
    ''' running exempt, and index 4, which stays 0; zero hours give all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mResult(4) As Double
        Dim UmaPeriodo As Double

        Try

            With mTRABAJADOR
                With mPERIODO

                    If Horas > 0 Then
                        Dim DatExent As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim nHorasDobl As Double = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)
                        ' Weekly cap of 10 daily base amounts for Q periods and 5 otherwise,
                        ' matching the caller's cap.
                        UmaPeriodo = DatExent * nHorasDobl

                        ' The hourly rate is the daily salary over 8, doubled; e.g. 400 daily and
                        ' 9 hours give 900.
                        mResult(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas

                        ' At or below the minimum wage all of the pay is exempt and index 2 stays
                        ' 0. Otherwise half is exempt up to the cap and the rest is taxable, e.g.
                        ' 900 pay under a 500 cap gives 450 and 450, while 1400 pay gives 500
                        ' exempt and 900 taxable.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            mResult(1) = mResult(0)
                            mResult(3) = mResult(0)
                        ElseIf (mResult(0) / 2) <= UmaPeriodo Then
                            mResult(1) = mResult(0) / 2
                            mResult(2) = mResult(0) / 2
                            mResult(3) = mResult(0) / 2
                        Else
                            mResult(1) = UmaPeriodo
                            mResult(2) = mResult(0) - UmaPeriodo
                            mResult(3) = UmaPeriodo
                        End If

                        ' The exempt part is then limited by what was already exempted this week.
                        ' With AcumEx 300 and 450 new, 750 exceeds 500, so index 1 becomes 200
                        ' (never below 0) and index 3 becomes the full cap. Otherwise index 3
                        ' becomes AcumEx plus the new exempt amount.
                        If AcumEx + mResult(3) > UmaPeriodo Then
                            mResult(1) = UmaPeriodo - AcumEx
                            If mResult(1) < 0 Then mResult(1) = 0
                            mResult(3) = UmaPeriodo

                        Else
                            mResult(3) = AcumEx + mResult(3)
                        End If

                    End If

                End With
            End With

            Return mResult
        Catch ex As Exception

            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fixed-hour pay is the daily salary over 7, doubled, times hours, with the same minimum-wage
    ''' and half-up-to-cap split as double hours. The cap is 5 daily base amounts whatever the
    ''' period category, and there is no adjustment for earlier exemptions, so index 3 always equals
    ''' index 1.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mResult(4) As Double
        Dim UmaPeriodo As Double

        Try

            With mTRABAJADOR
                If Horas > 0 Then
                    UmaPeriodo = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5
                    ' E.g. 350 daily and 4 hours give 350/7*2*4 = 400; above the minimum wage and
                    ' under a 500 cap, that splits into 200 exempt and 200 taxable.
                    mResult(0) = .SueldoDiario / 7 * 2 * Horas

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mResult(1) = mResult(0)
                        mResult(3) = mResult(0)
                    ElseIf (mResult(0) / 2) <= UmaPeriodo Then
                        mResult(1) = mResult(0) / 2
                        mResult(2) = mResult(0) / 2
                        mResult(3) = mResult(0) / 2
                    Else
                        mResult(1) = UmaPeriodo
                        mResult(2) = mResult(0) - UmaPeriodo
                        mResult(3) = UmaPeriodo
                    End If

                End If

            End With

            Return mResult
        Catch ex As Exception

            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function


End Class
End Namespace
