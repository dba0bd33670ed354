' Computes one worker's pay concepts 10A through 19 for a period by reading each concept's capture
' fields (Capturado, Cap1, Cap2, Cap3) from a collection keyed by concept code and writing Total,
' Exento and Gravado back into the same items. The collection is shared state: many methods add
' their Total to "PGR1" and exempt amounts to EX-prefixed items ("EX10", "EXEN", "EX17", "EX18",
' "EX19"), and p_10C reads the Exento of "10", "17" and "18", so those must already hold this
' period's values when it runs. Exemption caps use gPARAMS02.UMA_Diario or
' gPARAMS02.SalarioMinimoDf, chosen per concept. Each method catches its own exceptions and shows
' them in a message box instead of passing them on.
Imports System.Data

Partial Public Class CLS_CRYSTAL_CIS : Implements I_FORMULARIO
#Region "Codigo"

    ''' <summary>
    ''' Splits double pay for worked rest days into exempt and taxable parts, limited by a cap. Slot
    ''' 0 holds the double pay, slot 1 the exempt part for this call, slot 2 the taxable part and
    ''' slot 3 the running exempt total including AcumEx. When Dias &lt;= 0 the array comes back all
    ''' zeros. Example: SueldoDiario 300, Dias 2, DA 100, nExentos 1 gives 1200 pay and a 500 cap;
    ''' half is 600 &gt; 500, so exempt 500 and taxable 700.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double,
                                   ByVal MontoAnterior As Double, ByVal nExentos As Double,
                                   ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim mtrab As CLS_TRABAJADORc
        Dim DA As Double
        Dim Subsidiado1 As Double
        Dim Subsidiado2 As Double
        Dim nDescanso As Double
        Dim Exentos(4) As Double

        Try
            mtrab = mTRABAJADOR
            If Dias > 0 Then
                ' The daily base is the UMA when ExentoUMA is set, otherwise the minimum wage
                ' parameter.
                DA = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                ' The exempt cap is five daily bases for each counted day (nExentos). With DA 100
                ' and nExentos 2 the cap is 1000.
                Subsidiado1 = DA * 5 * nExentos
                nDescanso = mtrab.SueldoDiario * 2 * Dias
                Exentos(0) = nDescanso
                ' A worker earning no more than the daily base gets the whole double pay as
                ' exempt, and slot 2 stays 0.
                If mtrab.SueldoDiario <= DA Then 'si SD es menor o igual que el SM
                    Exentos(1) = nDescanso
                    Exentos(3) = nDescanso
                ElseIf nDescanso / 2 <= Subsidiado1 Then 'si el 50% del doble es menor o igual que S.M subsidiado
                    Exentos(1) = nDescanso / 2
                    Exentos(2) = nDescanso / 2
                    Exentos(3) = nDescanso / 2
                Else 'si no 
                    Exentos(1) = Subsidiado1
                    Exentos(2) = nDescanso - Subsidiado1
                    Exentos(3) = Subsidiado1
                End If
                ' This step applies the cap to what has already been exempted. With a cap of 500,
                ' AcumEx 200 and 500 new, 700 > 500, so slot 1 becomes 300 and slot 3 becomes 500.
                ' A negative remainder is raised to 0. Otherwise slot 3 just adds the new
                ' exemption to AcumEx.
                If AcumEx + Exentos(3) > Subsidiado1 Then
                    Exentos(1) = Subsidiado1 - AcumEx
                    If Exentos(1) < 0 Then Exentos(1) = 0
                    Exentos(3) = Subsidiado1
                Else
                    Exentos(3) = AcumEx + Exentos(3)
                End If
            End If

            SUB_DESCANSO_ = Exentos

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same split as SUB_DESCANSO_, except the nExentos argument is replaced by Dias rounded up to
    ''' a whole day before the cap is computed.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double,
                                  ByVal MontoAnterior As Double, ByVal nExentos As Double,
                                  ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim mtrab As CLS_TRABAJADORc
        Dim DA As Double
        Dim Subsidiado1 As Double
        Dim Subsidiado2 As Double
        Dim nDescanso As Double
        Dim Exentos(4) As Double

        Try
            mtrab = mTRABAJADOR
            If Dias > 0 Then
                DA = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                ' Partial days count as a whole day toward the cap. Dias 2.5 gives 3 and Dias 2
                ' gives 2, so 0.5 of a day still earns one full five-day-base allowance.
                nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                Subsidiado1 = DA * 5 * nExentos
                nDescanso = mtrab.SueldoDiario * 2 * Dias
                Exentos(0) = nDescanso
                If mtrab.SueldoDiario <= DA Then 'si SD es menor o igual que el SM
                    Exentos(1) = nDescanso
                    Exentos(3) = nDescanso
                ElseIf nDescanso / 2 <= Subsidiado1 Then 'si el 50% del doble es menor o igual que S.M subsidiado
                    Exentos(1) = nDescanso / 2
                    Exentos(2) = nDescanso / 2
                    Exentos(3) = nDescanso / 2
                Else 'si no 
                    Exentos(1) = Subsidiado1
                    Exentos(2) = nDescanso - Subsidiado1
                    Exentos(3) = Subsidiado1
                End If
                ' As in SUB_DESCANSO_, the exemption is held to the cap left after AcumEx, with a
                ' floor of 0. Slot 3 is never more than Subsidiado1 once it exceeds it.
                If AcumEx + Exentos(3) > Subsidiado1 Then
                    Exentos(1) = Subsidiado1 - AcumEx
                    If Exentos(1) < 0 Then Exentos(1) = 0
                    Exentos(3) = Subsidiado1
                Else
                    Exentos(3) = AcumEx + Exentos(3)
                End If
            End If

            SUB_FESTIVO_ = Exentos

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured Cap1 replaces Total. If nothing was captured, Total keeps whatever value it
    ''' already had. PGR1 is only added to here, so a second call for the same worker counts 10A
    ''' twice. The whole amount is taxable.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'asigna a 10A la captura
                If .Item("10A").Capturado Then .Item("10A").Total = .Item("10A").Cap1
                'acumula en PGR1
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Does nothing unless 10C was captured. Pay is Cap1 hours at twice the hourly rate, taken as
    ''' SueldoDiario / 7. Example: 3 hours at SueldoDiario 700 gives 3 × 100 × 2 = 600.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim nSM As Double
        Dim nSMt As Double
        Try
            With mCONCEPTOS

                If .Item("10C").Capturado Then

                    .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    ' AplicaUma is compared with the exact string "SI". Any other value selects
                    ' the minimum wage, and nSMt is five times the chosen base.
                    nSM = CDbl(IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    nSMt = nSM * 5

                    If .Item("10C").Total <> 0 Then
                        ' Workers at or below the base daily wage get everything exempt. This
                        ' branch skips the combined-exemption check against 10, 17 and 18 below.
                        If mTRABAJADOR.SueldoDiario <= nSM Then    'si Sueldo diario es menor o igual que salario minimo, todo es exento
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            'si 50% total es menor o igual que cinco veces salario minimo exento
                            If (.Item("10C").Total / 2) <= (nSMt) Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else    'si no
                                .Item("10C").Exento = nSMt
                                .Item("10C").Gravado = .Item("10C").Total - nSMt
                            End If
                            Dim nEx As Double
                            ' If the exemptions already taken by concepts 10, 17 and 18 together
                            ' exceed the five-base cap, none of 10C is exempt. Those items must
                            ' already hold this period's values.
                            nEx = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If nEx > nSMt Then
                                .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total
                            End If
                        End If
                        ' The exempt part is added to both the EX10 and EXEN accumulators, so they
                        ' must be reset by the caller between workers.
                        .Item("EX10").Total = .Item("EX10").Total + .Item("10C").Exento
                        .Item("EXEN").Total = .Item("EXEN").Total + .Item("10C").Exento
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Works like p_10A: Cap1 replaces Total only when captured, Total is added to PGR1, and the
    ''' whole amount is taxable.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'asigna a 12 la captura
                If .Item("12").Capturado Then .Item("12").Total = .Item("12").Cap1
                'acumula en PGR1
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets Total of concept 13 to 0, then fills it only for workers in the company keys listed
    ''' below. The amount is either a captured Cap1 or, when automatic assignment applies, 13% of
    ''' the daily wage per qualifying day, capped by a base-derived limit. The result is stored
    ''' fully taxable.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim SM, DV, nFact, nEfect, S13, AJ As Double
        Dim mtrab As CLS_TRABAJADORc
        Dim mconc As CLS_COLLECTION_CONCEPTOS
        Dim SA13 As Double = 0
        Dim TGAJ As Double = 0
        Dim Asign_13 As Boolean = False
        Try


            With mPERIODO
                mtrab = mTRABAJADOR
                mconc = mCONCEPTOS
                ' The base is the UMA when concept 13's AplicaUma is "SI", otherwise the minimum
                ' wage.
                SM = CDbl(IIf(mCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                nFact = .Dias
                nEfect = 0
            End With

            S13 = 0
            mconc.Item("13").Total = S13

            ' For any other company key, Total stays at the 0 set above and Exento and Gravado are
            ' left untouched.
            If mtrab.ClaveCompania.Trim = "001" Or _
               mtrab.ClaveCompania.Trim = "002" Or _
               mtrab.ClaveCompania.Trim = "003" Or _
               mtrab.ClaveCompania.Trim = "004" Or _
               mtrab.ClaveCompania.Trim = "005" Then

                '---VERIFICA SI SE CAPTURO
                If mCONCEPTOS.Item("13").Capturado Then
                    ' A non-zero Cap1 is paid as is. A zero Cap1 turns on automatic calculation
                    ' only when Cap3 is 1, and otherwise forces 0. When nothing was captured,
                    ' automatic calculation always applies.
                    If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                        mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                        S13 = mCONCEPTOS.Item("13").Total
                    Else
                        If mCONCEPTOS.Item("13").Cap3 = 1 Then
                            Asign_13 = True
                        Else
                            S13 = 0
                            mCONCEPTOS.Item("13").Total = S13
                        End If
                    End If
                Else
                    Asign_13 = True
                End If
                If Asign_13 Then
                    ' Single quotes in the worker key are doubled so the DataTable.Select filter
                    ' string stays well formed.
                    Dim drEX() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mtrab.Clave.Trim.Replace("'", "''") & "'")
                    Dim lCompEjec As Boolean = False
                    If drEX.Length > 0 Then
                        ' A missing row or a null COMP_EJECUTIVA value counts as no executive
                        ' compensation, so S13 stays 0.
                        lCompEjec = CBool(IIf(Not IsDBNull(drEX(0)("COMP_EJECUTIVA")), drEX(0)("COMP_EJECUTIVA"), False))
                    End If

                    If lCompEjec Then

                        ' The key must match a whole list entry; an empty key never matches.
                        ' Leaving here skips the Exento/Gravado assignment below, but Total is
                        ' already 0 from the reset above.
                        If mtrab.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mtrab.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                        If mtrab.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mtrab.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                        AJ = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + _
                                   mCONCEPTOS.Item("SEPD").Total
                        TGAJ = mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total _
                                + mCONCEPTOS.Item("DPEND").Total
                        DV = mCONCEPTOS.Item("DAUS").Total

                        ' This line sets the day count used for pay: DVIG + DVAC + DIASC + DPEND −
                        ' DAUS + DIASO. Example: 15 + 0 + 0 + 0 − 1 + 0 = 14 days.
                        AJ = mCONCEPTOS.Item("DVIG").Total + TGAJ - DV
                        AJ = AJ + mCONCEPTOS.Item("DIASO").Total

                        ' A negative day count, such as when absences exceed the other days, is
                        ' treated as no days.
                        If AJ <= 0 Then AJ = 0

                        ' The cap works out to SM × 1.3 per day. With SM 100, SueldoDiario 1500
                        ' and AJ 15, the cap is 1950 while 1500 × 0.13 × 15 = 2925, so S13 is cut
                        ' to 1950.
                        SA13 = (SM * 10 * 30 * 0.13 / 30) * AJ
                        S13 = (mtrab.SueldoDiario * 0.13) * AJ

                        If S13 > SA13 Then S13 = SA13

                        ' Cap2 keeps a copy of the computed amount alongside Total.
                        mconc.Item("13").Cap2 = S13
                        mconc.Item("13").Total = S13
                    End If
                End If
                ' Concept 13 is never exempt. Gravado takes S13, which is 0 when automatic
                ' assignment found no executive compensation flag.
                mconc.Item("13").Exento = 0
                mconc.Item("13").Gravado = S13
            End If

        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as p_10A for 13A: a captured Cap1 replaces Total, Total is added to PGR1, and the
    ''' whole amount is taxable.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'asigna a 13A la captura
                If .Item("13A").Capturado Then .Item("13A").Total = .Item("13A").Cap1
                'acumula en PGR1
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other captured concepts, this one tests Cap1 &lt;&gt; 0 rather than Capturado. A
    ''' zero capture leaves the existing Total in place, and it is still added to PGR1.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'asigna a 14 la captura
                If .Item("14").Cap1 <> 0 Then .Item("14").Total = .Item("14").Cap1
                'acumula en PGR1
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is a count of days paid at twice SueldoDiario. Cap2 is a fixed amount added on top.
    ''' Example: Cap1 1, SueldoDiario 400 and Cap2 50 give 850.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'asigna a 15 la captura que no es igual a cero
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    ' Without a capture, Cap1 is still multiplied, so any Cap1 left on the item is
                    ' paid.
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15").Total = .Item("15").Total + .Item("15").Cap2
                'acumula en PGR1
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, a non-zero Cap1 is read as days at SueldoDiario and a zero Cap1 makes Cap2
    ''' the amount itself. Without a capture, Total keeps its prior value.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    'asigna a 16 la captura que no es igual a cero
                    If .Item("16").Capturado Then
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                        Else : .Item("16").Total = .Item("16").Cap2
                        End If
                    End If

                    ' The whole of concept 16 is exempt. Unlike most concepts here, it is not
                    ' added to PGR1.
                    .Item("16").Exento = .Item("16").Total
                    .Item("16").Gravado = 0
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces Total, and Cap2 is always added on top, captured or not. The sum
    ''' goes to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'asigna a 16A la captura
                If .Item("16A").Capturado Then .Item("16A").Total = .Item("16A").Cap1
                .Item("16A").Total = .Item("16A").Total + .Item("16A").Cap2
                'acumula en PGR1
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as p_16A for 16B: Cap1 replaces Total when captured, Cap2 is always added, and the
    ''' result goes to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'asigna a 16B la captura
                If .Item("16B").Capturado Then .Item("16B").Total = .Item("16B").Cap1
                .Item("16B").Total = .Item("16B").Total + .Item("16B").Cap2
                'acumula en PGR1
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as p_16A for 17B: Cap1 replaces Total when captured, Cap2 is always added, and the
    ''' result goes to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'asigna a 17B la captura
                If .Item("17B").Capturado Then .Item("17B").Total = .Item("17B").Cap1
                .Item("17B").Total = .Item("17B").Total + .Item("17B").Cap2
                'acumula en PGR1
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("17B").Total
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays worked holidays at double the daily wage plus Cap2, with no Capturado check. Half the
    ''' pay is exempt, capped at five bases for fewer than two days and ten bases otherwise.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Exento_Fest_Uma As Double

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Exento_Fest_Uma = CDbl(IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                    .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("17").Total
                    .Item("17").Exento = 0

                    ' Example with base 100 and SueldoDiario 600. Cap1 1 gives Total 1200 and half
                    ' 600 > 500, so 500 is exempt and 700 taxable. Cap1 3 gives Total 3600 and
                    ' half 1800 > 1000, so 1000 is exempt.
                    If .Item("17").Cap1 < 2 Then
                        If ((.Item("17").Total) / 2 > Exento_Fest_Uma * 5) Then
                            .Item("17").Exento = Exento_Fest_Uma * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If ((.Item("17").Total) / 2 > Exento_Fest_Uma * 10) Then
                            .Item("17").Exento = Exento_Fest_Uma * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    ' EX17 is overwritten rather than accumulated, so it holds only this call's
                    ' exemption. p_10C reads concept 17's Exento.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_17 for worked rest days on concept 18. Total is Cap1 days at double SueldoDiario
    ''' plus Cap2. Half is exempt, up to 5 bases when Cap1 &lt; 2 and 10 bases otherwise.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Exento_Desc_Uma As Double

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Exento_Desc_Uma = CDbl(IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                    .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("18").Total
                    .Item("18").Exento = 0

                    If .Item("18").Cap1 < 2 Then
                        If ((.Item("18").Total) / 2 > Exento_Desc_Uma * 5) Then
                            .Item("18").Exento = Exento_Desc_Uma * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If ((.Item("18").Total) / 2 > Exento_Desc_Uma * 10) Then
                            .Item("18").Exento = Exento_Desc_Uma * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                    ' EX18 is overwritten with this call's exemption. p_10C later reads concept
                    ' 18's Exento.
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sunday premium: days × SueldoDiario × the PrimaDominical factor. Exemption is capped at one
    ''' base day per Sunday. The UMA choice comes from the Boolean Exento_UMA, not the AplicaUma
    ''' string used elsewhere.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If (.Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado) Then
                        ' Cap2 takes precedence over Cap1 and skips the exclusion checks below.
                        ' Example, if PrimaDominical were 0.25: Cap2 2 at SueldoDiario 500 gives
                        ' 250, the cap with base 100 is 200, so 200 is exempt and 50 taxable.
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim nSM As Double
                            nSM = CDbl(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                            If .Item("19").Total > nSM * .Item("19").Cap2 Then
                                .Item("EX19").Total = nSM * .Item("19").Cap2
                                .Item("19").Exento = nSM * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' The parameter string is searched as stored for ",code,", so a code
                            ' matches only if the stored list has a comma on each side of it. A
                            ' match clears Capturado and leaves Total, Exento and EX19 unchanged.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            ElseIf mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or _
                                   mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            Else
                                ' With Cap1 days and no Cap2, the same premium and cap apply as in
                                ' the Cap2 path. EX19 is overwritten, not accumulated.
                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                                Dim nSM As Double
                                nSM = CDbl(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                                If .Item("19").Total > nSM * .Item("19").Cap1 Then
                                    .Item("EX19").Total = nSM * .Item("19").Cap1
                                    .Item("19").Exento = nSM * .Item("19").Cap1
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
#End Region


End Class
