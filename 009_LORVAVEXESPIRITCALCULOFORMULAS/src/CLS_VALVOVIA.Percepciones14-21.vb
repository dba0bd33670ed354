' Computes per-employee payroll perceptions for concepts 14 through 21 and their R-suffixed
' counterparts. Each method reads the captured inputs (Cap1, Cap2, Cap3, Capturado) from the
' worker's concept collection, and most of them write Total, Exento and Gravado back to it.
' Amounts come from the worker's SueldoDiario, from global parameters in gPARAMS02 and from a
' minimum-wage figure returned by GetSalarioMinimo_. The non-R methods also write into shared
' items such as PGR1, EXEN, EX17, EX18 and EX19, so the caller must run each one once per
' calculation, in an order where inputs like DVAC are already filled. Each method catches its own
' errors and shows them in a message box instead of raising them.
Imports System.Windows.Forms

Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO

#Region "CONCEPTOS INDIVIDUALES DE CADA EMPLEADO"
    ''' <summary>
    ''' Splits the captured amount directly, with no use of the salary: Cap1 is the taxed part and
    ''' Cap2 the exempt part. Both parts go into the concept and are also added to the shared PGR1
    ''' and EXEN accumulators, so calling this twice for the same worker counts them twice. Example:
    ''' Cap1 = 500 and Cap2 = 200 give Total 700, add 500 to PGR1 and add 200 to EXEN.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim gravado As Double = 0
                Dim exento As Double = 0

                If .Item("14").Cap1 <> 0 Then
                    gravado = .Item("14").Cap1
                End If
                If .Item("14").Cap2 <> 0 Then
                    exento = .Item("14").Cap2
                End If

                .Item("14").Total = gravado + exento

                .Item("PGR1").Total += gravado
                .Item("EXEN").Total += exento

                .Item("14").Exento = exento
                .Item("14").Gravado = gravado
            End With
        Catch ex As Exception
            ' The exception is only reported. Changes made before it, such as an accumulator
            ' increment, stay in place and control returns to the caller.
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same split as p_14_RETROACTIVO_ to item 14R, but adds nothing to PGR1 or EXEN,
    ''' so this variant affects only its own item.
    ''' </summary>
    Public Function p_14_R_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim gravado As Double = 0
                Dim exento As Double = 0

                If .Item("14R").Cap1 <> 0 Then
                    gravado = .Item("14R").Cap1
                End If
                If .Item("14R").Cap2 <> 0 Then
                    exento = .Item("14R").Cap2
                End If

                .Item("14R").Total = gravado + exento
                .Item("14R").Exento = exento
                .Item("14R").Gravado = gravado
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_R_RETROACTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is a count of days paid at twice the daily salary, and Cap2 is a flat amount added on
    ''' top; the whole result is taxed. Example: Cap1 = 3, SueldoDiario = 250 and Cap2 = 100 give 3
    ''' × 500 + 100 = 1600, all of it Gravado and added to PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' When Capturado is set and Cap1 is zero, the total is forced to zero. Otherwise
                ' the doubled-salary formula applies, and it also yields zero when Cap1 is zero.
                If .Item("15").Capturado = True Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = (.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2))
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = (.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2))
                End If

                ' Cap2 is added after the day calculation on every path, so a captured amount
                ' alone, with Cap1 = 0, still pays.
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total

                ' Exento is fixed at zero, so Gravado equals the full Total.
                .Item("15").Exento = 0
                .Item("15").Gravado = (.Item("15").Total - .Item("15").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_15_TURNOS_DOBLES_ for item 15R, without adding anything to PGR1.
    ''' </summary>
    Public Function p_15_R_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("15R").Capturado = True Then
                    If .Item("15R").Cap1 <> 0 Then
                        .Item("15R").Total = (.Item("15R").Cap1 * (mTRABAJADOR.SueldoDiario * 2))
                    Else
                        .Item("15R").Total = 0
                    End If
                Else
                    .Item("15R").Total = (.Item("15R").Cap1 * (mTRABAJADOR.SueldoDiario * 2))
                End If

                .Item("15R").Total += .Item("15R").Cap2
                .Item("15R").Exento = 0
                .Item("15R").Gravado = (.Item("15R").Total - .Item("15R").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_R_TURNOS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 days at one daily salary each and adds Cap2 as an amount. Example: Cap1 = 2,
    ''' SueldoDiario = 300 and Cap2 = 50 give 650, fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                Dim sueldoDiario As Double = .SueldoDiario
                With mCONCEPTOS
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = (.Item("16").Cap1 * mTRABAJADOR.SueldoDiario)
                    End If
                    .Item("16").Total += .Item("16").Cap2
                    .Item("PGR1").Total += .Item("16").Total

                    .Item("16").Exento = 0
                    .Item("16").Gravado = (.Item("16").Total - .Item("16").Exento)
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the p_16_COMPENSACIONES_ rule to item 16R, with no PGR1 accumulation.
    ''' </summary>
    Public Function p_16_R_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("16R").Cap1 <> 0 Then
                    .Item("16R").Total = (.Item("16R").Cap1 * mTRABAJADOR.SueldoDiario)
                End If

                .Item("16R").Total += .Item("16R").Cap2

                .Item("16R").Exento = 0
                .Item("16R").Gravado = (.Item("16R").Total - .Item("16R").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_R_COMPENSACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes Cap1 as the amount itself, with no salary factor. The amount is fully taxed and added
    ''' to PGR1.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                .Item("16A").Total = .Item("16A").Cap1
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = (.Item("16A").Total - .Item("16A").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counterpart of p_16A_EVENTOS_: copies Cap1 into Total for 16AR and leaves PGR1 untouched.
    ''' </summary>
    Public Function p_16A_R_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                .Item("16AR").Total = .Item("16AR").Cap1
                .Item("16AR").Exento = 0
                .Item("16AR").Gravado = (.Item("16AR").Total - .Item("16AR").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_R_EVENTOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the flat-amount rule of p_16A_EVENTOS_ to item 16B, including the PGR1 increment.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                .Item("16B").Total = .Item("16B").Cap1
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = (.Item("16B").Total - .Item("16B").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the flat-amount rule to 16BR without touching PGR1.
    ''' </summary>
    Public Function p_16B_R_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                .Item("16BR").Total = .Item("16BR").Cap1
                .Item("16BR").Exento = 0
                .Item("16BR").Gravado = (.Item("16BR").Total - .Item("16BR").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_R_PMOMES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 days at double the daily salary plus the Cap2 amount and adds the total to PGR1.
    ''' Half of the total is then exempt, up to a ceiling of 5 minimum-wage days when Cap1 is below
    ''' 2 and 10 days otherwise. The exempt figure is also copied to EX17.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim SalarioMinimo As Double
                SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
                .Item("PGR1").Total += .Item("17").Total

                .Item("17").Exento = 0
                'Validamos que sea la primera dominical laborada
                If .Item("17").Cap1 < 2 Then
                    If .Item("17").Total / 2 > (SalarioMinimo * 5) Then
                        .Item("17").Exento = (SalarioMinimo * 5)
                    Else
                        .Item("17").Exento = (.Item("17").Total / 2)
                    End If
                Else
                    If .Item("17").Total / 2 > (SalarioMinimo * 10) Then
                        .Item("17").Exento = (SalarioMinimo * 10)
                    Else
                        .Item("17").Exento = (.Item("17").Total / 2)
                    End If
                End If
                ' EX17 is overwritten, not accumulated, so it holds only this concept's exempt
                ' part.
                .Item("EX17").Total = .Item("17").Exento
                .Item("17").Gravado = (.Item("17").Total - .Item("17").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Repeats the p_17_FESTIVOTRABAJADO_ calculation for item 18 and writes its exempt part to
    ''' EX18. The switch between the 5-day and 10-day ceilings is again Cap1 &lt; 2, so a value such
    ''' as 1.5 still uses the lower ceiling.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim SalarioMinimo As Double
                SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2
                .Item("PGR1").Total += .Item("18").Total
                .Item("18").Exento = 0

                'Validamos que sea la primera laborada
                If .Item("18").Cap1 < 2 Then
                    If .Item("18").Total / 2 > (SalarioMinimo * 5) Then
                        .Item("18").Exento = (SalarioMinimo * 5)
                    Else
                        .Item("18").Exento = (.Item("18").Total / 2)
                    End If
                Else
                    If .Item("18").Total / 2 > (SalarioMinimo * 10) Then
                        .Item("18").Exento = (SalarioMinimo * 10)
                    Else
                        .Item("18").Exento = (.Item("18").Total / 2)
                    End If
                End If
                .Item("EX18").Total = .Item("18").Exento
                .Item("18").Gravado = (.Item("18").Total - .Item("18").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap2 takes priority over Cap1. A nonzero Cap2 is used as the day count with no exclusion
    ''' checks; otherwise Cap1 is used only after the worker passes the type, department, position
    ''' and rest-day filters. The premium is days × SueldoDiario × PrimaDominical and is exempt up
    ''' to one minimum wage per day. That minimum is the UMA daily value when the item's Exento_UMA
    ''' flag is set, and SalarioMinimoDf otherwise.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                'Validamos que exista algo capturado en la cap1, cap2 o que este dado de alta como capturado
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                    Dim SalarioMinimo As Double

                    If .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        ' IIf evaluates both parameter values and picks the UMA value only when
                        ' Exento_UMA is true.
                        SalarioMinimo = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        'Validamos que la cap2 solo tome hasta 1 salario minimo
                        If .Item("19").Total > (SalarioMinimo * .Item("19").Cap2) Then
                            .Item("EX19").Total = SalarioMinimo * .Item("19").Cap2
                            .Item("19").Exento = SalarioMinimo * .Item("19").Cap2
                            .Item("19").Gravado = (.Item("19").Total - .Item("19").Exento)
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = (.Item("19").Total - .Item("19").Exento)
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then

                        'validando que no lo pague a este tipo de trabajador
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                            ' Clearing Capturado and leaving before Total is written means an
                            ' excluded worker gets no premium, and EX19 keeps its previous value.
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        'validando que no pague a este departamento
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        'validando que no pague a este puesto
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        'validando que no pague a este trabajador que su dia de descanso sea domingo
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        SalarioMinimo = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' Applies the same one-minimum-per-day cap as the Cap2 branch, scaled by
                        ' Cap1 days.
                        If .Item("19").Total > (SalarioMinimo * .Item("19").Cap1) Then
                            .Item("EX19").Total = SalarioMinimo * .Item("19").Cap1
                            .Item("19").Exento = SalarioMinimo * .Item("19").Cap1
                            .Item("19").Gravado = (.Item("19").Total - .Item("19").Exento)
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = (.Item("19").Total - .Item("19").Exento)
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap3 has the highest priority: it replaces PrimaDominical as the rate, with Cap2 as the day
    ''' count. Without Cap3, Cap2 days are paid at PrimaDominical, and failing that Cap1 days; only
    ''' the Cap1 path applies the exclusion filters. Unlike p_19_PRIMA_DOMINICAL_, the exempt
    ''' ceiling comes from GetSalarioMinimo_, nothing is written to EX19, and an excluded worker
    ''' keeps its Capturado flag.
    ''' </summary>
    Public Function p_19_R_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                'Validamos que exista algo capturado en la cap1, cap2, cap3 o que este dado de alta como capturado
                If .Item("19R").Cap1 <> 0 Or .Item("19R").Cap2 <> 0 Or .Item("19R").Cap3 <> 0 Or .Item("19R").Capturado = True Then
                    Dim SalarioMinimo As Double

                    If .Item("19R").Cap3 <> 0 Then
                        ' Example: Cap2 = 2, SueldoDiario = 300 and Cap3 = 0.5 give Total 300. A
                        ' minimum of 100 caps Exento at 200, leaving Gravado 100. If Cap3 is set
                        ' but Cap2 is zero, Total and both parts are zero.
                        .Item("19R").Total = .Item("19R").Cap2 * mTRABAJADOR.SueldoDiario * .Item("19R").Cap3
                        SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        'Validamos que solo tome hasta 1 salario minimo por dia
                        If .Item("19R").Total > (SalarioMinimo * .Item("19R").Cap2) Then
                            .Item("19R").Exento = (SalarioMinimo * .Item("19R").Cap2)
                            .Item("19R").Gravado = (.Item("19R").Total - .Item("19R").Exento)
                        Else
                            .Item("19R").Exento = .Item("19R").Total
                            .Item("19R").Gravado = (.Item("19R").Total - .Item("19R").Exento)
                        End If
                    ElseIf .Item("19R").Cap2 <> 0 Then
                        .Item("19R").Total = .Item("19R").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        'Validamos que la cap2 solo tome hasta 1 salario minimo
                        If .Item("19R").Total > (SalarioMinimo * .Item("19R").Cap2) Then
                            .Item("19R").Exento = (SalarioMinimo * .Item("19R").Cap2)
                            .Item("19R").Gravado = (.Item("19R").Total - .Item("19R").Exento)
                        Else
                            .Item("19R").Exento = .Item("19R").Total
                            .Item("19R").Gravado = (.Item("19R").Total - .Item("19R").Exento)
                        End If
                    ElseIf .Item("19R").Cap1 <> 0 Then

                        'validando que no lo pague a este tipo de trabajador
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                            ' Leaving here skips every write, so 19R keeps the Total, Exento and
                            ' Gravado it held before.
                            Exit Function
                        End If

                        'validando que no pague a este departamento
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                            Exit Function
                        End If

                        'validando que no pague a este puesto
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                            Exit Function
                        End If

                        'validando que no pague a este trabajador que su dia de descanso sea domingo
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            Exit Function
                        End If

                        .Item("19R").Total = .Item("19R").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        If .Item("19R").Total > (SalarioMinimo * .Item("19R").Cap1) Then
                            .Item("19R").Exento = (SalarioMinimo * .Item("19R").Cap1)
                            .Item("19R").Gravado = (.Item("19R").Total - .Item("19R").Exento)
                        Else
                            .Item("19R").Exento = .Item("19R").Total
                            .Item("19R").Gravado = (.Item("19R").Total - .Item("19R").Exento)
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_R_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the day count from the first nonzero of Cap1, Cap2 and Cap3, in that order, and pays
    ''' it at SueldoDiario; only Cap1 is mirrored into DVAC.Cap1. With none captured, the day count
    ''' falls back to DVAC.Total, so that item must already be computed when this runs. The result
    ''' is fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                If .Item("20").Cap1 <> 0 Then
                    .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("DVAC").Cap1 = .Item("20").Cap1

                ElseIf .Item("20").Cap2 <> 0 Then
                    .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                ElseIf .Item("20").Cap3 <> 0 Then
                    .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                Else
                    ' Example: with no Cap values, DVAC.Total = 6 and SueldoDiario = 250 give
                    ' Total 1500, and Cap1 becomes 6. A zero or negative DVAC.Total skips both
                    ' assignments.
                    If .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        .Item("20").Cap1 = .Item("DVAC").Total
                    End If
                End If
                .Item("PGR1").Total += .Item("20").Total
                .Item("20").Exento = 0
                .Item("20").Gravado = (.Item("20").Total - .Item("20").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same day-selection order for 20R, paired with DVACR instead of DVAC, and adds
    ''' nothing to PGR1.
    ''' </summary>
    Public Function p_20_R_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                If .Item("20R").Cap1 <> 0 Then
                    .Item("20R").Total = .Item("20R").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("DVACR").Cap1 = .Item("20R").Cap1
                ElseIf .Item("20R").Cap2 <> 0 Then
                    .Item("20R").Total = .Item("20R").Cap2 * mTRABAJADOR.SueldoDiario
                ElseIf .Item("20R").Cap3 <> 0 Then
                    .Item("20R").Total = .Item("20R").Cap3 * mTRABAJADOR.SueldoDiario
                Else
                    If .Item("DVACR").Total > 0 Then
                        .Item("20R").Total = mTRABAJADOR.SueldoDiario * .Item("DVACR").Total
                        .Item("20R").Cap1 = .Item("DVACR").Total
                    End If
                End If
                .Item("20R").Exento = 0
                .Item("20R").Gravado = (.Item("20R").Total - .Item("20R").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_R_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When Capturado is set, Cap1 days are paid and copied to DVAC.Cap1, even when Cap1 is zero.
    ''' Otherwise the days always come from DVAC.Total, even when it is zero, and are written back
    ''' to Cap1. Example: not captured, DVAC.Total = 4 and SueldoDiario = 200 give Total 800, fully
    ''' taxed and added to PGR1.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                If .Item("20A").Capturado = True Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    .Item("20A").Total = (mTRABAJADOR.SueldoDiario * .Item("DVAC").Total)
                    .Item("20A").Cap1 = .Item("DVAC").Total
                End If

                .Item("PGR1").Total += .Item("20A").Total

                .Item("20A").Exento = 0
                .Item("20A").Gravado = (.Item("20A").Total - .Item("20A").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured premium is Cap1 days × SueldoDiario × f_pvaca percent; for example 6 × 300 × 25 /
    ''' 100 = 450. The whole amount is placed in EX21, and this branch writes no Exento, Gravado or
    ''' PGR1 value. Otherwise TipoPrimaVacacional picks the routine: P, A and C each call their own,
    ''' passing the annual concepts, and any other value leaves the concept untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                'Si esta capturada
                If .Item("21").Capturado Then
                    .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * (mTRABAJADOR.f_pvaca / 100)
                    .Item("EX21").Total = .Item("21").Total
                Else
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

#End Region

End Class
