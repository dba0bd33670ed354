' Computes payroll amounts for overtime, fixed overtime, double shifts, a bonus, worked holidays,
' worked rest days and Sunday premium, writing Total, Exento and Gravado into a collection of
' concepts keyed by code. p_10_HORAS_EXTRAS_ groups time rows by week, splits each week's hours
' into double and triple portions, and passes them to the SUB_ helpers. Each helper returns a
' Double array holding the total, the exempt part, a taxable part and a running exempt amount. The
' running amount (AcumXd) goes from the overtime helper to the holiday helper and then to the
' rest-day helper, so one weekly exemption is shared among them. p_10C_HORAS_EXTRAS_FIJAS_ reads
' the Exento values that p_10 leaves on concepts 10, 17 and 18, so p_10 must run first. Every
' method catches its own exceptions and shows them in a message box instead of raising them.
Imports System.Windows.Forms

Partial Public Class CLS_CBMAESTROS
    Implements I_FORMULARIO

#Region " SUBS NOMINA "
    ''' <summary>
    ''' Recalculates concepts 10, EX10 and 11 on each call and adds to concepts 17, 18, EX17, EX18
    ''' and EXEN. Cap1 of 10 and 11, and every field of 17 and 18, are added to without being reset
    ''' here, so the values they held before the call carry into the result.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' With no time rows, no concept is touched and the function returns Nothing.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim Horas As CLS_TIEMPoEXTRA
                    Dim Horas_totales As CLS_TIEMPoEXTRA
                    Dim HorasSemanas As CLS_TIEMPoEXTRA_COLLECTION
                    Dim resXd As Double()
                    Dim resXt As Double()
                    Dim resD As Double()
                    Dim resDes As Double()
                    Dim cont_Nrexentos As Double
                    Dim AcumXd As Double
                    Dim ClaveMaxs As Integer
                    Dim numSemana As Integer
                    ' Zeroing these first means a second call does not add this period's overtime
                    ' on top of the first call's result.
                    .Item("10").Total = 0
                    .Item("10").Exento = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    AcumXd = 0

                    HorasSemanas = New CLS_TIEMPoEXTRA_COLLECTION

                    ' Entries are merged into one weekly record only when they come one after
                    ' another with the same Semana, so mCONCEPTOSHrs is expected ordered by week;
                    ' a week with any row marked truncated is truncated. numSemana counts entries,
                    ' not distinct weeks.
                    numSemana = 0 : For Each Horas In mCONCEPTOSHrs
                        numSemana += 1
                        ' ClaveMaxs holds the previous entry's week and starts at 0, so a first
                        ' entry with Semana 0 takes the lookup branch against an empty
                        ' HorasSemanas.
                        If Horas.Semana <> ClaveMaxs Then
                            Horas_totales = New CLS_TIEMPoEXTRA
                            ' The week number as a string is the key that the Else branch uses
                            ' with HorasSemanas.Item to find this record again.
                            Horas_totales.ClaveConcepto = Horas.Semana.ToString
                        Else
                            Horas_totales = HorasSemanas.Item(Horas.Semana.ToString)
                        End If
                        Horas_totales.DescansoActuales += Horas.DescansoActuales
                        Horas_totales.DescansoAnteriores += Horas.DescansoAnteriores
                        Horas_totales.DescansoTotal += Horas.DescansoTotal
                        Horas_totales.FestivoActual += Horas.FestivoActual
                        Horas_totales.FestivoAnteriores += Horas.FestivoAnteriores
                        Horas_totales.FestivoTotal += Horas.FestivoTotal
                        Horas_totales.HorasExtraActuales += Horas.HorasExtraActuales
                        Horas_totales.HorasExtraAnteriores += Horas.HorasExtraAnteriores
                        Horas_totales.HorasExtraTotales += Horas.HorasExtraTotales
                        Horas_totales.HorasExtra_fijas += Horas.HorasExtra_fijas

                        Horas_totales.ClavePeriodo = Horas.ClavePeriodo
                        Horas_totales.Semana = Horas.Semana
                        Horas_totales.IsSemanaTrunca = Horas_totales.IsSemanaTrunca Or Horas.IsSemanaTrunca
                        ' Only a new week is added. Later rows of the same week are summed into
                        ' the record fetched by key in the Else branch.
                        If Horas.Semana <> ClaveMaxs Then HorasSemanas.Add(Horas_totales)
                        ClaveMaxs = Horas.Semana
                    Next : ClaveMaxs = 0

                    ' The Exento_UMA flag of concept 10 picks the daily base for the whole run:
                    ' UMA when set, otherwise the minimum wage.
                    Dim mUma As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim Ndias As Integer

                    For Each Horas In HorasSemanas

                        ' The weekly cap is 10 daily bases for categories that begin with "Q" and
                        ' 5 for the rest. With a base of 100 this gives 1000 or 500, and it is
                        ' recomputed for every week, so any unused cap does not carry over.
                        Ndias = IIf(Mid$(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        Dim mMontoMaxUma = mUma * Ndias

                        ' AcumXd restarts when the week differs from the last week that was paid.
                        ' ClaveMaxs is set only for weeks that are not truncated.
                        If Horas.Semana <> ClaveMaxs Then AcumXd = 0
                        ' SUB_DESCANSO_ multiplies its cap by this value, one per week. SUB_FESTIVO_
                        ' replaces it with its own day count.
                        cont_Nrexentos = 1
                        Dim limite As Integer = IIf(Mid$(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                        ' The split threshold is 9 whatever the category. A week with 12 actual
                        ' hours gives 9 double and 3 triple hours, and 7 hours gives 7 double and
                        ' 0 triple. The split is added to any double or triple hours already on
                        ' the weekly record.
                        limite = 9

                        '===============================================================================================
                        Horas.HorasExtraDobles += IIf(Horas.HorasExtraActuales >= limite, limite, Horas.HorasExtraActuales)
                        Horas.HorasExtraTriples += IIf(Horas.HorasExtraActuales >= limite, Horas.HorasExtraActuales - limite, 0)
                        '===============================================================================================
                        If Not Horas.IsSemanaTrunca Then
                            ' Only weeks that are not truncated are paid, so a truncated week adds
                            ' nothing to any concept. The result indexes are 0 for total, 1 for
                            ' exempt and 3 for the running exempt amount, which is capped.
                            resXd = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas.HorasExtraDobles, 0, cont_Nrexentos, AcumXd, .Item("10").Exento_UMA)
                            .Item("10").Cap1 += Horas.HorasExtraDobles
                            .Item("10").Total += resXd(0)
                            .Item("10").Exento += resXd(1)
                            ' Gravado is derived from the running totals, not from resXd(2), so it
                            ' stays equal to Total minus Exento even after the exempt part has
                            ' been clamped.
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            .Item("EX10").Total += resXd(1)
                            ' A helper returns all zeros when it gets no hours, and this check
                            ' then keeps the earlier running amount instead of clearing it.
                            If resXd(3) <> 0 Then AcumXd = resXd(3)
                            Dim exen = resXd(1)
                            ' The remaining cap is tracked locally. For example, a cap of 500 and
                            ' 200 exempt leave 300. An exempt amount equal to or above the cap
                            ' leaves 0.
                            If exen >= mMontoMaxUma Then
                                mMontoMaxUma = 0
                            Else
                                mMontoMaxUma -= resXd(1)
                                mMontoMaxUma = IIf(mMontoMaxUma <= 0, 0, mMontoMaxUma)
                            End If
                            '===============================================================================================
                            resXt = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas.HorasExtraTriples)
                            ' Triple hours change only Cap1 and Total of concept 11. The helper's
                            ' exempt slot is never filled, so these amounts are fully taxable.
                            .Item("11").Cap1 += Horas.HorasExtraTriples
                            .Item("11").Total += resXt(0)
                            '===============================================================================================

                            resD = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Horas.FestivoActual, 0, cont_Nrexentos, AcumXd, .Item("17").Exento_UMA)
                            ' The holiday helper gets the AcumXd left by overtime, so holiday
                            ' exemption shares the same weekly running amount. It uses concept
                            ' 17's own Exento_UMA flag for its base.
                            .Item("17").Cap1 += Horas.FestivoActual
                            .Item("17").Total += resD(0)
                            .Item("17").Exento += resD(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            .Item("EX17").Total += resD(1)
                            If resD(3) <> 0 Then AcumXd = resD(3)
                            exen = resD(1)
                            ' Unlike the overtime step, a zero holiday exemption can still use up
                            ' the remaining cap when concept 17 has a nonzero Total.
                            If exen >= mMontoMaxUma Then
                                If mMontoMaxUma > 0 Then
                                    mMontoMaxUma = 0
                                ElseIf .Item("17").Total <> 0 Then
                                    mMontoMaxUma = 0
                                End If
                            ElseIf exen <> 0 Then
                                mMontoMaxUma -= exen
                                mMontoMaxUma = IIf(mMontoMaxUma <= 0, 0, mMontoMaxUma)
                            ElseIf .Item("17").Total <> 0 Then
                                mMontoMaxUma = 0
                            End If

                            ' Rest days get the running amount left by both overtime and holidays,
                            ' and with cont_Nrexentos at 1 their cap is 5 daily bases.
                            resDes = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Horas.DescansoActuales, 0, cont_Nrexentos, AcumXd, .Item("18").Exento_UMA)
                            .Item("18").Cap1 += Horas.DescansoActuales
                            .Item("18").Total += resDes(0)
                            .Item("18").Exento += resDes(1)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            .Item("EX18").Total += resDes(1)
                            If resDes(3) <> 0 Then AcumXd = resDes(3)
                            exen = resDes(1)
                            If exen >= mMontoMaxUma Then
                                mMontoMaxUma = 0
                            Else
                                mMontoMaxUma -= resDes(1)
                                mMontoMaxUma = IIf(mMontoMaxUma <= 0, 0, mMontoMaxUma)
                            End If
                            ' Recording the week here is what lets the next paid week reset
                            ' AcumXd.
                            ClaveMaxs = Horas.Semana
                        End If
                    Next

                    ' EX17 and EX18 are added as they stand, including what the loop added. EXEN is
                    ' not reset, so it collects exempt amounts from several concepts.
                    .Item("EXEN").Total += .Item("EX10").Total
                    ' These additions run once, after all weeks are done.
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With
            End With
        Catch ex As Exception
            ' An exception stops the loop partway, so the concepts keep whatever was added before
            ' the error.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays double time at SueldoDiario / 8 * 2 per hour. For example, a salary of 400 and 9 hours
    ''' give 900. With a base of 100, a non-"Q" category and a minimum wage of 250, the cap is 500.
    ''' Half the total, 450, is at or under 500, so 450 is exempt and 450 taxable, and the running
    ''' amount becomes 450. If AcumEx is 100, then 100 + 450 = 550 is over 500, so the exempt part
    ''' drops to 400 and the running amount is set to 500.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Montos(4) As Double
        Dim mMontoMaxUma As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    ' With zero or negative hours the array is returned with every slot at 0.
                    If Horas > 0 Then
                        'HORAS EXTRAS DOBLES Y TRIPLES
                        Dim mUma As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim Ndias As Double = IIf(Mid$(.Categoria, 1, 1) = "Q", 10, 5)
                        mMontoMaxUma = mUma * Ndias

                        Montos(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas

                        ' When the salary is at or below the minimum wage, the whole amount is
                        ' first treated as exempt. The accumulation check below can still cut it,
                        ' and slot 2 then stays 0.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            Montos(1) = Montos(0) : Montos(3) = Montos(0)
                        ElseIf Montos(0) / 2 <= mMontoMaxUma Then  'aqui es menor o igual
                            Montos(1) = Montos(0) / 2 : Montos(2) = Montos(0) / 2 : Montos(3) = Montos(0) / 2
                        Else

                            Montos(1) = mMontoMaxUma
                            Montos(2) = Montos(0) - mMontoMaxUma : Montos(3) = mMontoMaxUma
                        End If

                        ' This clamp changes slot 1 but not slot 2, so callers take the taxable
                        ' part as total minus exempt.
                        If AcumEx + Montos(3) > mMontoMaxUma Then
                            Montos(1) = mMontoMaxUma - AcumEx
                            If Montos(1) < 0 Then Montos(1) = 0
                            Montos(3) = mMontoMaxUma
                        Else
                            Montos(3) = AcumEx + Montos(3)
                        End If
                    End If
                    ' If an exception occurs, the message is shown and the function returns
                    ' Nothing. Indexing that result then fails in the caller.
                    Return Montos
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays triple time at SueldoDiario / 8 * 3 per hour. A salary of 400 and 3 hours give 450,
    ''' stored in slots 0 and 2. Slots 1 and 3 stay 0, so none of it is exempt.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim Montos(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Montos(0) = .SueldoDiario / 8 * 3 * Horas

                    Montos(2) = Montos(0)

                    Montos(2) = Montos(0)
                End If
                Return Montos
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays a worked holiday at twice the daily salary per day, with a cap of 5 daily bases per
    ''' started day. The incoming nExentos is overwritten by the day count rounded up, so 1.5 days
    ''' count as 2. Example: a base of 100, a salary of 400 and 1.5 days give a total of 1200 and a
    ''' cap of 1000. Half the total is 600, which is under 1000, so 600 is exempt, unless AcumEx
    ''' pushes the running amount past 1000.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Montos(4) As Double
        Dim mMontoMaxUma As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim mUma As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Dias is truncated as a Decimal. Any fractional part adds one more exempt
                    ' day, and a whole number is left as it is.
                    nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    '"5" checar cuantos dias exentos son DEFINIDO EN LA LEY FedeRALs 
                    mMontoMaxUma = mUma * 5 * nExentos
                    Montos(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Montos(1) = Montos(0) : Montos(3) = Montos(0)
                    ElseIf Montos(0) / 2 <= mMontoMaxUma Then  'aqui es menor o igual
                        Montos(1) = Montos(0) / 2 : Montos(2) = Montos(0) / 2 : Montos(3) = Montos(0) / 2
                    Else

                        Montos(1) = mMontoMaxUma
                        Montos(2) = Montos(0) - mMontoMaxUma : Montos(3) = mMontoMaxUma
                    End If

                    If AcumEx + Montos(3) > mMontoMaxUma Then
                        Montos(1) = mMontoMaxUma - AcumEx
                        If Montos(1) < 0 Then Montos(1) = 0
                        Montos(3) = mMontoMaxUma
                    Else
                        Montos(3) = AcumEx + Montos(3)
                    End If
                End If
                Return Montos
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same arithmetic as SUB_FESTIVO_ except for the cap. Example: a base of 100, a cap
    ''' of 500, a salary of 400 and 1 day give 800. Half is 400, but with an AcumEx of 300 the
    ''' running amount would reach 700, so only 200 is exempt and the running amount becomes 500.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Montos(4) As Double
        Dim mMontoMaxUma As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    ' The cap is 5 daily bases times nExentos, which comes from the caller as
                    ' one per week.
                    mMontoMaxUma = (IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5) * nExentos
                    Montos(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Montos(1) = Montos(0) : Montos(3) = Montos(0)
                    ElseIf Montos(0) / 2 <= mMontoMaxUma Then  'aqui es menor o igual
                        Montos(1) = Montos(0) / 2 : Montos(2) = Montos(0) / 2 : Montos(3) = Montos(0) / 2
                    Else

                        Montos(1) = mMontoMaxUma
                        Montos(2) = Montos(0) - mMontoMaxUma : Montos(3) = mMontoMaxUma
                    End If

                    If AcumEx + Montos(3) > mMontoMaxUma Then
                        Montos(1) = mMontoMaxUma - AcumEx
                        If Montos(1) < 0 Then Montos(1) = 0
                        Montos(3) = mMontoMaxUma
                    Else
                        Montos(3) = AcumEx + Montos(3)
                    End If
                End If
                Return Montos
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays fixed overtime at SueldoDiario / 7 * 2 per hour against a flat cap of 5 daily bases.
    ''' Slot 3 takes no account of AcumEx and holds only this call's exempt amount. Example: a
    ''' salary of 350 and 10 hours give 1000. Half is 500, which is not above a 500 cap, so 500 is
    ''' exempt.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Montos(4) As Double
        Dim mMontoMaxUma As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    'HORAS EXTRAS DOBLES Y TRIPLES
                    mMontoMaxUma = (IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5)


                    Montos(0) = .SueldoDiario / 7 * 2 * Horas

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Montos(1) = Montos(0) : Montos(3) = Montos(0)
                    ElseIf Montos(0) / 2 <= mMontoMaxUma Then  'aqui es menor o igual
                        Montos(1) = Montos(0) / 2 : Montos(2) = Montos(0) / 2 : Montos(3) = Montos(0) / 2
                    Else

                        Montos(1) = mMontoMaxUma
                        Montos(2) = Montos(0) - mMontoMaxUma : Montos(3) = mMontoMaxUma
                    End If
                End If
                Return Montos

            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs only when concept 10C is captured, and otherwise leaves it unchanged. The total is Cap1
    ''' hours at SueldoDiario / 7 * 2. The AplicaUma text "SI" picks UMA as the base, and any other
    ''' text picks the minimum wage.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("10C").Capturado Then
                        .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2

                        .Item("10C").Exento = 0
                        .Item("10C").Gravado = 0
                        Dim mUma, mMontoMaxUma As Double
                        mUma = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        mMontoMaxUma = mUma * 5
                        If .Item("10C").Total <> 0 Then
                            ' The test for full exemption compares the salary with the chosen base
                            ' itself. The SUB_ helpers always compare with the minimum wage.
                            If mTRABAJADOR.SueldoDiario <= mUma Then
                                .Item("10C").Exento = .Item("10C").Total
                                .Item("10C").Gravado = 0
                            Else
                                If .Item("10C").Total / 2 <= mMontoMaxUma Then
                                    .Item("10C").Exento = .Item("10C").Total / 2
                                    .Item("10C").Gravado = .Item("10C").Total / 2
                                Else
                                    .Item("10C").Exento = mMontoMaxUma
                                    .Item("10C").Gravado = .Item("10C").Total - mMontoMaxUma
                                End If
                                ' The exempt amounts p_10 left on concepts 10, 17 and 18 decide
                                ' this step. With a cap of 500, combined exempt amounts of 520
                                ' make 10C fully taxable. Amounts of 480 leave 10C's own exemption
                                ' in place, even though the sum then passes the cap.
                                Dim exen = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                                If exen > mMontoMaxUma Then .Item("10C").Exento = 0 : .Item("10C").Gravado = .Item("10C").Total
                            End If
                            ' Both are added to, so calling this twice counts the exemption twice.
                            .Item("EX10").Total += .Item("10C").Exento
                            .Item("EXEN").Total += .Item("10C").Exento

                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays a double shift at twice the daily salary per Cap1 day, plus the flat amount in Cap2.
    ''' The whole result is taxable. When the concept is captured and Cap1 is 0 the base part is 0,
    ''' which is what the uncaptured formula gives as well.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    ' SUELDO DOBLE 
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                '.................................
                'SUMANDO EL PAGO DOBLE TURNO DESCANSO
                '....................................
                .Item("15").Total += .Item("15").Cap2

                ' PGR1 is added to and not replaced, so it collects this concept on each call.
                .Item("PGR1").Total += .Item("15").Total

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured bonus takes Cap2 as its total. When it is not captured, the existing Total is
    ''' kept. Either way it is fully taxable.
    ''' </summary>
    Public Function p_16_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("16").Capturado Then
                    .Item("16").Total = .Item("16").Cap2

                End If
                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_16_BONO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is Cap1 days at twice the daily salary plus Cap2. Exento is cleared and Gravado is
    ''' left as it was. This overwrites any Total that p_10_HORAS_EXTRAS_ added to concept 17.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim mMontoMaxUma As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    .Item("17").Exento = 0

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Works the same way for concept 18: Cap1 days at double salary plus Cap2, with Exento cleared
    ''' and Gravado untouched.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim mMontoMaxUma As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                    .Item("18").Exento = 0

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sunday premium is days × SueldoDiario × gPARAMS02.PrimaDominical, exempt up to one daily
    ''' base per day. Cap2 days take precedence and skip the exclusion checks. Example: a salary of
    ''' 500, a factor of 0.25, 2 days and a base of 100 give 250. That is above 200, so 200 is
    ''' exempt and 50 taxable. EX19 is assigned, not added to.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS


                    ' Nothing changes unless the concept is captured or one of the day counts is
                    ' nonzero.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        If .Item("19").Cap2 <> 0 Then


                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            'LA PRIMA DOMINICAL POR LEY NO INCLUYE BONO


                            Dim mMontoMaxUma As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            If .Item("19").Total > mMontoMaxUma * .Item("19").Cap2 Then
                                .Item("EX19").Total = mMontoMaxUma * .Item("19").Cap2
                                .Item("19").Exento = mMontoMaxUma * .Item("19").Cap2
                                .Item("19").Gravado = (.Item("19").Total - .Item("19").Exento)
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If

                        Else

                            If .Item("19").Cap1 <> 0 Then

                                ' Each exclusion list is searched for the value wrapped in commas,
                                ' so a list must be stored as ",A,B," for its first and last
                                ' entries to match. A match clears Capturado and exits without
                                ' changing any amount.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                                ' Workers with Sunday as either rest day get no premium on the
                                ' Cap1 path. The comparison is against "DOMINGO" after trimming
                                ' and is case-sensitive.
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : Exit Function
                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                'LA PRIMA DOMINICAL POR LEY NO INCLUYE BONO

                                Dim mMontoMaxUma As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                                If .Item("19").Total > mMontoMaxUma * .Item("19").Cap1 Then
                                    .Item("EX19").Total = mMontoMaxUma * .Item("19").Cap1
                                    .Item("19").Exento = mMontoMaxUma * .Item("19").Cap1
                                    .Item("19").Gravado = (.Item("19").Total - .Item("19").Exento)
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            End If

                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            ' The error is shown and the concept keeps whatever values were set before it.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

#End Region
End Class
