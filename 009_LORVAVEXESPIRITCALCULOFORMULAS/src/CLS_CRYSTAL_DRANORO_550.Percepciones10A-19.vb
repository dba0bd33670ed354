' Computes payroll concepts 10A through 19 for one worker. Each method reads captured inputs
' (Capturado, Cap1, Cap2, Cap3) from a concept collection keyed by code and writes Total, Exento
' and Gravado back into that same collection. Most methods also add their Total into the shared
' PGR1 item, and exempt portions are mirrored into EX-prefixed items such as EX10, EX17, EX18 and
' EX19. Exempt caps are multiples of a daily reference rate, chosen per concept between
' gPARAMS02.UMA_Diario and gPARAMS02.SalarioMinimoDf. Concept 10C reads the exempt amounts already
' stored for 10, 17 and 18, and errors in every method are shown in a message box rather than
' propagated.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.NOMINA
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GENERALES

Partial Public Class CLS_CRYSTAL_DRANORO_550 : Implements I_FORMULARIO

    ''' <summary>
    ''' Returns a five-slot array: slot 0 is total pay, 1 is exempt, 2 is taxed and 3 is the running
    ''' exempt accumulation; slot 4 is never written here and stays 0. Total is twice the daily wage
    ''' per day, and half of it may be exempt up to five times the chosen rate times nExentos.
    ''' AcumEx, the exemption already used, further limits the exempt part. When Dias is zero or
    ''' negative every slot stays 0, and if an exception occurs the caller receives Nothing.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim A_Resultados(4) As Double
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim Exento As Double
        Try
            TRABAJADOR = mTRABAJADOR
            If Dias > 0D Then
                ' Cap example: with a rate of 200 and nExentos 1, Exento is 200 * 5 * 1 = 1000.
                Exento = CDbl(IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
                A_Resultados(0) = TRABAJADOR.SueldoDiario * 2 * Dias 'TOTAL A PAGAR
                ' Workers earning at most the minimum wage get the whole total exempt with nothing
                ' taxed. This comparison uses SalarioMinimoDf even when ExentoUMA selects the UMA
                ' rate for the cap.
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    A_Resultados(1) = A_Resultados(0)  'EXENTO POR NO SUPERAR EL SALARIO MINIMO LEGAL
                    A_Resultados(3) = A_Resultados(0) ' ACUMULA EXENTOS
                Else
                    ' Example: SueldoDiario 500 and Dias 2 give a total of 2000, whose half of
                    ' 1000 fits within a cap of 1000, so 1000 is exempt and 1000 taxed.
                    If A_Resultados(0) / 2 <= Exento Then
                        A_Resultados(1) = A_Resultados(0) / 2  'EXENTO SI NO SUPERA TOPE UMA
                        A_Resultados(2) = A_Resultados(0) / 2  'GRAVADO
                        A_Resultados(3) = A_Resultados(0) / 2  ' ACUMULA EXENTOS
                    Else
                        A_Resultados(1) = Exento ' TOPE DE EXENTO UMA
                        A_Resultados(2) = A_Resultados(0) - Exento 'GRAVADO
                        A_Resultados(3) = Exento  ' ACUMULA EXENTOS
                    End If
                End If
                ' Applies the cap across calls. With AcumEx 300 and 1000 from this call, the sum
                ' exceeds 1000, so the exempt amount becomes 1000 - 300 = 700 and the accumulator
                ' is pinned at the cap. Only the exempt and accumulator slots change in this step.
                If AcumEx + A_Resultados(3) > Exento Then
                    A_Resultados(1) = Exento - AcumEx  'EXENTO
                    If A_Resultados(1) < 0 Then A_Resultados(1) = 0
                    A_Resultados(3) = Exento ' ACUMULA EXENTOS
                Else
                    A_Resultados(3) = AcumEx + A_Resultados(3) ' ACUMULA EXENTOS
                End If
            End If
            SUB_DESCANSO_ = A_Resultados
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same split as SUB_DESCANSO_, except that the caller's nExentos is replaced by
    ''' Dias rounded up to a whole number, so the exempt cap grows with each started day.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim A_Resultados(4) As Double
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim Exento As Double
        Try
            TRABAJADOR = mTRABAJADOR
            If Dias > 0D Then
                Dim SMG As Double
                SMG = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Rounds partial days up: Dias 2.5 truncates to 2, the leftover 0.5 is positive,
                ' so nExentos becomes 3 and the cap is SMG * 15. Dias 2 stays 2.
                nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                Exento = SMG * 5 * nExentos
                A_Resultados(0) = TRABAJADOR.SueldoDiario * 2 * Dias 'TOTAL A PAGAR
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    A_Resultados(1) = A_Resultados(0)  'EXENTO POR NO SUPERAR EL SALARIO MINIMO LEGAL
                    A_Resultados(3) = A_Resultados(0) ' ACUMULA EXENTOS
                Else
                    If A_Resultados(0) / 2 <= Exento Then
                        A_Resultados(1) = A_Resultados(0) / 2  'EXENTO SI NO SUPERA TOPE UMA
                        A_Resultados(2) = A_Resultados(0) / 2  'GRAVADO
                        A_Resultados(3) = A_Resultados(0) / 2  ' ACUMULA EXENTOS
                    Else
                        A_Resultados(1) = Exento ' TOPE DE EXENTO UMA
                        A_Resultados(2) = A_Resultados(0) - Exento 'GRAVADO
                        A_Resultados(3) = Exento  ' ACUMULA EXENTOS
                    End If
                End If
                ' As in SUB_DESCANSO_, the exempt amount is limited by what AcumEx already
                ' consumed, and the accumulator never ends above Exento.
                If AcumEx + A_Resultados(3) > Exento Then
                    A_Resultados(1) = Exento - AcumEx  'EXENTO
                    If A_Resultados(1) < 0 Then A_Resultados(1) = 0
                    A_Resultados(3) = Exento ' ACUMULA EXENTOS
                Else
                    A_Resultados(3) = AcumEx + A_Resultados(3) ' ACUMULA EXENTOS
                End If
            End If
            SUB_FESTIVO_ = A_Resultados
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When 10A is captured, Cap1 becomes the Total; otherwise the Total already stored is kept.
    ''' That Total is then added to PGR1 and treated as fully taxed.
    ''' </summary>
    Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
      ByVal mPERIODO As CLS_PERIODO, _
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                ' PGR1 is only added to here and never reset, so whatever value it held before
                ' this call carries into the sum.
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 10C only when it is captured, from Cap1 units at one seventh of the daily wage,
    ''' doubled. Uncaptured items are left untouched. Half the total may be exempt up to five times
    ''' the selected daily rate. The exempt amount is then added to EX10 and EXEN rather than to
    ''' PGR1.
    ''' </summary>
    Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("10C").Capturado Then

                    ' Example: Cap1 7 and SueldoDiario 700 give 7 * 100 * 2 = 1400.
                    .Item("10C").Total = .Item("10C").Cap1 * (TRABAJADOR.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0

                    Dim SMG As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim exento As Double = SMG * 5

                    If .Item("10C").Total <> 0 Then
                        ' The low-wage test here compares against SMG, which is the UMA rate when
                        ' AplicaUma is SI, unlike the helper functions above that always compare
                        ' against SalarioMinimoDf.
                        If TRABAJADOR.SueldoDiario <= SMG Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            ' With a rate of 200 the cap is 1000. A total of 1400 has a half of
                            ' 700 within it, giving 700 exempt and 700 taxed, while a total of
                            ' 3000 gives 1000 exempt and 2000 taxed.
                            If .Item("10C").Total / 2 <= exento Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = exento
                                .Item("10C").Gravado = .Item("10C").Total - exento
                            End If
                            ' Reads the exempt amounts already stored on concepts 10, 17 and 18,
                            ' so their values from the current run count only if those concepts
                            ' were computed before this method.
                            Dim exe = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            ' The reduction applies only when those three alone exceed the cap. In
                            ' that case exento - exe is negative, clamps to 0, and the whole 10C
                            ' total becomes taxed. At or under the cap, the exemption computed
                            ' above stays.
                            If exe > exento Then
                                .Item("10C").Exento = exento - exe
                                If .Item("10C").Exento < 0 Then .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            End If
                        End If
                        ' These are added rather than assigned, so EX10 and EXEN keep whatever
                        ' earlier methods put into them.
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
    ''' Follows the 10A pattern: a captured Cap1 replaces Total, which is then added to PGR1 and
    ''' treated as fully taxed.
    ''' </summary>
    Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Computes 13 only for workers whose trimmed company key is 001 through 005; for any other
    ''' company, Total is set to 0 and Exento and Gravado keep their prior values. A non-zero
    ''' captured Cap1 is used directly. A captured zero Cap1 with Cap3 equal to 1, or an uncaptured
    ''' concept, triggers the calculation from the worker's extra data. A captured zero Cap1 with
    ''' any other Cap3 yields 0.
    ''' </summary>
    Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim SueldoMensual As Double
        Dim TopeMensual As Double
        Dim AlcanceMensual As Double
        Dim DiasPeriodo As Double
        Dim MontoX As Double

        Dim diasVacaciones As Double = 0
        Dim diasAusencia As Double = 0

        Dim verifica As Boolean = False
        Try
            With mPERIODO
                TRABAJADOR = mTRABAJADOR
                CONCEPTOS = mCONCEPTOS
                ' Holds a daily rate: UMA_Diario when AplicaUma is SI, otherwise SalarioMinimoDf.
                ' It feeds only TopeMensual.
                SueldoMensual = IIf(mCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                DiasPeriodo = .Dias
                MontoX = 0
                ' Total is cleared first, so every path, including the early exits below, leaves 0
                ' unless an amount is set later.
                mCONCEPTOS.Item("13").Total = MontoX
                If TRABAJADOR.ClaveCompania.Trim = "001" Or _
                    TRABAJADOR.ClaveCompania.Trim = "002" Or _
                    TRABAJADOR.ClaveCompania.Trim = "003" Or _
                    TRABAJADOR.ClaveCompania.Trim = "004" _
                    Or TRABAJADOR.ClaveCompania.Trim = "005" Then
                    If mCONCEPTOS.Item("13").Capturado = True Then
                        If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                            mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                            MontoX = mCONCEPTOS.Item("13").Total
                        Else
                            If mCONCEPTOS.Item("13").Cap3 = 1 Then
                                verifica = True
                            Else
                                MontoX = 0
                                mCONCEPTOS.Item("13").Total = MontoX
                            End If
                        End If
                    Else
                        verifica = True
                    End If
                    If verifica = True Then
                        ' Single quotes in the worker key are doubled so the DataTable.Select
                        ' filter expression stays well formed. Only the first matching row is
                        ' consulted.
                        Dim dtEX As DataRow() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                        Dim exe As Boolean = False
                        If dtEX.Length > 0 Then
                            ' A DBNull flag counts as False, and a worker with no matching row
                            ' also keeps False, so nothing is calculated for them.
                            exe = IIf(Not IsDBNull(dtEX(0)("COMP_EJECUTIVA")), dtEX(0)("COMP_EJECUTIVA"), False)
                        End If
                        If exe = True Then

                            ' Each list is wrapped in commas and stripped of spaces, so a key
                            ' matches only as a whole entry: the list A1, B2 becomes ,A1,B2, and
                            ' key B2 is found as ,B2,. A match exits at once and skips the Exento
                            ' and Gravado assignments below, so those keep their prior values
                            ' while Total stays 0.
                            If TRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & TRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                            If TRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & TRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function
                            AlcanceMensual = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total
                            diasVacaciones = mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total
                            diasAusencia = mCONCEPTOS.Item("DAUS").Total
                            ' Counted days are the DVIG days plus the DVAC, DIASC and DPEND days,
                            ' minus the DAUS days, plus DIASO. A negative result is floored at 0.
                            AlcanceMensual = mCONCEPTOS.Item("DVIG").Total + diasVacaciones - diasAusencia
                            AlcanceMensual += mCONCEPTOS.Item("DIASO").Total
                            If AlcanceMensual <= 0 Then
                                AlcanceMensual = 0
                            End If

                            ' The cap simplifies to 1.3 times the daily rate per day, while the
                            ' amount is 13% of the daily wage per day, so the cap binds once
                            ' SueldoDiario exceeds ten times the rate. Example: a rate of 200, 15
                            ' days and a wage of 2500 give a cap of 3900 and an amount of 4875, so
                            ' 3900 is paid.
                            TopeMensual = SueldoMensual * 10 * 30 * 0.13 / 30 * AlcanceMensual
                            MontoX = TRABAJADOR.SueldoDiario * 0.13 * AlcanceMensual
                            If MontoX > TopeMensual Then
                                MontoX = TopeMensual
                            End If
                            ' Cap2 records the computed amount alongside Total.
                            mCONCEPTOS.Item("13").Cap2 = MontoX
                            mCONCEPTOS.Item("13").Total = MontoX

                        End If
                    End If
                    ' Reached on every path inside the company check except the early exits, and
                    ' the whole amount is treated as taxed.
                    mCONCEPTOS.Item("13").Exento = 0
                    mCONCEPTOS.Item("13").Gravado = MontoX

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured Cap1 replaces Total, which is then added to PGR1 and treated as fully taxed.
    ''' </summary>
    Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Unlike its sibling concepts, this one replaces the Total when Cap1 differs from Nothing
    ''' rather than when the Capturado flag is set. The Total is then added to PGR1 and treated as
    ''' fully taxed.
    ''' </summary>
    Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("14").Cap1 <> Nothing Then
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
    ''' Total is Cap1 units at twice the daily wage, plus Cap2 as a fixed extra. Example: Cap1 1.5,
    ''' SueldoDiario 400 and Cap2 100 give 1.5 * 800 + 100 = 1300, all of it added to PGR1 and
    ''' taxed.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
      ByVal mPERIODO As CLS_PERIODO, _
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When captured with a zero Cap1, Total is cleared so that only Cap2 remains. When
                ' not captured, the same formula runs with whatever Cap1 holds.
                If .Item("15").Capturado = True Then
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
    ''' Only when captured, the amount is Cap1 days at the daily wage if Cap1 is non-zero, otherwise
    ''' the Cap2 amount. It is fully exempt and, unlike most concepts here, is not added to PGR1.
    ''' </summary>
    Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16").Capturado Then
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Cap1 * (mTRABAJADOR.SueldoDiario)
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
    ''' A captured Cap1 replaces Total and Cap2 is then added; when not captured, Cap2 is added onto
    ''' the Total already stored. The result goes to PGR1 and is treated as fully taxed.
    ''' </summary>
    Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Uses the same Cap1-plus-Cap2 pattern as 16A, feeding PGR1 and treated as fully taxed.
    ''' </summary>
    Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Uses the same Cap1-plus-Cap2 pattern as 16A, feeding PGR1 and treated as fully taxed.
    ''' </summary>
    Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Always recomputes Total as Cap1 days at twice the daily wage plus Cap2, whatever Capturado
    ''' holds, and adds it to PGR1. Half of the Total is exempt up to a cap that depends on Cap1.
    ''' EX17 is assigned rather than added, so it mirrors only this concept's exemption.
    ''' </summary>
    Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim SMG As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("17").Total = ((.Item("17").Cap1) * (mTRABAJADOR.SueldoDiario) * 2) + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0
                    ' Below 2 units the cap is five times the rate; from 2 units up it is ten
                    ' times. Example with a rate of 200 and a wage of 600: Cap1 1 gives a total of
                    ' 1200 with 600 exempt under a 1000 cap, Cap1 3 gives 3600 with 1800 exempt
                    ' under a 2000 cap, and Cap1 5 gives 6000 with 2000 exempt.
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > SMG * 5 Then
                            .Item("17").Exento = SMG * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > SMG * 10 Then
                            .Item("17").Exento = SMG * 10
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
    ''' Applies the same rules as concept 17 to item 18 and mirrors the exemption into EX18, which
    ''' concept 10C reads.
    ''' </summary>
    Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim SMG As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("18").Total = ((.Item("18").Cap1) * (mTRABAJADOR.SueldoDiario) * 2) + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total
                    .Item("18").Exento = 0
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > SMG * 5 Then
                            .Item("18").Exento = SMG * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > SMG * 10 Then
                            .Item("18").Exento = SMG * 10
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
    ''' Computes 19 as units times the daily wage times gPARAMS02.PrimaDominical, using Cap2 as the
    ''' unit count when it is non-zero and Cap1 otherwise. Up to one daily rate per unit is exempt.
    ''' Nothing changes when Cap1 and Cap2 are both 0 and the concept is not captured.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mCONCEPTOS

                    If (.Item("19").Cap1 = 0 And .Item("19").Cap2 = 0) And _
                       Not .Item("19").Capturado Then


                    Else

                        If .Item("19").Cap2 <> 0 Then
                            ' The Cap2 path skips the exclusion lists and the Sunday rest check
                            ' that apply to Cap1 below. Example with a PrimaDominical of 0.25, a
                            ' wage of 300, Cap2 2 and a rate of 200: a total of 150 against a cap
                            ' of 400, so all 150 is exempt.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ' Here the UMA choice comes from the boolean Exento_UMA rather than
                            ' from the AplicaUma text used by the other concepts.
                            Dim SMG As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > SMG * (.Item("19").Cap2) Then
                                .Item("EX19").Total = SMG * (.Item("19").Cap2)
                                .Item("19").Exento = SMG * (.Item("19").Cap2)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        Else

                            If .Item("19").Cap1 <> 0 Then
                                ' These lists are not wrapped in commas here, so a key matches
                                ' only where the parameter text itself puts a comma on both sides
                                ' of the entry. A match, or a Sunday rest day, clears Capturado
                                ' and exits, leaving Total, Exento and EX19 unchanged.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then .Item("19").Capturado = False : Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then .Item("19").Capturado = False : Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then .Item("19").Capturado = False : Exit Function
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : Exit Function
                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                Dim SMG As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' Example: a wage of 1000, a PrimaDominical of 0.25 and Cap1 1
                                ' give a total of 250, which exceeds an SMG of 200, so 200 is
                                ' exempt and 50 taxed.
                                If .Item("19").Total > SMG * (.Item("19").Cap1) Then
                                    .Item("EX19").Total = SMG * (.Item("19").Cap1)
                                    .Item("19").Exento = SMG * (.Item("19").Cap1)
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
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
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function

End Class
