' Computes payroll perception concepts for one worker and period. Each method reads the captured
' inputs Cap1, Cap2 and Cap3 of one concept in mCONCEPTOS, sets its Total and splits it into
' Exento and Gravado. It also adds into shared accumulator concepts such as PGR1, EXEN, EX17, EX19
' and EX21. Limits come from the global gPARAMS02 (daily UMA, minimum wage, exclusion lists and
' modes), and seniority rows come from dbTIPOSINTEGRACION. The prima vacacional methods read the
' totals of concepts 20 and 20A, so the vacation methods must run first. Any exception is shown in
' a message box, and assignments already made are kept.
Imports System.Data
Imports LORVAVEX.ESPIRIT.CALCULO.CLASES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Math
Imports LORVAVEX.DATOS

Partial Public Class CLS_WELREVO
    Implements I_FORMULARIO

#Region "PERCEPCIONES"
    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 as the amount: Cap1 0, Cap2 500, Cap3 300
    ''' gives Total 500. If all three are zero, Total keeps whatever value it already held. The
    ''' whole amount is gravado and is added to PGR1, so calling this twice in one run counts it
    ''' twice in PGR1.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf .Item("12").Cap2 <> 0 Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf .Item("12").Cap3 <> 0 Then
                    .Item("12").Total = .Item("12").Cap3
                End If
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-non-zero rule as p_12_ANTICIPO_SUELDO_, applied to concept 13; the amount is
    ''' fully gravado and added to PGR1.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("13").Cap1 <> 0 Then
                    .Item("13").Total = .Item("13").Cap1
                ElseIf .Item("13").Cap2 <> 0 Then
                    .Item("13").Total = .Item("13").Cap2
                ElseIf .Item("13").Cap3 <> 0 Then
                    .Item("13").Total = .Item("13").Cap3
                End If
                .Item("PGR1").Total += .Item("13").Total
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-non-zero rule applied to concept 13A; the amount is fully gravado and added to
    ''' PGR1.
    ''' </summary>
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("13A").Cap1 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap1
                ElseIf .Item("13A").Cap2 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap2
                ElseIf .Item("13A").Cap3 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap3
                End If
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the first-non-zero concepts, Cap1 and Cap2 are read independently and both may be
    ''' set: Cap1 is the gravado part and Cap2 the exento part. With Cap1 1000 and Cap2 200, Total
    ''' is 1200, PGR1 gains 1000 and EXEN gains 200.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Both locals start at 0, so a zero capture contributes nothing to its side.
            Dim mEXENTO As Double
            Dim mGRAVADO As Double
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then
                    mGRAVADO = .Item("14").Cap1
                End If
                If .Item("14").Cap2 <> 0 Then
                    mEXENTO = .Item("14").Cap2
                End If
                .Item("14").Total = mGRAVADO + mEXENTO
                .Item("PGR1").Total += mGRAVADO
                .Item("EXEN").Total += mEXENTO
                .Item("14").Exento = mEXENTO
                .Item("14").Gravado = mGRAVADO

            End With

        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 units at twice the worker's daily salary: Cap1 3 with SueldoDiario 400 gives 3 ×
    ''' 800 = 2400. The result is fully gravado and added to PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                ' When the concept is captured with Cap1 zero, Total is forced to 0 instead of
                ' being left from a previous value. When it is not captured, the same product is
                ' used, which is also 0 when Cap1 is 0.
                If .Item("15").Capturado Then

                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-non-zero rule applied to concept 16; the amount is fully gravado and added to
    ''' PGR1.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("16").Cap1 <> 0 Then
                    .Item("16").Total = .Item("16").Cap1
                ElseIf .Item("16").Cap2 <> 0 Then
                    .Item("16").Total = .Item("16").Cap2
                ElseIf .Item("16").Cap3 <> 0 Then
                    .Item("16").Total = .Item("16").Cap3
                End If
                .Item("PGR1").Total += .Item("16").Total
                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is taken from Cap1 and added to PGR1 only when the concept is captured. Otherwise any
    ''' existing Total is still split below but is not added to PGR1 here.
    ''' </summary>
    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' The exemption unit is the daily UMA when AplicaUma equals "SI", and the minimum
                ' wage otherwise.
                Dim eUMA As Double = CDbl(IIf(.Item("17B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                    .Item("PGR1").Total += .Item("17B").Total
                End If
                .Item("17B").Exento = 0
                .Item("17B").Gravado = 0
                ' Half the Total is exempt, capped at 5 units when Cap1 is below 2 and at 10 units
                ' otherwise. With a unit of 100, Cap1 1 and Total 1200, half is 600, which is
                ' above the cap of 500, so Exento is 500 and Gravado 700. With Cap1 3 the cap is
                ' 1000, so Exento is 600.
                If .Item("17B").Total <> 0 Then
                    If .Item("17B").Cap1 < 2 Then
                        If .Item("17B").Total / 2 > eUMA * 5 Then
                            .Item("17B").Exento = eUMA * 5

                        Else
                            .Item("17B").Exento = .Item("17B").Total / 2

                        End If
                    Else
                        If .Item("17B").Total / 2 > eUMA * 10 Then
                            .Item("17B").Exento = eUMA * 10
                        Else
                            .Item("17B").Exento = .Item("17B").Total / 2

                        End If
                    End If
                    ' The exempt part is accumulated into EX17. When Total is 0, Exento and
                    ' Gravado both stay at the 0 set just above.
                    .Item("EX17").Total += .Item("17B").Exento
                    .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Nothing is computed unless Cap1 or Cap2 is non-zero or the concept is captured. Cap2 takes
    ''' precedence over Cap1; each is a day count paid as days × SueldoDiario × the PrimaDominical
    ''' factor. The result is not added to PGR1 here. EX19 is set by assignment, so it holds this
    ''' concept's exempt amount rather than a running sum.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            ' The inner With on mCONCEPTOS takes precedence over the outer one, so every .Item
            ' below refers to the concept collection.
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        If .Item("19").Cap2 <> 0 Then
                            ' Pago de Pima de Dom por dias laborados de descanso  DE ACUERDO AL SEGUNDO DESCANSO CON LOGICA DE 6 DIAS
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ' The exemption is one unit (daily UMA or minimum wage, chosen by
                            ' Exento_UMA) per day. For example, Cap2 2, SueldoDiario 500 and a
                            ' factor of 0.25 give Total 250. With a unit of 100 the cap is 200, so
                            ' Exento is 200 and Gravado 50.
                            Dim eUMA As Double = CDbl(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                            If .Item("19").Total > eUMA * .Item("19").Cap2 Then
                                .Item("EX19").Total = eUMA * .Item("19").Cap2
                                .Item("19").Exento = eUMA * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then

                            ' Each exclusion list is searched for ",value,", so a list must begin
                            ' and end with a comma for its first and last entries to match. Each
                            ' exclusion clears Capturado and leaves the function without touching
                            ' Total, Exento or Gravado.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim() & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim() & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim() & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Workers whose first or second rest day is "DOMINGO" get no premium
                            ' on the Cap1 path. The Cap2 path above runs none of these four
                            ' checks.
                            If mTRABAJADOR.Descanso1.Trim() = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Same calculation as the Cap2 branch, with Cap1 as both the day count
                            ' and the multiplier of the exemption cap.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim eUMA As Double = CDbl(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                            If .Item("19").Total > eUMA * .Item("19").Cap1 Then
                                .Item("EX19").Total = eUMA * .Item("19").Cap1
                                .Item("19").Exento = eUMA * .Item("19").Cap1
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
    ''' Cap1 is a day count paid at SueldoDiario and is copied to DIAS.Cap1. Cap2 or Cap3 is taken
    ''' as a plain amount. When none is captured, a positive DIAS.Total is paid as days: DIAS.Total
    ''' 6 at SueldoDiario 400 gives 2400. If nothing applies, Total keeps its prior value. The
    ''' result is fully gravado, added to PGR1, and read later by the prima vacacional methods.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DIAS").Cap1 = .Item("20").Cap1
                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3
                    ElseIf .Item("DIAS").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DIAS").Total
                    End If

                    .Item("PGR1").Total += .Item("20").Total
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 days are paid at SueldoDiario and DIAS.Cap1 is set to Cap1, which is 0
    ''' in the zero branch. When not captured, Total is SueldoDiario × DIAS.Total. The result is
    ''' fully gravado, added to PGR1, and read later by the prima vacacional methods.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("20A").Capturado Then

                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DIAS").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        .Item("DIAS").Cap1 = .Item("20A").Cap1
                    End If

                Else
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DIAS").Total
                End If
                .Item("PGR1").Total += .Item("20A").Total
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dispatches on gPARAMS02.TipoPrimaVacacional; any value other than "P" or "A" leaves concept
    ''' 21 untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                            ''' gPARAMS02.TipoPrimavacacional :
                            '''           P = Se paga proporcional 
                            '''           A = Se paga en su aniversario
                            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                            If gPARAMS02.TipoPrimaVacacional = "P" Then

                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then

                                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If
                        End With
                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the vacation premium (concept 21) in every period and limits its exemption to a
    ''' yearly ceiling, tracked through EX21 in the annual collection.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        ' mCONCEPTOS is the innermost With, so every .Item in this method reads
                        ' the period concepts. mCONCEPTOSANUALES is reached only by its name.
                        With mCONCEPTOS
                            Dim mCONCEPTO As CLS_CONCEPTO

                            ' The annual exemption ceiling is 15 × daily UMA when Exento_UMA is
                            ' true, and 15 × minimum wage otherwise; with a daily UMA of 100 it is
                            ' 1500.
                            Dim myUMA As Double = CDbl(IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))
                            ' When captured, Cap1 is days paid at 25% of SueldoDiario, Cap2 is a
                            ' fixed amount, and Cap3 is a percentage of the vacation totals. When
                            ' not captured, the premium is 25% of concepts 20 and 20A for this
                            ' period: totals of 2400 and 0 give 600.
                            If .Item("21").Capturado Then
                                If .Item("21").Cap1 <> 0 Then ' Tipo 1

                                    .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * 0.25
                                ElseIf .Item("21").Cap2 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap2
                                ElseIf .Item("21").Cap3 <> 0 Then
                                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                                Else
                                    .Item("21").Total = 0
                                End If
                            Else

                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * 0.25

                            End If

                            Dim ex As Double
                            ' EX21 is reset first. A zero or negative premium therefore leaves
                            ' EX21 at 0 and leaves Exento and Gravado of concept 21 as they were.
                            .Item("EX21").Total = 0
                            If .Item("21").Total > 0 Then
                                If mCONCEPTOSANUALES IsNot Nothing Then
                                    mCONCEPTO = mCONCEPTOSANUALES.Item("EX21")

                                    ' The remaining exemption is the full ceiling in the first
                                    ' period of the year; otherwise it is the ceiling minus the
                                    ' EX21 annual accumulation, floored at 0. The equality test
                                    ' compares the two Doubles through their string forms.
                                    ' Example: ceiling 1500 and accumulated 1200 leave 300, so a
                                    ' premium of 1000 gives Exento 300 and Gravado 700, while a
                                    ' premium of 200 is fully exempt.
                                    If mPERIODO.IsAnioInicio Then
                                        ex = myUMA
                                    ElseIf myUMA.ToString() = mCONCEPTO.AcumuladoAnual.ToString() Then
                                        ex = 0D
                                    Else
                                        ex = myUMA - mCONCEPTO.AcumuladoAnual
                                    End If
                                    If ex < 0 Then ex = 0

                                    If ex > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else

                                        If ex > 0 Then
                                            .Item("EX21").Total = ex
                                            .Item("21").Exento = ex
                                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                        Else
                                            If .Item("21").Total > 0 Then
                                                .Item("EX21").Total = 0
                                                .Item("21").Exento = 0
                                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                            End If
                                        End If
                                    End If
                                Else
                                    ' Without an annual collection, the ceiling applies to this
                                    ' period alone: Total 2000 against 1500 gives Exento 1500 and
                                    ' Gravado 500.
                                    If myUMA < .Item("21").Total And .Item("21").Total > 0 Then
                                        .Item("EX21").Total = myUMA
                                        .Item("21").Exento = myUMA
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                    End If
                                End If


                            End If


                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Pays the uncaptured premium only in the period holding the worker's anniversary, with days
    ''' and percentage taken from the seniority table. It then applies the same annual exemption as
    ''' the proportional variant and adds EX21 to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mDIAS_VACACIONES As Integer = 0
            Dim mPorcentaje_Prima As Integer = 0
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS
                            Dim ex As Double
                            Dim mCONCEPTO As CLS_CONCEPTO

                            Dim myUMA As Double = CDbl(IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))
                            ' FechaIngreso is used unless it holds the default Date value, in
                            ' which case FechaAlta is used. A 29 February hire date becomes 28
                            ' February in a non-leap period, so the anniversary text below names a
                            ' real date.
                            Dim mFECHA_INGRESO As Date = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                            If mPERIODO.IsBisiesto = False And mFECHA_INGRESO.Day.ToString() = "29" And mFECHA_INGRESO.Month.ToString() = "2" Then
                                mFECHA_INGRESO = mFECHA_INGRESO.AddDays(-1)
                            End If


                            ' This is the anniversary in the current exercise, written as
                            ' day/month/year text. It and the month bounds below are parsed with
                            ' CDate, which follows the current culture, so they read as day first
                            ' only under such a culture.
                            Dim sFECHA_CONTRATACION As String = mFECHA_INGRESO.Day.ToString() & "/" & mFECHA_INGRESO.Month.ToString() & "/" & mPERIODO.Ejercicio.ToString().Trim()
                            ' With PA, the period's own dates are used and payment is always
                            ' allowed. With IM or FM, the whole accumulation month is used, and
                            ' payment is allowed only in its first (IM) or last (FM) period. Any
                            ' other value leaves mANIVERSARIO false, so no uncaptured premium is
                            ' calculated.
                            Dim mANIVERSARIO As Boolean = False
                            Dim dFECHAINICIAL As Date
                            Dim dFECHAFINAL As Date
                            '                         PA = Periodo de acumulado
                            '                         IM = Inicio de mes
                            '                         FM = Fin de Mes
                            If gPARAMS02.Frecuencia_PrimaVac.Trim() = "PA" Then
                                dFECHAINICIAL = mPERIODO.FechaInicial
                                dFECHAFINAL = mPERIODO.FechaFinal
                                mANIVERSARIO = True
                            End If

                            If gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                                dFECHAINICIAL = CDate("1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                                dFECHAFINAL = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                                If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Then
                                    mANIVERSARIO = True
                                End If

                                If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                                    mANIVERSARIO = True
                                End If

                            End If

                            If .Item("21").Capturado Then
                                If .Item("21").Cap1 <> 0 Then ' Capturado cuando completa el año
                                    .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * 0.25
                                ElseIf .Item("21").Cap2 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap2
                                ElseIf .Item("21").Cap3 <> 0 Then
                                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                                Else
                                    .Item("21").Total = 0
                                End If
                            Else

                                Dim qDIFERENCIA_DIAS As Double
                                ' The uncaptured premium is paid only when payment is allowed, the
                                ' hire date is before the window start, and the anniversary falls
                                ' inside the window; otherwise Total keeps its previous value.
                                If mANIVERSARIO And mFECHA_INGRESO < dFECHAINICIAL And dFECHAINICIAL <= CDate(sFECHA_CONTRATACION) And CDate(dFECHAFINAL) >= CDate(sFECHA_CONTRATACION) Then
                                    ' Years of service are counted up to two months before the
                                    ' period start, truncated, plus one. Example: hired 15/3/2018
                                    ' with a period starting 1/3/2023 gives 1753 days to 1/1/2023;
                                    ' 1753 / 365 = 4.80, truncated to 4, so seniority is 5.
                                    qDIFERENCIA_DIAS = DateDiff(DateInterval.Day, mFECHA_INGRESO, CDate(mPERIODO.FechaInicial.AddMonths(-2)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) / 365
                                    qDIFERENCIA_DIAS = Decimal.Truncate(qDIFERENCIA_DIAS)

                                    qDIFERENCIA_DIAS = qDIFERENCIA_DIAS + 1

                                    ' The row is matched on worker type, with quotes doubled for
                                    ' the filter, and on seniority; with no match both values stay
                                    ' 0 and the premium is 0. Example: 14 days, 25% and
                                    ' SueldoDiario 400 give 14 × 400 × 0.25 = 1400.
                                    Dim aRes As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & qDIFERENCIA_DIAS & "'")
                                    If aRes.Length > 0 Then
                                        mDIAS_VACACIONES = CInt(aRes(0).Item("dias_vacaciones"))
                                        mPorcentaje_Prima = CInt(aRes(0).Item("porcentaje_prima"))
                                    End If

                                    .Item("21").Total = (mDIAS_VACACIONES * mTRABAJADOR.SueldoDiario) * (mPorcentaje_Prima / 100)

                                End If

                            End If


                            ' Same remaining-exemption rule as the proportional variant, but it
                            ' runs even when Total is 0 or negative, and the string comparison
                            ' trims both sides.
                            If mCONCEPTOSANUALES IsNot Nothing Then
                                mCONCEPTO = mCONCEPTOSANUALES.Item("EX21")

                                If mPERIODO.IsAnioInicio Then
                                    ex = myUMA
                                ElseIf myUMA.ToString().Trim() = mCONCEPTO.AcumuladoAnual.ToString().Trim() Then
                                    ex = 0D
                                Else
                                    ex = myUMA - mCONCEPTO.AcumuladoAnual
                                End If
                                If ex < 0 Then ex = 0

                                If ex > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else

                                    If ex > 0 Then
                                        .Item("EX21").Total = ex
                                        .Item("21").Exento = ex
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    ElseIf ex = 0 And .Item("21").Total > 0 Then
                                        .Item("EX21").Total = 0
                                        .Item("21").Exento = 0
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If

                                End If
                            Else

                                If myUMA < .Item("21").Total And .Item("21").Total > 0 Then
                                    .Item("EX21").Total = myUMA
                                    .Item("21").Exento = myUMA
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If

                            End If
                            ' EX21 is added to EXEN after whichever branch above set it.
                            .Item("EXEN").Total += .Item("EX21").Total


                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

#End Region

End Class
