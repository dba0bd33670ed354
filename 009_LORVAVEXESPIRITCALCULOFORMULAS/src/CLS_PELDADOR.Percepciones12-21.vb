' Payroll perception formulas for one worker and period. Each p_ method takes a concept from the
' concepts collection by code ("12", "13", "17", "19", "20", "20A", "21"). It sets Total from
' captured values (Cap1, then Cap2, then Cap3) or from the worker's SueldoDiario, and then splits
' Total into Exento and Gravado. Several methods also add amounts to the "PGR1" total or set
' exempt totals in "EX19" and "EX21". The SUB_ helpers return an array and do not touch any
' concept. Call order matters: p_21 reads the totals of "20" and "20A", and p_20 and
' p_20A_VAC_NO_DISF_ read the "DVAC" total. Each method catches its exceptions and shows them in a
' MessageBox, so a concept can be left half updated.
Imports ESPIRIT
Imports LORVAVEX.ESPIRIT.BD
Imports LORVAVEX.ESPIRIT.DATOS
Imports LORVAVEX.ESPIRIT.CALCULO.INTERFACES
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LorvaVex.procnasa_v1
Imports LORVAVEX.ModConsultas

Partial Public Class CLS_PELDADOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Returns a four-slot array: (0) amount, (1) exempt part, (2) taxable part; slot 3 stays 0.
    ''' The amount is SueldoDiario / 8, doubled, times Horas. For example, SueldoDiario 400 and
    ''' Horas 3 give 50 * 2 * 3 = 300.
    ''' </summary>
    Public Overridable Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double, MontoAnterior As Double, nExentos As Integer, ExentoUMA As Boolean) As Double()

        Dim Totales(3) As Double
        Try
            ' Exemption cap is the chosen daily base (UMA or minimum wage) times 5 times nExentos.
            ' For example, a base of 100 with nExentos 2 gives a cap of 1000.
            Dim doblesDiario As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos

            With mTRABAJADOR
                Totales(0) = .SueldoDiario / 8 * 2 * Horas
                ' This test always compares against SalarioMinimoDf, whatever ExentoUMA says; at
                ' or below it the whole amount is exempt and slot 2 stays 0.
                If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Totales(1) = Totales(0)
                    Return Totales
                End If

                ' Half the amount is exempt up to the cap. For example, amount 300 with a cap of
                ' 500 gives 150 exempt and 150 taxable. If half exceeds the cap, only the cap is
                ' exempt and the rest is taxable.
                If (Totales(0) / 2) <= doblesDiario Then
                    Totales(1) = Totales(0) / 2
                    Totales(2) = Totales(0) / 2
                Else
                    Totales(1) = doblesDiario
                    Totales(2) = Totales(0) - doblesDiario
                End If
            End With

            Return Totales

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
        End Try

        ' Reached only after an exception; callers get Nothing instead of an array and must check
        ' for it before indexing.
        Return Nothing
    End Function

    ''' <summary>
    ''' Same split as the overtime helper, but the amount is SueldoDiario * 2 * Dias. The cap is
    ''' reduced by MontoAnterior, the part already treated as exempt.
    ''' </summary>
    Public Overridable Function SUB_DESCANSO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double, nExentos As Double, ExentoUMA As Boolean) As Double()
        Dim Totales(3) As Double
        Try
            Dim doblesDiario As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
            With mTRABAJADOR
                Totales(0) = .SueldoDiario * 2 * Dias
                If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Totales(1) = Totales(0)
                    Return Totales
                End If
                ' Example: amount 800, half 400, MontoAnterior 300, cap 500. Since 400 + 300 >
                ' 500, the exempt part is 500 - 300 = 200 and the taxable part is 800 - 500 + 300
                ' = 600, which adds back to 800.
                If (Totales(0) / 2) + MontoAnterior <= doblesDiario Then
                    Totales(1) = Totales(0) / 2
                    Totales(2) = Totales(0) / 2
                Else
                    Totales(1) = doblesDiario - MontoAnterior
                    Totales(2) = Totales(0) - doblesDiario + MontoAnterior
                End If
            End With
            Return Totales

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_( : " + ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Same rule as SUB_DESCANSO_. The difference is that the all-exempt salary test uses the
    ''' selected base SM (UMA or minimum wage) rather than always the minimum wage.
    ''' </summary>
    Public Overridable Function SUB_FESTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double, nExentos As Double, ExentoUMA As Boolean) As Double()

        Dim Totales(3) As Double

        Try
            With mTRABAJADOR
                ' IIf returns Object; the value is converted implicitly to Double here.
                Dim SM As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim doblesDiario As Double = SM * 5 * nExentos


                Dim Sueldo As Double = .SueldoDiario

                Totales(0) = (Sueldo * 2) * Dias
                If .SueldoDiario <= SM Then
                    Totales(1) = Totales(0)
                    Return Totales
                End If

                If (Totales(0) / 2) + MontoAnterior <= doblesDiario Then
                    Totales(1) = Totales(0) / 2
                    Totales(2) = Totales(0) / 2
                Else
                    Totales(1) = doblesDiario - MontoAnterior
                    Totales(2) = Totales(0) - doblesDiario + MontoAnterior
                End If
            End With
            Return Totales

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " + ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Declared without a return type and never assigns a result, so it returns Nothing. Its work
    ''' is the side effects on concepts "12" and "PGR1".
    ''' </summary>
    Public Function p_12_BONO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When not captured, Total keeps whatever value it already had and is still
                ' processed below.
                If .Item("12").Capturado Then
                    If .Item("12").Cap1 <> 0 Then
                        .Item("12").Total = .Item("12").Cap1
                    ElseIf .Item("12").Cap2 <> 0 Then
                        .Item("12").Total = .Item("12").Cap2
                    Else : .Item("12").Total = 0
                    End If
                End If
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                ' Adds to PGR1 on every call, so running this twice in one calculation counts the
                ' bonus twice.
                .Item("PGR1").Total += .Item("12").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is a count multiplied by double the daily salary; Cap2 and Cap3 are taken as direct
    ''' amounts. Everything is taxable, and nothing is added to PGR1.
    ''' </summary>
    Public Function p_13_Gratificaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("13")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else : .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_Gratificaciones : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured amount is the first non-zero of Cap1, Cap2 or Cap3. It is fully taxable and is not
    ''' added to PGR1.
    ''' </summary>
    Public Function p_14_RetroActivo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("14")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else : .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RetroActivo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same first-non-zero rule as p_14_RetroActivo. The total is fully taxable.
    ''' </summary>
    Public Function p_16_Compensaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("16")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else : .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_Compensaciones : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured: Cap1 is a count of days paid at double daily salary, and Cap2 and Cap3 are
    ''' amounts. Not captured: the days come from the overtime collection.
    ''' </summary>
    Public Overridable Function p_17_TiempoExtraFestivoTrabajado(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("17")
                ' AplicaUma is compared to the text "SI", unlike the Boolean Exento_UMA used by
                ' other concepts.
                Dim SM As Double = IIf(mCONCEPTOS.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The cap is fixed at 5 days of the base. It is the SUB_ helpers' cap with
                ' nExentos = 1.
                Dim exDiario As Double = SM * 5 * 1
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    Dim Festivos As Double = 0
                    Dim mItem As CLS_TIEMPoEXTRA

                    ' Sums FestivoActual over every overtime entry. The sum is stored in Cap1, so
                    ' the number of days stays visible on the concept.
                    For Each mItem In mTIEMPoEXTRA
                        Festivos += mItem.FestivoActual
                    Next

                    .Cap1 = Festivos
                    .Total = (mTRABAJADOR.SueldoDiario * 2) * Festivos
                End If

                If mTRABAJADOR.SueldoDiario <= SM Then
                    ' In this branch the whole amount is exempt and Gravado is 0.
                    .Exento = .Total
                    .Gravado = 0
                Else
                    ' Example: SueldoDiario 300 and 2 holidays give 1200. Half is 600, which
                    ' exceeds a cap of 5 * 100 = 500, so Exento = 500 and Gravado = 700.
                    If .Total * 0.5 <= exDiario Then
                        .Exento = .Total * 0.5
                        .Gravado = .Total - .Exento
                    Else
                        .Exento = exDiario
                        .Gravado = .Total - .Exento
                    End If
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("p_17_TiempoExtraFestivoTrabajado : " & ex.Message)
        End Try

    End Function

    Public Function p_18_DescansoTrab(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("18")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else : .Total = 0
                    End If

                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DescansoTrab : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Operacion "N" reloads the Sunday counts from the two Get_No_Primas lookups keyed by the
    ''' worker's Clave. Other values use the Cap1 and Cap2 already stored on the concept.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, Operacion As String)
        Dim DomingosDescanso As Double

        Try
            With mCONCEPTOS
                If Operacion = "N" Then
                    DomingosDescanso = Get_No_Primas_(mTRABAJADOR.Clave)
                    .Item("19").Cap1 = DomingosDescanso
                    DomingosDescanso = Get_No_Primas2_(mTRABAJADOR.Clave)
                    .Item("19").Cap2 = DomingosDescanso
                End If


                ' Cap2 takes precedence over Cap1. Only the Cap1 path applies the exclusion lists
                ' and the rest-day check below.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                    If .Item("19").Cap2 <> 0 Then
                        ' Total is Sundays * SueldoDiario * the PrimaDominical rate. The exempt
                        ' part is capped at one base day per Sunday and is mirrored into "EX19".
                        .Item("19").Total = (.Item("19").Cap2) * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim SalMin As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If .Item("19").Total > SalMin * .Item("19").Cap2 Then
                            .Item("EX19").Total = SalMin * .Item("19").Cap2
                            .Item("19").Exento = SalMin * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then

                        'Buscamos Clave del Trabajador en NO PAGAR PRIMA DOMINICAL POR TIPO TRABAJADOR - gPARAMS02.NoPagaPrimaDominicalTT
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim() & ",") <> 0 Then
                            ' Exiting here leaves Total, Exento and Gravado unchanged. Clearing
                            ' Capturado marks the concept as not paid.
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        'Buscamos Clave del Trabajador en NO PAGAR PRIMA DOMINICAL POR DEPARTAMENTO - gPARAMS02.NoPagaPrimaDominicalDepto
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim() & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        'Buscamos Clave del Trabajador en NO PAGAR PRIMA DOMINICAL POR PUESTO - gPARAMS02.NoPagaPrimaDominicalPuesto
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim() & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        ' Workers whose rest day is Sunday get no premium through the Cap1 path.
                        If mTRABAJADOR.Descanso1.Trim() = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim() = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        .Item("19").Total = (.Item("19").Cap1) * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim SalMin As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Example: Cap1 2, SueldoDiario 400, rate 0.25 give a Total of 200. With a
                        ' base of 100 the cap is 200, and Total is not greater than that, so all
                        ' 200 is exempt.
                        If .Item("19").Total > SalMin * .Item("19").Cap1 Then
                            .Item("EX19").Total = SalMin * .Item("19").Cap1
                            .Item("19").Exento = SalMin * .Item("19").Cap1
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
    ''' Does not check Capturado; the first non-zero source wins. Cap1 is days times SueldoDiario
    ''' and is copied to "DVAC".Cap1. Cap2 and Cap3 are amounts. Otherwise the "DVAC" total is used
    ''' as days.
    ''' </summary>
    Public Function p_20_Vacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("20").Cap1 <> 0 Then
                    .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("DVAC").Cap1 = .Item("20").Cap1
                ElseIf .Item("20").Cap2 <> 0 Then
                    .Item("20").Total = .Item("20").Cap2
                ElseIf .Item("20").Cap3 <> 0 Then
                    .Item("20").Total = .Item("20").Cap3
                ' If no source applies, Total keeps its previous value and is still added to PGR1
                ' below.
                ElseIf .Item("DVAC").Total > 0 Then
                    .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    .Item("20").Cap1 = .Item("DVAC").Total
                End If

                .Item("PGR1").Total += .Item("20").Total
                .Item("20").Exento = 0
                .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured: Cap1 days times daily salary, or the Cap2 amount. Not captured: vacation accrued
    ''' since the last anniversary of the hire date, up to the termination date of the settlement.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Dim mPROPORCION As Double
        Dim mDIAS_TRABAJADOS As Integer
        Dim mFechaAniversarioAnterior As Date
        Dim mDasoExento As Double
        Dim mPrima As Double
        Dim mPrima2 As Double

        Dim mTrab As CLS_TRABAJADORc
        Dim mColConceptos As CLS_COLLECTION_CONCEPTOS
        mTrab = mTRABAJADOR
        mColConceptos = mCONCEPTOS
        Try
            If mColConceptos.Item("20A").Capturado Then
                If mColConceptos.Item("20A").Cap1 <> 0 Then
                    mColConceptos.Item("20A").Total = mColConceptos.Item("20A").Cap1 * mTrab.SueldoDiario
                ElseIf mColConceptos.Item("20A").Cap2 <> 0 Then
                    mColConceptos.Item("20A").Total = mColConceptos.Item("20A").Cap2
                Else
                    mColConceptos.Item("20A").Total = 0
                End If
                mColConceptos.Item("PGR1").Total += mColConceptos.Item("20A").Total
                mColConceptos.Item("20A").Exento = 0
                mColConceptos.Item("20A").Gravado = mColConceptos.Item("20A").Total - mColConceptos.Item("20A").Exento
            Else
                mFechaAniversarioAnterior = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                ' If termination falls before the computed anniversary, the anniversary year is
                ' stepped back one year so the counted span stays non-negative.
                If mFINIQUITO.FechaBaja < mFechaAniversarioAnterior Then
                    mFechaAniversarioAnterior = DateAdd(DateInterval.Year, -1, mFechaAniversarioAnterior)
                End If

                ' Counts days inclusively, so a termination on the anniversary itself counts as 1
                ' day. DateDiff returns Long, which is narrowed to Integer.
                mDIAS_TRABAJADOS = DateDiff(DateInterval.Day, mFechaAniversarioAnterior, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1

                ' Example: PrestacionVacaciones 12 and 73 days give 12 / 365 * 73 = 2.4 days. At
                ' SueldoDiario 500 that comes to 1200.
                mPROPORCION = mTrab.PrestacionVacaciones / 365 * mDIAS_TRABAJADOS
                mPrima2 = mPROPORCION * mTrab.SueldoDiario

                mDasoExento = mColConceptos.Item("20A").Total
                mPrima = mTrab.PrestacionPrimaVacacional / 100

                ' Cap1 keeps the proportional days, and Total is the amount, which is fully
                ' taxable.
                mColConceptos.Item("20A").Cap1 = mPROPORCION
                mColConceptos.Item("20A").Total = mPrima2

                mColConceptos.Item("PGR1").Total += mPrima2
                mColConceptos.Item("20A").Exento = 0
                mColConceptos.Item("20A").Gravado = mColConceptos.Item("20A").Total - mColConceptos.Item("20A").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured: Cap1 days times daily salary, mirrored into "DVAC".Cap1. A zero Cap1 gives a Total
    ''' of 0. Not captured: "DVAC" Total is used as days. This writes the same "20A" concept as
    ''' p_20A_VacacionesProporcion, and each call adds to PGR1.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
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
    ''' Chooses the premium method from TipoPrimaVacacional: "P" is proportional and "A" is
    ''' anniversary. Any other value computes nothing.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If gPARAMS02.TipoPrimaVacacional = "P" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The premium is 25% of vacation pay, or follows captured values. The exempt part is limited
    ''' to 15 base days per year, net of what the annual "EX21" accumulation already used.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mConcepto As CLS_CONCEPTO
        Dim mExentoAnterior As Double
        Dim SMExento As Double

        Try
            With mCONCEPTOS
                ' Yearly exemption ceiling: 15 days of UMA or of minimum wage. For example, a base
                ' of 100 gives 1500.
                SMExento = IIf(.Item("21").Exento_UMA, (gPARAMS02.UMA_Diario * 15), (gPARAMS02.SalarioMinimoDf * 15))

                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * 0.25
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 <> 0 Then
                        ' Cap3 is a percentage applied to the combined "20" and "20A" totals, so
                        ' both vacation concepts must be computed first.
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * 0.25
                End If

                ' Reset first, so a zero or negative Total leaves "EX21" at 0 and keeps the
                ' earlier Exento and Gravado.
                .Item("EX21").Total = 0
                If .Item("21").Total > 0 Then
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        mConcepto = mCONCEPTOSANUALES.Item("EX21")

                        ' At the start of the year the full ceiling is available; later periods
                        ' subtract the annual accumulated exempt amount.
                        If mPERIODO.IsAnioInicio Then
                            mExentoAnterior = SMExento
                        Else
                            ' The two values are compared as text. Equal text gives 0 remaining,
                            ' and a negative remainder is clamped to 0 just below.
                            If SMExento.ToString = mConcepto.AcumuladoAnual.ToString Then
                                mExentoAnterior = 0
                            Else
                                mExentoAnterior = SMExento - mConcepto.AcumuladoAnual
                            End If
                        End If

                        If mExentoAnterior < 0 Then
                            mExentoAnterior = 0
                        End If

                        ' Example: ceiling 1500 and accumulated 1000 leave 500. A Total of 800
                        ' then gives Exento 500 and Gravado 300, and the 300 is added to PGR1.
                        If mExentoAnterior > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            If mExentoAnterior > 0 Then
                                .Item("EX21").Total = mExentoAnterior
                                ' Only the taxable excess goes to PGR1, and only in the branches
                                ' where Total exceeds the available exemption.
                                .Item("PGR1").Total += (.Item("21").Total - mExentoAnterior)
                                .Item("21").Exento = mExentoAnterior
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                    Else
                        ' Without annual data, each call may exempt up to the whole 15-day
                        ' ceiling.
                        If SMExento < .Item("21").Total And .Item("21").Total > 0 Then
                            .Item("EX21").Total = SMExento
                            .Item("PGR1").Total += (.Item("21").Total - SMExento)
                            .Item("21").Exento = SMExento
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
