' Calculates the payroll concepts for one worker in one period. Each method reads the captured
' values of a concept (Capturado, Cap1 to Cap3) from the shared concept collection by its code,
' then writes Total and splits it into Exento and Gravado. Most methods also add amounts into
' accumulator concepts such as PGR1, EX10, EXEN, EX19 or EX21. Call order matters: vacaciones can
' read the Total of DVAC, and the proportional prima vacacional reads the Totals of 20 and 20A.
' Every public method changes the passed collection in place and reports exceptions in a message
' box.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MINETRA
Imports System.Math
Imports System.Windows.Forms

Partial Public Class CLS_MELRIVAN : Implements I_FORMULARIO


    ''' <summary>
    ''' Returns a four-slot array: slot 0 is the double pay (twice SueldoDiario times Dias), slot 1
    ''' the exempt part and slot 2 the taxed part. If Dias is zero or negative, every slot stays 0.
    ''' Workers at or below SalarioMinimoDf get the whole amount as exempt. Otherwise half of the
    ''' amount is exempt, up to the cap tExe. Example: SueldoDiario 400 and Dias 2 give 1600 and a
    ''' half of 800; with DiaMaxExe 100 the cap is 100*5*2=1000, so 800 is exempt and 800 is taxed.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()
        'doble pago festivo
        Dim mFestivo(3) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim DiaMaxExe As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Rounds Dias up to a whole number for the cap, so 2.5 counts as 3 and 2.0
                    ' stays 2. The reassignment of the ByVal nExentos is not seen by the caller.
                    nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Add(Decimal.Truncate(Dias), 1), Decimal.Truncate(Dias))
                    Dim tExe As Double = DiaMaxExe * 5 * nExentos
                    mFestivo(0) = (.SueldoDiario * 2) * Dias
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mFestivo(1) = mFestivo(0)
                    Else
                        ' Caps the exempt half at tExe and sends the rest of the doubled pay to
                        ' the taxed slot. Example: a total of 2400 with tExe 1000 gives 1000
                        ' exempt and 1400 taxed.
                        If mFestivo(0) / 2 <= tExe Then
                            mFestivo(1) = mFestivo(0) / 2
                            mFestivo(2) = mFestivo(0) / 2
                        Else
                            mFestivo(1) = tExe
                            mFestivo(2) = mFestivo(0) - tExe
                        End If
                    End If
                End If
            End With
            Return mFestivo
        Catch ex As Exception
            ' After an exception the message is shown and the function ends without a Return, so
            ' the caller receives Nothing instead of the array.
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ' Tarea 566: Horas extras fijas / ID 223 / ID 270
    Public Overridable Function p_10A_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                ' The exemption limits below are based on this value, not on gPARAMS02 directly.
                Dim SalMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) 'Necesario mandar llamar la función de SM porque en esta función ya lo usan directo.
                Dim SDiario As Double
                Dim SDhora As Double
                Dim SMex5 As Double
                Dim SMex9 As Double
                Dim nHrs As Double
                Dim HrsExe As Double

                .Item("10A").Total = 0

                ' Total was reset just above, so when the concept is not captured or Cap1 is 0,
                ' the exempt and taxed amounts below both come out as 0.
                If .Item("10A").Capturado And .Item("10A").Cap1 <> 0 Then

                    SDiario = mTRABAJADOR.SueldoDiario   'Obtengo el salario diario
                    nHrs = .Item("10A").Cap1     'Obtengo el número de horas extras capturadas
                    ' The hourly rate assumes an 8-hour day, and each hour is paid double.
                    ' Example: SueldoDiario 240 and 3 hours give 30 per hour and a Total of 180.
                    SDhora = SDiario / 8     'Obtengo el salario por hora
                    ' Copies the hour count into Cap2, overwriting whatever was captured there.
                    .Item("10A").Cap2 = nHrs
                    .Item("10A").Total = nHrs * SDhora * 2   'Calculo el total

                End If

                HrsExe = 0

                ' There are two exemption rules. At or below SalMin, the exempt amount is the
                ' lesser of Total and 9 double-paid hours (240/8*2*9=540). Above SalMin, half of
                ' Total is exempt, capped at 5*SalMin. Example: SalMin 200 and Total 2400 give a
                ' half of 1200, which is at or above 1000, so 1000 is exempt.
                If mTRABAJADOR.SueldoDiario <= SalMin Then
                    SMex9 = 9 * (mTRABAJADOR.SueldoDiario / 8) * 2   'salario mínimo.
                    If .Item("10A").Total <= SMex9 Then
                        HrsExe = .Item("10A").Total
                    Else
                        HrsExe = SMex9
                    End If

                Else
                    SMex5 = SalMin * 5
                    HrsExe = .Item("10A").Total / 2
                    If .Item("10A").Total / 2 >= SMex5 Then
                        HrsExe = SMex5
                    End If
                End If

                ' EX10 is added to rather than assigned, so each call adds to it. This method
                ' touches no PGR1 total.
                .Item("EX10").Total = .Item("EX10").Total + HrsExe 'Acumula elementos exentos
                .Item("10A").Exento = HrsExe

                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_10A_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try

    End Function

    ' Tarea 566: Anticipo de sueldo / ID 228
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                ' The first nonzero value among Cap1, Cap2 and Cap3 becomes the Total. If all
                ' three are 0, Total keeps its previous value, and that value is still added to
                ' PGR1. The whole amount is taxed.
                If (.Item("12").Cap1 <> 0) Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf (.Item("12").Cap2 <> 0) Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf (.Item("12").Cap3 <> 0) Then
                    .Item("12").Total = .Item("12").Cap3
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)

        End Try

    End Function

    ' Tarea 566: Gratificaciones ordinarias / ID 229
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                ' Same precedence as the anticipo: the first nonzero capture wins, otherwise the
                ' existing Total is kept, added to PGR1 and fully taxed.
                If (.Item("13").Cap1 <> 0) Then
                    .Item("13").Total = .Item("13").Cap1
                ElseIf (.Item("13").Cap2 <> 0) Then
                    .Item("13").Total = .Item("13").Cap2
                ElseIf (.Item("13").Cap3 <> 0) Then
                    .Item("13").Total = .Item("13").Cap3
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("13").Total
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)

        End Try

    End Function

    ' Tarea 566: Gratificación especial / ID 230
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                ' Same capture precedence and PGR1 accumulation as the other fixed-amount
                ' concepts; nothing is exempt.
                If (.Item("13A").Cap1 <> 0) Then
                    .Item("13A").Total = .Item("13A").Cap1
                ElseIf (.Item("13A").Cap2 <> 0) Then
                    .Item("13A").Total = .Item("13A").Cap2
                ElseIf (.Item("13A").Cap3 <> 0) Then
                    .Item("13A").Total = .Item("13A").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)

        End Try

    End Function

    ' Tarea 566: Retroactivo / ID 231
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                Dim Retroac As Double
                Dim Exent As Double

                ' Cap1 is the taxed part and Cap2 the exempt part, and both are summed into Total.
                ' Example: Cap1 1000 and Cap2 200 give Total 1200, with 1000 going to PGR1 and 200
                ' to EXEN. The checks only test for nonzero, so negative captures pass through.
                If (.Item("14").Cap1 <> 0) Then
                    Retroac = .Item("14").Cap1
                End If

                If (.Item("14").Cap2 <> 0) Then
                    Exent = .Item("14").Cap2
                End If

                .Item("14").Total = Retroac + Exent

                .Item("PGR1").Total = .Item("PGR1").Total + Retroac 'Acumula elementos gravados
                .Item("EXEN").Total = .Item("EXEN").Total + Exent 'Acumula elementos exentos
                .Item("14").Exento = Exent 'Cantidad Exenta
                .Item("14").Gravado = Retroac

            End With

        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)

        End Try

    End Function

    ' Tarea 566: Turnos dobles / ID 236
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                ' Total is Cap1 days at twice SueldoDiario, for example 2*(300*2)=1200. When Cap1
                ' is 0, both branches give 0. The whole amount is taxed and added to PGR1.
                If (.Item("15").Capturado) Then
                    If (.Item("15").Cap1 <> 0) Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)

        End Try

    End Function

    ' Tarea 566: Compensaciones / ID 237
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                If (.Item("16").Cap1 <> 0) Then
                    .Item("16").Total = .Item("16").Cap1
                ElseIf (.Item("16").Cap2 <> 0) Then
                    .Item("16").Total = .Item("16").Cap2
                ElseIf (.Item("16").Cap3 <> 0) Then
                    .Item("16").Total = .Item("16").Cap3
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("16").Total
                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)

        End Try

    End Function

    ' Tarea 566: Prima Dominical / ID 239 / ID 233
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                Dim DiaMaxExe As Double
                Dim cCOLL As CLS_COLLECTION_CONCEPTOS

                cCOLL = mCONCEPTOS

                With cCOLL
                    ' Nothing is computed unless Cap1 or Cap2 is nonzero or the concept is marked
                    ' Capturado. Cap2 takes precedence and skips the exclusion checks that apply
                    ' to Cap1.
                    If (.Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or (.Item("19").Capturado = True)) Then

                        If (.Item("19").Cap2 <> 0) Then
                            ' Total is days times SueldoDiario times PrimaDominical. The exempt
                            ' cap is DiaMaxExe per day. Example: Cap2 2, SueldoDiario 500 and
                            ' PrimaDominical 0.25 give 250; with DiaMaxExe 100 the cap is 200, so
                            ' 200 is exempt and 50 is taxed.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            DiaMaxExe = IIf(cCOLL.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (DiaMaxExe * .Item("19").Cap2) Then
                                ' EX19 is assigned, not accumulated, and the taxed part is not
                                ' added to PGR1 here.
                                .Item("EX19").Total = DiaMaxExe * .Item("19").Cap2
                                .Item("19").Exento = DiaMaxExe * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' The exclusion lists are comma-separated strings. The worker's value
                            ' is wrapped in commas so that "1" cannot match "10", which means a
                            ' list needs commas at both ends for its first and last entries to
                            ' match. A match clears Capturado and leaves without touching Total.
                            If Not InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") = 0 Then
                                cCOLL.Item("19").Capturado = False : Exit Function
                            End If

                            If Not InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") = 0 Then
                                cCOLL.Item("19").Capturado = False : Exit Function
                            End If

                            If Not InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") = 0 Then
                                cCOLL.Item("19").Capturado = False : Exit Function
                            End If

                            ' Workers whose trimmed Descanso1 or Descanso2 is exactly "DOMINGO"
                            ' are excluded in the same way.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                cCOLL.Item("19").Capturado = False : Exit Function
                            End If

                            ' Same calculation and exempt cap as the Cap2 branch, using Cap1 as
                            ' the day count.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            DiaMaxExe = IIf(cCOLL.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (DiaMaxExe * .Item("19").Cap1) Then
                                .Item("EX19").Total = DiaMaxExe * .Item("19").Cap1
                                .Item("19").Exento = DiaMaxExe * .Item("19").Cap1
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

    ' Tarea 566: Vacaciones / ID 241
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                Dim cCOLL As CLS_COLLECTION_CONCEPTOS

                cCOLL = mCONCEPTOS

                With cCOLL

                    ' Total is a day count times SueldoDiario, taken from the first nonzero
                    ' capture. A Cap1 value is also copied into DVAC.Cap1. If none of the captures
                    ' is set, a positive DVAC.Total serves as the day count, so DVAC must be
                    ' computed first. Otherwise Total keeps its previous value. The result is
                    ' fully taxed and added to PGR1.
                    If (.Item("20").Cap1 <> 0) Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20").Cap1 'Agregado 29/Jun/2005
                    ElseIf (.Item("20").Cap2 <> 0) Then
                        .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                    ElseIf (.Item("20").Cap3 <> 0) Then
                        .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                    ElseIf (.Item("DVAC").Total > 0) Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    End If

                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20").Total
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function

    ' Tarea 566: Vacaciones proporcionales / ID 242
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim cCOLL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try
            ' A captured value overrides the calculation: Cap1 is a day count, Cap2 is an amount,
            ' and with neither, Total is 0. The method then returns early.
            If cCOLL.Item("20A").Capturado Then
                If (cCOLL.Item("20A").Cap1 <> 0) Then
                    cCOLL.Item("20A").Total = cCOLL.Item("20A").Cap1 * cTRABAJADOR.SueldoDiario
                ElseIf (cCOLL.Item("20A").Cap2 <> 0) Then
                    cCOLL.Item("20A").Total = cCOLL.Item("20A").Cap2
                Else
                    cCOLL.Item("20A").Total = 0
                End If

                With cCOLL
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                End With
                Exit Function
            End If

            'Agregado el lunes 14 de Agosto del 2006
            Dim dInicioAniversario As DateTime = fnUltimoAniversario(cTRABAJADOR.FechaIngreso)
            ' The counting window starts at the last anniversary of FechaIngreso. If FechaBaja
            ' falls before that date, the window moves back one year. The day count includes both
            ' ends.
            If cTRABAJADOR.FechaBaja < dInicioAniversario Then dInicioAniversario = DateAdd(DateInterval.Year, -1, dInicioAniversario)
            Dim nDias As Integer = DateDiff(DateInterval.Day, dInicioAniversario, cTRABAJADOR.FechaBaja) + 1

            ' Days earned are in proportion to PrestacionVacaciones over 365 days. Example: a
            ' benefit of 12 days and 73 days elapsed give 12/365*73 = 2.4 days; at SueldoDiario
            ' 300 that is 720.
            Dim nDiasVacaPend As Double = (cTRABAJADOR.PrestacionVacaciones / 365) * nDias '...Cantidad de dias de vacaciones pendientes
            Dim nMontoVaca As Double = nDiasVacaPend * cTRABAJADOR.SueldoDiario

            Dim nMontoPrimaVaca As Double = cCOLL.Item("20A").Total * (cTRABAJADOR.PrestacionPrimaVacacional / 100)

            'Asignar este valor a los conceptos
            cCOLL.Item("20A").Cap1 = nDiasVacaPend
            cCOLL.Item("20A").Total = nMontoVaca

            'Se contabiliza exento o gravado
            With cCOLL
                .Item("PGR1").Total = .Item("PGR1").Total + nMontoVaca
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try

    End Function

    ' Tarea 566: Prima vacacional / ID 240
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim cCOLL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim cCOLLANUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            ' Chooses the variant from gPARAMS02.TipoPrimaVacacional. Any value other than "P" or
            ' "A" leaves concept 21 unchanged.
            If gPARAMS02.TipoPrimaVacacional = "P" Then         'Proporcional
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(cTRABAJADOR, cPERIODO, cCOLL, cCOLLANUAL)

            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then      'Por Aniversario
                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(cTRABAJADOR, cPERIODO, cCOLL, cCOLLANUAL)

            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)

        End Try
    End Function

    ' Tarea 566: Prima vacacional proporcional / ID 240
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim cCOLL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim cCOLLANUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim cCONC As CLS_CONCEPTO

            'Autorizado para Acumulada: 30/Abril/2004
            Dim MontoExento As Double

            ' The annual exempt ceiling is 15 times the value from GetSalarioMinimo_. Example: 200
            ' gives 3000.
            Dim SumSMAnual As Double = GetSalarioMinimo_(cTRABAJADOR, cPERIODO) * 15

            With cCOLL
                ' A captured Cap1 is a day count paid at 25% of SueldoDiario, and a captured Cap2
                ' is an amount. If both are 0, Total keeps its previous value. Without a capture,
                ' Total is 25% of the Totals of 20 and 20A, so those must already be computed.
                ' Example: 3000 and 720 give 930.
                If .Item("21").Capturado Then
                    If (.Item("21").Cap1 <> 0) Then
                        .Item("21").Total = (.Item("21").Cap1 * cTRABAJADOR.SueldoDiario) * 0.25
                    ElseIf (.Item("21").Cap2 <> 0) Then
                        .Item("21").Total = .Item("21").Cap2
                    End If
                Else
                    'Calcula 25% de la suma de Vacaciones y Vacaciones proporcionales
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * 0.25
                End If

                ' EX21 is reset on every call, so it holds only this period's exemption.
                .Item("EX21").Total = 0

                'Determinar cantidad exenta
                If .Item("21").Total > 0 Then
                    'No debe exentar directo el salario mínimo
                    If Not cCOLLANUAL Is Nothing Then
                        cCONC = cCOLLANUAL.Item("EX21")

                        ' With the annual collection, the exemption is what remains of the ceiling
                        ' after this year's EX21 accumulated value; at the start of the year the
                        ' whole ceiling is available. Values whose text forms are equal count as
                        ' fully used, and a negative remainder is clamped to 0. Example: ceiling
                        ' 3000 and 2500 accumulated leave 500.
                        If cPERIODO.IsAnioInicio Then
                            MontoExento = SumSMAnual
                        Else
                            If SumSMAnual.ToString = cCONC.AcumuladoAnual.ToString Then
                                MontoExento = 0
                            Else
                                MontoExento = SumSMAnual - cCONC.AcumuladoAnual
                            End If
                        End If
                        If MontoExento < 0 Then MontoExento = 0

                        ' If the remainder exceeds Total, everything is exempt and nothing goes to
                        ' PGR1. Otherwise the remainder is exempt. Example: 930 with a remainder
                        ' of 500 gives 500 exempt and 430 added to PGR1.
                        If MontoExento > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf MontoExento > 0 Then
                            .Item("EX21").Total = MontoExento
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("21").Total - MontoExento) 'Acumula elementos gravados
                            .Item("21").Exento = MontoExento
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    Else
                        ' Without an annual collection, each call applies the full ceiling and
                        ' only the excess goes to PGR1. Example: 3500 against a ceiling of 3000
                        ' gives 3000 exempt and 500 taxed.
                        If .Item("21").Total > SumSMAnual And .Item("21").Total > 0 Then
                            .Item("EX21").Total = SumSMAnual
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("21").Total - SumSMAnual)  'Acumula elementos gravados
                            .Item("21").Exento = SumSMAnual
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function

End Class
