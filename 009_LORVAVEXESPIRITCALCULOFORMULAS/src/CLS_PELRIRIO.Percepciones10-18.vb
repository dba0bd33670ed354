' Computes overtime, double-shift, worked-holiday and worked-rest-day pay for one worker and
' period, splitting each amount into exempt and taxed parts in a shared concept collection keyed
' by codes such as "10", "11", "17", "18", "10C" and their "EX" counterparts. p_10_HORAS_EXTRAS_
' first merges consecutive time entries of the same week into one record per week. For each
' non-truncated week it then calls the private SUB_ helpers, which return Double arrays whose slot
' 0 holds the pay, with exempt and taxed parts in the later slots. A per-week exempt cap is used
' up in a fixed order (doubles, holiday, rest day, fixed hours), so reordering the blocks changes
' which concept receives the exemption. p_15, p_17 and p_18 work directly from captured
' quantities; p_17 and p_18 assign their exempt fields, so their order relative to
' p_10_HORAS_EXTRAS_ decides which figures remain. Errors are shown in a message box and not
' rethrown.
Imports MinetraLogic
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.UTILERIAS.BD

Partial Public Class CLS_PELRIRIO
    Implements I_FORMULARIO

#Region "OBTENER DATOS DEL TRABAJADORES"
    ''' <summary>
    ''' Returns nothing; all results are written into mCONCEPTOS. Exits without touching any concept
    ''' when mCONCEPTOSHrs is Nothing.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            If mCONCEPTOSHrs Is Nothing Then
                Exit Function
            End If

            Dim lPeriodo As CLS_PERIODO = mPERIODO
            Dim mTiempoExtra As CLS_TIEMPoEXTRA

            Dim lConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Only concepts 10, EX10 and 11 are zeroed here, so 17, 18, 10C, EX17, EX18 and EXEN
            ' are added onto whatever values they hold on entry, and a second call in the same run
            ' adds those amounts again.
            lConceptos("10").Total = 0
            lConceptos("EX10").Total = 0

            lConceptos("11").Total = 0
            Dim Acum_Ex_Anteriores As Double = 0

            Dim mTiempoExtraColl As New CLS_TIEMPoEXTRA_COLLECTION
            Dim mTiempoSemanaTempCal As CLS_TIEMPoEXTRA
            Dim i, UltimaSemana As Integer
            mTiempoSemanaTempCal = Nothing
            UltimaSemana = 0
            'Agrupar los datos por semana
            For Each mTiempoExtra In mCONCEPTOSHrs
                i = i + 1

                ' A new weekly record, keyed by the week number as text, is started whenever the
                ' week differs from the previous entry's; otherwise the record already added under
                ' that key is fetched. Only consecutive entries merge, so the input must be
                ' ordered by week for each week to end up in a single record.
                If mTiempoExtra.Semana <> UltimaSemana Then
                    mTiempoSemanaTempCal = New CLS_TIEMPoEXTRA
                    mTiempoSemanaTempCal.ClaveConcepto = mTiempoExtra.Semana.ToString
                Else
                    mTiempoSemanaTempCal = mTiempoExtraColl.Item(mTiempoExtra.Semana.ToString)
                End If


                ' Hour and day quantities are summed across the week's entries, while ClavePeriodo
                ' and Semana take the last entry's values.
                mTiempoSemanaTempCal.DescansoActuales += mTiempoExtra.DescansoActuales
                mTiempoSemanaTempCal.DescansoAnteriores += mTiempoExtra.DescansoAnteriores
                mTiempoSemanaTempCal.DescansoTotal += mTiempoExtra.DescansoTotal

                mTiempoSemanaTempCal.FestivoActual += mTiempoExtra.FestivoActual
                mTiempoSemanaTempCal.FestivoAnteriores += mTiempoExtra.FestivoAnteriores
                mTiempoSemanaTempCal.FestivoTotal += mTiempoExtra.FestivoTotal

                mTiempoSemanaTempCal.HorasExtraActuales += mTiempoExtra.HorasExtraActuales
                mTiempoSemanaTempCal.HorasExtraAnteriores += mTiempoExtra.HorasExtraAnteriores
                mTiempoSemanaTempCal.HorasExtraTotales += mTiempoExtra.HorasExtraTotales

                mTiempoSemanaTempCal.HorasExtra_fijas += mTiempoExtra.HorasExtra_fijas

                mTiempoSemanaTempCal.ClavePeriodo = mTiempoExtra.ClavePeriodo
                mTiempoSemanaTempCal.Semana = mTiempoExtra.Semana
                ' The week counts as truncated if any one of its entries is.
                mTiempoSemanaTempCal.IsSemanaTrunca = mTiempoSemanaTempCal.IsSemanaTrunca Or mTiempoExtra.IsSemanaTrunca
                ' Added only when the record was created on this pass, so a week is not inserted
                ' twice.
                If mTiempoExtra.Semana <> UltimaSemana Then mTiempoExtraColl.Add(mTiempoSemanaTempCal)
                UltimaSemana = mTiempoExtra.Semana

            Next
            '++++++++++++++
            UltimaSemana = 0
            ' Exemption base: the daily UMA value when concept 10 is flagged Exento_UMA, otherwise
            ' the minimum wage from gPARAMS02.
            Dim mExento As Double = IIf(lConceptos("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim ValorConceptos As Double() 'HORAS EXTRAS DOBLES
            Dim ValorConceptos1 As Double() 'HORAS EXTRAS TRIPLES
            Dim ValorConceptos2 As Double() 'DESCANSO
            Dim ValorConceptos3 As Double() 'FESTIVO
            Dim ValorConceptos4 As Double() 'HORAS EXTRAS FIJAS
            Dim NumeroExetos As Integer
            Dim NumExentosAcumulados As Double
            Dim L As Double
            Dim ValorCat As Integer
            Dim LimitExentosDobles As Double
            With lConceptos
                For Each mTiempoExtra In mTiempoExtraColl

                    'MAXIMO LIMITE DE EXENTOS
                    ValorCat = IIf(Mid(lPeriodo.Categoria, 1, 1) = "Q", 10, 5)


                    ' The weekly exempt cap is reset for each week and shared by the four blocks
                    ' below, which draw from it in order. Example: base 100 and a category
                    ' starting with Q gives 100 × 10 = 1000; any other category gives 500.
                    LimitExentosDobles = mExento * ValorCat


                    'ACUMULAR LOS EXENTOS ANTERIORES
                    If mTiempoExtra.Semana <> UltimaSemana Then Acum_Ex_Anteriores = 0
                    ' This holds the rest days of the week, rounded up to whole days.
                    NumExentosAcumulados = IIf((mTiempoExtra.DescansoActuales - Fix(CDec(mTiempoExtra.DescansoActuales))) > 0, Fix(CDec(mTiempoExtra.DescansoActuales)) + 1, Fix(CDec(mTiempoExtra.DescansoActuales)))

                    NumeroExetos = IIf(Mid(lPeriodo.Categoria, 1, 1) = "Q", 18, 9)
                    NumeroExetos = 9

                    ' The first 9 extra hours of the week are paid double and the rest triple; 9
                    ' applies whatever the category. Example: 12 hours gives 9 doubles and 3
                    ' triples; 6 hours gives 6 doubles and 0 triples.
                    mTiempoExtra.HorasExtraDobles += IIf(mTiempoExtra.HorasExtraActuales >= NumeroExetos, NumeroExetos, mTiempoExtra.HorasExtraActuales)
                    mTiempoExtra.HorasExtraTriples += IIf(mTiempoExtra.HorasExtraActuales >= NumeroExetos, mTiempoExtra.HorasExtraActuales - NumeroExetos, 0)


                    'SI LA SEMANA NO ES TRUNCA
                    If mTiempoExtra.IsSemanaTrunca = False Then

                        '---------------CALCULO DE Dobles-----------------
                        ValorConceptos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mTiempoExtra.HorasExtraDobles, 0, NumExentosAcumulados, Acum_Ex_Anteriores, lConceptos("10").Exento_UMA)

                        ' Cap1 accumulates the doubled hours and Total the doubled pay from slot
                        ' 0. Slot 3 is the helper's running exempt figure and is added to
                        ' Acum_Ex_Anteriores, which the following helpers use for their own cap
                        ' checks.
                        .Item("10").Cap1 += mTiempoExtra.HorasExtraDobles
                        .Item("10").Total += ValorConceptos(0)
                        Acum_Ex_Anteriores += ValorConceptos(3)

                        L = ValorConceptos(1)

                        ' Slot 1 is the exempt part the helper allows, and the weekly cap limits
                        ' it further. Example: with a cap of 500, a slot 1 of 450 gives 450 exempt
                        ' and leaves 50; a slot 1 of 600 gives 500 exempt and leaves 0 for later
                        ' blocks. Gravado is recomputed from the running Total and Exento, so it
                        ' covers every week processed so far.
                        If L >= LimitExentosDobles Then
                            'El excedente igual lo tengo que poner como exento porque ya llegue a mi limite y lo que sobró lo pondré como gravado
                            .Item("EX10").Total += LimitExentosDobles
                            .Item("10").Exento += LimitExentosDobles
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            LimitExentosDobles = 0
                        Else
                            .Item("EX10").Total += ValorConceptos(1)
                            .Item("10").Exento += ValorConceptos(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            LimitExentosDobles -= ValorConceptos(1)
                            LimitExentosDobles = IIf((LimitExentosDobles <= 0), 0, LimitExentosDobles)
                        End If


                        '-------------------CALCULO DE Triples-------------
                        ValorConceptos1 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mTiempoExtra.HorasExtraTriples)

                        'acumulado
                        .Item("11").Cap1 += mTiempoExtra.HorasExtraTriples
                        ' Triple hours are fully taxable: Exento is forced to 0 and Gravado equals
                        ' the running total.
                        .Item("11").Total += ValorConceptos1(0)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                        '-------------------CALCULO DE Festivo-------------
                        ValorConceptos3 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mTiempoExtra.FestivoActual, 0, NumExentosAcumulados, Acum_Ex_Anteriores, .Item("17").AplicaUma)

                        'acumulado
                        .Item("17").Cap1 += mTiempoExtra.FestivoActual
                        .Item("17").Total += ValorConceptos3(0)
                        ' For holidays the running exempt amount grows by slot 1, the exempt part,
                        ' rather than by slot 3 as in the other blocks.
                        Acum_Ex_Anteriores += ValorConceptos3(1)

                        L = ValorConceptos3(1)
                        ' When the helper's exempt part meets or exceeds what is left of the
                        ' weekly cap, the rest of the cap becomes exempt and is posted to EX17. If
                        ' the cap is already spent, only holiday pay that is nonzero gets the
                        ' fixed 0.01.
                        If L >= LimitExentosDobles Then
                            If LimitExentosDobles > 0 Then
                                .Item("EX17").Total += LimitExentosDobles
                                .Item("17").Exento += LimitExentosDobles
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                LimitExentosDobles = 0
                            Else
                                'si no tiene una excencion antes por lo del salto semanal,se le pondra 0.01
                                If .Item("17").Total <> 0 Then
                                    .Item("EX17").Total += 0.01
                                    .Item("17").Exento += 0.01
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    LimitExentosDobles = 0
                                End If
                            End If
                        ElseIf L <> 0 Then
                            ' Here the whole exempt part fits under the cap, which shrinks by that
                            ' amount and is floored at 0.
                            .Item("EX17").Total += L
                            .Item("17").Exento += L
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            LimitExentosDobles -= L
                            LimitExentosDobles = IIf((LimitExentosDobles <= 0), 0, LimitExentosDobles)
                        ElseIf .Item("17").Total <> 0 And L > 0 Then
                            .Item("EX17").Total += 0.01
                            .Item("17").Exento += 0.01
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            LimitExentosDobles = 0
                        End If

                        '-------------------CALCULO DE Dias de Descanso-------------
                        ValorConceptos2 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mTiempoExtra.DescansoActuales, 0, NumExentosAcumulados, Acum_Ex_Anteriores, .Item("18").AplicaUma)

                        'acumulado
                        .Item("18").Cap1 += mTiempoExtra.DescansoActuales
                        ' Rest-day pay follows the same cap rules as the doubles and posts its
                        ' exempt part to EX18. There is no 0.01 case, so once the cap is 0 the
                        ' exempt amount added is 0.
                        .Item("18").Total += ValorConceptos2(0)
                        Acum_Ex_Anteriores += ValorConceptos2(3)
                        L = ValorConceptos2(1)
                        If L >= LimitExentosDobles Then
                            .Item("EX18").Total += LimitExentosDobles
                            .Item("18").Exento += LimitExentosDobles
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            LimitExentosDobles = 0
                        Else
                            .Item("EX18").Total += ValorConceptos2(1)
                            .Item("18").Exento += ValorConceptos2(1)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            LimitExentosDobles -= ValorConceptos2(1)
                            LimitExentosDobles = IIf((LimitExentosDobles <= 0), 0, LimitExentosDobles)
                        End If


                        '-------------------CALCULO DE horas extras fijas-------------
                        ValorConceptos4 = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mTiempoExtra.HorasExtra_fijas, 0, NumExentosAcumulados, Acum_Ex_Anteriores, .Item("10C").Exento_UMA)

                        ' Fixed overtime posts its pay to concept 10C, but its exempt part goes
                        ' into EX10, the same bucket as regular doubles, so EXEN picks it up
                        ' through EX10.
                        .Item("10C").Cap1 += mTiempoExtra.HorasExtra_fijas
                        .Item("10C").Total += ValorConceptos4(0)
                        Acum_Ex_Anteriores += ValorConceptos4(1)

                        L = ValorConceptos4(1)
                        ' Once the weekly cap is 0, nothing here is made exempt; the last branch
                        ' only refreshes Gravado and keeps the cap at 0.
                        If L >= LimitExentosDobles And LimitExentosDobles > 0 Then
                            .Item("EX10").Total += LimitExentosDobles
                            .Item("10C").Exento += LimitExentosDobles
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            LimitExentosDobles = 0

                        ElseIf L > 0 And LimitExentosDobles > 0 And L < LimitExentosDobles Then
                            .Item("EX10").Total += ValorConceptos4(1)
                            .Item("10C").Exento += ValorConceptos4(1)
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            LimitExentosDobles -= ValorConceptos4(1)
                            LimitExentosDobles = IIf((LimitExentosDobles <= 0), 0, LimitExentosDobles)
                        ElseIf .Item("10C").Total <> 0 And L >= 0 Then
                            .Item("EX10").Total += 0
                            .Item("10C").Exento += 0
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            LimitExentosDobles = 0
                        End If

                        ' Truncated weeks skip every calculation above and never update
                        ' UltimaSemana.
                        UltimaSemana = mTiempoExtra.Semana
                    End If
                Next
                '------- AGRUPAR LAS EXENTO
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With
            '++++++++++++++++

        Catch ex As System.Exception
            ' An exception stops the remaining weeks, and concepts keep whatever was posted before
            ' the failure.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Returns a five-slot array: slot 0 is the total pay, slot 1 the exempt part for this call,
    ''' slot 2 the taxed part, and slot 3 the running exempt amount (AcumEx plus this call's exempt
    ''' part, capped at the limit). With no hours every slot is 0. On an exception a message is
    ''' shown and Nothing is returned, and the caller then fails when it indexes the result.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double, MontoAnterior As Double, nExentos As Integer, AcumEx As Double, ExentoUMA As Boolean) As Double()
        Dim Result(4) As Double
        Try
            Dim lTrabajador = mTRABAJADOR
            Dim lPeriodo = mPERIODO
            Dim Exento, LimiteEx As Double
            If Horas > 0 Then

                Exento = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mCategoria As Double = IIf(Mid(lPeriodo.Categoria, 1, 1) = "Q", 10, 5)
                ' The limit is the base times 10 for a category starting with Q, otherwise 5, the
                ' same figure as the caller's weekly cap.
                LimiteEx = Exento * mCategoria

                ' The hourly rate is the daily wage over 8, doubled. Example: wage 400 and 9 hours
                ' gives 50 × 2 × 9 = 900.
                Result(0) = (lTrabajador.SueldoDiario / 8) * 2 * Horas
                ' At or below the minimum wage the whole amount is exempt and slot 2 stays 0;
                ' otherwise half is exempt, up to the limit. Example: 900 with limit 500 gives 450
                ' exempt and 450 taxed; with limit 300 it gives 300 exempt and 600 taxed.
                If lTrabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Result(1) = Result(0)
                    Result(3) = Result(0)

                ElseIf Result(0) / 2 <= LimiteEx Then
                    Result(1) = Result(0) / 2
                    Result(2) = Result(0) / 2
                    Result(3) = Result(0) / 2
                Else
                    Result(1) = LimiteEx
                    Result(2) = Result(0) - LimiteEx
                    Result(3) = LimiteEx
                End If
                ' This caps the result against exemption already used this week: with AcumEx 200,
                ' exempt 450 and limit 500, slot 1 drops to 300 and slot 3 becomes 500. Slot 2 is
                ' not raised to match, so slots 1 and 2 may sum to less than slot 0; the caller
                ' derives Gravado as Total minus Exento.
                If AcumEx + Result(3) > LimiteEx Then
                    Result(1) = LimiteEx - AcumEx
                    If Result(1) < 0 Then Result(1) = 0
                    Result(3) = LimiteEx
                Else
                    Result(3) = AcumEx + Result(3)
                End If
            End If
            Return Result
        Catch ex As System.Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Four-slot result: slot 0 is the pay at three times the hourly rate (daily wage over 8), and
    ''' slot 2 holds the same amount as taxed. Slot 1 stays 0, so nothing is exempt. Example: wage
    ''' 400 and 3 hours gives 50 × 3 × 3 = 450.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR As CLS_TRABAJADORc, Horas As Double) As Double()
        Dim Result(3) As Double
        Try
            Dim lTrabajador = mTRABAJADOR
            If Horas > 0 Then
                Result(0) = (lTrabajador.SueldoDiario / 8) * 3 * Horas
                Result(2) = Result(0)
                Result(2) = Result(0)
            End If
            Return Result
        Catch ex As System.Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same result layout as the doubles helper but per day: pay is twice the daily wage
    ''' per holiday day. The nExentos argument is replaced by Dias rounded up to whole days, so the
    ''' limit grows with days worked. Example: 1.5 days gives nExentos 2 and a limit of base × 5 ×
    ''' 2.
    ''' </summary>
    Private Function SUB_FESTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double, nExentos As Double, AcumEx As Double, AplicaUMA As String) As Double()
        Dim Result(4) As Double
        Try
            Dim lTrabajador = mTRABAJADOR
            If Dias > 0 Then
                Dim ExAux, LimiteEx As Double

                ' The base is the daily UMA when AplicaUMA trims to "SI", otherwise the minimum
                ' wage. The full-exemption test below compares the wage with this base rather than
                ' always with the minimum wage.
                ExAux = IIf(AplicaUMA.Trim = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                nExentos = IIf((Dias - Fix(CDec(Dias))) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))

                LimiteEx = ExAux * 5 * nExentos

                ' Example: wage 400, 1 day, base 100 gives pay 800 and limit 500; the half, 400,
                ' fits, so 400 is exempt and 400 taxed.
                Result(0) = (lTrabajador.SueldoDiario * 2) * Dias
                If lTrabajador.SueldoDiario <= ExAux Then
                    Result(1) = Result(0)
                    Result(3) = Result(0)

                ElseIf Result(0) / 2 <= LimiteEx Then
                    Result(1) = Result(0) / 2
                    Result(2) = Result(0) / 2
                    Result(3) = Result(0) / 2
                Else
                    Result(1) = LimiteEx
                    Result(2) = Result(0) - LimiteEx
                    Result(3) = LimiteEx
                End If

                ' This is the same cap against AcumEx as in the doubles helper.
                If AcumEx + Result(3) > LimiteEx Then
                    Result(1) = LimiteEx - AcumEx
                    If Result(1) < 0 Then Result(1) = 0
                    Result(3) = LimiteEx
                Else
                    Result(3) = AcumEx + Result(3)
                End If
            End If

            Return Result
        Catch ex As System.Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same split as the holiday formula, but nExentos is used as passed. The caller passes the rest
    ''' days rounded up to whole days.
    ''' </summary>
    Private Function SUB_DESCANSO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double, nExentos As Double, AcumEx As Double, AplicaUMA As String) As Double()
        Dim Result(4) As Double
        Try
            Dim lTrabajador = mTRABAJADOR
            If Dias > 0 Then
                Dim ExAux, LimiteEx As Double
                ExAux = IIf(AplicaUMA.Trim = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The caller passes DescansoActuales as Dias and also, rounded up, as nExentos, so
                ' the limit matches the holiday helper's for the same days. Example: 2 rest days,
                ' wage 400, base 100 gives pay 1600 and limit 1000, so the half, 800, is exempt.
                LimiteEx = ExAux * 5 * nExentos
                Result(0) = (lTrabajador.SueldoDiario * 2) * Dias
                If lTrabajador.SueldoDiario <= ExAux Then
                    Result(1) = Result(0)
                    Result(3) = Result(0)

                ElseIf Result(0) / 2 <= LimiteEx Then
                    Result(1) = Result(0) / 2
                    Result(2) = Result(0) / 2
                    Result(3) = Result(0) / 2
                Else
                    Result(1) = LimiteEx
                    Result(2) = Result(0) - LimiteEx
                    Result(3) = LimiteEx
                End If
                If AcumEx + Result(3) > LimiteEx Then
                    Result(1) = LimiteEx - AcumEx
                    If Result(1) < 0 Then Result(1) = 0
                    Result(3) = LimiteEx
                Else
                    Result(3) = AcumEx + Result(3)
                End If
            End If

            Return Result
        Catch ex As System.Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike the other doubles helper, the hourly rate is the daily wage over 7 and the limit is a
    ''' flat base × 5, whatever the category or days. No AcumEx cap is applied, so slot 3 holds only
    ''' this call's exempt part. Example: wage 350 and 2 hours gives 50 × 2 × 2 = 200, with 100
    ''' exempt and 100 taxed when the wage is above the minimum.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double, MontoAnterior As Double, nExentos As Integer, AcumEx As Double, ExentoUMA As Boolean) As Double()
        Dim Result(4) As Double
        Try
            Dim lTrabajador = mTRABAJADOR
            Dim Exento, LimiteEx As Double
            If Horas > 0 Then
                Exento = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                LimiteEx = Exento * 5
                Result(0) = (lTrabajador.SueldoDiario / 7) * 2 * Horas
                If lTrabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Result(1) = Result(0)
                    Result(3) = Result(0)

                ElseIf Result(0) / 2 <= LimiteEx Then
                    Result(1) = Result(0) / 2
                    Result(2) = Result(0) / 2
                    Result(3) = Result(0) / 2
                Else
                    Result(1) = LimiteEx
                    Result(2) = Result(0) - LimiteEx
                    Result(3) = LimiteEx
                End If
            End If

            Return Result
        Catch ex As System.Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FORMULAS"
    ''' <summary>
    ''' Double-shift pay is twice the daily wage per shift in Cap1; when the concept is captured and
    ''' Cap1 is 0, Cap2 is taken as a ready amount. When it is not captured, only Cap1 is used. The
    ''' whole amount is taxable. Example: 2 shifts at wage 400 gives 1600.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado = True Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = (.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2))
                    ElseIf .Item("15").Cap2 <> 0 Then
                        .Item("15").Total = .Item("15").Cap2
                    Else
                        .Item("15").Total = 0
                    End If
                Else : .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is Cap1 holiday days at twice the daily wage, plus Cap2 as an extra amount. It is also
    ''' added onto PGR1, so each call adds to PGR1 again.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mExento As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total

                    .Item("17").Exento = 0
                    ' Half the pay is exempt, capped at base × 5 for fewer than 2 days and base ×
                    ' 10 otherwise. Example: 1 day at wage 400 with base 100 gives total 800, and
                    ' the half, 400, is under 500, so 400 is exempt; at wage 800 the half is 800
                    ' and the exempt part is 500.
                    If .Item("17").Cap1 < 2 Then
                        If (.Item("17").Total / 2) > (mExento * 5) Then
                            .Item("17").Exento = (mExento * 5)
                        Else
                            .Item("17").Exento = (.Item("17").Total / 2)
                        End If
                    Else
                        If (.Item("17").Total / 2) > (mExento * 10) Then
                            .Item("17").Exento = (mExento * 10)
                        Else
                            .Item("17").Exento = (.Item("17").Total / 2)
                        End If
                    End If

                    ' EX17 is assigned, not added, so it replaces any amount posted earlier in the
                    ' run, such as by p_10_HORAS_EXTRAS_.
                    .Item("EX17").Total = .Item("17").Exento

                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                End With
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is rebuilt from Cap1 days or the Cap2 amount only when the concept is captured.
    ''' Otherwise the existing Total is kept, for example the one p_10_HORAS_EXTRAS_ accumulated,
    ''' and only its exempt split is recomputed.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mExento As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    If .Item("18").Capturado = True Then
                        If .Item("18").Cap1 <> 0 Then
                            .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2
                        ElseIf .Item("18").Cap2 <> 0 Then
                            .Item("18").Total = .Item("18").Cap2
                        Else
                            .Item("18").Total = 0
                        End If
                    End If

                    .Item("18").Exento = 0
                    ' This applies the same half-exempt rule as the holiday formula, with the cap
                    ' chosen by Cap1: below 2 days it is base × 5, and from 2 days up it is base ×
                    ' 10.
                    If .Item("18").Cap1 < 2 Then
                        If (.Item("18").Total / 2) > (mExento * 5) Then
                            .Item("18").Exento = (mExento * 5)
                        Else
                            .Item("18").Exento = (.Item("18").Total / 2)
                        End If
                    Else
                        If (.Item("18").Total / 2) > (mExento * 10) Then
                            .Item("18").Exento = (mExento * 10)
                        Else
                            .Item("18").Exento = (.Item("18").Total / 2)
                        End If
                    End If

                    ' Exento and EX18 are assigned here, so they reflect only this calculation and
                    ' replace amounts added earlier.
                    .Item("EX18").Total = .Item("18").Exento

                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
