' Computes payroll income concepts keyed 12 through 22 for one worker and one period. Each method
' reads the captured inputs Cap1 to Cap3 from a shared concept collection and writes Total, Exento
' and Gravado back into it. Most methods also add to accumulator concepts in the same collection:
' PGR1 takes taxable amounts, and EXEN, EX19 or EX21 take exempt amounts. So each method must run
' only once per calculation, and the vacation premium must run after concepts 20 and 20A, whose
' totals it reads. p_21_PRIMA_VACACIONAL_ chooses a proportional or an anniversary premium
' calculation from a global parameter. Each method catches its own exceptions, shows them in a
' message box and returns nothing, leaving the collection as far as it was updated.
Imports LORVAVEX.ESPIRIT.DATOS
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS
Imports LORVAVEX.ESPIRIT.CALCULO.MODELO

Partial Public Class CLS_JALSARA
    Implements I_FORMULARIO


    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 becomes Total; when all three are zero, Total keeps
    ''' whatever it already held. The total is then added to the PGR1 accumulator and treated as
    ''' fully taxable (Exento 0, Gravado equal to Total). Running this twice on the same collection
    ''' adds to PGR1 twice.
    ''' </summary>
    Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' calculo del CONCEPTO::ANTICIPO DE SUELDO =====================================================================================
                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf .Item("12").Cap2 <> 0 Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf .Item("12").Cap3 <> 0 Then
                    .Item("12").Total = .Item("12").Cap3
                End If
                ' acumula el concepto 
                .Item("PGR1").Total += .Item("12").Total
                ' calculo del exento
                .Item("12").Exento = 0
                ' calculo del gravado
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            ' Exceptions are shown and swallowed, so the caller carries on with any values written
            ' before the failure.
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero rule as concept 12, applied to concept 13: Cap1 0, Cap2 750 and Cap3 900
    ''' give Total 750, all of it taxable and added to PGR1.
    ''' </summary>
    Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' calculo del CONCEPTO::GRATIFICACIONES =====================================================================================
                If .Item("13").Cap1 <> 0 Then
                    .Item("13").Total = .Item("13").Cap1
                ElseIf .Item("13").Cap2 <> 0 Then
                    .Item("13").Total = .Item("13").Cap2
                ElseIf .Item("13").Cap3 <> 0 Then
                    .Item("13").Total = .Item("13").Cap3
                End If
                ' acumula el concepto 
                .Item("PGR1").Total += .Item("13").Total
                ' calculo del exento
                .Item("13").Exento = 0
                ' calculo del gravado
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 13A follows the same first-nonzero, fully taxable pattern under its own key, so its
    ''' amount reaches PGR1 separately from concept 13.
    ''' </summary>
    Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' calculo del CONCEPTO::GRATIFICACIONES =====================================================================================
                If .Item("13A").Cap1 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap1
                ElseIf .Item("13A").Cap2 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap2
                ElseIf .Item("13A").Cap3 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap3
                End If
                ' acumula el concepto 
                .Item("PGR1").Total += .Item("13A").Total
                ' calculo del exento
                .Item("13A").Exento = 0
                ' calculo del gravado
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is read as the taxable part and Cap2 as the exempt part, and both may be set at once.
    ''' For example, Cap1 1000 and Cap2 300 give Total 1300, Gravado 1000 and Exento 300, with 1000
    ''' added to PGR1 and 300 added to EXEN.
    ''' </summary>
    Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Both locals start at zero, so an empty Cap leaves its side at zero instead of carrying
        ' an old value.
        Dim DoubleCapturado As Double
        Dim DobleExento As Double
        Try
            With mCONCEPTOS
                ' calculo del CONCEPTO::RETROACTIVO =====================================================================================
                If .Item("14").Cap1 <> 0 Then
                    DoubleCapturado = .Item("14").Cap1
                End If
                If .Item("14").Cap2 <> 0 Then
                    DobleExento = .Item("14").Cap2
                End If
                ' Total is the sum of both parts, unlike the first-nonzero rule used by the
                ' simpler concepts.
                .Item("14").Total = DoubleCapturado + DobleExento

                .Item("PGR1").Total += DoubleCapturado            ' Acumula el concepto
                .Item("EXEN").Total += DobleExento                ' Acumula el concepto

                ' calculo del exento y gravado.
                .Item("14").Exento = DobleExento
                .Item("14").Gravado = DoubleCapturado
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is a count of double shifts, each paid at two daily wages: 3 shifts at a daily wage of
    ''' 400 give 2400. Both branches produce Cap1 × 2 × SueldoDiario, and a zero Cap1 gives zero
    ''' either way. The result is fully taxable and added to PGR1.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' calculo del CONCEPTO::TURNOS DOBLES =====================================================================================
                If .Item("15").Capturado = True Then
                    If .Item("15").Cap1 <> 0 Then .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2) Else .Item("15").Total = 0
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If


                ' acumula el concepto 
                .Item("PGR1").Total += .Item("15").Total            ' Acumula el concepto
                .Item("15").Exento = 0                              ' calculo del exento
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento ' calculo del gravado
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 16 uses the same first-nonzero selection over Cap1 to Cap3, is fully taxable and is
    ''' added to PGR1.
    ''' </summary>
    Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' calculo del CONCEPTO::COMPENSACIONES =====================================================================================
                If .Item("16").Cap1 <> 0 Then
                    .Item("16").Total = .Item("16").Cap1
                ElseIf .Item("16").Cap2 <> 0 Then
                    .Item("16").Total = .Item("16").Cap2
                ElseIf .Item("16").Cap3 <> 0 Then
                    .Item("16").Total = .Item("16").Cap3
                End If
                ' acumula el concepto 
                .Item("PGR1").Total += .Item("16").Total
                ' calculo del exento
                .Item("16").Exento = 0
                ' calculo del gravado
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays Cap2 or Cap1 days at the daily wage times the gPARAMS02.PrimaDominical factor, then
    ''' splits the amount into exempt and taxable parts. The exempt ceiling is one daily UMA or one
    ''' minimum wage per day, chosen by the concept's Exento_UMA flag. Results go only to concepts
    ''' 19 and EX19; this method adds nothing to PGR1 or EXEN.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mSALARIO As Double
        Dim myTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim myCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        ' The early exit happens only when both counts are zero and the concept was not captured.
        ' A captured concept with both counts zero falls through both branches and leaves Total
        ' untouched.
        Try
            ' calculo del CONCEPTO::PRIMA DOMINICAL =====================================================================================
            If (myCONCEPTOS.Item("19").Cap1 = 0 And myCONCEPTOS.Item("19").Cap2 = 0) And Not myCONCEPTOS.Item("19").Capturado Then Exit Function

            ' Cap2 is tested first, and any nonzero value counts as true, so it wins over Cap1 and
            ' bypasses the exclusions. The Cap1 path searches each exclusion list for ",key,", so
            ' those parameter strings need commas around every entry, including the first and
            ' last. A match on worker type, department or position, or a Sunday rest day in either
            ' rest slot, clears Capturado and exits before any total is computed.
            If myCONCEPTOS.Item("19").Cap2 Then
                myCONCEPTOS.Item("19").Total = myCONCEPTOS.Item("19").Cap2 * myTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                'calcula el exento
                mSALARIO = IIf(myCONCEPTOS.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Example: Cap2 2, daily wage 500 and factor 0.25 give Total 250. With a ceiling
                ' salary of 100 the cap is 200, so Exento is 200 and Gravado is 50. At or below
                ' the cap, the whole total is exempt.
                If myCONCEPTOS.Item("19").Total > mSALARIO * myCONCEPTOS.Item("19").Cap2 Then
                    myCONCEPTOS.Item("EX19").Total = mSALARIO * myCONCEPTOS.Item("19").Cap2
                    myCONCEPTOS.Item("19").Exento = mSALARIO * myCONCEPTOS.Item("19").Cap2
                    ' calculo del gravado
                    myCONCEPTOS.Item("19").Gravado = myCONCEPTOS.Item("19").Total - myCONCEPTOS.Item("19").Exento
                Else
                    myCONCEPTOS.Item("EX19").Total = myCONCEPTOS.Item("19").Total
                    myCONCEPTOS.Item("19").Exento = myCONCEPTOS.Item("19").Total
                    ' calculo del gravado
                    myCONCEPTOS.Item("19").Gravado = myCONCEPTOS.Item("19").Total - myCONCEPTOS.Item("19").Exento
                End If
            ElseIf myCONCEPTOS.Item("19").Cap1 Then
                ' Si el trabajador pertenece al tipo de trabajador de NO PAGA PRIMA DIMINICAL TT
                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & myTRABAJADOR.TipoTrabajador.Trim & ",") Then myCONCEPTOS.Item("19").Capturado = False : Exit Function
                ' Si el trabajador pertenece al departamento de NO PAGA PRIMA DIMINICAL DEPTO
                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & myTRABAJADOR.ClaveDepartamento.Trim & ",") Then myCONCEPTOS.Item("19").Capturado = False : Exit Function
                ' Si el trabajador pertenece al Puesto de NO PAGA PRIMA DIMINICAL PUESTO
                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & myTRABAJADOR.ClavePuesto.Trim & ",") Then myCONCEPTOS.Item("19").Capturado = False : Exit Function
                ' Si el descanso del trabajador es DOMINGO
                If myTRABAJADOR.Descanso1.Trim = "DOMINGO" Or myTRABAJADOR.Descanso2.Trim = "DOMINGO" Then myCONCEPTOS.Item("19").Capturado = False : Exit Function
                ' Reached only when no exclusion matched; uses the same pricing and per-day cap as
                ' the Cap2 branch, with Cap1 as the day count.
                myCONCEPTOS.Item("19").Total = myCONCEPTOS.Item("19").Cap1 * myTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                'calcula el exento
                mSALARIO = IIf(myCONCEPTOS.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If myCONCEPTOS.Item("19").Total > mSALARIO * myCONCEPTOS.Item("19").Cap1 Then
                    myCONCEPTOS.Item("EX19").Total = mSALARIO * myCONCEPTOS.Item("19").Cap1
                    myCONCEPTOS.Item("19").Exento = mSALARIO * myCONCEPTOS.Item("19").Cap1
                    ' calculo del gravado
                    myCONCEPTOS.Item("19").Gravado = myCONCEPTOS.Item("19").Total - myCONCEPTOS.Item("19").Exento
                Else
                    myCONCEPTOS.Item("EX19").Total = myCONCEPTOS.Item("19").Total
                    myCONCEPTOS.Item("19").Exento = myCONCEPTOS.Item("19").Total
                    ' calculo del gravado
                    myCONCEPTOS.Item("19").Gravado = myCONCEPTOS.Item("19").Total - myCONCEPTOS.Item("19").Exento
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation pay is Cap1 days, else Cap2, else Cap3, times the daily wage. With no captured
    ''' days, a DVAC day count already present in the collection is paid instead.
    ''' </summary>
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim myTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim myCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            ' calculo del CONCEPTO::VACACIONES =====================================================================================
            If myCONCEPTOS.Item("20").Cap1 Then
                myCONCEPTOS.Item("20").Total = myCONCEPTOS.Item("20").Cap1 * myTRABAJADOR.SueldoDiario
                ' Only Cap1 is also recorded as the vacation-day count in DVAC; days captured in
                ' Cap2 or Cap3 leave DVAC as it was.
                myCONCEPTOS.Item("DVAC").Total = myCONCEPTOS.Item("20").Cap1
            ElseIf myCONCEPTOS.Item("20").Cap2 Then
                myCONCEPTOS.Item("20").Total = myCONCEPTOS.Item("20").Cap2 * mTRABAJADOR.SueldoDiario
            ElseIf myCONCEPTOS.Item("20").Cap3 Then
                myCONCEPTOS.Item("20").Total = myCONCEPTOS.Item("20").Cap3 * mTRABAJADOR.SueldoDiario
            Else    ' Si las vacaciones se deben pagar en este periodo , las pagamos
                If myCONCEPTOS.Item("DVAC").Total > 0 Then myCONCEPTOS.Item("20").Total = myTRABAJADOR.SueldoDiario * myCONCEPTOS.Item("DVAC").Total
            End If

            ' For any positive DVAC, one sixth of the vacation days is added to concept 02's Cap1,
            ' so 12 days add 2. Concept 02's Total then grows by the daily wage times the whole
            ' updated Cap1, and SEPD grows by that same whole Cap1, not just by the added share.
            If myCONCEPTOS.Item("DVAC").Total > 0 Then
                myCONCEPTOS.Item("02").Cap1 += (myCONCEPTOS.Item("DVAC").Total / 6)
                myCONCEPTOS.Item("02").Total += myTRABAJADOR.SueldoDiario * myCONCEPTOS.Item("02").Cap1
                myCONCEPTOS.Item("SEPD").Total += myCONCEPTOS.Item("02").Cap1
            End If

            ' Vacation pay is fully taxable and is added to PGR1 in every case, including when it
            ' is zero.
            myCONCEPTOS.Item("PGR1").Total += myCONCEPTOS.Item("20").Total ' acumula el concepto 
            myCONCEPTOS.Item("20").Exento = 0                              ' calculo del exento
            myCONCEPTOS.Item("20").Gravado = myCONCEPTOS.Item("20").Total - myCONCEPTOS.Item("20").Exento ' calculo del gravado
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When the concept is not captured, this computes vacation days earned in proportion to the
    ''' days since the last anniversary up to the leave date FechaBaja, pays them at the daily wage
    ''' and adds the amount to PGR1 as fully taxable. When it is captured, Total is Cap1 days at the
    ''' daily wage, else Cap2 as a direct amount, else zero.
    ''' </summary>
    Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim myTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim myCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            ' In the computed path, Cap1 is overwritten with the fractional day count, replacing
            ' any value it held.
            If myCONCEPTOS.Item("20A").Capturado = False Then
                ' 1.- calculo de los dias de vacaciones
                Dim FechaAniversario As Date = fnUltimoAniversario(myTRABAJADOR.FechaIngreso)
                ' If the leave date precedes the anniversary returned by fnUltimoAniversario, the
                ' previous year's anniversary is used so the span stays non-negative.
                If myTRABAJADOR.FechaBaja < FechaAniversario Then FechaAniversario = DateAdd(DateInterval.Year, -1, FechaAniversario)
                ' The +1 counts both endpoints, so leaving on the anniversary itself gives 1 day.
                ' Example: 12 yearly days (PrestacionVacaciones) and 146 days worked give 12/365 ×
                ' 146 = 4.8 days, which at a daily wage of 300 pay 1440.
                Dim DiasTrabajadosUltimoAniversario As Integer = DateDiff(DateInterval.Day, FechaAniversario, myTRABAJADOR.FechaBaja) + 1
                ' Calculo de Dias de vacaciones correspondientes en proporcion
                Dim DiasVacaciones As Double = (myTRABAJADOR.PrestacionVacaciones / 365) * DiasTrabajadosUltimoAniversario
                ' Calculo del importe
                Dim Importe As Double = DiasVacaciones * myTRABAJADOR.SueldoDiario
                ' Calculo de la prima dominical
                Dim PrimaDominical As Double = (((myCONCEPTOS.Item("20A").Total) * myTRABAJADOR.PrestacionPrimaVacacional) / 100)
                ' guarda los datos en el concepto
                myCONCEPTOS.Item("20A").Cap1 = DiasVacaciones
                myCONCEPTOS.Item("20A").Total = Importe
                myCONCEPTOS.Item("PGR1").Total += Importe ' acumula el concepto
                myCONCEPTOS.Item("20A").Exento = 0                              ' calculo del exento
                myCONCEPTOS.Item("20A").Gravado = myCONCEPTOS.Item("20A").Total - myCONCEPTOS.Item("20A").Exento ' calculo del gravado
            Else
                If myCONCEPTOS.Item("20A").Cap1 Then
                    myCONCEPTOS.Item("20A").Total = myCONCEPTOS.Item("20A").Cap1 * myTRABAJADOR.SueldoDiario
                ElseIf myCONCEPTOS.Item("20A").Cap2 Then
                    myCONCEPTOS.Item("20A").Total = myCONCEPTOS.Item("20A").Cap2
                Else
                    myCONCEPTOS.Item("20A").Total = 0
                End If
                myCONCEPTOS.Item("PGR1").Total += myCONCEPTOS.Item("20A").Total ' acumula el concepto
                myCONCEPTOS.Item("20A").Exento = 0                              ' calculo del exento
                myCONCEPTOS.Item("20A").Gravado = myCONCEPTOS.Item("20A").Total - myCONCEPTOS.Item("20A").Exento ' calculo del gravado
            End If
            ' 2.- calculo del importe
            ' 3.- calculo de la prima vacacional
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Dispatches on gPARAMS02.TipoPrimaVacacional: "P" runs the proportional calculation and "A"
    ''' the anniversary one. Any other value computes nothing for concept 21.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gPARAMS02.TipoPrimaVacacional = "P" Then
                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                    Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the vacation premium with an exemption capped at 15 minimum wages taken from
    ''' GetSalarioMinimo_. When the concept is not captured, the premium is 25% of the vacation
    ''' totals of concepts 20 and 20A, so those must already be computed in the same collection.
    ''' Only the taxable excess is added to PGR1; the exempt part ends in EX21 and is added to EXEN.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim myTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim myPERIODO As CLS_PERIODO = mPERIODO
        Dim myCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim myCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
        Try
            ' calculo del valor del salario minimo general anual
            Dim mValorSalarioMinimoAnual As Double = GetSalarioMinimo_(myTRABAJADOR, myPERIODO) * 15
            ' calculo del CONCEPTO::PRIMA VACACIONAL =====================================================================================
            If myCONCEPTOS.Item("21").Capturado Then    ' si se captura directamente el concepto
                ' Captured inputs: Cap1 is days paid at 25% of the daily wage, Cap2 is a direct
                ' amount, and Cap3 is a percentage applied to the vacation totals of 20 and 20A.
                ' For example, Cap3 30 on vacation totals of 4000 gives 1200.
                If myCONCEPTOS.Item("21").Cap1 <> 0 Then    ' por dias
                    myCONCEPTOS.Item("21").Total = ((myCONCEPTOS.Item("21").Cap1 * myTRABAJADOR.SueldoDiario) * 0.25)
                ElseIf myCONCEPTOS.Item("21").Cap2 <> 0 Then  ' por importe
                    myCONCEPTOS.Item("21").Total = myCONCEPTOS.Item("21").Cap2
                ElseIf myCONCEPTOS.Item("21").Cap3 <> 0 Then
                    myCONCEPTOS.Item("21").Total = ((myCONCEPTOS.Item("20").Total + myCONCEPTOS.Item("20A").Total) * (myCONCEPTOS.Item("21").Cap3 / 100))
                Else
                    myCONCEPTOS.Item("21").Total = 0
                End If
            Else
                myCONCEPTOS.Item("21").Total = (myCONCEPTOS.Item("20").Total + myCONCEPTOS.Item("20A").Total) * 0.25
            End If
            ' exento 
            If Not myCONCEPTOSANUALES Is Nothing Then
                ' With year-to-date data, the ceiling is reduced by what EX21 has already exempted
                ' this year, except in a period flagged IsAnioInicio, where the full ceiling
                ' applies. Example: ceiling 1500, accumulated 1200 and premium 500 give Exento 300
                ' and Gravado 200, with 200 added to PGR1.
                Dim cCONCEPTO As CLS_CONCEPTO = myCONCEPTOSANUALES.Item("EX21")
                Dim mEXENTOXAGUINALDO As Double
                If myPERIODO.IsAnioInicio Then
                    mEXENTOXAGUINALDO = mValorSalarioMinimoAnual
                Else
                    mEXENTOXAGUINALDO = mValorSalarioMinimoAnual - cCONCEPTO.AcumuladoAnual
                End If
                ' Keeps the remaining allowance at zero or more once the year's ceiling has been
                ' passed.
                If mEXENTOXAGUINALDO < 0 Then mEXENTOXAGUINALDO = 0 ' siempre manda valores positivos
                ' The test is strictly greater: a premium equal to the remaining allowance takes
                ' the else branch, which still exempts all of it and adds zero to PGR1.
                If mEXENTOXAGUINALDO > myCONCEPTOS.Item("21").Total Then
                    myCONCEPTOS.Item("EX21").Total = myCONCEPTOS.Item("21").Total
                    myCONCEPTOS.Item("21").Exento = myCONCEPTOS.Item("21").Total
                    ' calculo del gravado
                    myCONCEPTOS.Item("21").Gravado = myCONCEPTOS.Item("21").Total - myCONCEPTOS.Item("21").Exento
                Else
                    myCONCEPTOS.Item("EX21").Total = mEXENTOXAGUINALDO
                    myCONCEPTOS.Item("PGR1").Total += ((myCONCEPTOS.Item("21").Total) - mEXENTOXAGUINALDO)      ' Acumula el concepto
                    myCONCEPTOS.Item("21").Exento = mEXENTOXAGUINALDO
                    ' calculo del gravado
                    myCONCEPTOS.Item("21").Gravado = myCONCEPTOS.Item("21").Total - myCONCEPTOS.Item("21").Exento
                End If
            Else
                ' Without annual data, the full ceiling of 15 minimum wages applies to this period
                ' alone, with nothing subtracted for earlier periods.
                If myCONCEPTOS.Item("21").Total > mValorSalarioMinimoAnual Then
                    ' calculo del exento
                    myCONCEPTOS.Item("EX21").Total = mValorSalarioMinimoAnual
                    myCONCEPTOS.Item("PGR1").Total += ((myCONCEPTOS.Item("21").Total) - mValorSalarioMinimoAnual)      ' Acumula el concepto
                    myCONCEPTOS.Item("21").Exento = mValorSalarioMinimoAnual
                    ' calculo del gravado
                    myCONCEPTOS.Item("21").Gravado = myCONCEPTOS.Item("21").Total - myCONCEPTOS.Item("21").Exento
                Else
                    ' calculo del exento
                    myCONCEPTOS.Item("EX21").Total = myCONCEPTOS.Item("21").Total
                    myCONCEPTOS.Item("21").Exento = myCONCEPTOS.Item("21").Total
                    ' calculo del gravado 
                    myCONCEPTOS.Item("21").Gravado = myCONCEPTOS.Item("21").Total - myCONCEPTOS.Item("21").Exento
                End If
            End If
            ' EX21 holds the exempt part from whichever branch ran, and it is added to EXEN in
            ' every case.
            myCONCEPTOS.Item("EXEN").Total += myCONCEPTOS.Item("EX21").Total              ' Acumula el concepto
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays the vacation premium only in the period that contains the worker's work anniversary.
    ''' Vacation days and the premium percentage are looked up by worker type and years of service
    ''' in dbTIPOSINTEGRACION. The exempt and taxable split, and the PGR1 and EXEN handling, follow
    ''' the proportional variant.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mANTIGUEDAD As Double
        Dim myTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim myPERIODO As CLS_PERIODO = mPERIODO
        Dim myCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim myCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

        ' These stay zero when no table row matches, which makes the premium zero.
        Dim DiasVacaciones As Integer = 0
        Dim PorcentajeOtorgado As Integer = 0

        Try
            ' 1.- calculo del valor del salario minimo general anual
            Dim mValorSalarioMinimoAnual As Double = GetSalarioMinimo_(myTRABAJADOR, myPERIODO) * 15
            ' 2.- CALCULO DE LA FECHA DE INGRESO
            Dim mTRABAJADORFECHAINGRESO As Date = IIf(myTRABAJADOR.FechaIngreso = #12:00:00 AM#, myTRABAJADOR.FechaAlta, myTRABAJADOR.FechaIngreso)
            ' 3.- calculo de la Antiguedad
            Dim mANIVERSARIO As Date = mTRABAJADORFECHAINGRESO.AddYears(myPERIODO.FechaInicial.Year - mTRABAJADORFECHAINGRESO.Year)
            ' The anniversary is the entry month and day in the period's starting year, moved to
            ' the next year when it falls before the period start. Under AddYears, a 29 February
            ' entry becomes 28 February in non-leap years.
            If mANIVERSARIO < myPERIODO.FechaInicial Then mANIVERSARIO = mTRABAJADORFECHAINGRESO.AddYears(myPERIODO.FechaInicial.Year - mTRABAJADORFECHAINGRESO.Year + 1)
            ' Proceeds only when the worker started before the period and the anniversary lies
            ' between FechaInicial and FechaFinal inclusive; otherwise concept 21 is not set here.
            If mTRABAJADORFECHAINGRESO < myPERIODO.FechaInicial And myPERIODO.FechaInicial <= mANIVERSARIO And myPERIODO.FechaFinal >= mANIVERSARIO Then
                ' A).- Calculo de la antiguedad a aplicar
                ' años cumplidos a la fecha  
                mANTIGUEDAD = DateDiff(DateInterval.Day, mTRABAJADORFECHAINGRESO, myPERIODO.FechaInicial.AddMonths(-2)) / 365
                ' Years of service are measured up to two months before the period start,
                ' truncated, then increased by one to give the year being completed: about 4.8
                ' years truncates to 4 and becomes 5.
                mANTIGUEDAD = Convert.ToDouble(Decimal.Truncate(mANTIGUEDAD))
                mANTIGUEDAD = mANTIGUEDAD + 1
                ' B).- Calculo de los dias de vacaciones por la antiguedad
                ' C).- DETERMINACION DEL PORCENTAJE OTORGADO POR EL GOBIERNO
                Dim DIASFACTOR As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") + "' AND " & _
                                                                         "antiguedad = '" + CStr(mANTIGUEDAD) + "'")
                ' The worker type has its quotes doubled for the filter expression, and seniority
                ' is matched as the text of the whole-number value, such as "5". Only the first
                ' matching row is used.
                If DIASFACTOR.Length > 0 Then
                    ' Assigning to Integer rounds any fractional table value. Example: 12 days at
                    ' a daily wage of 400 with 25 percent give a premium of 1200.
                    DiasVacaciones = DIASFACTOR(0)("dias_vacaciones")
                    PorcentajeOtorgado = DIASFACTOR(0)("porcentaje_prima")
                End If
                ' D).- ================================================
                myCONCEPTOS.Item("21").Total = DiasVacaciones * myTRABAJADOR.SueldoDiario * (PorcentajeOtorgado / 100)
                ' E).- 4.- CALCULO DEL CONCEPTO
                ' exento 
                If Not myCONCEPTOSANUALES Is Nothing Then
                    ' Same allowance logic as the proportional variant: the ceiling minus the
                    ' year-to-date EX21 amount unless IsAnioInicio, clamped at zero.
                    Dim cCONCEPTO As CLS_CONCEPTO = myCONCEPTOSANUALES.Item("EX21")
                    Dim mEXENTOXAGUINALDO As Double
                    If myPERIODO.IsAnioInicio Then
                        mEXENTOXAGUINALDO = mValorSalarioMinimoAnual
                    Else
                        mEXENTOXAGUINALDO = mValorSalarioMinimoAnual - cCONCEPTO.AcumuladoAnual
                    End If
                    If mEXENTOXAGUINALDO < 0 Then mEXENTOXAGUINALDO = 0 ' siempre manda valores positivos
                    If mEXENTOXAGUINALDO > myCONCEPTOS.Item("21").Total Then
                        myCONCEPTOS.Item("EX21").Total = myCONCEPTOS.Item("21").Total
                        myCONCEPTOS.Item("21").Exento = myCONCEPTOS.Item("21").Total
                        ' calculo del gravado
                        myCONCEPTOS.Item("21").Gravado = myCONCEPTOS.Item("21").Total - myCONCEPTOS.Item("21").Exento
                    Else
                        myCONCEPTOS.Item("EX21").Total = mEXENTOXAGUINALDO
                        myCONCEPTOS.Item("PGR1").Total += ((myCONCEPTOS.Item("21").Total) - mEXENTOXAGUINALDO)      ' Acumula el concepto
                        myCONCEPTOS.Item("21").Exento = mEXENTOXAGUINALDO
                        ' calculo del gravado
                        myCONCEPTOS.Item("21").Gravado = myCONCEPTOS.Item("21").Total - myCONCEPTOS.Item("21").Exento
                    End If
                Else
                    If myCONCEPTOS.Item("21").Total > mValorSalarioMinimoAnual Then
                        ' calculo del exento
                        myCONCEPTOS.Item("EX21").Total = mValorSalarioMinimoAnual
                        myCONCEPTOS.Item("PGR1").Total += ((myCONCEPTOS.Item("21").Total) - mValorSalarioMinimoAnual)      ' Acumula el concepto
                        myCONCEPTOS.Item("21").Exento = mValorSalarioMinimoAnual
                        ' calculo del gravado
                        myCONCEPTOS.Item("21").Gravado = myCONCEPTOS.Item("21").Total - myCONCEPTOS.Item("21").Exento
                    Else
                        ' calculo del exento
                        myCONCEPTOS.Item("EX21").Total = myCONCEPTOS.Item("21").Total
                        myCONCEPTOS.Item("21").Exento = myCONCEPTOS.Item("21").Total
                        ' calculo del gravado 
                        myCONCEPTOS.Item("21").Gravado = myCONCEPTOS.Item("21").Total - myCONCEPTOS.Item("21").Exento
                    End If
                End If

            End If
            ' Runs even outside the anniversary window, and then adds whatever EX21 currently
            ' holds to EXEN.
            myCONCEPTOS.Item("EXEN").Total += myCONCEPTOS.Item("EX21").Total              ' Acumula el concepto
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured vacation premium: Cap1 days at the daily wage times Cap2 percent when both are
    ''' nonzero, so 10 days at 300 with 50 gives 1500; otherwise Cap3 is used as a direct amount.
    ''' When the concept is not captured, or neither input applies, Total keeps its prior value. It
    ''' is still added to PGR1 as fully taxable.
    ''' </summary>
    Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim myTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim myCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            ' calculo del CONCEPTO::PRIMA VACACIONAL =====================================================================================
            If myCONCEPTOS.Item("21A").Capturado = True Then                                                                    ' si se captura directamente el concepto
                If myCONCEPTOS.Item("21A").Cap1 <> 0 AndAlso myCONCEPTOS.Item("21A").Cap2 <> 0 Then                                          ' por dias
                    myCONCEPTOS.Item("21A").Total = (myCONCEPTOS.Item("21A").Cap1 * myTRABAJADOR.SueldoDiario) * (myCONCEPTOS.Item("21A").Cap2 / 100)
                ElseIf myCONCEPTOS.Item("21A").Cap3 <> 0 Then                                                                               ' por formula
                    myCONCEPTOS.Item("21A").Total = myCONCEPTOS.Item("21A").Cap3
                End If
            End If
            myCONCEPTOS.Item("PGR1").Total += myCONCEPTOS.Item("21A").Total ' acumula el concepto
            myCONCEPTOS.Item("21A").Exento = 0                              ' calculo del exento
            myCONCEPTOS.Item("21A").Gravado = myCONCEPTOS.Item("21A").Total - myCONCEPTOS.Item("21A").Exento ' calculo del gravado
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Productivity bonus: a captured concept takes Cap1 as its Total. Otherwise the worker's
    ''' bono_productividad value is read from gdtDATOsEXTRAS, with DBNull read as zero. It is paid
    ''' only in periods whose Categoria starts with "Q": in sequence 2 for three listed worker keys,
    ''' and in sequence 1 for one. In every other case Total keeps its prior value. The amount is
    ''' fully taxable, and this method does not add it to PGR1.
    ''' </summary>
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim myTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim myCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim myPERIODO As CLS_PERIODO = mPERIODO
            If myCONCEPTOS.Item("22").Capturado = True Then
                myCONCEPTOS.Item("22").Total = myCONCEPTOS.Item("22").Cap1
            Else
                Dim mBONOPRODUCTIVIDAD As Double = 0
                ' The worker key has its quotes doubled for the filter, and only the first
                ' matching row is read.
                Dim rVARIABLES As DataRow() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" + myTRABAJADOR.Clave.Trim.Replace("'", "''") + "'")
                If rVARIABLES.Length > 0 Then mBONOPRODUCTIVIDAD = IIf(Not IsDBNull(rVARIABLES(0).Item("bono_productividad")), rVARIABLES(0).Item("bono_productividad"), 0)
                ' Obtiene el importe dependiendo de las variables del trabajador
                If Mid(myPERIODO.Categoria, 1, 1) = "Q" Then
                    If myPERIODO.SecuenciaActual = 2 Then
                        If myTRABAJADOR.Clave.Trim = "000006" Or myTRABAJADOR.Clave.Trim = "000199" Or myTRABAJADOR.Clave.Trim = "000307" Then
                            myCONCEPTOS.Item("22").Total = mBONOPRODUCTIVIDAD
                        End If
                    End If
                    If myPERIODO.SecuenciaActual = 1 Then
                        If myTRABAJADOR.Clave.Trim = "000302" Then
                            myCONCEPTOS.Item("22").Total = mBONOPRODUCTIVIDAD
                        End If
                    End If
                End If
            End If
            ' Exento
            myCONCEPTOS.Item("22").Exento = 0
            ' Gravado
            myCONCEPTOS.Item("22").Gravado = myCONCEPTOS.Item("22").Total - myCONCEPTOS.Item("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function


End Class
