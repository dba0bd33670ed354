' Computes payroll perception concepts for one worker, working on a shared concept collection
' keyed by strings. Each public routine reads its concept's capture fields (Capturado, Cap1, Cap2,
' Cap3) and sets Total. It then splits Total into Exento and Gravado, and often adds Total into
' the "PGR1" accumulator and exempt amounts into keyed totals such as "EX10", "EX17", "EX18",
' "EX19" and "EXEN". Exemption caps are multiples of either gPARAMS02.UMA_Diario or
' gPARAMS02.SalarioMinimoDf, chosen per concept. The "10C" routine reads the Exento already stored
' on "10", "17" and "18", so those must be computed earlier in the same run. Errors are shown in a
' message box, not rethrown.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.MOD_TABLAS

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

Partial Public Class CLS_DRATAVO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Splits pay for Dias days paid at double the daily salary into slots: 0 is gross, 1 is
    ''' exempt, 2 is taxed, and 3 is the exempt amount accumulated so far including AcumEx. Slot 4
    ''' is never set and stays 0. When Dias is 0 or less, every slot stays 0.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mDescansos(4) As Double
        Dim MontoMaximoDia As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    ' The cap is five times the selected daily base per exempt day: a base of 100
                    ' with nExentos 2 gives 1000.
                    MontoMaximoDia = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
                    ' Gross is double the daily salary per day: SueldoDiario 300 and Dias 2 give
                    ' 1200.
                    mDescansos(0) = .SueldoDiario * 2 * Dias

                    ' This test always uses the minimum wage, even when ExentoUMA selects the UMA
                    ' cap. At or below that wage the whole gross starts as exempt, with slot 2 at 0.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mDescansos(1) = mDescansos(0)
                        mDescansos(3) = mDescansos(0)
                    ElseIf (mDescansos(0) / 2) <= MontoMaximoDia Then
                        mDescansos(1) = mDescansos(0) / 2
                        mDescansos(2) = mDescansos(0) / 2
                        mDescansos(3) = mDescansos(0) / 2
                    Else
                        mDescansos(1) = MontoMaximoDia
                        mDescansos(2) = mDescansos(0) - MontoMaximoDia
                        mDescansos(3) = MontoMaximoDia
                    End If

                    ' Applies the cap across earlier amounts, so only the room left after AcumEx
                    ' is exempt, floored at 0. With AcumEx 700 and 600 exempt here, 1300 > 1000,
                    ' so 300 is exempt, 900 is taxed and slot 3 is pinned at 1000.
                    If AcumEx + mDescansos(3) > MontoMaximoDia Then
                        mDescansos(1) = MontoMaximoDia - AcumEx
                        If mDescansos(1) < 0 Then mDescansos(1) = 0
                        mDescansos(2) = mDescansos(0) - mDescansos(1)
                        mDescansos(3) = MontoMaximoDia
                    Else
                        ' Below the cap, the running exempt total simply grows by this call's
                        ' exempt amount.
                        mDescansos(3) = AcumEx + mDescansos(3)
                    End If
                End If
            End With
            SUB_DESCANSO_ = mDescansos
        Catch ex As Exception
            ' After an error, the function result is never assigned, so callers receive Nothing
            ' instead of an array.
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same split as SUB_DESCANSO_, except the nExentos argument is replaced by Dias rounded up to
    ''' a whole number before the cap is built.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mDescansos(4) As Double
        Dim MontoMaximoDia As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim mSalarioDia As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    ' Rounds a fractional day count up: Dias 2.5 truncates to 2, the leftover .5
                    ' is above 0, so nExentos is 3. Dias 3 stays 3.
                    nExentos = CDbl(IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias))))

                    ' With a base of 100 and Dias 2.5, the cap is 100 * 5 * 3 = 1500.
                    MontoMaximoDia = mSalarioDia * 5 * nExentos

                    mDescansos(0) = .SueldoDiario * 2 * Dias

                    ' As in SUB_DESCANSO_, the full-exempt test uses the minimum wage even when
                    ' ExentoUMA selects the UMA base for the cap.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mDescansos(1) = mDescansos(0)
                        mDescansos(3) = mDescansos(0)
                    ElseIf (mDescansos(0) / 2) <= MontoMaximoDia Then
                        mDescansos(1) = mDescansos(0) / 2
                        mDescansos(2) = mDescansos(0) / 2
                        mDescansos(3) = mDescansos(0) / 2
                    Else
                        mDescansos(1) = MontoMaximoDia
                        mDescansos(2) = mDescansos(0) - MontoMaximoDia
                        mDescansos(3) = MontoMaximoDia
                    End If

                    ' Same accumulated-cap rule: the exempt part is limited to the cap minus
                    ' AcumEx and never goes below 0.
                    If AcumEx + mDescansos(3) > MontoMaximoDia Then
                        mDescansos(1) = MontoMaximoDia - AcumEx
                        If mDescansos(1) < 0 Then mDescansos(1) = 0
                        mDescansos(2) = mDescansos(0) - mDescansos(1)
                        mDescansos(3) = MontoMaximoDia
                    Else
                        mDescansos(3) = AcumEx + mDescansos(3)
                    End If
                End If
            End With
            SUB_FESTIVO_ = mDescansos
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 replaces Total. Without a capture, Total keeps whatever it already held. The
    ''' amount is fully taxed.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado = True Then .Item("10A").Total = .Item("10A").Cap1
                ' PGR1 grows on every call, whether or not the concept was captured, so this must
                ' run once per calculation.
                .Item("PGR1").Total += .Item("10A").Total

                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Values Cap1 overtime units at double one seventh of the daily salary: Cap1 3 with
    ''' SueldoDiario 350 gives 3 * 50 * 2 = 300. Exento and Gravado are reset to 0 first, so a zero
    ''' Total leaves both at 0.
    ''' </summary>
    Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10C").Capturado = True Then
                    .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    Dim mUMA As Double
                    ' The base is UMA only when AplicaUma is exactly "SI". Any other value falls
                    ' back to the minimum wage.
                    mUMA = CDbl(IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                    Dim mExentoMaxPER As Double
                    mExentoMaxPER = mUMA * 5

                    If .Item("10C").Total <> 0 Then
                        ' Unlike the private helpers, the full-exempt test here compares the daily
                        ' salary with the selected base, not always with the minimum wage.
                        If mTRABAJADOR.SueldoDiario <= mUMA Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            ' With Total 300 and a base of 50, the cap is 250. Half the total,
                            ' 150, fits, so the split is 150 exempt and 150 taxed.
                            If ((.Item("10C").Total / 2)) <= mExentoMaxPER Then
                                .Item("10C").Exento = (.Item("10C").Total / 2)
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = mExentoMaxPER
                                .Item("10C").Gravado = .Item("10C").Total - mExentoMaxPER
                            End If
                            Dim mExentoSumaPER As Double
                            ' If exemptions already stored on "10", "17" and "18" together exceed
                            ' the cap, this concept becomes fully taxed. An exact tie keeps the
                            ' split. This check is skipped when the salary is at or below the
                            ' base.
                            mExentoSumaPER = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If mExentoSumaPER > mExentoMaxPER Then
                                .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total
                            End If
                        End If
                        ' The exempt amount is added to both accumulators only when Total is
                        ' nonzero.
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
    ''' A captured Cap1 replaces Total, the amount is added to PGR1, and it is fully taxed.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("12").Capturado = True Then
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
    ''' Applies only to workers whose trimmed company key is one of the five listed. For any other
    ''' company, Total ends at 0 and Exento and Gravado are not written. A nonzero captured Cap1 is
    ''' used as given. Cap3 = 1, or no capture at all, switches to a lookup in gdtDATOsEXTRAS. This
    ''' concept is not added to PGR1.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Extra As Double = 0
            Dim Incapacidades_ As Double = 0

            Dim Dias_13 As Double = 0

            Dim Dt() As DataRow

            Dim SalarioExentoMaxDia As Double = 0

            Dim mExentoPerVigente As Double

            Dim Sueldo As Double = 0

            Dim DATO_POLIZA As Boolean = False

            With mCONCEPTOS

                ' Selects the daily base from AplicaUma, as the other concepts do.
                SalarioExentoMaxDia = CDbl(IIf(.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                Dias_13 = mPERIODO.Dias

                Sueldo = 0
                ' Total is reset to 0 before the branches, so any path that pays nothing leaves 0
                ' instead of a stale value.
                .Item("13").Total = Sueldo

                If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "002" Or mTRABAJADOR.ClaveCompania.Trim = "003" Or mTRABAJADOR.ClaveCompania.Trim = "004" Or mTRABAJADOR.ClaveCompania.Trim = "005" Then
                    If mCONCEPTOS.Item("13").Capturado = True Then
                        If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                            mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                            Sueldo = mCONCEPTOS.Item("13").Total
                        ElseIf mCONCEPTOS.Item("13").Cap3 = 1 Then
                            DATO_POLIZA = True
                        Else
                            Sueldo = 0
                            mCONCEPTOS.Item("13").Total = Sueldo
                        End If
                    Else
                        DATO_POLIZA = True
                    End If

                    If DATO_POLIZA Then
                        ' Doubles single quotes so a worker key containing an apostrophe still
                        ' forms a valid filter. Only the first matching row is read, and a missing
                        ' row or a DBNull flag means no payment.
                        Dt = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                        Dim aplica As Boolean = False
                        If Dt.Length > 0 Then aplica = CBool(IIf(Not IsDBNull(Dt(0).Item("COMP_EJECUTIVA")), Dt(0).Item("COMP_EJECUTIVA"), False))

                        If aplica Then
                            ' Each key is searched as a plain substring of the parameter list. A
                            ' match exits early, leaving Total at 0 and Exento and Gravado
                            ' unwritten.
                            If InStr(gPARAMS02.NoPagaFondoDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then Exit Function
                            If InStr(gPARAMS02.NoPagaFondoPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then Exit Function

                            Dias_13 = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
                            Incapacidades_ = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total


                            Extra = .Item("DAUS").Total

                            ' Payable days are DVIG plus DVAC, DIASC and DPEND, minus DAUS, plus
                            ' DIASO, floored at 0. For example, 15 + 1 - 2 gives 14.
                            Dias_13 = .Item("DVIG").Total + Incapacidades_ - Extra
                            Dias_13 += .Item("DIASO").Total
                            If Dias_13 <= 0 Then Dias_13 = 0
                            ' The daily cap reduces to base * 1.3: a base of 100 over 14 days
                            ' gives 1820.
                            mExentoPerVigente = ((SalarioExentoMaxDia * 10 * 30 * 0.13) / 30) * Dias_13

                            ' Pays 13% of the daily salary per day, limited by the cap.
                            ' SueldoDiario 800 over 14 days gives 1456, under 1820, so 1456 is
                            ' stored in both Cap2 and Total.
                            Sueldo = mTRABAJADOR.SueldoDiario * 0.13 * Dias_13
                            If Sueldo > mExentoPerVigente Then Sueldo = mExentoPerVigente
                            .Item("13").Cap2 = Sueldo
                            .Item("13").Total = Sueldo
                        End If
                    End If
                    ' The amount is fully taxed. Gravado takes Sueldo, which equals Cap1 on the
                    ' captured path.
                    .Item("13").Exento = 0
                    .Item("13").Gravado = Sueldo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 replaces Total, the amount is added to PGR1, and it is fully taxed.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13A").Capturado = True Then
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
    ''' Here a nonzero Cap1 overrides Total whatever Capturado says. A zero Cap1 keeps the existing
    ''' Total.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then .Item("14").Total = .Item("14").Cap1

                .Item("PGR1").Total += .Item("14").Total

                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Both branches value Cap1 days at double the daily salary, and Cap2 is then added as a fixed
    ''' amount. Cap1 1.5 with SueldoDiario 400 and Cap2 100 gives 1300.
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
    ''' When captured, Cap1 days are valued at the daily salary, and Cap2 is the amount when Cap1 is
    ''' 0. The whole amount is exempt and is not added to PGR1.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16").Capturado = True Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If
                .Item("16").Exento = .Item("16").Total
                .Item("16").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 replaces Total, while Cap2 is added on every call. Without a capture, Cap2
    ''' is added on top of the existing Total.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16A").Capturado Then .Item("16A").Total = .Item("16A").Cap1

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
    ''' Same pattern as 16A: a captured Cap1 replaces Total, Cap2 is always added, and the result is
    ''' fully taxed.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16B").Capturado = True Then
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
    ''' Same pattern as 16A: a captured Cap1 replaces Total, Cap2 is always added, and the result is
    ''' fully taxed.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Total is always rebuilt from Cap1 days at double salary plus Cap2. Half of it is exempt,
    ''' capped at five times the base below two days and ten times from two days up. With a base of
    ''' 100, Cap1 1 and SueldoDiario 800, Total is 1600, half is 800 &gt; 500, so 500 is exempt and
    ''' 1100 is taxed.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mUMA As Double
                mUMA = CDbl(IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
                .Item("PGR1").Total += .Item("17").Total

                .Item("17").Exento = 0
                If .Item("17").Cap1 < 2 Then
                    If .Item("17").Total / 2 > mUMA * 5 Then
                        .Item("17").Exento = mUMA * 5
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                Else
                    If .Item("17").Total / 2 > mUMA * 10 Then
                        .Item("17").Exento = mUMA * 10
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                End If
                ' EX17 is overwritten rather than accumulated. The Exento stored here is later
                ' read by the 10C routine.
                .Item("EX17").Total = .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors the 17 routine for key "18": half the total is exempt, capped at 5 or 10 times the
    ''' base depending on whether Cap1 reaches 2. The result is written to EX18.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mUMA As Double
                mUMA = CDbl(IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2
                .Item("PGR1").Total += .Item("18").Total

                .Item("18").Exento = 0
                If .Item("18").Cap1 < 2 Then
                    If .Item("18").Total / 2 > mUMA * 5 Then
                        .Item("18").Exento = mUMA * 5
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                Else
                    If .Item("18").Total / 2 > mUMA * 10 Then
                        .Item("18").Exento = mUMA * 10
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                End If
                .Item("EX18").Total = .Item("18").Exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs when Cap1 or Cap2 is nonzero or the concept is captured. A nonzero Cap2 takes
    ''' precedence and skips the exclusion checks. The exempt part is capped at the base times the
    ''' number of Sundays. Unlike the other concepts, the base is chosen by the Exento_UMA flag
    ''' rather than AplicaUma.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                    If .Item("19").Cap2 <> 0 Then
                        ' With Cap2 2, SueldoDiario 400 and a PrimaDominical factor of 0.25, Total
                        ' is 200. With a base of 100 the cap is 200, Total does not exceed it, so
                        ' all 200 is exempt.
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim SalarioExentoMaxDia As Double
                        SalarioExentoMaxDia = CDbl(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        If .Item("19").Total > (SalarioExentoMaxDia * .Item("19").Cap2) Then
                            .Item("EX19").Total = (SalarioExentoMaxDia * .Item("19").Cap2)
                            .Item("19").Exento = SalarioExentoMaxDia * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    Else
                        If .Item("19").Cap1 <> 0 Then
                            ' Wrapping the key in commas makes it match only a whole
                            ' comma-delimited list entry. Each exclusion clears Capturado and
                            ' exits, leaving Total, Exento and Gravado as they were.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : Exit Function

                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim SalarioExentoMaxDia As Double
                            SalarioExentoMaxDia = CDbl(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                            ' The cap uses Cap1 as the count of Sundays, the same way the Cap2
                            ' path uses Cap2.
                            If .Item("19").Total > (SalarioExentoMaxDia * .Item("19").Cap1) Then
                                .Item("EX19").Total = (SalarioExentoMaxDia * .Item("19").Cap1)
                                .Item("19").Exento = SalarioExentoMaxDia * .Item("19").Cap1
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
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

End Class

End Namespace
