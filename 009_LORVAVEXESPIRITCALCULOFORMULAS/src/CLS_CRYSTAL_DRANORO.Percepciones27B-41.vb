' Computes one worker's income concepts for a payroll period. Each method reads the captured
' inputs Cap1 to Cap3 of its concept in mCONCEPTOS, sets the concept's Total, and then splits it
' into Exento and Gravado. Several methods also add to the shared running totals PGR1 or PGR2 with
' +=, so each should run once per calculation and after any concept it reads, such as DNOM, DPEND,
' DVIG, DAUS and DIAST. Exempt ceilings come from gPARAMS02 as a daily UMA or minimum-wage value
' times a day count. Errors are shown in a message box and not rethrown, so fields written before
' a failure stay set.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_DRANORO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Takes Cap1 as Total when the concept is captured. When it is not captured, Total is not
    ''' reset and keeps whatever value it already holds, and that value is still added to PGR1. The
    ''' whole amount is taxable.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If

                .Item("PGR1").Total += .Item("27B").Total

                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is reset to zero first, so an uncaptured concept adds nothing to PGR1. A captured one
    ''' takes Cap1 and is entirely taxable, since Exento is fixed at zero.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27D").Total = 0.0R
                If .Item("27D").Capturado Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If

                .Item("PGR1").Total += .Item("27D").Total

                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_27D_AYUDA_TRANSPORTE_ for concept 27E: zero, then Cap1 if captured, added
    ''' to PGR1, fully taxable.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27E").Total = 0.0R
                If .Item("27E").Capturado Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If

                .Item("PGR1").Total += .Item("27E").Total

                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same zero-then-Cap1 pattern for concept 28, with the full amount added to PGR1 and treated
    ''' as taxable.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("28").Total = 0.0R
                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If

                .Item("PGR1").Total += .Item("28").Total

                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same zero-then-Cap1 pattern for concept 29. Each call adds 29's Total to PGR1, and
    ''' p_29_OTRAS_PERCEPCIONES_ also writes concept 29 and adds it to PGR1.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29").Total = 0.0R
                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If

                .Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same zero-then-Cap1 pattern for concept 29B, added to PGR1 and fully taxable.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29B").Total = 0.0R
                If .Item("29B").Capturado Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If

                .Item("PGR1").Total += .Item("29B").Total

                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first nonzero of Cap1, Cap2 and Cap3 for concept 29, without checking Capturado. If
    ''' all three are zero, Total is left as it was. Example: Cap1 = 0 and Cap2 = 250 give Total
    ''' 250, added to PGR1 and fully taxable.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                .Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the year-end bonus and its exempt part. The ceiling is 30 days of UMA or minimum
    ''' wage, minus the exemption already accumulated this year in mANUALES item EX30. Only the
    ''' taxable excess is added to PGR2, and EX30 in mCONCEPTOS receives the exempt amount for this
    ''' run.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Captured: a nonzero Cap1 is a day count multiplied by the daily wage; otherwise Cap2
            ' is a fixed amount; otherwise zero. Uncaptured: Cap1 is always treated as days, so
            ' Cap1 = 0 yields a zero bonus.
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = (mCONCEPTOS.Item("30").Cap2)
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If


            ' Exento_UMA chooses whether the 30-day ceiling is built from the daily UMA or the
            ' daily minimum wage.
            Dim mUMAXDias As Double = CDbl(IIf(mCONCEPTOS.Item("30").Exento_UMA,
                                               gPARAMS02.UMA_Diario * 30.0R,
                                               gPARAMS02.SalarioMinimoDf * 30.0R))

            'SACAR LO EXNTO DE AGUINALDO PAGADO EN PTU
            If CStr(mUMAXDias) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                ' When the year's accumulated exemption equals the ceiling (the two are compared
                ' as text), no exemption remains for this payment.
                mUMAXDias = 0
            Else
                ' Otherwise the remaining exemption is the ceiling minus what was already exempted
                ' earlier in the year.
                mUMAXDias = mUMAXDias - mANUALES.Item("EX30").AcumuladoAnual
            End If
            ' Clamps the result so that an accumulated exemption above the ceiling gives zero
            ' rather than a negative value. Example: daily base 100 gives a 3000 ceiling; with
            ' 1000 already exempt, 2000 remains. A Total of 2500 then gives Exento 2000 and
            ' Gravado 500, and adds 500 to PGR2.
            mUMAXDias = IIf(mUMAXDias <= 0, 0, mUMAXDias)

            ' A Total exactly equal to the remaining exemption falls into the Else branch, which
            ' makes it fully exempt and adds zero to PGR2.
            If mCONCEPTOS.Item("30").Total > mUMAXDias Then
                mCONCEPTOS.Item("EX30").Total = mUMAXDias
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mUMAXDias
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Computes a bonus proportional to the days in the period, with a flat 30-day exempt ceiling.
    ''' Unlike p_30_AGUINALDO_, it does not subtract the annual accumulated exemption and adds
    ''' nothing to PGR2; it only sets concept 30's split and EX30.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mUMAXDias As Double = CDbl(IIf(.Item("30").Exento_UMA,
                                           gPARAMS02.UMA_Diario,
                                           gPARAMS02.SalarioMinimoDf)) * 30.0R
                ' Day count of the month in which the period starts; it is used only to decide the
                ' extra day below.
                Dim vDiasMesDNOM As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))


                If .Item("30").Capturado Then
                    .Item("30").Total = .Item("30").Cap1
                    ' A Total equal to the ceiling takes the Else branch, giving Exento equal to
                    ' the ceiling and Gravado zero, the same result as full exemption.
                    If mUMAXDias > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mUMAXDias
                        .Item("30").Gravado = .Item("30").Total - mUMAXDias
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    Dim goza As Integer = 0
                    ' One extra day is added only when all five conditions hold: the start month
                    ' has 31 days, the period category starts with Q, the period closes the month,
                    ' the worker type starts with C, and PagoConfianza is on.
                    If vDiasMesDNOM = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                        goza = 1
                    End If
                    ' The completed years plus one: a worker hired in December with a period
                    ' ending the next January gets 0 + 1 = 1.
                    Dim vYEAR As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' Looks up the integration row for the worker type and seniority year. Single
                    ' quotes in the type are doubled so the filter expression stays valid, and the
                    ' year is compared as quoted text.
                    Dim mTipoInt As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & vYEAR & "'")
                    Dim mAguinaldo As Double

                    ' If no row matches, mAguinaldo stays 0, so Total, Exento and Gravado all end
                    ' up zero. Example: 15 bonus days give a daily factor of 15/365, about 0.0411.
                    If mTipoInt.Length > 0 Then mAguinaldo = CInt(mTipoInt(0)("dias_aguinaldo")) / 365.0R

                    ' Stores the daily factor in Cap1, overwriting any value that was there
                    ' before.
                    .Item("30").Cap1 = mAguinaldo
                    ' Example: factor 15/365 with DNOM 15, DPEND 0 and the extra day gives 16
                    ' days. At a daily wage of 500, Total is 15 × 16 × 500 / 365 ≈ 328.77, fully
                    ' exempt whenever the ceiling is above that amount.
                    .Item("30").Total = (mAguinaldo * (.Item("DNOM").Total + .Item("DPEND").Total + goza) * mTRABAJADOR.SueldoDiario)

                    If mUMAXDias > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mUMAXDias
                        .Item("30").Gravado = .Item("30").Total - mUMAXDias
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Takes the first nonzero captured amount and exempts up to 15 days of UMA or minimum wage,
    ''' adding only the excess to PGR2. When the concept is not captured, Total keeps its previous
    ''' value and is still split and accumulated.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '--------------------------------------------------------------------------
                'PRIMERO SE OBTIENE EL TOTAL
                '--------------------------------------------------------------------------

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

                '--------------------------------------------------------------------------
                'SE OBTIENE EL VALOR 15 DÍAS DE UMA O SM DF
                '--------------------------------------------------------------------------
                Dim mUMAXDias As Double = CDbl(IIf(.Item("31").Exento_UMA,
                                           gPARAMS02.UMA_Diario * 15.0R,
                                           gPARAMS02.SalarioMinimoDf * 15.0R))

                '--------------------------------------------------------------------------
                'SE OBTIENE EL EXENTO
                '--------------------------------------------------------------------------
                If .Item("31").Total > mUMAXDias Then
                    ' Example: daily base 100 gives a 1500 ceiling. A Total of 2000 sets EX31 and
                    ' Exento to 1500 and Gravado to 500, and adds 500 to PGR2.
                    .Item("EX31").Total = mUMAXDias
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = mUMAXDias
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    ' At or below the ceiling the amount is fully exempt, so PGR2 receives zero.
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
    ''' Uses Cap1 when captured and otherwise keeps the existing Total. The amount goes to PGR1 and
    ''' is fully taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If
                .Item("PGR1").Total += .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, takes Cap1, then Cap2, else zero; when uncaptured, the previous Total is
    ''' kept. The whole Total is added to PGR2 rather than PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '--------------------------------------------------------------------------
                'PRIMERO SE OBTIENE EL TOTAL
                '--------------------------------------------------------------------------
                If mCONCEPTOS.Item("32B").Capturado Then

                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If

                End If

                .Item("PGR2").Total += .Item("32B").Total

                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes a punctuality premium either from the first nonzero captured amount or from
    ''' gPARAMS02 rates chosen by worker category. Only the computed amount is capped, at the daily
    ''' base times DNOM. Nothing is added to PGR1 or PGR2 here.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            ' AplicaUma equal to SI selects the UMA as the daily base; any other value selects the
            ' minimum wage.
            Dim mVALORMENOS As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mVALOR As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim DIAS As Double = mCONCEPTOS.Item("DNOM").Total
            ' Example: a base of 100 and DNOM 15 give a cap of 1500.
            Dim mMAX As Double = mVALOR * DIAS
            With mCONCEPTOS.Item("40")
                If .Capturado Then

                    '--------------------------------------------------------------------------
                    'PRIMERO SE OBTIENE EL TOTAL
                    '--------------------------------------------------------------------------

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
                    ' Category C: a positive Cp is a fraction of the daily base paid per worked
                    ' day (DVIG minus DAUS). Otherwise a positive Cc is a flat amount. If neither
                    ' is positive, Total keeps its previous value.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            .Total = (mVALOR * gPARAMS02.PremioPuntualidadCp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    Else
                        ' Other categories: a positive Sp works like Cp. Otherwise Sc is a 15-day
                        ' amount prorated per worked day. Example: Sc 300, DVIG 15 and DAUS 3 give
                        ' 300/15 × 12 = 240.
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = (mVALOR * gPARAMS02.PremioPuntualidadSp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            .Total = (gPARAMS02.PremioPuntualidadSc / 15.0R) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If
                    ' Applies to every computed amount, including the flat Cc. Example: base 100,
                    ' Cp 0.1, DVIG 15 and DAUS 2 give 130, below a 1500 cap.
                    If .Total >= mMAX Then .Total = mMAX
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unless captured, assigns fixed premium amounts by company, branch and job-code prefix. The
    ''' result is then added to PGR1 as fully taxable. Workers who match no rule keep their previous
    ''' Total.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                '--------------------------------------------------------------------------
                'PRIMERO SE OBTIENE EL TOTAL
                '--------------------------------------------------------------------------
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    ' Absences not covered by DIAST, clamped at zero; any remaining absence
                    ' cancels the company 001 premiums. Example: DAUS 3 and DIAST 1 give 2, so
                    ' Total becomes 0; DAUS 2 and DIAST 2 give 0, and the premium stays.
                    Dim mINASIS As Double = .Item("DAUS").Total - .Item("DIAST").Total
                    mINASIS = IIf(mINASIS < 0, 0, mINASIS)


                    With mTRABAJADOR

                        ' The checks run in order, and a later match overwrites an earlier one.
                        ' The prefixes 188, 187 and 32 cannot match the same code, so at most one
                        ' amount applies before the absence check.
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 300
                        End If

                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "187" Then
                            mCONCEPTOS.Item("40B").Total = 200.0R
                        End If

                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 2) = "32" Then
                            mCONCEPTOS.Item("40B").Total = 200.0R
                        End If

                        If .ClaveCompania.Trim = "001" And (Mid(.ClavePuesto.Trim, 1, 3) = "188" Or Mid(.ClavePuesto.Trim, 1, 2) = "32" Or Mid(.ClavePuesto.Trim, 1, 3) = "187") AndAlso mINASIS > 0 Then
                            mCONCEPTOS.Item("40B").Total = 0
                        End If
                        ' Company 005, branch 012, prefix 188 receives 100 with no absence check.
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "012" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 100.0R
                        End If

                    End With
                End If

                .Item("PGR1").Total += .Item("40B").Total

                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same structure as p_40_PremioPuntualidad, for concept 41 with the PremioAsistencia rates.
    ''' For non-C categories, however, the 15-day Sc amount is checked before the Sp rate, so Sc
    ''' wins when both are positive.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mVALORMENOS As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mVALOR As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim DIAS As Double = mCONCEPTOS.Item("DNOM").Total
            Dim mMAX As Double = mVALOR * DIAS
            With mCONCEPTOS.Item("41")
                If .Capturado Then

                    '--------------------------------------------------------------------------
                    'PRIMERO SE OBTIENE EL TOTAL
                    '--------------------------------------------------------------------------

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
                            ' Example: base 100, Cp 0.05, DVIG 15 and DAUS 1 give 5 × 14 = 70.
                            .Total = (mVALOR * gPARAMS02.PremioAsistenciaCp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)

                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            .Total = (gPARAMS02.PremioAsistenciaSc / 15.0R) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = (mVALOR * gPARAMS02.PremioAsistenciaSp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If
                    ' The cap applies only to computed amounts; a captured amount is taken as
                    ' entered.
                    If .Total >= mMAX Then .Total = mMAX
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

End Class
