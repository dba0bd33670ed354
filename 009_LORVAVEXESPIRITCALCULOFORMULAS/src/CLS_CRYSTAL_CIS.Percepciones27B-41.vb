' Calculates a worker's payroll perceptions for one period by filling Total, Exento and Gravado on
' entries of the concept collection, keyed by concept codes such as "27B" or "30". Most methods
' take a captured amount from Cap1, or from the first nonzero of Cap1 to Cap3, mark all of it as
' taxable and add it with += to the shared running totals PGR1 or PGR2. Because of that, those
' accumulators must be reset before a run, and each concept's method called once per run. The
' aguinaldo and PTU methods cap the exempt part at a number of days of UMA or minimum wage from
' gPARAMS02. The punctuality and attendance methods build amounts from day-count concepts (DNOM,
' DVIG, DAUS, DIAST, DPEND), which must already hold their totals. Each method catches its own
' exceptions and shows them in a MessageBox without rethrowing, so the caller continues with
' whatever was written before the failure.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_CIS
    Implements I_FORMULARIO

    ''' <summary>
    ''' Results are written only into the concept objects; the function never assigns a return
    ''' value, so it returns Nothing.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' Total is not cleared first here, unlike the sibling methods, so when the concept
                ' is not captured it keeps the Total it had on entry, and that value is still
                ' added to PGR1 below.
                If .Item("27B").Capturado = True Then
                    .Item("27B").Total = .Item("27B").Cap1
                Else

                End If

                ' PGR1 accumulates with +=, so calling this method twice in one run adds the
                ' amount twice.
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                ' Exento is forced to 0, so Gravado always equals Total, making the whole
                ' perception taxable.
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento

            End With

        Catch Ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & Ex.Message)
        End Try

    End Function
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Total is zeroed first so that an uncaptured concept contributes nothing to PGR1
                ' rather than a value left from an earlier run.
                .Item("27D").Total = 0D

                If .Item("27D").Capturado = True Then
                    .Item("27D").Total = .Item("27D").Cap1
                Else

                End If

                .Item("PGR1").Total += .Item("27D").Total
                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento

            End With

        Catch Ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & Ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Follows the same pattern as p_27D_AYUDA_TRANSPORTE_: zero, take Cap1 if captured, add to
    ''' PGR1, make it fully taxable.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) ' AYUDA UTILES ESCOLARES

        Try
            With mCONCEPTOS

                .Item("27E").Total = 0D

                If .Item("27E").Capturado = True Then
                    .Item("27E").Total = .Item("27E").Cap1
                Else

                End If

                .Item("PGR1").Total += .Item("27E").Total
                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento

            End With

        Catch Ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & Ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Follows the same pattern as the other captured-only perceptions; with no capture, Total
    ''' stays 0 and PGR1 is unchanged.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                .Item("28").Total = 0D

                If .Item("28").Capturado = True Then
                    .Item("28").Total = .Item("28").Cap1

                Else

                End If

                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0D
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes concept "29", which p_29_OTRAS_PERCEPCIONES_ also writes; if both run, PGR1 receives
    ''' the 29 total twice.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS


                .Item("29").Total = 0D

                If .Item("29").Capturado = True Then
                    .Item("29").Total = .Item("29").Cap1
                Else

                End If

                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With

        Catch Ex As Exception
            MessageBox.Show("p_29_BONO_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only perception: Cap1 becomes the whole taxable amount, otherwise 0.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) ' BONO PRODUCTIVIDAD ADMINISTRATIVO
        Try
            With mCONCEPTOS

                '***********************************************
                'BONO DE PRODUCTIVIDAD ADMINISTRATIVO
                '***********************************************
                .Item("29B").Total = 0D

                If .Item("29B").Capturado = True Then
                    .Item("29B").Total = .Item("29B").Cap1
                Else

                End If

                .Item("PGR1").Total += .Item("29B").Total
                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & Ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Capturado is not checked here. The first nonzero of Cap1, Cap2 or Cap3 wins; with Cap1 = 0
    ''' and Cap2 = 250, Total = 250.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS


                ' When all three captures are 0, Total is not reset and keeps its entry value,
                ' which is then added to PGR1.
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3

                Else

                End If

                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & Ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Unlike the other aguinaldo method, this one deducts the exempt amount already used this year
    ''' (EX30 in mANUALES) and adds the taxable part to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            ' Cap1 is read as a number of days multiplied by the daily salary, while Cap2 is read
            ' as a ready amount; Cap1 has priority.
            If mCONCEPTOS("30").Capturado = True Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                ' When the concept is not captured, Cap1 still supplies the days; with Cap1 = 15
                ' and SueldoDiario = 400, Total = 6000.
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            '###############################################################
            'CALCULAMOS AGUINALDO EXENTO
            Dim mAguinaldoExento As Double = IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' Comparing the text forms makes values that print alike count as equal. This gives
            ' exactly 0 where the Double subtraction could leave a tiny remainder.
            If CStr(mAguinaldoExento) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                mAguinaldoExento = 0
            Else
                mAguinaldoExento -= mANUALES("EX30").AcumuladoAnual
            End If
            ' The remaining exemption never goes negative. With a cap of 3000 (UMA 100 × 30) and
            ' 1000 already accumulated, 2000 remains.
            mAguinaldoExento = IIf(mAguinaldoExento <= 0, 0, mAguinaldoExento)

            ' Continuing the example, with Total = 2500 and 2000 exempt remaining, EX30 = 2000,
            ' PGR2 grows by 500 and Gravado = 500. With Total = 1500, everything is exempt and
            ' PGR2 grows by 0.
            If mCONCEPTOS("30").Total > mAguinaldoExento Then

                mCONCEPTOS("EX30").Total = mAguinaldoExento
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = mAguinaldoExento
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If

        Catch Ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & Ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes the aguinaldo as a daily proportion paid each payroll. The exempt cap is a full 30
    ''' days of UMA or minimum wage, with no deduction of the annual accumulated amount, and PGR2 is
    ''' not touched.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCNCPTs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRBJDR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPRDO As CLS_PERIODO = mPERIODO

            Dim mAguinalDias As Double
            Dim AgExento As Double

            ' Only the Exento_UMA flag chooses the base: UMA_Diario if set, otherwise
            ' SalarioMinimoDf, times 30 days.
            AgExento = CDbl(IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30

            ' The month length comes from the period's start date; only a 31-day month can trigger
            ' the extra confidence day below.
            Dim dias_del_mes As Integer = Date.DaysInMonth(Year(mPRDO.FechaInicial), Month(mPRDO.FechaInicial))

            ' A captured value is taken as a final amount in Cap1, not as days as in
            ' p_30_AGUINALDO_.
            If mCNCPTs("30").Capturado Then
                mCNCPTs("30").Total = mCNCPTs("30").Cap1

                If AgExento > mCNCPTs("30").Total Then
                    mCNCPTs("30").Exento = mCNCPTs("30").Total
                    mCNCPTs("30").Gravado = 0
                Else
                    mCNCPTs("30").Exento = AgExento
                    mCNCPTs("30").Gravado = mCNCPTs("30").Total - AgExento
                End If
                mCNCPTs("EX30").Total = mCNCPTs("30").Exento
            Else

                Dim pago_confianza As Integer = 0

                ' All five conditions must hold: a 31-day month, a period category starting with
                ' "Q", the period flagged as month end, a worker type starting with "C", and the
                ' PagoConfianza parameter on. Then one extra day is paid.
                If dias_del_mes = 31 And
                    Mid(mPRDO.Categoria, 1, 1) = "Q" And
                    mPRDO.IsMesFin = True And
                    Mid(mTRBJDR.TipoTrabajador.Trim, 1, 1) = "C" And
                    gPARAMS02.PagoConfianza = True Then
                    pago_confianza = 1
                End If

                ' Completed years of service are counted and 1 is added. A hire in December with
                ' a period ending the next January yields 1. The
                ' result must match the antiguedad values stored in dbTIPOSINTEGRACION.
                Dim mIntAnios As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mDATAROW() As System.Data.DataRow

                ' Single quotes in the worker type are doubled so that the DataTable filter
                ' expression stays valid; antiguedad is compared as text.
                mDATAROW = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mIntAnios & "'")
                If mDATAROW.Length > 0 Then
                    ' dias_aguinaldo is rounded to an integer and spread over 365 days. When no
                    ' row matches, mAguinalDias stays 0 and the aguinaldo comes out 0.
                    mAguinalDias = CInt(mDATAROW(0)("dias_aguinaldo")) / 365
                End If

                ' Cap1 is overwritten with the daily factor, so after this call it no longer holds
                ' a captured value.
                mCNCPTs("30").Cap1 = mAguinalDias


                ' For example, with 15 aguinaldo days, 15/365 ≈ 0.041096. With DNOM 15, DPEND 0
                ' and the confidence day, 16 days × 500 daily salary gives ≈ 328.77.
                mCNCPTs("30").Total = mAguinalDias * (mCNCPTs("DNOM").Total + mCNCPTs("DPEND").Total + pago_confianza) * mTRBJDR.SueldoDiario


                ' The exemption is the smaller of Total and AgExento, and EX30 mirrors it for
                ' later accumulation.
                If AgExento > mCNCPTs("30").Total Then
                    mCNCPTs("30").Exento = mCNCPTs("30").Total
                    mCNCPTs("30").Gravado = 0
                Else
                    mCNCPTs("30").Exento = AgExento
                    mCNCPTs("30").Gravado = mCNCPTs("30").Total - AgExento
                End If
                mCNCPTs("EX30").Total = mCNCPTs("30").Exento
            End If

        Catch Ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & Ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' When not captured, Total is left as it was on entry; only the exempt split is recalculated.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)   ' PTU

        Try

            With mCONCEPTOS

                ' The first nonzero of Cap1 to Cap3 is used, and 0 if all three are zero.
                If .Item("31").Capturado = True Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                End If

                ' The PTU exemption is 15 days of UMA or minimum wage, chosen by Exento_UMA; no
                ' annual accumulation is deducted here.
                Dim mPTUExento As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' With UMA 100, the cap is 1500. A PTU of 2000 yields EX31 1500 and adds 500 to
                ' PGR2, while a PTU of 1000 is fully exempt and adds 0.
                If .Item("31").Total > mPTUExento Then

                    .Item("EX31").Total = mPTUExento
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = mPTUExento
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If

            End With
        Catch Ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Like p_27B_AYUDA_GASOLINA_, Total is not cleared when the concept is not captured, and it is
    ''' added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'GRATIFICACION ADMINISTRATIVOS

        Try
            With mCONCEPTOS

                If .Item("31A").Capturado = True Then
                    .Item("31A").Total = .Item("31A").Cap1
                Else

                End If


                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & Ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' When not captured, Total keeps its entry value. Whatever Total ends up as goes to PGR2
    ''' rather than PGR1, entirely taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If mCONCEPTOS("32B").Capturado = True Then
                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0
                    End If
                End If

                ' The full Total is added to PGR2 before the split, which is consistent because
                ' Exento is 0.
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS("32B").Exento = 0
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento

            End With

        Catch Ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is written but never added to PGR1 or PGR2 here. mANUALES, mSALDOS and mTIEMPoEXTRA
    ''' are not read.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            ' AplicaUma must equal exactly "SI" for UMA to be used; any other text falls back to
            ' the minimum wage.
            Dim Sueldo As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Sueldo_automovil As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim sueldorazate As Double = mCONCEPTOS("DNOM").Total
            ' The ceiling is one daily base per payroll day. For example, UMA 100 × DNOM 15 gives
            ' 1500.
            Dim TotalTopado As Double = Sueldo * sueldorazate

            With mCONCEPTOS("40") 'PREMIO PUNTUALIDAD
                ' Captured values bypass the ceiling, which applies only in the calculated branch.
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    ' For category "C", a percentage (Cp) takes precedence over a fixed amount
                    ' (Cc). With UMA 100, Cp 0.1, DVIG 15 and DAUS 1, Total = 100 × 0.1 × 14 =
                    ' 140.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then

                            .Total = Sueldo * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        Else

                            If gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If

                        End If

                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = Sueldo * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        Else
                            If gPARAMS02.PremioPuntualidadSc > 0 Then
                                ' Sc is treated as a 15-day amount prorated per day worked; for
                                ' example, 300 / 15 × 14 = 280. If no parameter is positive, Total
                                ' keeps its entry value.
                                .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                            End If
                        End If
                    End If


                    ' Continuing the example, 140 is below the 1500 ceiling and stays as is.
                    If .Total >= TotalTopado Then
                        .Total = TotalTopado
                    Else

                    End If

                End If

                ' The bonus is treated as fully taxable.
                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed amounts depend on company, branch and job-code prefixes; the parameters mANUALES,
    ''' mSALDOS and mTIEMPoEXTRA are not read.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                Dim mTRBJDR As CLS_TRABAJADORc = mTRABAJADOR
                Dim total_faltas As Double

                'premio puntualidad a
                If .Item("40B").Capturado = True Then
                    .Item("40B").Total = .Item("40B").Cap1

                Else

                    ' Absences are DAUS minus DIAST, floored at 0. For example, DAUS 2 and DIAST 1
                    ' give 1 absence.
                    total_faltas = .Item("DAUS").Total - .Item("DIAST").Total
                    total_faltas = IIf(total_faltas < 0, 0, total_faltas)

                    ' The prefix checks run in sequence, so for company "001" the later matching
                    ' assignment wins. The codes 188, 187 and 32 do not overlap, however.
                    If (mTRBJDR.ClaveCompania.Trim = "001" And Mid(mTRBJDR.ClavePuesto.Trim, 1, 3) = "188") Then
                        .Item("40B").Total = 300
                    End If

                    If (mTRBJDR.ClaveCompania.Trim = "001" And Mid(mTRBJDR.ClavePuesto.Trim, 1, 3) = "187") Then
                        .Item("40B").Total = 200
                    End If

                    If (mTRBJDR.ClaveCompania.Trim = "001" And Mid(mTRBJDR.ClavePuesto.Trim, 1, 2) = "32") Then
                        .Item("40B").Total = 200
                    End If

                    ' Any absence cancels the company "001" bonus. For job "18805" with 1 absence,
                    ' Total goes from 300 to 0.
                    If (mTRBJDR.ClaveCompania.Trim = "001" And (Mid(mTRBJDR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTRBJDR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTRBJDR.ClavePuesto.Trim, 1, 3) = "187") AndAlso total_faltas > 0) Then
                        .Item("40B").Total = 0
                    End If

                    ' This case ignores absences, and it is evaluated last. When no rule matches,
                    ' Total keeps its entry value.
                    If (mTRBJDR.ClaveCompania.Trim = "005" And mTRBJDR.ClaveSucursal.Trim = "012" And Mid(mTRBJDR.ClavePuesto.Trim, 1, 3) = "188") Then
                        .Item("40B").Total = 100
                    End If
                End If
                ' Unlike p_40_PremioPuntualidad and p_41_PremioAsistencia, this bonus is added to
                ' PGR1.
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same structure and ceiling as p_40_PremioPuntualidad, but reads the attendance
    ''' parameters. Its result is not added to PGR1 or PGR2.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim Sueldo As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Sueldo_automovil As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim sueldorazate As Double = mCONCEPTOS("DNOM").Total
            'MONTO TOTAL QUE NO PUEDE SER SUPERADO
            Dim TotalTopado As Double = Sueldo * sueldorazate

            '*************************************************************************
            'PREMIO ASISTENCIA
            '*************************************************************************

            With mCONCEPTOS("41")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3

                    Else
                        .Total = 0
                    End If

                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then

                            .Total = Sueldo * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        Else

                            If gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If

                        End If

                    Else
                        ' For categories other than "C", the prorated Sc amount is checked before
                        ' the Sp percentage, the reverse of the punctuality order.
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        Else
                            If gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = Sueldo * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                            End If
                        End If
                    End If

                    ' The ceiling applies only to calculated amounts; with UMA 100 and DNOM 15,
                    ' anything above 1500 is cut to 1500.
                    If .Total >= TotalTopado Then
                        .Total = TotalTopado
                    Else

                    End If

                End If
                .Exento = 0
                .Gravado = .Total - .Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
End Class
