' Works out the amounts for an employment settlement. All of them are written into one shared
' collection of concepts, each identified by a string code. Each concept routine either takes the
' amounts keyed in for that concept (Capturado with Cap1 to Cap3) or derives them from the worker,
' the settlement record and gPARAMS02. It then writes Total, and for many concepts also Exento and
' Gravado. Exempt amounts are often mirrored into an EX-prefixed concept, and taxable parts are
' added to the running PGR1 concept. ProcesarCalculoFiniquito calls the routines in a fixed order:
' day counts first, then perceptions, totals, tax, deductions and provisions, so later routines
' read totals that earlier ones filled in. Each method catches its own exceptions and shows them
' in a message box, so the sequence carries on after a failure.
Imports System.Windows.Forms
Imports MinetraLogic
Imports Procnasa
Imports MinetraCore
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Extends CLS_CRYSTAL_SFO with settlement versions of concept routines, which all share the
''' concept collection passed in by ProcesarCalculoFiniquito.
''' </summary>
Public Class CLS_CRYSTAL_SFO_fin
    Inherits CLS_CRYSTAL_SFO

    Dim OPERACION As String


#Enable Warning BC42105 ' La función no todas las rutas devuelven un valor
    ''' <summary>
    ''' Prices overtime for concepts 10, 11, 17 and 18 and splits each into exempt and taxable
    ''' parts. Concepts 10, 17 and 18 share a single exempt ceiling, which is used up in that order.
    ''' The taxable parts go into PGR1.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                ' Clears the totals of 10, 11 and EX10 so a rerun starts from zero. The totals of
                ' 17, 18, EX17 and EX18 are not cleared here.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                '******TOTAL DE HORAS EXTRAS  ********************************************************************************************
                Dim Tiempo As Integer

                ' Tiempo is 1 when concept 10 has fewer than 9 hours and 2 otherwise, and it
                ' scales the ceiling. For example, 10 hours gives 2, which doubles the ceiling.
                ' Concepts 17 and 18 reuse this same factor.
                Tiempo = IIf(.Item("10").Cap1 < 9, 1, 2)

                Dim LimiteExento As Double
                Dim mConcDR As CLS_CONCEPTO

                If .Item("10").Capturado Then

                    ' Hours in Cap1 are priced at double the hourly rate (daily wage / 8 * 2). For
                    ' example, a daily wage of 400 and 5 hours give 400/8*2*5 = 500. If both Cap1
                    ' and Cap2 are nonzero, neither branch runs and the total stays 0 from the
                    ' reset.
                    If (.Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0) Then
                        .Item("10").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If

                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' The exempt ceiling is five daily bases (UMA or minimum wage, chosen by
                    ' Exento_UMA) times Tiempo. For example, a base of 200 with Tiempo 1 gives
                    ' 1000.
                    LimiteExento = CDbl(IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * Tiempo

                    ' A worker earning at or below the minimum wage gets the whole amount exempt,
                    ' and nothing is added to PGR1.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else

                        ' Otherwise half the amount is exempt while that half fits under the
                        ' ceiling. For example, with a total of 500 and a ceiling of 1000, 250 is
                        ' exempt, 250 is taxable and 250 is added to PGR1.
                        If .Item("10").Total / 2 <= LimiteExento Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            mConcDR = .Item("PGR1")
                            mConcDR.Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        Else
                            ' When half the amount exceeds the ceiling, exactly the ceiling is
                            ' exempt and the rest goes to PGR1. For example, a total of 3000 with
                            ' a ceiling of 1000 gives 1000 exempt and 2000 taxable.
                            .Item("EX10").Total = (LimiteExento)
                            mConcDR = .Item("PGR1")
                            mConcDR.Total += .Item("10").Total - (LimiteExento)
                            .Item("10").Exento = (LimiteExento)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        End If

                    End If

                End If

                If .Item("11").Capturado Then
                    ' Triple-rate hours: daily wage / 8 * 3 per hour. The whole amount is taxable
                    ' and added to PGR1.
                    .Item("11").Total = mTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    mConcDR = .Item("PGR1")
                    mConcDR.Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                End If

                If .Item("17").Capturado Then
                    If (.Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0) Then
                        ' Each day in Cap1 is paid at twice the daily wage. Because the total of
                        ' 17 was not cleared at the start, a capture with both Cap1 and Cap2 set
                        ' keeps whatever total was already there.
                        .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If

                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    LimiteExento = CDbl(IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * Tiempo

                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else

                        ' The exemption already granted to 10 (EX10) counts against the same
                        ' ceiling. For example, with a ceiling of 1000, EX10 of 250 and a total of
                        ' 17 of 1200, the half of 600 plus 250 fits, so 600 is exempt.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= LimiteExento Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            mConcDR = .Item("PGR1")
                            mConcDR.Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                        Else
                            ' When it does not fit, 17 only gets what is left of the ceiling after
                            ' EX10. For example, 1000 - 250 = 750 exempt out of a total of 2000,
                            ' with 1250 added to PGR1.
                            .Item("EX17").Total = LimiteExento - .Item("EX10").Total
                            mConcDR = .Item("PGR1")
                            mConcDR.Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = LimiteExento - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                        End If

                    End If

                End If
                If .Item("18").Capturado Then
                    If (.Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0) Then
                        .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If

                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    LimiteExento = CDbl(IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * Tiempo

                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else

                        ' Concept 18 sees the ceiling reduced by both EX10 and EX17. Its exempt
                        ' share is whatever remains after those two.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= LimiteExento Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            mConcDR = .Item("PGR1")
                            mConcDR.Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                        Else
                            .Item("EX18").Total = LimiteExento - .Item("EX10").Total - .Item("EX17").Total
                            mConcDR = .Item("PGR1")
                            mConcDR.Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = LimiteExento - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                        End If

                    End If

                End If
            End With

        Catch ex As Exception

            ' The error is only reported. Totals written before the failure stay in the
            ' collection.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sunday premium (concept 19): Sundays times the daily wage times gPARAMS02.PrimaDominical. It
    ''' is exempt up to one daily base per Sunday, and the excess is taxable and added to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    ' The method runs when any input is present. Cap2 takes precedence over Cap1
                    ' and skips the exclusion checks applied to Cap1.
                    If (.Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado) Then
                        Dim mConcDR As CLS_CONCEPTO

                        If .Item("19").Cap2 <> 0 Then
                            ' For example, 2 Sundays with a daily wage of 400 and a premium factor
                            ' of 0.25 give 2*400*0.25 = 200.
                            .Item("19").Total = (.Item("19").Cap2) * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            'aplica exento de prima dominical
                            Dim LimiteExento As Double
                            LimiteExento = CDbl(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                            ' The exempt limit is one daily base per Sunday. With a base of 200
                            ' and 2 Sundays the limit is 400, so a total of 200 is fully exempt.
                            If .Item("19").Total > (LimiteExento * .Item("19").Cap2) Then
                                .Item("EX19").Total = LimiteExento * .Item("19").Cap2
                                mConcDR = .Item("PGR1")
                                mConcDR.Total += .Item("19").Total - (LimiteExento * .Item("19").Cap2)
                                .Item("19").Exento = LimiteExento * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If

                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' Each parameter is a string searched with InStr, so a match anywhere
                            ' inside it excludes the worker. Exclusion clears Capturado and leaves
                            ' the function without touching Total, EX19 or PGR1.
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
                            ' Workers whose first or second rest day is "DOMINGO" get no premium
                            ' on the Cap1 path.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            'aplica exento de prima dominical
                            Dim LimiteExento As Double
                            LimiteExento = CDbl(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                            If .Item("19").Total > (LimiteExento * .Item("19").Cap1) Then
                                .Item("EX19").Total = LimiteExento * .Item("19").Cap1
                                mConcDR = .Item("PGR1")
                                mConcDR.Total += .Item("19").Total - (LimiteExento * .Item("19").Cap1)
                                .Item("19").Exento = LimiteExento * .Item("19").Cap1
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
    ''' Proportional vacation pay (concept 20A). It also sets DVAC and, when concept 21 was not
    ''' keyed in, copies the vacation days into 21 so that p_21_PRIMA_VACACIONAL_FIN_ later takes
    ''' its captured route.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        ' These locals refer to the same objects as the parameters, so every write reaches the
        ' caller's collection.
        Dim mTRABAJADORr As CLS_TRABAJADORc = mTRABAJADOR
        Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try
            Dim mConcPGR1 As CLS_CONCEPTO
            Dim DiasVacAnt As Integer
            Dim DiasXAnios As Integer
            Dim VacacionesProporcionales As Double
            Dim iVacacionesProporcionales As Double
            Dim SalarioVacaciones As Double
            Dim MontoPrimaVac As Double
            Dim DiasPorAniversario As Double
            Dim FechaAniversario As Date
            Dim dtFACTORES As System.Data.DataTable

            ' A captured entry uses Cap1 days times the daily wage, or else Cap2 as an amount. It
            ' is fully taxable and added to PGR1.
            If mCONCEPTOSr.Item("20A").Capturado Then
                If mCONCEPTOSr.Item("20A").Cap1 <> 0 Then
                    mCONCEPTOSr("20A").Total = mCONCEPTOSr("20A").Cap1 * mTRABAJADORr.SueldoDiario
                Else
                    mCONCEPTOSr("20A").Total = mCONCEPTOSr("20A").Cap2

                End If

                mConcPGR1 = mCONCEPTOSr.Item("PGR1")
                mConcPGR1.Total += mCONCEPTOSr("20A").Total

                mCONCEPTOSr("20A").Exento = 0
                mCONCEPTOSr("20A").Gravado = mCONCEPTOSr("20A").Total - mCONCEPTOSr("20A").Exento
            Else

                ' Clears concept 21 so that the block after this one can fill it from the computed
                ' vacation days.
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    mCONCEPTOSr.Item("21").Cap1 = 0
                    mCONCEPTOSr.Item("21").Capturado = False

                    'VACACIONES PROPORCIONALES
                    iVacacionesProporcionales = 0
                    ' Counts from the most recent anniversary of the hire date that is not after
                    ' the leave date. If the leave date falls before that anniversary, the
                    ' anniversary one year earlier is used.
                    FechaAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If mFINIQUITO.FechaBaja < FechaAniversario Then
                        FechaAniversario = DateAdd(DateInterval.Year, -1, FechaAniversario)
                    End If

                    ' This is an inclusive day count. For example, an anniversary on 1 March and a
                    ' leave date on 30 May give 91 days.
                    DiasVacAnt = (DateDiff(DateInterval.Day, FechaAniversario, mFINIQUITO.FechaBaja)) + 1
                    DiasPorAniversario = mTRABAJADORr.PrestacionVacaciones / 365
                    ' Entitlement per day times days elapsed. For example, 12 days a year gives
                    ' 12/365*91 ≈ 2.99 days, and at a daily wage of 400 the pay is ≈ 1196.7.
                    VacacionesProporcionales = DiasPorAniversario * DiasVacAnt
                    iVacacionesProporcionales = iVacacionesProporcionales + VacacionesProporcionales
                    SalarioVacaciones = iVacacionesProporcionales * mTRABAJADORr.SueldoDiario
                    MontoPrimaVac = mCONCEPTOSr.Item("20A").Total * (mTRABAJADORr.PrestacionPrimaVacacional / 100)

                    ' Cap1 keeps the day count and Total keeps the money. DVAC and concept 21 are
                    ' later read from Cap1.
                    mCONCEPTOSr("20A").Cap1 = iVacacionesProporcionales
                    mCONCEPTOSr("20A").Total = SalarioVacaciones

                    mConcPGR1 = mCONCEPTOSr.Item("PGR1")
                    mConcPGR1.Total += SalarioVacaciones

                    mCONCEPTOSr("20A").Exento = 0
                    mCONCEPTOSr("20A").Gravado = mCONCEPTOSr("20A").Total - mCONCEPTOSr("20A").Exento

                Else

                    If mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        mCONCEPTOSr.Item("21").Cap1 = 0
                        mCONCEPTOSr.Item("21").Capturado = False

                        'VACACIONES PROPORCIONALES
                        DiasXAnios = (DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja)) + 1
                        ' The inclusive day count is integer-divided into whole years with a floor
                        ' of 1. For example, 800 days gives 2 and 200 days gives 0, which becomes
                        ' 1.
                        DiasXAnios = DiasXAnios \ 365
                        DiasXAnios = CInt(Decimal.Truncate(DiasXAnios))
                        DiasXAnios = IIf(DiasXAnios <= 0, 1, DiasXAnios)
                        iVacacionesProporcionales = 0
                        ' FactoresDiferentes supplies VACACIONES_DIF from the first row. A missing
                        ' table or a DBNull gives 0 days. A table with no rows makes Rows(0)
                        ' throw, so the remaining steps are skipped.
                        dtFACTORES = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DiasXAnios)
                        If dtFACTORES IsNot Nothing Then
                            Dim dr As DataRow
                            dr = dtFACTORES.Rows(0)

                            iVacacionesProporcionales = IIf(Not IsDBNull(dr.Item("VACACIONES_DIF")), dr.Item("VACACIONES_DIF"), 0)

                        End If

                        mCONCEPTOSr("20A").Cap1 = iVacacionesProporcionales

                        ' Unlike the other two paths, this one does not add the amount to PGR1.
                        mCONCEPTOSr("20A").Total = iVacacionesProporcionales * mTRABAJADORr.SueldoDiario

                        mCONCEPTOSr("20A").Exento = 0
                        mCONCEPTOSr("20A").Gravado = mCONCEPTOSr("20A").Total - mCONCEPTOSr("20A").Exento

                    End If

                End If
            End If

            ' DVAC receives the vacation days, which c_DVIG_DiasTrabajados_FIN subtracts from
            ' worked days and p_45A adds to paid days.
            mCONCEPTOSr.Item("DVAC").Total = mCONCEPTOSr("20A").Cap1

            ' Only when concept 21 has no Cap3 and is not captured: its Cap1 takes the vacation
            ' days and it is marked captured. After the two reset branches above this always
            ' applies unless Cap3 is set.
            If mCONCEPTOSr.Item("21").Cap3 = 0 And mCONCEPTOSr.Item("21").Capturado = False Then 'si no se captura
                If (mCONCEPTOSr.Item("21").Cap1 = 0 And mCONCEPTOSr.Item("21").Capturado = False) Then 'si no hay vac. en ese periodo

                    'se le asigna el total de vacaciones del periodo
                    mCONCEPTOSr.Item("21").Cap1 = mCONCEPTOSr("20A").Cap1
                    mCONCEPTOSr.Item("21").Capturado = True
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays the pending vacation balance (concept 20B) as days times the daily wage, fully taxable.
    ''' It does not add to PGR1.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        Try
            'SALDO DE VACACIONES
            With mCONCEPTOS
                Dim rows() As DataRow
                Dim qSaldo As Integer = 0
                Dim qPrestacion As Integer = 0
                Dim DiasXDuracion As Integer = 0
                ' A captured entry takes the balance from Cap1. Cap2 and Cap3 are then overwritten
                ' with 0 by the assignments after this block.
                If .Item("20B").Capturado Then

                    qSaldo = .Item("20B").Cap1

                ElseIf mFINIQUITO.PagaVac = "SI" Then

                    ' Looks up the balance by worker key in the preloaded vacation balance table
                    ' and uses only the first matching row. No match leaves the balance,
                    ' entitlement and duration at 0.
                    rows = MOD_TABLAS.gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
                    If rows.Length > 0 Then
                        qSaldo = rows(0).Item("SALDO")
                        qPrestacion = rows(0).Item("PRESTACION")
                        DiasXDuracion = rows(0).Item("DURACION")
                        .Item("20B").Cap1 = qSaldo
                        .Item("20B").Cap2 = qPrestacion
                        .Item("20B").Cap3 = DiasXDuracion
                    End If

                End If
                ' These are written on every path, so a worker with no capture and PagaVac other
                ' than "SI" ends with a total of 0.
                .Item("20B").Cap1 = qSaldo
                .Item("20B").Cap2 = qPrestacion
                .Item("20B").Cap3 = DiasXDuracion
                .Item("20B").Total = qSaldo * mTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Chooses between the captured and the proportional vacation premium.
    ''' p_20A_VacacionesProporcion may already have marked concept 21 captured, so it must run
    ''' before this method.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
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
    ''' Proportional Christmas bonus (concept 30). It also sets the exempt part, limited to 30 daily
    ''' bases minus the exemption already taken in the year.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            '********************    30 AGUINALDO PROPORCIONAL   ************************************************************************

            Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORr As CLS_TRABAJADOR = mTRABAJADOR

            With mCONCEPTOSr

                ''3° Pago de Finiquito y/o Liquidacion Laboral
                'VERIFICA SI TIE CAPTURADO EN TOTAL O CALCULARLO NORMAL
                If .Item("30").Capturado Then
                    ' When captured, Cap1 or Cap2 is used directly as money, while on the computed
                    ' path Cap1 holds bonus days instead.
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If

                Else 'NO TIENE CAP

                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                        Dim PAGAR_A_PARTIR_DE As Date
                        Dim DiasMesAguinaldo As Integer = 0
                        Dim dtAusentismos As System.Data.DataTable
                        Dim mCondicion As String
                        Dim mConc30A As Double

                        ' The year comes from FechaBaja, the leave year. "01/01/"
                        ' reads the same whether the day or the month comes first.
                        PAGAR_A_PARTIR_DE = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                        ' Workers hired during the leave year count from their hire date instead
                        ' of 1 January.
                        If mFINIQUITO.FechaIngreso >= PAGAR_A_PARTIR_DE Then
                            PAGAR_A_PARTIR_DE = mFINIQUITO.FechaIngreso
                        End If

                        'CUENTAM AUSENTISMO, ESTO SE AGREGO
                        dtAusentismos = mTRABAJADORr.GetAusentismos()
                        If Not dtAusentismos Is Nothing Then
                            ' DataTable filter date literals need the #MM/dd/yyyy# form. Each
                            ' matching absence row of types F, P, X or S removes one day.
                            mCondicion = "(fecha_ausentismo>=#" & Format(PAGAR_A_PARTIR_DE, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            DiasMesAguinaldo = dtAusentismos.Select(mCondicion).Length
                        End If

                        Dim DiasMesAguinaldo1 As Integer

                        ' For example, 1 January to 31 March in a non-leap year is 90 days
                        ' inclusive, and 2 absences leave 88.
                        DiasMesAguinaldo1 = (DateDiff(DateInterval.Day, PAGAR_A_PARTIR_DE, mFINIQUITO.FechaBaja)) + 1 - DiasMesAguinaldo


                        Dim Pro1 As Double
                        Dim ProCapt1 As Integer
                        Dim Results As Double

                        ' Days earned = yearly bonus days / 365 * days counted. For example,
                        ' 15/365*88 ≈ 3.62 days, and at a daily wage of 400 the bonus is ≈ 1446.6.
                        Pro1 = mTRABAJADORr.PrestacionAguinaldo / 365
                        ProCapt1 = DiasMesAguinaldo1
                        Results = Pro1 * ProCapt1 * mTRABAJADORr.SueldoDiario

                        mConc30A = Pro1 * ProCapt1
                        .Item("30").Cap1 = mConc30A
                        .Item("30").Total = Results

                    Else
                        ' Takes the bonus days from AGUINALDO_DIF in FactoresDiferentes, keyed by
                        ' whole years of service (minimum 1). The value is stored as an Integer,
                        ' so fractions are rounded.
                        If mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                            Dim DiasXAnios As Integer
                            'CALCULO DE AGUINALDO
                            DiasXAnios = (DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja)) + 1
                            DiasXAnios = DiasXAnios \ 365
                            DiasXAnios = CInt(Decimal.Truncate(DiasXAnios))
                            DiasXAnios = IIf(DiasXAnios <= 0, 1, DiasXAnios)
                            Dim Aguinaldo As Integer = 0
                            Dim dtFACTORES As System.Data.DataTable

                            dtFACTORES = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DiasXAnios)
                            If dtFACTORES IsNot Nothing Then
                                Dim dr As DataRow
                                dr = dtFACTORES.Rows(0)

                                Aguinaldo = IIf(Not IsDBNull(dr.Item("AGUINALDO_DIF")), dr.Item("AGUINALDO_DIF"), 0)
                            End If

                            .Item("30").Cap1 = Aguinaldo
                            .Item("30").Total = Aguinaldo * mTRABAJADORr.SueldoDiario
                        End If
                    End If


                End If

                'LIMITE EXENTO 30 DE AGUINALDO
                Dim Max30 As Double
                ' The annual exempt allowance is 30 daily bases. The exemption already accumulated
                ' this year in EX30 is subtracted, and the result is clamped at zero.
                Max30 = CDbl(IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30))

                Max30 = Max30 - mANUALES("EX30").AcumuladoAnual
                Max30 = CDbl(IIf(Max30 < 0, 0, Max30))

                ' For example, a base of 200 gives 6000, and 1000 already used leaves 5000. A
                ' bonus of 1446.6 is then fully exempt, while a bonus of 7000 would be 5000 exempt
                ' and 2000 taxable.
                If .Item("30").Total > Max30 And Max30 > 0 Then
                    .Item("EX30").Total = Max30
                    .Item("30").Exento = Max30
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                ElseIf .Item("30").Total <= Max30 And Max30 > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf Max30 = 0 Then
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
    ''' Severance (concept 32). It takes a keyed-in amount or derives days and money from the
    ''' settlement record. Settlements with code "F05" price the days at Cap3 instead of the daily
    ''' wage. Exento and Gravado are not written here.
    ''' </summary>
    Public Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     mFINIQUITO As CLS_FINIQUITO)


        '********************    32 INDEMNIZACION     *******************************************************************************

        Try
            With mCONCEPTOS.Item("32")

                ' Code "F05" always goes to the final branch, even when the concept is captured.
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    'VERIFICA SI ESTA CAPTURADO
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

                    'VERIFICA SI HAY DATOS EN FINIQUITO
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' Cap1 stores the amount converted to days of wage. For example, 12000 at
                        ' 400 a day gives 30.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months count as 30 days each. For example, 3 months at 400 a day gives
                        ' Cap1 90 and a total of 36000.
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

                    'VERIFICA SI HAY DATOS EN FINIQUITO
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' Same priority as above, but Cap3 serves as the daily rate in place of
                        ' SueldoDiario.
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
    ''' Twenty-days-per-year severance (concept 32A), fully taxable. Captured values can still be
    ''' replaced by the computed ones when the settlement code is "F03" or seniority is at least 15.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     mFINIQUITO As CLS_FINIQUITO)

        Try

            Dim DiasUMA As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim AniosAntig As Double
            With mCONCEPTOS.Item("32A")
                ' When captured, Cap1 is read as years and Cap2 as the amount.
                If .Capturado Then

                    AniosAntig = .Cap1
                    mCONCEPTOS("32A").Total = .Cap2

                Else
                    ' Seniority days are turned into years. A fractional part of 0.49 or more
                    ' rounds up, and otherwise the exact fraction is kept. For example, 1000 days
                    ' gives 2.74, which becomes 3, while 900 days stays 2.466.
                    AniosAntig = mFINIQUITO.AntiguedadDias

                    AniosAntig = AniosAntig / 365


                    If AniosAntig - Decimal.Truncate(AniosAntig) >= 0.49 Then
                        AniosAntig = Decimal.Truncate(AniosAntig) + 1

                    Else

                        AniosAntig = (mFINIQUITO.AntiguedadDias / 365)

                    End If

                End If

                ' Cap1 = years * (Antiguedad * 365) and the total is the daily wage times Cap1.
                ' The "F03" and seniority ≥ 15 blocks compute the same thing, so meeting both
                ' gives one result.
                If AniosAntig > 0 Then
                    If mFINIQUITO.ClaveFiniquito = "F03" Then 'injustificado
                        mCONCEPTOS("32A").Cap1 = AniosAntig * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1

                    End If

                    If mTRABAJADOR.Antiguedad >= 15 Then
                        mCONCEPTOS("32A").Cap1 = AniosAntig * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1

                    End If

                End If


                mCONCEPTOS("32A").Exento = 0
                mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Retirement bonus (concept 32B): only a captured Cap1 sets the total. Otherwise the total is
    ''' left untouched.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Seniority premium (concept 33). The daily wage used is capped at twice the daily base,
    ''' either UMA or minimum wage depending on AplicaUma. Exento and Gravado are not written here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim DiasXAnios As Double
            Dim UMA_Salario As Double
            UMA_Salario = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS.Item("33")


                If .Capturado Then
                    ' Cap1 days times the capped wage. For example, with a base of 100 the cap is
                    ' 200, so a daily wage of 400 is priced at 200 and 12 days give 2400.
                    If .Cap1 <> 0 Then
                        If mTRABAJADOR.SueldoDiario > UMA_Salario * 2 Then
                            .Total = .Cap1 * (UMA_Salario * 2)
                        Else
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        End If

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                Else

                    ' Years of service are rounded up when the fraction is 0.49 or more and
                    ' truncated otherwise. For example, 4.6 becomes 5 and 4.3 becomes 4.
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        DiasXAnios = mFINIQUITO.Antiguedad

                        If DiasXAnios - Decimal.Truncate(DiasXAnios) >= 0.49 Then
                            DiasXAnios = Decimal.Truncate(DiasXAnios) + 1

                        Else

                            DiasXAnios = Decimal.Truncate(DiasXAnios)

                        End If


                        ' Total = capped daily wage * PrimaAntiguedad days per year * years. For
                        ' example, 200 * 12 * 5 = 12000, and Cap1 stores the days per year.
                        If mTRABAJADOR.SueldoDiario > (UMA_Salario * 2) Then

                            .Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Total = (UMA_Salario * 2) * mFINIQUITO.PrimaAntiguedad * DiasXAnios
                        Else
                            .Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * DiasXAnios

                        End If
                    End If

                    ' The same calculation applies at 15 or more years of seniority. When "F03"
                    ' also matched, this overwrites the result with identical values.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        DiasXAnios = mFINIQUITO.Antiguedad

                        If DiasXAnios - Decimal.Truncate(DiasXAnios) >= 0.49 Then
                            DiasXAnios = Decimal.Truncate(DiasXAnios) + 1

                        Else

                            DiasXAnios = Decimal.Truncate(DiasXAnios)

                        End If

                        If mTRABAJADOR.SueldoDiario > (UMA_Salario * 2) Then

                            .Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Total = (UMA_Salario * 2) * mFINIQUITO.PrimaAntiguedad * DiasXAnios

                        Else
                            .Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * DiasXAnios

                        End If
                    End If

                End If


            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Adds whatever 40B holds to PGR1 and marks all of it taxable. A captured Cap1 replaces the
    ''' total first.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If

                Dim mConcDR As CLS_CONCEPTO

                ' Adds whatever 40B holds at this point, captured or not. p_41C runs later and may
                ' add to 40B.
                mConcDR = .Item("PGR1")
                mConcDR.Total += .Item("40B").Total

                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Attendance premium A (concept 41A), fully taxable and added to PGR1 whether captured or not.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                If .Item("41A").Capturado Then

                    ' Cap2 takes precedence over Cap1. The resulting total is also copied into
                    ' 53E, but only on this captured path.
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total
                End If

                Dim mConcDR As CLS_CONCEPTO

                mConcDR = .Item("PGR1")
                mConcDR.Total += .Item("41A").Total

            End With

            With mCONCEPTOS.Item("41A")

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try

    End Function

    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mCONCEPTOS

                If .Item("41C").Capturado Then
                    ' Cap1 days are priced at the daily wage.
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    ' This total is added to 40B as fully taxable. 40B already added its own value
                    ' into PGR1 earlier in the sequence.
                    .Item("40B").Total = .Item("40B").Total + .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If

                Dim mConcDR As CLS_CONCEPTO

                ' The 41C total is added to PGR1 here whether or not it was captured. A
                ' non-captured 41C adds its existing total.
                mConcDR = .Item("PGR1")
                mConcDR.Total += .Item("41C").Total

                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Settles the worker's savings fund (concept 44) as fully exempt and sets EX44. EX44 is
    ''' assigned here and only added to in p_44A, so this method must run first in a pass.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS.Item("44")

                ' The first nonzero capture is taken as money, and all of it is exempt.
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
                    '********segun excel
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If

                    ' For example, a saldo of 5000 plus 250 from concept 42 gives a total and
                    ' exempt amount of 5250.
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
    ''' Company side of the savings fund (concept 44A). It follows the same rules as p_44 with saldo
    ''' "54A", but accumulates into EX44 instead of replacing it.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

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
                    '********segun excel
                    If mSALDOS.Item("54A") IsNot Nothing Then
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
    ''' Grocery vouchers (concept 45). The amount is copied to 49 with the exempt part limited to
    ''' one daily base per day counted. Neither amount goes into PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim CapacDias As Integer
        Dim DiasIsr As Double

        Try

            Dim mTRABAJADORr As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODOr As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'Lista los trabajadores vigentes del mes anterior
            CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADORr.Clave.Trim, mPERIODOr.Ejercicio, mPERIODOr.MesAcumula)
            'Lista los trabajadores vigentes del mes actual
            CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADORr.Clave.Trim, mPERIODOr.Ejercicio, mPERIODOr.MesAcumula)

            ' PROCESO: DETERMINA EN QUE MES SE CAPACITA
            If (mCONCEPTOSr("DVIG").Total <> 0 And mCONCEPTOSr("DNOM").Total = 0) Then
                CapacDias = mCONCEPTOSr("DVIG").Total
            ElseIf (mCONCEPTOSr("DVIG").Total = 0 And mCONCEPTOSr("DNOM").Total <> 0) Then
                CapacDias = mCONCEPTOSr("DNOM").Total
            ElseIf (mCONCEPTOSr("DVIG").Total <> 0 And mCONCEPTOSr("DNOM").Total <> 0) Then
                CapacDias = mCONCEPTOSr("DNOM").Total
            End If

            CapacDias = CapacDias + mCONCEPTOSr("SEPD").Total + mCONCEPTOSr("DPEND").Total

            Dim ValesDespensaMensual As Double
            Dim UMA_SM As Double

            ' The ceiling is one daily base per day counted (base * 30 / 30 * days). For example,
            ' a base of 200 and 15 days give 3000.
            UMA_SM = CDbl(IIf(mCONCEPTOSr("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            UMA_SM = UMA_SM * 30
            ValesDespensaMensual = UMA_SM / 30 * CapacDias

            DiasIsr = 0

            mCONCEPTOSr.Item("45").Total = DiasIsr

            Dim ValeDiario As Double
            ' A captured Cap1 is taken as the voucher amount, and all of it is exempt in 49.
            If mCONCEPTOSr.Item("45").Capturado Then
                ' hay dias capturados, se muestran y se calcula (regla nueva que se sacara despues...)
                ValeDiario = mCONCEPTOSr.Item("45").Cap1
                mCONCEPTOSr.Item("45").Total = ValeDiario
                mCONCEPTOSr.Item("49").Total = mCONCEPTOSr.Item("45").Total
                mCONCEPTOSr.Item("EX49").Total = ValeDiario

                mCONCEPTOSr.Item("49").Exento = ValeDiario
                mCONCEPTOSr.Item("49").Gravado = mCONCEPTOSr.Item("49").Total - mCONCEPTOSr.Item("49").Exento

            Else

                Dim Porcentaje As Double
                ' The percentage depends on the first letter of TipoTrabajador: "S" uses
                ' ValesDespensaSp and anything else uses ValesDespensaCp.
                If Mid(mTRABAJADORr.TipoTrabajador.Trim, 1, 1) = "S" Then
                    Porcentaje = gPARAMS02.ValesDespensaSp
                Else
                    Porcentaje = gPARAMS02.ValesDespensaCp
                End If

                ' For example, a daily wage of 400, 15 days and 0.10 give 600, which is under a
                ' ceiling of 3000, so 49 is fully exempt.
                DiasIsr = mTRABAJADORr.SueldoDiario * CapacDias * Porcentaje
                ValeDiario = DiasIsr
                mCONCEPTOSr.Item("45").Total = ValeDiario

                Dim EXENTOS As Double
                EXENTOS = IIf(mCONCEPTOSr("45").Total <= ValesDespensaMensual, mCONCEPTOSr("45").Total, ValesDespensaMensual)

                mCONCEPTOSr.Item("49").Total = mCONCEPTOSr.Item("45").Total
                mCONCEPTOSr.Item("EX49").Total = EXENTOS

                mCONCEPTOSr.Item("49").Exento = EXENTOS
                mCONCEPTOSr.Item("49").Gravado = mCONCEPTOSr.Item("49").Total - mCONCEPTOSr.Item("49").Exento


            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" + mTRABAJADOR.Clave.Trim + "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Voucher complement (concept 45A), fully taxable and added to PGR1. Only company codes "004"
    ''' (when Cap1 is captured) and "006" (category "C", not captured) get a computed amount.
    ''' Otherwise it is 0 or Cap2.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mConcDR As CLS_CONCEPTO
            Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORr As CLS_TRABAJADORc = mTRABAJADOR
            Dim mANUALESr As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPERIODOr As CLS_PERIODO = mPERIODO

            ' The reset means any case not covered below adds 0 to PGR1.
            mCONCEPTOSr.Item("45A").Total = 0

            mTRABAJADORr.LoadKardexBasico()

            Dim Diasmes As Double
            Dim DiasPagados As Double
            Dim DiasAcumulados As Double
            Dim DiasMesCE As Double

            ' Diasmes is the number of days in the month of the period's start date, for example
            ' 28 for February in a non-leap year.
            Diasmes = DateTime.DaysInMonth(Year(mPERIODOr.FechaInicial), Month(mPERIODOr.FechaInicial))
            ' Paid days = DVIG + DVAC + SEPD + DPEND - DAUS + DIASO. The day routines must have
            ' run first.
            DiasPagados = mCONCEPTOSr("DVIG").Total + mCONCEPTOSr("DVAC").Total + mCONCEPTOSr("SEPD").Total + mCONCEPTOSr("DPEND").Total
            DiasPagados = DiasPagados - mCONCEPTOSr.Item("DAUS").Total
            DiasPagados = DiasPagados + mCONCEPTOSr.Item("DIASO").Total

            ' The same formula is applied to the monthly accumulated values, so DiasMesCE covers
            ' the whole month so far.
            DiasAcumulados = mANUALESr("DVIG").AcumuladoMensual + mANUALESr("DVAC").AcumuladoMensual + mANUALESr("SEPD").AcumuladoMensual + mANUALESr("DPEND").AcumuladoMensual
            DiasAcumulados = DiasAcumulados - mANUALESr("DAUS").AcumuladoMensual
            DiasAcumulados = DiasAcumulados + mANUALESr("DIASO").AcumuladoMensual

            DiasMesCE = DiasPagados + DiasAcumulados

            Dim ValeDiario As Double
            Dim ValeMensual As Double

            ValeDiario = CDbl(IIf(mCONCEPTOSr.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

            ' The monthly cap is 30 daily bases rounded to whole units. Math.Round uses banker's
            ' rounding at .5.
            ValeMensual = ValeDiario * 30
            ValeMensual = Math.Round(ValeMensual, 0)

            'PRIMERO SE VERIFICA SI SE CAPTURARON VALES DE DESPENSA
            If mCONCEPTOSr("45A").Capturado Then

                If mCONCEPTOSr("45A").Cap2 <> 0 Then
                    mCONCEPTOSr("45A").Total = mCONCEPTOSr("45A").Cap2
                Else

                    'CLASIFICACION 004 REGLA: guardar la division del neto entre 30 (dias completos) y multiplicar por los dias reales.
                    'PARA LOS DEMAS EMPLEADOS SE HARAN DE MANERA NORMAL
                    If mTRABAJADORr.ClaveCompania.Trim = "004" Then
                        If mTRABAJADORr.CategoriaFactor.Trim = "C" Then
                            mCONCEPTOSr("45A").Total = (mCONCEPTOSr("45A").Cap1 / 30) * DiasPagados
                        Else
                            mCONCEPTOSr("45A").Total = (mCONCEPTOSr("45A").Cap1 / Diasmes) * DiasPagados
                        End If
                    End If

                    ' Only the prorated Cap1 amount is capped. A Cap2 amount is taken as is.
                    If mCONCEPTOSr("45A").Total > ValeMensual Then
                        mCONCEPTOSr("45A").Total = ValeMensual

                    End If
                End If
            ElseIf mTRABAJADORr.ClaveCompania.Trim = "006" Then


                If mTRABAJADORr.CategoriaFactor.Trim = "C" Then
                    'CIA 006 BASE DE CALCULO NO AFECTADA POR SALDO DE DESPENSA
                    mCONCEPTOSr("45A").Total = (mTRABAJADORr.SueldoDiario * 0.1) * DiasMesCE

                    If mCONCEPTOSr("45A").Total > ValeMensual Then
                        mCONCEPTOSr("45A").Total = ValeMensual
                    End If

                End If

            End If

            mConcDR = mCONCEPTOSr.Item("PGR1")
            mConcDR.Total += mCONCEPTOSr("45A").Total

            mCONCEPTOSr("45A").Exento = 0
            mCONCEPTOSr("45A").Gravado = mCONCEPTOSr("45A").Total - mCONCEPTOSr("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Savings-box payout (concept 49Y): the first nonzero capture, or else saldo "64". Without
    ''' that saldo the total is left untouched.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("49Y").Capturado Then
                    If .Item("49Y").Cap1 <> 0 Then
                        .Item("49Y").Total = .Item("49Y").Cap1
                    ElseIf .Item("49Y").Cap2 <> 0 Then
                        .Item("49Y").Total = .Item("49Y").Cap2
                    ElseIf .Item("49Y").Cap3 <> 0 Then
                        .Item("49Y").Total = .Item("49Y").Cap3
                    Else
                        .Item("49Y").Total = 0
                    End If

                Else
                    If mSALDOS.Item("64") IsNot Nothing Then
                        .Item("49Y").Total = mSALDOS("64").Saldo
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try

    End Function
    Public Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mCONCEPTOS
                ' Savings-box interest (concept 49Z) is only set from a capture. It never computes
                ' an amount.
                If .Item("49Z").Capturado Then
                    If .Item("49Z").Cap1 <> 0 Then
                        .Item("49Z").Total = .Item("49Z").Cap1
                    ElseIf .Item("49Z").Cap2 <> 0 Then
                        .Item("49Z").Total = .Item("49Z").Cap2
                    ElseIf .Item("49Z").Cap3 <> 0 Then
                        .Item("49Z").Total = .Item("49Z").Cap3
                    Else
                        .Item("49Z").Total = 0
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Delegates the settlement income tax to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC.
    ''' AplicaPagoSubs comes from the settlement record. It is Overridable so derived classes can
    ''' substitute their own tax routine.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, AplicaPagoSubs As Boolean)

        Try

            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try

    End Function
    Public Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Voucher deduction 53 is Cap1 when captured, otherwise the voucher total of
                ' concept 45 clamped at zero. p_45 must therefore run before this method.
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
    ''' Refund of the savings fund (concept 54B). It uses the first nonzero capture, or a balance
    ''' computed from saldos.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc,
                                      mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim AcumuladoFondoAhorro As Double
            With mCONCEPTOS.Item("54B")
                AcumuladoFondoAhorro = mANUALES("54B").AcumuladoAnual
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

                    ' Total = saldo 54 + saldo 54A (if any) + twice concept 42 - annual 54B
                    ' already accumulated. For example, 5000 + 5000 + 500 - 1000 = 9500. With no
                    ' saldo 54 the total is left untouched, even if 54A exists.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo + If(mSALDOS("54A") IsNot Nothing, mSALDOS("54A").Saldo, 0) + mCONCEPTOS("42").Total * 2 - AcumuladoFondoAhorro

                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function
    Public Function d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim UMA_SM As Double

        Try

            UMA_SM = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS
                'SINDICATO

                .Item("58").Total = 0
                ' The total was zeroed just above, so a worker with no captured 58 and no DVIG
                ' ends with no union fee.
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else

                    If .Item("DVIG").Total <> 0 Then
                        ' A flat fee applies to category "S" with a nonzero configured amount
                        ' outside the listed company codes. It also applies to company "005" at
                        ' any branch other than "005", regardless of category or amount.
                        If (mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012" And mTRABAJADOR.ClaveCompania.Trim <> "009")) Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                        ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                            ' Company "003" pays 3% of the daily wage per DNOM day. For example,
                            ' 400 * 0.03 * 15 = 180.
                            If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                                .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03) * (.Item("DNOM").Total)
                            End If
                            If mTRABAJADOR.ClaveCompania.Trim = "009" And .Item("DNOM").Total > 0 Then

                                ' Company "009" pays twice the configured amount minus the 58A
                                ' amount accumulated this month.
                                .Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - mANUALES("58A").AcumuladoMensual
                            End If
                        End If


                    End If

                End If


            End With


        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR

                ' Applies only to company codes "009" and "012", category "S", with at least one
                ' DNOM day.
                If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso (.CategoriaFactor.Trim = "S" And mCONCEPTOS("DNOM").Total >= 1) Then

                    If mCONCEPTOS.Item("58A").Capturado Then
                        mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                    Else

                        ' Tops the month up to 69. For example, 40 already accumulated gives 29.
                        ' When 69 or more is accumulated, the total is left as it was.
                        If mANUALES("58A").AcumuladoMensual < 69 Then

                            mCONCEPTOS.Item("58A").Total = 69 - mANUALES("58A").AcumuladoMensual

                        End If
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try

    End Function

    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR

                If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso (.CategoriaFactor.Trim = "S" And mCONCEPTOS("DNOM").Total >= 1) Then
                    If mCONCEPTOS.Item("58B").Capturado Then
                        mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                    Else

                        ' The same top-up rule with a monthly target of 5. For example, 2
                        ' accumulated gives 3.
                        If mANUALES("58B").AcumuladoMensual < 5 Then

                            mCONCEPTOS.Item("58B").Total = 5 - mANUALES("58B").AcumuladoMensual

                        End If
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function

    Public Function d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' The housing insurance deduction only applies when concept 56 has a total.
                ' Otherwise it is zeroed.
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        ' Takes the first nonzero capture. With all three zero the fallback Cap1
                        ' is 0.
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
                        ' Tops the bimonthly accumulated amount up to PolizaSeguroInfonavit. For
                        ' example, a policy of 15 with 5 accumulated gives 10.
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

    Public Function d_99_SobreGiroFin_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' The overdraft deduction is only set from a capture. Otherwise the total is left
                ' untouched.
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Counts incapacity days (concept DINCAP) as absence rows of type "I" inside the cut-off
    ''' window, unless a value was captured.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                '3= PAGO DE FINIQUITO y/o LIQUIDACION

                Dim FechaInicio As Date
                Dim FechaFin As Date
                Dim dtAusentismos As System.Data.DataTable
                Dim mCondicion As String
                Dim Total As Integer = 0

                If mCONCEPTOS.Item("DINCAP").Capturado Then
                    mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1

                Else

                    ' TipoCorteIncapacidades "A" uses the cut-off dates. Any other value uses the
                    ' period's own start and end dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaInicio = mPERIODO.FechaCorteInicial
                        FechaFin = mPERIODO.FechaCorteFinal
                    Else
                        FechaInicio = mPERIODO.FechaInicial
                        FechaFin = mPERIODO.FechaFinal
                    End If

                    ' When the last movement date falls inside the window, counting starts there.
                    ' This keeps days before a re-entry out of the count.
                    If .FechaUltimoMov >= FechaInicio And .FechaUltimoMov <= FechaFin Then
                        FechaInicio = .FechaUltimoMov
                    End If

                    dtAusentismos = mTRABAJADOR.GetAusentismos()
                    If Not dtAusentismos Is Nothing Then
                        ' Each matching row counts as one day. The date literals use the
                        ' #MM/dd/yyyy# form that DataTable filters expect.
                        mCondicion = "(fecha_ausentismo>=#" & Format(FechaInicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(FechaFin, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                        Total = dtAusentismos.Select(mCondicion).Length
                    End If
                    mCONCEPTOS.Item("DINCAP").Total = Total

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts unjustified absences (concept DIASF) from the global gdtFALTAS table, matched by
    ''' worker key. It only does so when PagoVigencia is "NO". Otherwise nothing is written unless
    ''' DIASF was captured.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                '3= PAGO DE FINIQUITO y/o LIQUIDACION

                Dim FechaInicio As Date
                Dim FechaFin As Date

                Dim Total As Integer = 0
                Dim mCondicion As String


                If mCONCEPTOS.Item("DIASF").Capturado Then
                    mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1

                Else


                    If gPARAMS02.PagoVigencia = "NO" Then

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FechaInicio = mPERIODO.FechaCorteInicial
                            FechaFin = mPERIODO.FechaCorteFinal
                        Else
                            FechaInicio = mPERIODO.FechaInicial
                            FechaFin = mPERIODO.FechaFinal
                        End If

                        If .FechaUltimoMov >= FechaInicio And .FechaUltimoMov <= FechaFin Then
                            FechaInicio = .FechaUltimoMov
                        End If

                        mCondicion = "(cve146='" & mTRABAJADOR.Clave.Trim & "')"

                        ' The count includes every row for the worker in gdtFALTAS.
                        Total = MOD_TABLAS.gdtFALTAS.Select(mCondicion).Length
                        ' Payroll type "1" is limited to 6 absences. For example, 8 rows give 6.
                        If .ClaveTipoNomina.Trim = "1" And Total > 6 Then
                            Total = 6
                        End If

                        mCONCEPTOS.Item("DIASF").Cap1 = Total
                        mCONCEPTOS.Item("DIASF").Total = Total

                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Worked days (concept DVIG) for the settlement: a nonzero or captured Cap1 wins, otherwise
    ''' days worked minus DVAC. DVAC must be set before this runs.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                mANUALES As CLS_COLLECTION_CONCEPTOS,
                                mSALDOS As CLS_SALDOS_COLLECTION,
                                mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mTRABAJADORr As CLS_TRABAJADORc = Nothing

        Try
            With mTRABAJADOR
                mTRABAJADORr = mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        '*******************			"DVIG" DIAS TRABAJADOS			*****************************
                        '3= PAGO DE FINIQUITO y/o LIQUIDACION

                        If Not (.Item("DVIG").Cap1 = 0) Or .Item("DVIG").Capturado Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1

                        ElseIf gPARAMS02.PagoConfianza = True Then

                            ' With PagoConfianza, non-"SA" workers in a month-end period are
                            ' limited to 15 days. For example, a period of 16 days with 20 days
                            ' worked and 3 vacation days gives 15 - 3 = 12.
                            If mTRABAJADORr.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then

                                If mPERIODO.Dias >= 15 And mTRABAJADORr.DiasTrabajados > 15 Then
                                    .Item("DVIG").Total = 15 - .Item("DVAC").Total
                                Else
                                    .Item("DVIG").Total = mTRABAJADORr.DiasTrabajados - .Item("DVAC").Total
                                End If

                            Else
                                .Item("DVIG").Total = mTRABAJADORr.DiasTrabajados - .Item("DVAC").Total
                            End If

                        Else
                            .Item("DVIG").Total = mTRABAJADORr.DiasTrabajados - .Item("DVAC").Total
                        End If

                        ' Large DVAC values are clamped so DVIG never ends negative here.
                        If .Item("DVIG").Total < 0 Then
                            .Item("DVIG").Total = 0
                        End If


                    End With

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE inside the period's cut-off window into
    ''' DAUS, then subtracts them from DVIG. DVIG must already be set, and each extra call subtracts
    ''' again.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            Dim mTRABAJADORr As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOr As CLS_PERIODO = mPERIODO
            Dim Mes As Integer
            Dim Anio As Integer
            Dim FechaCorteI As Date
            Dim FechaCorteF As Date

            'Tomar mes anterior para corte 23/los .. al 22 del siguiente mes
            Mes = mPERIODOr.FechaCorteFinal.Month.ToString - 1
            Anio = mPERIODOr.FechaCorteFinal.Year.ToString
            If Mes <= 0 Then
                Mes = 12
                Anio = Anio - 1
            End If
            FechaCorteI = CDate("23/" & (Mes).ToString & "/" & Anio)
            FechaCorteF = CDate("22/" & (mPERIODOr.FechaCorteFinal.Month.ToString) & "/" & (mPERIODOr.FechaCorteFinal.Year.ToString))

            Dim dtAusentismos As System.Data.DataTable
            Dim mCondicion As String
            Dim mDiasAusentismo As Integer

            dtAusentismos = mTRABAJADORr.GetAusentismos()
            If Not dtAusentismos Is Nothing Then
                ' The filter uses the period's FechaCorteInicial and FechaCorteFinal directly,
                ' with one day per matching row.
                mCondicion = "(fecha_ausentismo>=#" & Format(mPERIODOr.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODOr.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                mDiasAusentismo = dtAusentismos.Select(mCondicion).Length
            End If

            mCONCEPTOSr.Item("DAUS").Total = 0
            mCONCEPTOSr.Item("DAUS").Total = mDiasAusentismo

            ' For example, DVIG 15 with 2 absences becomes 13. The result is clamped at 0 below.
            mCONCEPTOSr.Item("DVIG").Total -= mCONCEPTOSr.Item("DAUS").Total

            If mCONCEPTOSr.Item("DVIG").Total < 0 Then
                mCONCEPTOSr.Item("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '********************    E06 TOTAL EN EFECTIVO PERCEPCIONES MENOS DESCUENTOS                                *********************
            Dim amonto As Double

            With mCONCEPTOS
                ' Net pay is perceptions minus deductions, rounded to whole units. The cents
                ' difference is recorded as a rounding concept.
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                'CALCULA EFECTIVO
                amonto = Math.Round(.Item("TOTA").Total, 0)
                ' REDO = exact - rounded, kept to two decimals. For example, 1234.56 rounds to
                ' 1235, giving REDO -0.44.
                Dim mRedondeo As Double = .Item("TOTA").Total - amonto
                mRedondeo = Math.Round(mRedondeo, 2)
                .Item("REDO").Total = mRedondeo
                .Item("TOTA").Total = amonto
                ' Adding REDO to DEDU keeps PERC - DEDU equal to the rounded TOTA. For example,
                ' DEDU falls by 0.44, so the net becomes 1235. A total ending in .5 rounds to the
                ' even neighbour.
                .Item("DEDU").Total += .Item("REDO").Total
            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try

    End Function


    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Delegates the exemption split for the indemnity concepts to
        ' MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_. It runs after p_32, p_32A and p_33 have set
        ' their totals.
        Try

            '********************    EXENTOS POR MONTO   (23-04-2009)    ****************************************************************

            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs the whole settlement for one worker on the shared collections. The order matters: days
    ''' first, then perceptions, the perception totals before tax, deductions, provisions, and last
    ''' the cheque totals. An exception thrown directly in this method stops the remaining steps.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc,
                                  mPERIODO As CLS_PERIODO,
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  mSALDOS As CLS_SALDOS_COLLECTION,
                                  mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                  mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mFINIQUITO As CLS_FINIQUITO,
                                  LiqPrestamos As Boolean)

        Try

            'Calcula los dias

            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Absence day counts come first because DAUS, DVIG, DNOM and the pay concepts read
            ' them.
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' DVAC is computed before DVIG, because worked days subtract vacation days.
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The seventh day is only computed for "SEMANAL" periods whose payroll type is not
            ' "6".
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If


            '------------------------------ASIGNACION DE CONCEPTOS PARA FINIQUITOS---------------------------------------------

            'carga los conceptos del kardex los trata como NUEVOS INGRESOS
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

            'PERCEPCIONES GRAVADAS---------------------------------------------------------------------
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
            ' p_20A_VacacionesProporcion must precede p_21_PRIMA_VACACIONAL_FIN_, since it decides
            ' whether concept 21 counts as captured.
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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
            ' Runs after every indemnity total (32, 32A, 33) has been set.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'PERCEPCIONES EXENTAS---------------------------------------------------------------------
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_40B_PREMIO_PUNTUALIDAD_A_FIN_ adds 40B to PGR1 before
            ' p_41C_PREMIO_ASISTENCIA_CC_FIN_ adds the 41C amount to the total of 40B.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_45_ValesDespensa_FIN sets concept 45, which d_53_VALES_DESPENSA_FIN reads later.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Extra perceptions are applied and the perception, exempt and PGR1 totals are summed
            ' before the tax step uses them.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' Tax is computed only after PGR1 holds every taxable part added by the perception
            ' routines.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The housing credit and housing insurance deductions only run when the worker has
            ' worked days left.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            End If

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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
            ' The perception and deduction totals are summed again after all deductions and
            ' provisions, before the cheque amount is derived.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' The error is only shown. Concepts computed before the failure remain in the
            ' collections.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

End Class
