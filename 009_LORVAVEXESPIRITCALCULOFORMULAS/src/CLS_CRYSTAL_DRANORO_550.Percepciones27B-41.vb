' Computes a worker's income concepts for one payroll pass. Each method reads the captured fields
' (Capturado, Cap1 to Cap3) of one concept in the shared mCONCEPTOS collection, sets its Total,
' and splits the Total into Exento and Gravado. Several methods also add to the running
' accumulators PGR1 or PGR2 with +=, so the caller must reset those per worker and run each method
' once. Day counts such as DNOM, DPEND, DVIG, DAUS and DIAST must already hold their Totals before
' the methods that read them run. Any exception is shown in a message box, and the steps after the
' failing line are skipped.
Imports LORVAVEX.ESPIRIT
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CONSTANTES_DRANORO

Partial Public Class CLS_CRYSTAL_DRANORO_550
    Implements I_FORMULARIO

#Region "PERCEPCIONES"

#Region "Pagos"

    ''' <summary>
    ''' Sets Total to Cap1 only when Capturado is set, otherwise 0, and adds it in full to PGR1 with
    ''' nothing exempt. For example, a captured Cap1 of 500 gives Total 500, PGR1 +500 and Gravado
    ''' 500. Like every method here, it declares no return type and has no Return, so it returns
    ''' Nothing and its results live only in the collection.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The reset keeps a Total left from an earlier pass from reaching PGR1 when the
                ' concept is not captured.
                .Item("27B").Total = 0.0
                'CAP1
                If .Item("27B").Capturado Then .Item("27B").Total = .Item("27B").Cap1

                'ACUMULAMOS EN PERCEPCION GRAVADO
                .Item("PGR1").Total += .Item("27B").Total

                'CALCULAMOS EL EXCENTE 
                .Item("27B").Exento = 0 'CERO 
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            ' A failure after the PGR1 line leaves the amount already accumulated even though
            ' Exento and Gravado were not updated.
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as concept 27B: a captured Cap1 or 0, all of it added to PGR1 and all of it
    ''' taxed.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27D").Total = 0.0
                'CAP1
                If .Item("27D").Capturado Then .Item("27D").Total = .Item("27D").Cap1

                'ACUMULAMOS EN PERCEPCION GRAVADO
                .Item("PGR1").Total += .Item("27D").Total

                'CALCULAMOS EL EXCENTE 
                .Item("27D").Exento = 0 'CERO 
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-or-zero pattern, fully added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27E").Total = 0.0
                'CAP1
                If .Item("27E").Capturado Then .Item("27E").Total = .Item("27E").Cap1

                'ACUMULAMOS EN PERCEPCION GRAVADO
                .Item("PGR1").Total += .Item("27E").Total

                'CALCULAMOS EL EXCENTE 
                .Item("27E").Exento = 0 'CERO 
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-or-zero pattern, fully added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("28").Total = 0.0
                'CAP1
                If .Item("28").Capturado Then .Item("28").Total = .Item("28").Cap1

                'ACUMULAMOS EN PERCEPCION GRAVADO
                .Item("PGR1").Total += .Item("28").Total

                'CALCULAMOS EL EXCENTE 
                .Item("28").Exento = 0 'CERO 
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Shares concept "29" with p_29_OTRAS_PERCEPCIONES_, and both add that Total to PGR1, so
    ''' running both in one pass adds it twice.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29").Total = 0.0
                'CAP1
                If .Item("29").Capturado Then .Item("29").Total = .Item("29").Cap1

                'ACUMULAMOS EN PERCEPCION GRAVADO
                .Item("PGR1").Total += .Item("29").Total

                'CALCULAMOS EL EXCENTE 
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-or-zero pattern, fully added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29B").Total = 0.0
                'CAP1
                If .Item("29B").Capturado Then .Item("29B").Total = .Item("29B").Cap1

                'ACUMULAMOS EN PERCEPCION GRAVADO
                .Item("PGR1").Total += .Item("29B").Total

                'CALCULAMOS EL EXCENTE 
                .Item("29B").Exento = 0 'CERO 
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Ignores Capturado and takes the first nonzero of Cap1, Cap2 and Cap3. Total is not reset
    ''' first, so when all three are 0 the Total already present is kept and added to PGR1 again.
    ''' For example, Cap1 0 with Cap2 250 gives Total 250.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                'CAP1
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                Else
                    If .Item("29").Cap2 <> 0 Then
                        .Item("29").Total = .Item("29").Cap2
                    Else
                        If .Item("29").Cap3 <> 0 Then
                            .Item("29").Total = .Item("29").Cap3
                        End If
                    End If
                End If

                'ACUMULAMOS EN PERCEPCION GRAVADO
                .Item("PGR1").Total += .Item("29").Total

                'CALCULAMOS EL EXCENTE 
                .Item("29").Exento = 0.0 'CERO 
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Cap1 counts days, multiplied by SueldoDiario. The exempt limit is 30 times UMA_Diario or
    ''' SalarioMinimoDf, chosen by Exento_UMA, less the year's exempt amount already in mANUALES
    ''' "EX30". For example, with a base of 100, an accumulated 1000, Cap1 15 and SueldoDiario 200:
    ''' Total is 3000, the remaining limit is 2000, EX30 is 2000, PGR2 gets +1000 and Gravado is
    ''' 1000.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'CALCULAMOS EL TOTAL
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        ' When captured, a nonzero Cap1 wins as days; otherwise Cap2 is a direct
                        ' amount; with both at 0 the Total is 0.
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' When not captured, Cap1 is still read as days. A Cap1 of 0 gives Total 0.
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                'EXCENTE
                Dim mLimiteExcento As Double = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                ' When the text forms of the limit and the accumulated amount match, the remaining
                ' limit becomes exactly 0 instead of the result of a floating-point subtraction.
                If CStr(mLimiteExcento) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    mLimiteExcento = 0
                Else
                    mLimiteExcento = mLimiteExcento - mANUALES.Item("EX30").AcumuladoAnual
                End If

                ' If the year has already used more than the limit, the difference is negative and
                ' is clamped to 0, so the whole Total becomes taxed.
                mLimiteExcento = IIf(mLimiteExcento <= 0, 0, mLimiteExcento)

                ' Only the part above the remaining limit goes to PGR2. In the other branch the
                ' whole Total is exempt and PGR2 gets +0.
                If .Item("30").Total > mLimiteExcento Then
                    .Item("EX30").Total = mLimiteExcento
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = mLimiteExcento
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A variant that does not use mANUALES: the limit is 30 times the base each time, not reduced
    ''' by the annual total, and nothing is added to PGR2. Here a captured Cap1 is an amount, not
    ''' days. When not captured, the factor dias_aguinaldo/365 for the worker's type and seniority
    ''' is multiplied by paid days and SueldoDiario.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' IIf picks the daily base first and the product then multiplies it by 30. For
                ' example, a base of 100 gives a limit of 3000.
                Dim mLimiteExcento As Double = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30

                Dim dr As DataRow()
                Dim mANTIGUEDAD As Integer
                Dim AGUINALDO As Double
                ' The number of days in the month of the period's start date. It is used only to
                ' detect 31-day months for the extra day below.
                Dim mDIAS As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                If .Item("30").Capturado Then

                    .Item("30").Total = .Item("30").Cap1

                    'EXCENTE
                    If mLimiteExcento > .Item("30").Total Then
                        ' When the limit is larger the whole Total is exempt. When it is equal,
                        ' the other branch gives the same result: Exento equals Total and Gravado
                        ' is 0.
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mLimiteExcento
                        .Item("30").Gravado = .Item("30").Total - mLimiteExcento
                    End If

                    ' EX30 receives the exempt part computed in this call.
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    Dim mFalta As Integer = 0

                    'FALTA POR FALTA DE CHECADAS
                    If mDIAS = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                        ' Adds one paid day only when all of these hold: a 31-day month, a period
                        ' category starting with "Q", IsMesFin set, a worker type starting with
                        ' "C", and PagoConfianza on.
                        mFalta = 1
                    End If

                    ' Completed years of service plus one. Hired in December with a period ending
                    ' the next January gives 0, plus 1, so seniority 1.
                    mANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' Looks up the row for the worker's trimmed type and the computed seniority,
                    ' with antiguedad compared as quoted text. If no row matches, AGUINALDO stays
                    ' 0 and Total becomes 0.
                    dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
                    If dr.Length > 0 Then
                        ' CInt makes the day count whole, but / is floating division, so 15 days
                        ' gives 15/365 ≈ 0.0411 rather than 0.
                        AGUINALDO = CInt(dr(0).Item("dias_aguinaldo")) / 365
                    End If

                    ' Cap1 is overwritten with the factor, so any later read of Cap1 sees the
                    ' factor and not the captured input.
                    .Item("30").Cap1 = AGUINALDO
                    ' For example, a factor of 0.0411 (15/365), DNOM 15, DPEND 0, mFalta 1 and
                    ' SueldoDiario 300 give about 0.0411 × 16 × 300 ≈ 197.26.
                    .Item("30").Total = AGUINALDO * (.Item("DNOM").Total + .Item("DPEND").Total + mFalta) * mTRABAJADOR.SueldoDiario

                    'EXCENTE
                    If mLimiteExcento > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mLimiteExcento
                        .Item("30").Gravado = .Item("30").Total - mLimiteExcento
                    End If

                    .Item("EX30").Total = .Item("30").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Total is the first nonzero of Cap1 to Cap3, or 0. When not captured, Total is
    ''' left as it was. The exempt limit is 15 times the base, with no annual reduction. For
    ''' example, a base of 100 gives 1500, and a Total of 2000 gives EX31 1500 with PGR2 +500.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'CAP1
                If .Item("31").Capturado Then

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

                'CALUCLO DE EXCENTE
                Dim mLimiteExcento As Double = IIf(.Item("31").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' Only the taxed excess reaches PGR2. A Total at or below the limit is fully
                ' exempt and adds 0.
                If .Item("31").Total > mLimiteExcento Then
                    .Item("EX31").Total = mLimiteExcento
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = mLimiteExcento
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike concept 27B, Total is not reset, so when not captured the existing Total is kept and
    ''' added to PGR1 again.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'CAP1
                If .Item("31A").Capturado Then .Item("31A").Total = .Item("31A").Cap1

                'ACUMULAMOS EN PERCEPCION GRAVADO
                .Item("PGR1").Total += .Item("31A").Total

                'CALCULAMOS EL EXCENTE 
                .Item("31A").Exento = 0 'CERO 
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Liquidacion"

    ''' <summary>
    ''' When captured, Total is Cap1, else Cap2, else 0. When not captured, Total is kept as it was.
    ''' The whole Total goes to PGR2 rather than PGR1, and none of it is exempt.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                'CAP1
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If

                'ACUMULAMOS EN PGR2
                .Item("PGR2").Total += .Item("32B").Total

                'CALCULA EL EXCENTO Y EL GRAVABLE
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "OTRAS_PERCEPCIONES"

    ''' <summary>
    ''' Captured values win in the order Cap1, Cap2, Cap3. Otherwise the amount comes from gPARAMS02
    ''' by CategoriaFactor and is capped at mUMA times the DNOM Total. Nothing is exempt, and the
    ''' Total is not added to PGR1 or PGR2 here.
    ''' </summary>
    Public Overloads Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                Dim mUMA As Double = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mSMDF As Double = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim mSDI As Double = .Item("DNOM").Total
                ' mSDI holds the DNOM day count, not a wage, so the cap is a daily base times
                ' days. For example, 100 × 15 gives 1500.
                Dim mLIMITE As Double = mUMA * mSDI

                With .Item("40")
                    If .Capturado Then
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
                        'CALCULO DE PUNTUALIDAD
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                ' Category "C": a positive Cp gives mUMA × Cp × (DVIG − DAUS);
                                ' otherwise Cc is a flat amount. For example, mUMA 100, Cp 0.1,
                                ' DVIG 15 and DAUS 1 give 100 × 0.1 × 14 = 140.
                                .Total = mUMA * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        Else
                            ' Other categories check Sp before Sc. A positive Sc is treated as a
                            ' 15-day amount prorated by days, so Sc 300 with 14 days gives 280. If
                            ' no parameter is positive, Total keeps its earlier value.
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = mUMA * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If
                        'COMPARAMOS LA LIMITE EN CASO DE SUPERAR EL LIMITE
                        If .Total >= mLIMITE Then
                            ' The cap applies only to computed amounts, never to captured ones. A
                            ' Total equal to the limit is also set to the limit.
                            .Total = mLIMITE
                        End If

                    End If

                    ' The whole premium is taxed.
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With


            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)

        End Try
    End Function


    'COCINA
    Public Overloads Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' When captured, Total is Cap1. Otherwise fixed amounts are set by company, branch and
        ' position prefix. Workers who match no rule keep their earlier Total. The result is added
        ' fully to PGR1 and fully taxed.
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    ' Absence days net of DIAST, floored at 0 so that more DIAST than DAUS cannot
                    ' count as negative absences.
                    Dim mAUSENCIAS As Double = .Item("DAUS").Total - .Item("DIAST").Total
                    mAUSENCIAS = IIf(mAUSENCIAS < 0, 0, mAUSENCIAS)


                    With mTRABAJADOR
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            ' The position checks run in sequence. Prefixes "188" and "187" are
                            ' distinct, so at most one of the three amounts applies to a company
                            ' "001" worker.
                            mCONCEPTOS.Item("40B").Total = 300
                        End If
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "187" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 2) = "32" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If
                        ' For those company "001" positions, any remaining absence, even a
                        ' fraction of a day, sets the premium to 0.
                        If .ClaveCompania.Trim = "001" And (Mid(.ClavePuesto.Trim, 1, 3) = "188" Or Mid(.ClavePuesto.Trim, 1, 2) = "32" Or Mid(.ClavePuesto.Trim, 1, 3) = "187") Then
                            If mAUSENCIAS > 0 Then
                                mCONCEPTOS.Item("40B").Total = 0
                            End If
                        End If
                        'PREMIO PUNTUALIDAD PARA PUESTO DE COCINERO (188) DE LA EMPRESA 005 SUCURSAL 012 (100)
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "012" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            ' Checked last and not subject to the absence rule, so this worker
                            ' gets 100 even with absences.
                            mCONCEPTOS.Item("40B").Total = 100
                        End If
                    End With
                End If

                'ACUMULAMOS EN PERCEPCION GRAVADO
                .Item("PGR1").Total += .Item("40B").Total

                'CALCULA EL EXCENTO Y EL GRAVABLE
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)

        End Try
    End Function

#End Region

#Region "INCENTIVOS"

    ''' <summary>
    ''' Mirrors p_40_PremioPuntualidad with the attendance parameters, including the cap at mUMA
    ''' times the DNOM Total and full taxation. The one difference is that for categories other than
    ''' "C", Sc is checked before Sp.
    ''' </summary>
    Public Overloads Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                Dim mUMA As Double = IIf(.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mSMDF As Double = IIf(.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim mSDI As Double = .Item("DNOM").Total
                Dim mLIMITE As Double = mUMA * mSDI

                With .Item("41")
                    If .Capturado Then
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
                        'CALCULO DE ASISTENCIA
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = mUMA * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        Else
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                ' For example, Sc 300, DVIG 15 and DAUS 0 give 300 / 15 × 15 =
                                ' 300, before the cap.
                                .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = mUMA * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)

                            End If
                        End If
                        'COMPARAMOS LA LIMITE EN CASO DE SUPERAR EL LIMITE
                        If .Total >= mLIMITE Then
                            ' The cap applies only to computed amounts. For example, mUMA 100 and
                            ' DNOM 15 cap at 1500.
                            .Total = mLIMITE
                        End If

                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With


            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)

        End Try
    End Function

#End Region

#End Region

End Class
