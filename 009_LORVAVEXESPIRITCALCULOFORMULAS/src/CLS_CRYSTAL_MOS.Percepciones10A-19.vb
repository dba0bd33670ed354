' Calculates payroll perceptions. Each public method handles one concept code in the concepts
' collection passed to it. It takes the captured values Cap1/Cap2, or derives the amount from the
' worker's SueldoDiario, writes Total, Exento and Gravado on that item, and adds to shared
' accumulator items such as PGR1, EX10 and EXEN, or assigns EX17, EX18 and EX19. Exempt parts are
' capped by multiples of the daily UMA or minimum wage read from the global parameters.
' p_10C_HORAS_EXTRAS_FIJAS_ reads the exemptions already set on concepts 10, 17 and 18, so those
' must run before it, and methods that use += on an accumulator must run once per calculation. Any
' exception is shown in a message box, and the method then returns Nothing with whatever updates
' it had already made.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO
Imports CL_PARAMETROS = LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_MOS
    Implements I_FORMULARIO

#Region "Percepciones"

    ''' <summary>
    ''' Splits pay for rest days worked at double rate into exempt and taxed parts and returns a
    ''' five-element array: 0 is the total, 1 the exempt amount, 2 the taxed amount and 3 the
    ''' exemption accumulated including earlier amounts passed in AcumEx; element 4 stays zero. The
    ''' cap is five daily units (UMA when ExentoUMA is True, otherwise minimum wage) times nExentos.
    ''' With Dias of zero or less all elements stay zero, and after a shown exception the function
    ''' returns Nothing.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim result() As Double

        Try
            Dim TRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim ISR_ As Double
            Dim Exento As Double

            ' Para el tratamiento de montos exentos

            ReDim result(4)
            If Dias > 0 Then
                ' IIf evaluates both parameter values; this is the cap for the whole period, e.g.
                ' a unit of 100 and nExentos 1 give 500.
                Exento = CDbl(IIf(ExentoUMA, CL_PARAMETROS.gPARAMS02.UMA_Diario, CL_PARAMETROS.gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
                ' Double pay: SueldoDiario 300 for 2 days gives 1200.
                result(0) = TRABAJADOR_.SueldoDiario * 2 * Dias
                ' The low-salary test always uses the minimum wage, even when the cap is built
                ' from the UMA; at or below it the whole amount is exempt and element 2 stays
                ' zero.
                If TRABAJADOR_.SueldoDiario <= CL_PARAMETROS.gPARAMS02.SalarioMinimoDf Then
                    result(1) = result(0)
                    result(3) = result(0)
                ElseIf result(0) / 2 <= Exento Then
                    result(1) = result(0) / 2
                    result(2) = result(0) / 2
                    result(3) = result(0) / 2
                Else
                    result(1) = Exento
                    result(2) = result(0) - Exento
                    result(3) = Exento
                End If

                ' Applies the cap across the period: with AcumEx 200 and 500 just computed, 700
                ' exceeds 500, so element 1 drops to the 300 still left, never below zero, and
                ' element 3 is pinned at the cap; otherwise element 3 becomes the new running
                ' total.
                If AcumEx + result(3) > Exento Then
                    result(1) = Exento - AcumEx
                    If result(1) < 0 Then
                        result(1) = 0
                    End If
                    result(3) = Exento
                Else
                    result(3) = AcumEx + result(3)
                End If
            End If

            SUB_DESCANSO_ = result

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same split and array layout as SUB_DESCANSO_, but for holidays worked; the nExentos argument
    ''' is replaced by Dias rounded up to whole days, so each started day adds five units to the
    ''' cap.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim result() As Double
        ' Para el tratamiento de montos exentos
        Dim Exento As Double
        Dim I_SalMin As Double
        Dim ISR_ As Double

        Try
            Dim TRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR


            ReDim result(4)
            If Dias > 0 Then

                I_SalMin = IIf(ExentoUMA, CL_PARAMETROS.gPARAMS02.UMA_Diario, CL_PARAMETROS.gPARAMS02.SalarioMinimoDf)
                ' Ceiling of Dias: 2.5 gives 3 and 2 stays 2; truncation suffices because this
                ' only runs for positive Dias.
                nExentos = IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                Exento = I_SalMin * 5 * nExentos

                result(0) = TRABAJADOR_.SueldoDiario * 2 * Dias
                ' As in SUB_DESCANSO_, the low-salary test compares against the minimum wage
                ' whichever unit feeds the cap.
                If TRABAJADOR_.SueldoDiario <= CL_PARAMETROS.gPARAMS02.SalarioMinimoDf Then
                    result(1) = result(0)
                    result(3) = result(0)
                ElseIf result(0) / 2 <= Exento Then
                    result(1) = result(0) / 2
                    result(2) = result(0) / 2
                    result(3) = result(0) / 2
                Else
                    result(1) = Exento
                    result(2) = result(0) - Exento
                    result(3) = Exento
                End If

                ' Caps the running exemption the same way: element 1 becomes what remains of the
                ' cap after AcumEx, floored at zero, and element 3 stops at the cap.
                If AcumEx + result(3) > Exento Then
                    result(1) = Exento - AcumEx
                    If result(1) < 0 Then
                        result(1) = 0
                    End If
                    result(3) = Exento
                Else
                    result(3) = AcumEx + result(3)
                End If
            End If

            SUB_FESTIVO_ = result
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When the item is marked captured, Cap1 becomes the total; otherwise the item keeps the total
    ''' it already holds. That total is added to PGR1 and all of it is taxed. Because PGR1 is
    ''' increased rather than set, running this twice in one calculation counts the amount twice.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes fixed overtime only when captured: Cap1 times a seventh of the daily salary,
    ''' doubled, so 3 with SueldoDiario 700 gives 3 × 100 × 2 = 600. The exempt part is half the
    ''' total, capped at five daily units (UMA or minimum wage per AplicaUma), then checked against
    ''' exemptions already on concepts 10, 17 and 18. The exempt amount is added to EX10 and EXEN;
    ''' PGR1 is not touched.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim gTRABAJADOR As CLS_TRABAJADORc
            With mCONCEPTOS
                gTRABAJADOR = mTRABAJADOR
                If .Item("10C").Capturado Then
                    .Item("10C").Total = .Item("10C").Cap1 * (gTRABAJADOR.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    ' The low-salary test below uses this same unit, so with AplicaUma set the
                    ' salary is compared to the UMA, unlike the private helpers.
                    Dim I_SalMin As Double = IIf(.Item("10C").AplicaUma = "SI", CL_PARAMETROS.gPARAMS02.UMA_Diario, CL_PARAMETROS.gPARAMS02.SalarioMinimoDf)
                    Dim Exento As Double = I_SalMin * 5
                    ' A captured zero leaves Exento and Gravado at zero and adds nothing to the
                    ' accumulators.
                    If .Item("10C").Total <> 0 Then
                        If gTRABAJADOR.SueldoDiario <= I_SalMin Then 'La verificación del exento puede ser por dia o por la suma de horas dobles
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            ' A total of 600 against a cap of 500 gives half, 300 exempt and 300
                            ' taxed; a total of 1200 gives 500 exempt and 700 taxed.
                            If .Item("10C").Total / 2 <= Exento Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = Exento
                                .Item("10C").Gravado = .Item("10C").Total - Exento
                            End If
                            Dim Extra As Double
                            Extra = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            ' When the exemptions of 10, 17 and 18 together exceed the cap, Exento
                            ' minus Extra is negative and Max yields zero, so the whole total
                            ' becomes taxed; otherwise the split above stands.
                            If Extra > Exento Then
                                .Item("10C").Exento = Math.Max(0, Exento - Extra)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            End If
                        End If
                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_10A_HorasDobles for concept 12: captured Cap1 becomes the total, the total
    ''' is added to PGR1 and all of it is taxed.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                If .Item("12").Capturado Then
                    .Item("12").Total = .Item("12").Cap1
                End If
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Executive compensation for concept 13, only for workers whose company key is one of the five
    ''' listed; for other companies Total is set to zero and Exento and Gravado are untouched. A
    ''' nonzero captured Cap1 is used as is. A captured zero with Cap3 equal to 1, or no capture at
    ''' all, sets LogError, and the amount is then calculated only if the worker's row in the extra
    ''' data table has COMP_EJECUTIVA true. The result is not added to PGR1.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim TRABAJADOR_ As CLS_TRABAJADORc
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim SalMinimo As Double
            Dim MaxMensDepto As Double
            Dim SalDiasDepto As Double
            Dim Sueldo As Double
            Dim HrExtra As Double
            Dim FaltaMes As Double
            Dim Incapacidad As Double
            Dim SalDiasAcumLab As Double = 0
            Dim SalarDiasHrsAcum As Double = 0
            Dim Licencia() As String
            Dim Fecha As Date
            Dim Msg As String
            Dim LogError As Boolean = False

            With mPERIODO
                TRABAJADOR_ = mTRABAJADOR
                gCONCEPTOS = mCONCEPTOS

                SalMinimo = IIf(gCONCEPTOS.Item("13").AplicaUma = "SI", CL_PARAMETROS.gPARAMS02.UMA_Diario, CL_PARAMETROS.gPARAMS02.SalarioMinimoDf)
                Dim ImpMaximoDias As Double = .Dias
                Dim ImpDias As Double = ImpMaximoDias
                Sueldo = 0
                ' Total is cleared before any branch, so every early exit leaves the concept at
                ' zero.
                gCONCEPTOS.Item("13").Total = Sueldo
                If TRABAJADOR_.ClaveCompania.Trim = "001" Or TRABAJADOR_.ClaveCompania.Trim = "002" Or
                                    TRABAJADOR_.ClaveCompania.Trim = "003" Or TRABAJADOR_.ClaveCompania.Trim = "004" Or
                                    TRABAJADOR_.ClaveCompania.Trim = "005" Then
                    If mCONCEPTOS.Item("13").Capturado Then   'Se captura Manual
                        If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                            mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                            Sueldo = mCONCEPTOS.Item("13").Total
                        Else
                            If mCONCEPTOS.Item("13").Cap3 = 1 Then

                                LogError = True
                            Else  'Se calcula una compensacion con ceros
                                Sueldo = 0
                                mCONCEPTOS.Item("13").Total = Sueldo
                            End If
                        End If
                    Else
                        'Inicio Calculos para Compensacion Ejecutiva
                        LogError = True
                    End If
                    If LogError Then
                        ' Single quotes in the worker key are doubled so the filter expression
                        ' keeps a valid string literal; only the first matching row is read, and a
                        ' missing row or null COMP_EJECUTIVA counts as not paid.
                        Dim dtCOMPSEMANAL() As DataRow = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TRABAJADOR_.Clave.Trim.Replace("'", "''") & "'")
                        Dim Pagado As Boolean = False
                        If dtCOMPSEMANAL.Length > 0 Then
                            Pagado = IIf(Not IsDBNull(dtCOMPSEMANAL(0)("COMP_EJECUTIVA")), dtCOMPSEMANAL(0)("COMP_EJECUTIVA"), False)
                        End If
                        If Pagado Then
                            ' Lists are matched on whole keys between commas, spaces stripped, and a
                            ' blank key matches none. Leaving here keeps Total at 0 and does not
                            ' touch Exento or Gravado.
                            If TRABAJADOR_.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(CL_PARAMETROS.gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & TRABAJADOR_.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                            If TRABAJADOR_.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(CL_PARAMETROS.gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & TRABAJADOR_.ClavePuesto.Trim & ",") <> 0 Then Exit Function


                            Dim IncapRiesgoTrabajo As Double
                            Dim DiasNoPagadosLic As Double

                            'incapacidades e inasistencisa no depende
                            SalDiasAcumLab = gCONCEPTOS.Item("DVIG").Total + gCONCEPTOS.Item("DVAC").Total + gCONCEPTOS.Item("SEPD").Total
                            SalarDiasHrsAcum = gCONCEPTOS.Item("DVAC").Total + gCONCEPTOS.Item("DIASC").Total + gCONCEPTOS.Item("DPEND").Total
                            FaltaMes = gCONCEPTOS.Item("DAUS").Total

                            ' Paid days are DVIG plus DVAC, DIASC and DPEND, less absences in
                            ' DAUS, plus DIASO, floored at zero.
                            ImpDias = (gCONCEPTOS.Item("DVIG").Total + SalarDiasHrsAcum) - FaltaMes
                            ImpDias += gCONCEPTOS.Item("DIASO").Total
                            If ImpDias <= 0 Then ImpDias = 0
                            ' The daily ceiling reduces to 1.3 units (10 units × 30 days × 13%,
                            ' spread back over 30 days). With a unit of 100 and 15 days the
                            ' ceiling is 1950, while a daily salary of 1200 gives 1200 × 0.13 × 15
                            ' = 2340, so 1950 is paid.
                            MaxMensDepto = SalMinimo * 10 * 30 * 0.13 / 30
                            SalDiasDepto = MaxMensDepto * ImpDias
                            Sueldo = TRABAJADOR_.SueldoDiario * 0.13 * ImpDias

                            If Sueldo > SalDiasDepto Then
                                Sueldo = SalDiasDepto
                            End If
                            'Importe a Pagar
                            gCONCEPTOS.Item("13").Cap2 = Sueldo
                            ' Cap2 keeps the calculated amount alongside Total.
                            gCONCEPTOS.Item("13").Total = Sueldo

                        End If
                    End If
                    ' Reached on every path for listed companies that does not exit early, so a
                    ' captured Cap1 is also fully taxed; Sueldo stays zero when no payment
                    ' applies.
                    gCONCEPTOS.Item("13").Exento = 0
                    gCONCEPTOS.Item("13").Gravado = Sueldo

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as p_10A_HorasDobles for concept 13A.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                If .Item("13A").Capturado Then
                    .Item("13A").Total = .Item("13A").Cap1
                End If
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 14 takes Cap1 as the total whenever it is nonzero, whatever the captured flag; a
    ''' zero Cap1 keeps the existing total. The total is added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then
                    .Item("14").Total = .Item("14").Cap1
                End If
                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double shifts: Cap1 shifts at twice the daily salary plus any extra amount in Cap2, e.g. 1.5
    ''' shifts at 400 plus 50 gives 1250. The total is added to PGR1 and all of it is taxed.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fonacot refund: when captured, the total is Cap1 days of daily salary, or the Cap2 amount
    ''' when Cap1 is zero; an uncaptured item keeps its existing total. The whole total is exempt
    ''' and it is not added to PGR1.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16").Capturado Then
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("16").Total = .Item("16").Cap2
                        End If
                    End If
                    .Item("16").Exento = .Item("16").Total
                    .Item("16").Gravado = 0
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured Cap1 replaces the total and Cap2 is added on top; when not captured, Cap2 is added
    ''' to whatever total the item already held, so repeated runs keep growing it. The total goes to
    ''' PGR1 and is fully taxed.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                If .Item("16A").Capturado Then
                    .Item("16A").Total = .Item("16A").Cap1
                End If
                .Item("16A").Total += .Item("16A").Cap2
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-plus-Cap2 pattern as concept 16A, applied to 16B.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                If .Item("16B").Capturado Then
                    .Item("16B").Total = .Item("16B").Cap1
                End If
                .Item("16B").Total += .Item("16B").Cap2
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-plus-Cap2 pattern as concept 16A, applied to 17B, fully taxed.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If
                .Item("17B").Total += .Item("17B").Cap2
                .Item("PGR1").Total += .Item("17B").Total
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holiday worked: the total is always recomputed as Cap1 days at double daily salary plus
    ''' Cap2, replacing any earlier total, and is added to PGR1. Half is exempt, capped at five
    ''' daily units for fewer than two days and at ten units from two days on. EX17 is assigned
    ''' rather than accumulated, and p_10C_HORAS_EXTRAS_FIJAS_ reads this Exento, so this must run
    ''' first.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CALCULO_ As DataRow
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim I_SalMin As Double = IIf(.Item("17").AplicaUma = "SI", CL_PARAMETROS.gPARAMS02.UMA_Diario, CL_PARAMETROS.gPARAMS02.SalarioMinimoDf)
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0
                    ' With a unit of 100, one day at 600 gives 1200; half is 600, which exceeds
                    ' 500, so 500 is exempt and 700 taxed. Three days give 3600; half is 1800,
                    ' which exceeds 1000, so 1000 is exempt.
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > I_SalMin * 5 Then
                            .Item("17").Exento = I_SalMin * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > I_SalMin * 10 Then
                            .Item("17").Exento = I_SalMin * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest day worked: same calculation and caps as p_17_FESTIVOTRABAJADO_, writing EX18; its
    ''' exemption is also read by p_10C_HORAS_EXTRAS_FIJAS_.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim I_SalMin As Double = IIf(.Item("18").AplicaUma = "SI", CL_PARAMETROS.gPARAMS02.UMA_Diario, CL_PARAMETROS.gPARAMS02.SalarioMinimoDf)
                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total
                    .Item("18").Exento = 0
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > I_SalMin * 5 Then
                            .Item("18").Exento = I_SalMin * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > I_SalMin * 10 Then
                            .Item("18").Exento = I_SalMin * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sunday premium: a nonzero Cap2 takes priority and is paid without the exclusion checks;
    ''' otherwise Cap1 days are paid after them. The total is days × daily salary × the
    ''' PrimaDominical rate, and the exempt part is that total capped at one daily unit per day (UMA
    ''' or minimum wage per Exento_UMA). EX19 is assigned, nothing goes to PGR1, and a captured item
    ''' with both fields zero is left unchanged.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        Dim Importe As Double
                        If .Item("19").Cap2 <> 0 Then
                            ' With 2 days, a daily salary of 600 and a rate of 0.25, the total is
                            ' 300; against a unit of 100 the cap is 200, so 200 is exempt and 100
                            ' taxed.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * CL_PARAMETROS.gPARAMS02.PrimaDominical
                            Importe = IIf(.Item("19").Exento_UMA, CL_PARAMETROS.gPARAMS02.UMA_Diario, CL_PARAMETROS.gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > Importe * .Item("19").Cap2 Then
                                .Item("EX19").Total = Importe * .Item("19").Cap2
                                .Item("19").Exento = Importe * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' The parameter list is searched for the trimmed key with a comma on
                            ' each side, so a key matches only where the stored text has commas
                            ' around it. Each exclusion, like a Sunday rest day, clears Capturado
                            ' and leaves the function with Total, Exento and Gravado as they were.
                            If InStr(CL_PARAMETROS.gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(CL_PARAMETROS.gPARAMS02.NoPagaPrimaDominicalDepto, "," + mTRABAJADOR.ClaveDepartamento.Trim + ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(CL_PARAMETROS.gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * CL_PARAMETROS.gPARAMS02.PrimaDominical
                            Importe = IIf(.Item("19").Exento_UMA, CL_PARAMETROS.gPARAMS02.UMA_Diario, CL_PARAMETROS.gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > Importe * .Item("19").Cap1 Then
                                .Item("EX19").Total = Importe * .Item("19").Cap1
                                .Item("19").Exento = Importe * .Item("19").Cap1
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

#End Region

End Class
