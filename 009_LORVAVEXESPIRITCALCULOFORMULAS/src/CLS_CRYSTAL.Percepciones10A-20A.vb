' Payroll concepts for a worker are computed in place on a shared concept collection keyed by
' code, and the functions set no return value. Each function reads captured inputs (Cap1 to Cap3),
' the worker's daily wage and sometimes a minimum wage from GetSalarioMinimo_, then writes the
' concept's Total and splits it into Exento and Gravado. Along the way they add into accumulator
' concepts such as PGR1, EXEN, EX10, EX17, EX18 and EX19. Order of calls matters: 10C reads the
' Exento of 10, 17 and 18, 13 reads the day-count concepts, and 20 reads DVAC as they stand when
' it runs. Each function catches its own exceptions and shows a message box, so the caller
' continues with whatever values were written before the failure.
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.PROCESO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.PROCESOS

Partial Public Class CLS_CRYSTAL
    Implements I_FORMULARIO


    ''' <summary>
    ''' Uses the captured amount as Total only when the concept is flagged as captured; otherwise
    ''' Total keeps its prior value, which is still added to PGR1 and treated as fully taxable.
    ''' </summary>
    Function p_10A_HorasDobles(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS



                If mCONCEPTOS("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1

                End If

                ' The whole Total goes into PGR1 whether or not it came from capture.
                .Item("PGR1").Total += .Item("10A").Total


                ' No part is exempt, so Gravado always equals Total.
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
 
            End With

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try

    End Function



    ''' <summary>
    ''' Cap1 is a count of hours: with a daily wage of 700 and Cap1 = 3, Total = 3 * (700 / 7) * 2 =
    ''' 600. Exento and Gravado are reset to 0 first, so a zero Total leaves both at 0 and adds
    ''' nothing to EX10 or EXEN.
    ''' </summary>
    Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO

        Try

            With mCONCEPTOS
                PERIODO = mPERIODO
                TRABAJADOR = mTRABAJADOR
                If mCONCEPTOS("10C").Capturado Then


                    .Item("10C").Total = .Item("10C").Cap1 * (TRABAJADOR.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    ' The minimum wage comes from GetSalarioMinimo_ for this worker and period,
                    ' and the exemption ceiling is five times that value.
                    Dim dSUELDO_MINIMO As Double = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                    Dim SM_X_5 As Double = dSUELDO_MINIMO * 5
                    If .Item("10C").Total <> 0 Then
                        ' A worker earning at most the minimum wage gets the whole amount exempt,
                        ' with no ceiling applied.
                        If TRABAJADOR.SUELDODIARIO <= dSUELDO_MINIMO Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            ' Otherwise half the Total is exempt up to the ceiling: with Total 600
                            ' and minimum 250, half is 300, which is within 1250, so Exento 300
                            ' and Gravado 300.
                            If (.Item("10C").Total / 2) <= SM_X_5 Then
                                .Item("10C").Exento = (.Item("10C").Total / 2)
                                .Item("10C").Gravado = (.Item("10C").Total / 2)
                            Else
                                .Item("10C").Exento = SM_X_5
                                .Item("10C").Gravado = .Item("10C").Total - SM_X_5
                            End If
                            Dim dTOT As Double
                            ' Exempt amounts already assigned to concepts 10, 17 and 18 count
                            ' against the same ceiling, so those concepts must be computed before
                            ' this one for the check to see current values.
                            dTOT = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If dTOT > SM_X_5 Then
                                ' This branch only runs when dTOT exceeds SM_X_5, so the Max
                                ' yields 0 and the whole Total becomes Gravado.
                                .Item("10C").Exento = Math.Max(0, SM_X_5 - dTOT)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            End If
                        End If

                        ' EX10 and EXEN are accumulated with +=, not assigned.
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
    ''' Same pattern as 10A: the captured Cap1 replaces Total only when captured, the Total is added
    ''' to PGR1, and all of it is taxable.
    ''' </summary>
    Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Applies only to company keys 001 through 005; for any other company, Total is zeroed and
    ''' Exento and Gravado are left untouched. A non-zero captured Cap1 is used as is. A captured
    ''' Cap1 of 0 with Cap3 = 1, or no capture at all, triggers the computed amount. Any other
    ''' captured case gives 0. Unlike most concepts here, 13 is never added to PGR1.
    ''' </summary>
    Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim COLLECTION As CLS_COLLECTION_CONCEPTOS

        Dim DIAS_AGUINALDO As Double
        Dim SALARIO_MINIMO As Double
        Dim bValTipoPago As Boolean = False

        Dim dVAC_PEND As Double = 0
        Dim dVAC_AUS As Double = 0
        Dim TOTAL As Double

        Try

            Dim DIAS_PERIODO As Double
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            COLLECTION = mCONCEPTOS


            ' This minimum wage comes from the global parameters rather than from
            ' GetSalarioMinimo_, unlike the other concepts in this class.
            SALARIO_MINIMO = gPARAMS02.SalarioMinimoDf
            DIAS_PERIODO = PERIODO.Dias
            TOTAL = 0
            ' Total starts at 0 so every path that does not reach an assignment leaves the concept
            ' empty.
            mCONCEPTOS.Item("13").Total = TOTAL
            If TRABAJADOR.ClaveCompania.Trim = "001" Or TRABAJADOR.ClaveCompania.Trim = "002" Or TRABAJADOR.ClaveCompania.Trim = "003" Or TRABAJADOR.ClaveCompania.Trim = "004" Or TRABAJADOR.ClaveCompania.Trim = "005" Then
                If mCONCEPTOS.Item("13").Capturado Then
                    If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                        mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                        TOTAL = mCONCEPTOS.Item("13").Total
                    Else
                        If mCONCEPTOS.Item("13").Cap3 = 1 Then
                            bValTipoPago = True
                        Else
                            TOTAL = 0
                            mCONCEPTOS.Item("13").Total = TOTAL
                        End If
                    End If

                Else
                    bValTipoPago = True
                End If

                If bValTipoPago Then

                    ' Single quotes in the worker key are doubled so the DataTable filter
                    ' expression stays well formed.
                    Dim oByTipoPago As System.Data.DataRow() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "'")

                    Dim bTipoPago As Boolean = False

                    ' A missing row or a DBNull COMP_EJECUTIVA leaves bTipoPago False, so nothing
                    ' is computed and Total stays 0.
                    If oByTipoPago.Length > 0 Then bTipoPago = IIf(Not IsDBNull(oByTipoPago(0)("COMP_EJECUTIVA")), oByTipoPago(0)("COMP_EJECUTIVA"), False)

                    If bTipoPago Then
                        ' The key must match a whole list entry; an empty key never matches. The
                        ' GoTo jumps past the Exento and Gravado assignments, leaving Total at the
                        ' 0 set above.
                        If TRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & TRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then GoTo salir


                        If TRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & TRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then GoTo salir

                        ' This first day count is replaced a few lines below and has no effect on
                        ' the result.
                        DIAS_PERIODO = COLLECTION.Item("DVIG").Total + COLLECTION.Item("DVAC").Total + _
                    COLLECTION.Item("SEPD").Total

                        ' Days counted for vacation purposes are DVAC + DIASC + DPEND, and
                        ' absences come from DAUS.
                        dVAC_PEND = COLLECTION.Item("DVAC").Total + COLLECTION.Item("DIASC").Total + COLLECTION.Item("DPEND").Total
                        dVAC_AUS = COLLECTION.Item("DAUS").Total

                        ' Effective days = DVIG + pending vacation days - absences + DIASO,
                        ' clamped at 0 just below so absences can never produce a negative amount.
                        DIAS_PERIODO = COLLECTION.Item("DVIG").Total + dVAC_PEND - dVAC_AUS
                        DIAS_PERIODO += COLLECTION.Item("DIASO").Total

                        If DIAS_PERIODO <= 0 Then DIAS_PERIODO = 0
                        ' This reduces to minimum wage * 1.3 * days, the amount a worker earning
                        ' ten minimum wages would get. With minimum 200 and 15 days the cap is
                        ' 3900.
                        DIAS_AGUINALDO = SALARIO_MINIMO * 10 * 30 * 0.13 / 30 * DIAS_PERIODO
                        TOTAL = TRABAJADOR.SueldoDiario * 0.13 * DIAS_PERIODO


                        ' The amount is 13% of the daily wage per day. With a daily wage of 3000
                        ' and 15 days it is 5850, which is above the 3900 cap, so it becomes 3900.
                        ' The cap only bites when the daily wage exceeds ten minimum wages.
                        If TOTAL > DIAS_AGUINALDO Then TOTAL = DIAS_AGUINALDO
                        ' The computed amount is also stored in Cap2, so the figure remains
                        ' visible as a captured value.
                        COLLECTION.Item("13").Cap2 = TOTAL

                        COLLECTION.Item("13").Total = TOTAL

                    End If
                End If

                ' Gravado takes TOTAL rather than the concept's Total. Both hold the same value on
                ' every path that reaches here.
                COLLECTION.Item("13").Exento = 0
                COLLECTION.Item("13").Gravado = TOTAL
            End If
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
' Reached by the department or position exclusions. Those skip the Exento and Gravado assignments,
' so both keep whatever values they held before this call.
salir:
    End Function


    ''' <summary>
    ''' Same capture, PGR1 and fully taxable pattern as 10A, applied to concept 13A.
    ''' </summary>
    Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Capture is detected by a non-zero Cap1 rather than the Capturado flag. A Cap1 of 0 leaves
    ''' the previous Total in place, and that Total is still added to PGR1.
    ''' </summary>
    Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Cap1 is a number of shifts paid at double the daily wage, e.g. 2 shifts at 500 gives 2000.
    ''' Both branches give the same result, since a zero Cap1 yields 0 either way.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
                ' Cap2 is an extra amount added on top, so Cap2 = 100 raises the 2000 to 2100
                ' before it is added to PGR1.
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
    ''' When captured, Total restarts from Cap1. When not captured, Cap2 is added onto whatever
    ''' Total already holds. The result goes to PGR1 and is fully taxable.
    ''' </summary>
    Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("16").Capturado Then
                    .Item("16").Total = .Item("16").Cap1
                End If

                .Item("16").Total += .Item("16").Cap2
                .Item("PGR1").Total += .Item("16").Total
                
                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same Cap1 and Cap2 pattern as 16, applied to concept 16A.
    ''' </summary>
    Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Same Cap1 and Cap2 pattern as 16, applied to concept 16B.
    ''' </summary>
    Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Same Cap1 and Cap2 pattern as 16, applied to concept 17B.
    ''' </summary>
    Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Total is always recomputed from the inputs, regardless of the Capturado flag: Cap1 days at
    ''' double the daily wage plus Cap2 as an amount.
    ''' </summary>
    Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dSUELDO_MINIMO As Double

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim COLLECTION As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            TRABAJADOR = mTRABAJADOR
            COLLECTION = mCONCEPTOS
            PERIODO = mPERIODO
            dSUELDO_MINIMO = GetSalarioMinimo_(TRABAJADOR, PERIODO)
            COLLECTION.Item("17").Total = (COLLECTION.Item("17").Cap1 * TRABAJADOR.SueldoDiario * 2) + COLLECTION.Item("17").Cap2

            ' The whole Total goes to PGR1, including the part later marked exempt.
            COLLECTION.Item("PGR1").Total += COLLECTION.Item("17").Total

            COLLECTION.Item("17").Exento = 0
            ' Half the Total is exempt, capped at five minimum wages for fewer than 2 days and at
            ' ten otherwise. With Cap1 = 1, a daily wage of 800 and a minimum of 250, Total is
            ' 1600, half is 800, within 1250, so Exento = 800.
            If COLLECTION.Item("17").Cap1 < 2 Then
                If (COLLECTION.Item("17").Total / 2) > (dSUELDO_MINIMO * 5) Then
                    COLLECTION.Item("17").Exento = (dSUELDO_MINIMO * 5)
                Else
                    COLLECTION.Item("17").Exento = (COLLECTION.Item("17").Total / 2)
                End If
            Else
                If (COLLECTION.Item("17").Total / 2) > (dSUELDO_MINIMO * 10) Then
                    COLLECTION.Item("17").Exento = (dSUELDO_MINIMO * 10)
                Else
                    COLLECTION.Item("17").Exento = (COLLECTION.Item("17").Total / 2)
                End If

            End If

            ' EX17 is assigned, not accumulated, and unlike 10C and 19 nothing is added to EXEN
            ' here.
            COLLECTION.Item("EX17").Total = COLLECTION.Item("17").Exento
            COLLECTION.Item("17").Gravado = COLLECTION.Item("17").Total - COLLECTION.Item("17").Exento

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Mirrors concept 17 exactly, including the 5x or 10x minimum wage ceiling on half the Total
    ''' depending on whether Cap1 is below 2.
    ''' </summary>
    Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dSUELDO_MINIMO As Double


        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim COLLECTION As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            TRABAJADOR = mTRABAJADOR
            COLLECTION = mCONCEPTOS
            PERIODO = mPERIODO
            dSUELDO_MINIMO = GetSalarioMinimo_(TRABAJADOR, PERIODO)
            COLLECTION.Item("18").Total = (COLLECTION.Item("18").Cap1 * TRABAJADOR.SueldoDiario * 2) + COLLECTION.Item("18").Cap2

            COLLECTION.Item("PGR1").Total += COLLECTION.Item("18").Total

            COLLECTION.Item("18").Exento = 0
            If COLLECTION.Item("18").Cap1 < 2 Then
                If (COLLECTION.Item("18").Total / 2) > (dSUELDO_MINIMO * 5) Then
                    COLLECTION.Item("18").Exento = (dSUELDO_MINIMO * 5)
                Else
                    COLLECTION.Item("18").Exento = (COLLECTION.Item("18").Total / 2)
                End If
            Else
                If (COLLECTION.Item("18").Total / 2) > (dSUELDO_MINIMO * 10) Then
                    COLLECTION.Item("18").Exento = (dSUELDO_MINIMO * 10)
                Else
                    COLLECTION.Item("18").Exento = (COLLECTION.Item("18").Total / 2)
                End If

            End If

            ' EX18 is overwritten with this concept's exempt amount. 10C later reads 18's Exento
            ' against its own ceiling.
            COLLECTION.Item("EX18").Total = COLLECTION.Item("18").Exento

            COLLECTION.Item("18").Gravado = COLLECTION.Item("18").Total - COLLECTION.Item("18").Exento

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Runs only when worked days (DVIG - DAUS) are non-zero and there is some input. The input
    ''' source is chosen by priority: a non-zero Cap3 (explicit rate) first, then Cap2 (days at the
    ''' parameter rate), then Cap1 (days at the parameter rate, subject to exclusions).
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dSUELDO_MINIMO As Double

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim COLLECTION As CLS_COLLECTION_CONCEPTOS

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            COLLECTION = mCONCEPTOS

            If COLLECTION.Item("DVIG").Total - COLLECTION.Item("DAUS").Total <> 0 AndAlso (Not COLLECTION.Item("19").Cap1 = 0 Or Not COLLECTION.Item("19").Cap2 = 0 Or Not COLLECTION.Item("19").Cap3 = 0 Or COLLECTION.Item("19").Capturado) Then

                If COLLECTION.Item("19").Cap3 <> 0 Then
                    ' Cap2 is the number of days and Cap3 the rate. For example, 2 days at a daily
                    ' wage of 500 and a rate of 0.25 gives 250.
                    COLLECTION.Item("19").Total = (COLLECTION.Item("19").Cap2 * TRABAJADOR.SueldoDiario) * COLLECTION.Item("19").Cap3
                    dSUELDO_MINIMO = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                    ' The exemption is one minimum wage per day. Continuing the example with a
                    ' minimum of 200, the limit is 400, so all 250 is exempt.
                    If COLLECTION.Item("19").Total > (dSUELDO_MINIMO * COLLECTION.Item("19").Cap2) Then
                        COLLECTION.Item("EX19").Total = (dSUELDO_MINIMO * COLLECTION.Item("19").Cap2)
                        ' Only the taxable excess is added to PGR1 here, unlike most concepts,
                        ' which add the whole Total.
                        COLLECTION.Item("PGR1").Total += (COLLECTION.Item("19").Total - (dSUELDO_MINIMO * COLLECTION.Item("19").Cap2))
                        COLLECTION.Item("19").Exento = (dSUELDO_MINIMO * COLLECTION.Item("19").Cap2)
                        COLLECTION.Item("19").Gravado = COLLECTION.Item("19").Total - COLLECTION.Item("19").Exento

                    Else
                        COLLECTION.Item("EX19").Total = COLLECTION.Item("19").Total
                        COLLECTION.Item("19").Exento = COLLECTION.Item("19").Total
                        COLLECTION.Item("19").Gravado = COLLECTION.Item("19").Total - COLLECTION.Item("19").Exento
                    End If
                ElseIf COLLECTION.Item("19").Cap2 <> 0 Then
                    ' Same computation as the Cap3 branch, but the rate comes from the global
                    ' PrimaDominical parameter.
                    COLLECTION.Item("19").Total = (COLLECTION.Item("19").Cap2 * TRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                    dSUELDO_MINIMO = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                    If COLLECTION.Item("19").Total > (dSUELDO_MINIMO * COLLECTION.Item("19").Cap2) Then
                        COLLECTION.Item("EX19").Total = (dSUELDO_MINIMO * COLLECTION.Item("19").Cap2)
                        COLLECTION.Item("PGR1").Total += (COLLECTION.Item("19").Total - (dSUELDO_MINIMO * COLLECTION.Item("19").Cap2))
                        COLLECTION.Item("19").Exento = (dSUELDO_MINIMO * COLLECTION.Item("19").Cap2)
                        COLLECTION.Item("19").Gravado = COLLECTION.Item("19").Total - COLLECTION.Item("19").Exento

                    Else
                        COLLECTION.Item("EX19").Total = COLLECTION.Item("19").Total
                        COLLECTION.Item("19").Exento = COLLECTION.Item("19").Total
                        COLLECTION.Item("19").Gravado = COLLECTION.Item("19").Total - COLLECTION.Item("19").Exento
                    End If
                ElseIf COLLECTION.Item("19").Cap1 <> 0 Then

                    ' These are plain substring searches without delimiters, so a key that appears
                    ' inside any part of the configured list also excludes the worker. Jumping to
                    ' Salir skips the EXEN update below.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, TRABAJADOR.TipoTrabajador.Trim) <> 0 Then GoTo Salir
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, TRABAJADOR.ClaveDepartamento.Trim) <> 0 Then GoTo Salir
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, TRABAJADOR.ClavePuesto.Trim) <> 0 Then GoTo Salir

                    ' Workers whose rest day is Sunday receive nothing through the Cap1 route.
                    If TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO" Then GoTo Salir


                    ' Cap1 days at the parameter rate, with the exemption capped at one minimum
                    ' wage per day as in the branches above.
                    COLLECTION.Item("19").Total = (COLLECTION.Item("19").Cap1 * TRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                    dSUELDO_MINIMO = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                    If COLLECTION.Item("19").Total > (dSUELDO_MINIMO * COLLECTION.Item("19").Cap1) Then
                        COLLECTION.Item("EX19").Total = (dSUELDO_MINIMO * COLLECTION.Item("19").Cap1)
                        COLLECTION.Item("PGR1").Total += (COLLECTION.Item("19").Total - (dSUELDO_MINIMO * COLLECTION.Item("19").Cap1))
                        COLLECTION.Item("19").Exento = (dSUELDO_MINIMO * COLLECTION.Item("19").Cap1)
                        COLLECTION.Item("19").Gravado = COLLECTION.Item("19").Total - COLLECTION.Item("19").Exento

                    Else
                        COLLECTION.Item("EX19").Total = COLLECTION.Item("19").Total
                        COLLECTION.Item("19").Exento = COLLECTION.Item("19").Total
                        COLLECTION.Item("19").Gravado = COLLECTION.Item("19").Total - COLLECTION.Item("19").Exento
                    End If 'MAYOR O MENOR
                End If '<>0

            End If

            ' Runs even when the block above was skipped, so EXEN receives whatever EX19 already
            ' held.
            COLLECTION.Item("EXEN").Total += COLLECTION.Item("EX19").Total

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
' Target of the exclusion jumps. Total, Exento and EX19 keep their prior values.
Salir:
    End Function


    ''' <summary>
    ''' Total is picked from the first non-zero of Cap1, Cap2 or Cap3 as days times the daily wage.
    ''' If all are zero, it falls back to the DVAC day count. If none applies, Total keeps its
    ''' previous value, which is still added to PGR1 as fully taxable.
    ''' </summary>
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim COLLECTION As CLS_COLLECTION_CONCEPTOS
            TRABAJADOR = mTRABAJADOR
            COLLECTION = mCONCEPTOS

            If COLLECTION.Item("20").Cap1 <> 0 Then
                COLLECTION.Item("20").Total = COLLECTION.Item("20").Cap1 * TRABAJADOR.SueldoDiario
                ' Cap1 days are copied into DVAC's Cap1 so the day-count concept reflects the
                ' captured vacation days.
                COLLECTION.Item("DVAC").Cap1 = COLLECTION.Item("20").Cap1
            ElseIf COLLECTION.Item("20").Cap2 <> 0 Then
                COLLECTION.Item("20").Total = COLLECTION.Item("20").Cap2 * mTRABAJADOR.SueldoDiario
            ElseIf COLLECTION.Item("20").Cap3 <> 0 Then
                COLLECTION.Item("20").Total = COLLECTION.Item("20").Cap3 * mTRABAJADOR.SueldoDiario
            ElseIf COLLECTION.Item("DVAC").Total > 0 Then ' si hay cptg del concepto DVAC SUMAR
                COLLECTION.Item("20").Total = TRABAJADOR.SueldoDiario * COLLECTION.Item("DVAC").Total
                ' In the reverse direction, the DVAC day count is written back into Cap1, so a
                ' later call takes the Cap1 branch with the same days.
                COLLECTION.Item("20").Cap1 = COLLECTION.Item("DVAC").Total
            End If
            COLLECTION.Item("PGR1").Total += COLLECTION.Item("20").Total

            COLLECTION.Item("20").Exento = 0
            COLLECTION.Item("20").Gravado = COLLECTION.Item("20").Total - COLLECTION.Item("20").Exento
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works out a per-day vacation accrual from the integration table and pays it over the payroll
    ''' and pending days. It also hands the same rate to concept 21, marked as captured. Nothing
    ''' here touches PGR1, Exento or Gravado.
    ''' </summary>
    Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc
                Dim PERIODO As CLS_PERIODO

                TRABAJADOR = mTRABAJADOR
                PERIODO = mPERIODO

                Dim dVACACIONES As Double
                Dim iANTIGUEDAD As Integer
                Dim drTIPOINTEGRACION As System.Data.DataRow()
                Dim iDIAS_VACACIONES As Integer = 0
                Dim dPRIMA_VACACIONES_PORCENTAJE As Double

                ' The month length comes from the period's start date. One extra day is added only
                ' in a 31-day month, for a Q category, month-end period, worker type starting with
                ' C, when PagoConfianza is set.
                Dim iDAYS As Integer = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
                Dim iVAC_MESFIN As Integer = 0

                'CONGRUENCIA CON VACACIONES PROPORCION
                If iDAYS = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    iVAC_MESFIN = 1
                End If

                ' Completed years plus one, so the first year of service is row 1: hired in
                ' December with the period ending the next January gives 0 + 1 = 1.
                iANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                ' The lookup matches the worker type and the seniority year. Single quotes in the
                ' type are doubled to keep the filter valid.
                drTIPOINTEGRACION = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & iANTIGUEDAD & "'")
                dVACACIONES = 0
                If drTIPOINTEGRACION.Length > 0 Then
                    ' The row values are converted implicitly to Integer and Double. A DBNull in
                    ' either column throws and ends in the message box.
                    iDIAS_VACACIONES = drTIPOINTEGRACION(0)("dias_vacaciones")
                    dPRIMA_VACACIONES_PORCENTAJE = drTIPOINTEGRACION(0)("porcentaje_prima")
                    ' Vacation days per year spread over 365: 12 days gives about 0.0329 per day.
                    ' With no matching row the rate stays 0, so Total becomes 0.
                    dVACACIONES = iDIAS_VACACIONES / 365
                End If

                .Item("21").Cap1 = dVACACIONES

                .Item("21").Capturado = True

                .Item("20A").Cap1 = dVACACIONES
                ' Rate times (DNOM + DPEND + month-end day) times the daily wage. With a rate of
                ' 0.0329, 15 payroll days, no pending days, the extra day and a daily wage of 500,
                ' the total is 0.0329 * 16 * 500, about 263.
                .Item("20A").Total = dVACACIONES * (.Item("DNOM").Total + .Item("DPEND").Total + iVAC_MESFIN) * TRABAJADOR.SueldoDiario
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
        Exit Function

    End Function

End Class
