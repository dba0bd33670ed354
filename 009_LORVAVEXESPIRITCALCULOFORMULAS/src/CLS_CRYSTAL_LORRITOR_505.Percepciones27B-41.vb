' Computes the amount of each of a set of earnings concepts for one worker and period, working on
' a shared collection of concept objects looked up by code. Each method takes the captured amount
' (Capturado with Cap1 to Cap3) or derives one from global parameters (gPARAMS02) and the
' day-count concepts DNOM, DPEND, DVIG, DAUS and DIAST. It sets Total and splits it into Exento
' and Gravado, and most methods then add an amount into the running totals PGR1 or PGR2. Those
' totals grow with +=, so running a method twice in one calculation counts its amount twice.
' Errors are shown in a message box, leaving any writes already made in place. The functions
' assign no return value, so they return Nothing and all results live in the concept objects.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_LORRITOR_505
    Implements I_FORMULARIO


    ''' <summary>
    ''' When 27B is not captured, Total keeps whatever value it already held, and that value is
    ''' still added to PGR1. Exento is forced to zero, so the whole Total is taxable (Gravado equals
    ''' Total).
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mCONCEPTOS
                If .Item("27B").Capturado Then .Item("27B").Total = .Item("27B").Cap1
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try

    End Function

    Public Function p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mCONCEPTOS

                ' Clearing Total first means an uncaptured concept contributes 0 to PGR1 instead
                ' of a stale amount.
                .Item("27D").Total = 0
                If .Item("27D").Capturado Then .Item("27D").Total = .Item("27D").Cap1
                .Item("PGR1").Total += .Item("27D").Total
                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try

    End Function

    Public Function p_27E_UTILES_ESCOLARES_(mTRABAJADOR As CLS_TRABAJADORc,
                                      mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mCONCEPTOS

                ' Reset so that an uncaptured concept adds nothing to PGR1. Exento stays zero, so
                ' all of Total is taxable.
                .Item("27E").Total = 0

                If .Item("27E").Capturado Then .Item("27E").Total = .Item("27E").Cap1
                .Item("PGR1").Total += .Item("27E").Total
                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try

    End Function

    Public Function p_28_AYUDA_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mCONCEPTOS

                ' Same pattern as 27D: reset, take Cap1 only when captured, add to PGR1, and treat
                ' the whole amount as taxable.
                .Item("28").Total = 0
                If .Item("28").Capturado Then .Item("28").Total = .Item("28").Cap1
                .Item("PGR1").Total += .Item("28").Total

                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try

    End Function

    Public Function p_29_BONO_(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mCONCEPTOS
                ' Writes concept 29, which p_29_OTRAS_PERCEPCIONES_ also writes and adds to PGR1.
                ' Running both in one calculation adds 29 to PGR1 twice.
                .Item("29").Total = 0
                If .Item("29").Capturado Then .Item("29").Total = .Item("29").Cap1
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try

    End Function


    Public Function p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mCONCEPTOS

                ' Reset, then take Cap1 only when captured. The full amount goes to PGR1 and to
                ' Gravado.
                .Item("29B").Total = 0
                If .Item("29B").Capturado Then .Item("29B").Total = .Item("29B").Cap1
                .Item("PGR1").Total += .Item("29B").Total

                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Ignores Capturado and takes the first nonzero of Cap1, Cap2 and Cap3. For example, Cap1 0,
    ''' Cap2 500 and Cap3 200 give Total 500. If all three are zero, Total is not reset and its
    ''' earlier value is added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Cap1 is read as a number of days and multiplied by SueldoDiario. A captured concept with
    ''' Cap1 = 0 falls back to Cap2 as a flat amount, and then to 0. An uncaptured concept always
    ''' uses Cap1 × SueldoDiario.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mCONCEPTOS

                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Item("30").Cap2 <> 0 Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0
                        End If
                    End If
                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If


                ' The yearly exemption ceiling is 30 daily UMA values when Exento_UMA is set,
                ' otherwise 30 daily minimum wages.
                Dim mLIMITE As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                Dim mNOM As CLS_CONCEPTO

                ' When the ceiling and the exemption already accumulated this year (EX30 in
                ' mANUALES) print as the same string, nothing remains to exempt. Otherwise the
                ' accumulated amount is subtracted.
                If CStr(mLIMITE) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                    mLIMITE = 0
                Else
                    mLIMITE -= mANUALES("EX30").AcumuladoAnual
                End If

                mLIMITE = IIf(mLIMITE <= 0, 0, mLIMITE)
                ' Only the part above the remaining ceiling is taxable and goes into PGR2. For
                ' example, a daily value of 100 gives a ceiling of 3000. With 1000 already exempt,
                ' 2000 remains, so a Total of 2500 gives Exento 2000, Gravado 500 and PGR2 += 500.
                ' EX30 records this period's exempt amount.
                If .Item("30").Total > mLIMITE Then
                    .Item("EX30").Total = mLIMITE

                    mNOM = .Item("PGR2")
                    mNOM.Total += .Item("30").Total - .Item("EX30").Total

                    .Item("30").Exento = mLIMITE
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                Else
                    ' Total fits under the ceiling, so all of it is exempt and PGR2 grows by 0.
                    .Item("EX30").Total = .Item("30").Total
                    mNOM = .Item("PGR2")
                    mNOM.Total += .Item("30").Total - .Item("EX30").Total

                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unlike p_30_AGUINALDO_, a captured Cap1 here is a finished amount rather than days, and
    ''' neither branch adds anything to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim mTrabajadorCalc = mTRABAJADOR
                Dim mPeriodoCalc = mPERIODO

                ' The 30-day limit here is reduced by the exemption already taken this year,
                ' floored at zero.
                Dim mLimit As Double = CDbl(IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30 - mANUALES.Item("EX30").AcumuladoAnual
                If mLimit < 0 Then mLimit = 0
                ' The number of days in the month of the period's start date; only a 31-day month
                ' can trigger the extra day below.
                Dim mDIASMES As Integer = DateTime.DaysInMonth(Year(mPeriodoCalc.FechaInicial), Month(mPeriodoCalc.FechaInicial))
                If .Item("30").Capturado Then
                    .Item("30").Total = .Item("30").Cap1
                    ' Strictly greater, so when Total equals the remaining limit it still ends up
                    ' fully exempt through the Else branch with zero Gravado.
                    If mLimit > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mLimit
                        .Item("30").Gravado = .Item("30").Total - mLimit
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    ' One extra day is paid only when every condition holds. The month has 31
                    ' days, the period category and the worker type start with "Q" and "C", the
                    ' period is the month's last, and PagoConfianza is set.
                    Dim Confianza As Integer = 0


                    If mDIASMES = 31 And Mid(mPeriodoCalc.Categoria, 1, 1) = "Q" And mPeriodoCalc.IsMesFin And Mid(mTrabajadorCalc.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then Confianza = 1

                    ' DateDiff by year counts calendar-year boundaries crossed, not completed
                    ' years. A hire in the last month of one year and a period ending in the first
                    ' month of the next give 1 + 1 = 2.
                    Dim MESES As Integer = CInt(DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1)


                    ' Looks up the seniority row for the worker type (quotes doubled so the filter
                    ' stays valid) and MESES, which is compared as a quoted string.
                    Dim ROWS() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & MESES & "'")
                    Dim DIAS_AGUINALDO As Double

                    ' The yearly days from the first matching row are turned into a per-day
                    ' factor. With no matching row the factor stays 0, so Total becomes 0.
                    If ROWS.Length > 0 Then DIAS_AGUINALDO = CType(ROWS(0)("dias_aguinaldo"), Integer) / 365

                    ' Cap1 is overwritten with the factor, so later readers of Cap1 see the factor
                    ' and not a captured value.
                    .Item("30").Cap1 = DIAS_AGUINALDO
                    ' For example, 15 yearly days give 15/365 ≈ 0.041096. With DNOM 15, DPEND 0
                    ' and the extra day, that is 16 days, and at SueldoDiario 300 the Total is
                    ' 0.041096 × 16 × 300 ≈ 197.26.
                    .Item("30").Total = DIAS_AGUINALDO * (.Item("DNOM").Total + .Item("DPEND").Total + Confianza) * mTrabajadorCalc.SueldoDiario

                    If mLimit > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mLimit
                        .Item("30").Gravado = .Item("30").Total - mLimit
                    End If

                    .Item("EX30").Total = .Item("30").Exento


                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Captured amounts take the first nonzero of Cap1, Cap2 and Cap3, or 0. An uncaptured concept
    ''' keeps its earlier Total.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc,
                               mPERIODO As CLS_PERIODO,
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mCONCEPTOS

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

                ' The ceiling is 15 daily UMA values or 15 daily minimum wages. Unlike concept 30,
                ' no annual accumulation is subtracted, so the full ceiling applies each time.
                Dim mLIMITE As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                Dim mNOM As CLS_CONCEPTO

                ' Only the excess over the ceiling is taxable and added to PGR2. For example, a
                ' ceiling of 1500 and a Total of 2000 give EX31 1500 and Gravado 500.
                If .Item("31").Total > mLIMITE Then
                    .Item("EX31").Total = mLIMITE
                    mNOM = .Item("PGR2")
                    mNOM.Total += .Item("31").Total - .Item("EX31").Total

                    .Item("31").Exento = mLIMITE
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

                Else
                    .Item("EX31").Total = .Item("31").Total

                    mNOM = .Item("PGR2")
                    mNOM.Total += .Item("31").Total - .Item("EX31").Total

                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Cap1 is used only when captured; otherwise the earlier Total stays and is still added to
    ''' PGR1 as fully taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR As CLS_TRABAJADORc,
                            mPERIODO As CLS_PERIODO,
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Captured amounts take Cap1, else Cap2, else 0. Unlike the other fully taxable concepts here,
    ''' this one feeds PGR2 rather than PGR1.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc,
                               mPERIODO As CLS_PERIODO,
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mCONCEPTOS

                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    Else
                        If mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                            mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                        Else
                            mCONCEPTOS.Item("32B").Total = 0
                        End If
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
    ''' The daily base is the UMA value when AplicaUma is "SI", otherwise the minimum wage. The
    ''' computed premium is capped at base × DNOM days, and a captured amount is not capped. The
    ''' result is fully taxable and is not added to PGR1 or PGR2.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        mSALDOS As CLS_SALDOS_COLLECTION,
                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try


            Dim mBase As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mSalario As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mDiasCotizar = mCONCEPTOS.Item("DNOM").Total
            Dim mLimite As Double = mBase * mDiasCotizar


            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("40")

            If mCONCEPTO.Capturado Then


                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                ' For category "C", a positive Cp is a factor of base × (DVIG − DAUS) days, and
                ' otherwise a positive Cc is paid as a flat amount. For other categories, Sp is
                ' tried before Sc, and Sc is a 15-day amount paid per day. For example, base 100,
                ' Sp 0.1, DVIG 15 and DAUS 2 give 100 × 0.1 × 13 = 130. Sc 300 instead gives 20 ×
                ' 13 = 260.
                If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                    If gPARAMS02.PremioPuntualidadCp > 0 Then
                        mCONCEPTO.Total = mBase * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                    Else
                        If gPARAMS02.PremioPuntualidadCc > 0 Then
                            mCONCEPTO.Total = gPARAMS02.PremioPuntualidadCc

                        End If
                    End If
                Else
                    If gPARAMS02.PremioPuntualidadSp > 0 Then
                        mCONCEPTO.Total = mBase * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                    Else
                        If gPARAMS02.PremioPuntualidadSc > 0 Then
                            mCONCEPTO.Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If
                End If
                ' The cap also applies when no parameter was positive and Total kept its earlier
                ' value.
                If mCONCEPTO.Total >= mLimite Then mCONCEPTO.Total = mLimite
            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured amount uses Cap1. Otherwise the amount depends on company, branch and
    ''' position-code prefix, and later rules overwrite earlier ones. A worker matching no rule
    ''' keeps the earlier Total, which is still added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                         mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try


            With mCONCEPTOS
                Dim mTrab = mTRABAJADOR
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    ' Days absent minus DIAST, floored at zero. Any positive result cancels the
                    ' company "001" amounts below.
                    Dim mDiasAusentismo As Double = .Item("DAUS").Total - .Item("DIAST").Total
                    mDiasAusentismo = IIf(mDiasAusentismo < 0, 0, mDiasAusentismo)
                    ' Company "001" with position prefix "188" gets 300, and "187" or "32" get
                    ' 200. For example, position 1885 with DAUS 1 and DIAST 1 has 0 absence days
                    ' and keeps 300.
                    If mTrab.ClaveCompania.Trim() = "001" And Mid(mTrab.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 300
                    End If

                    If mTrab.ClaveCompania.Trim() = "001" And Mid(mTrab.ClavePuesto.Trim, 1, 3) = "187" Then
                        .Item("40B").Total = 200
                    End If

                    If mTrab.ClaveCompania.Trim() = "001" And Mid(mTrab.ClavePuesto.Trim, 1, 2) = "32" Then
                        .Item("40B").Total = 200
                    End If

                    If (mTrab.ClaveCompania.Trim() = "001" And (Mid(mTrab.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTrab.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTrab.ClavePuesto.Trim, 1, 3) = "187")) AndAlso mDiasAusentismo > 0 Then
                        .Item("40B").Total = 0
                    End If

                    ' Checked last and independently of absences, so this amount is never cleared
                    ' by the absence rule.
                    If mTrab.ClaveCompania.Trim() = "005" And mTrab.ClaveSucursal.Trim() = "012" And Mid(mTrab.ClavePuesto.Trim, 1, 3) = "188" Then

                        .Item("40B").Total = 100

                    End If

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
    ''' Mirrors p_40_PremioPuntualidad with the assistance parameters. For non-"C" categories,
    ''' though, Sc (a 15-day amount paid per day) is checked before Sp (a factor of the base), the
    ''' reverse of the punctuality order. A captured amount is not capped.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        mSALDOS As CLS_SALDOS_COLLECTION,
                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try


            Dim mBase As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mSalario As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mDiasCotizar = mCONCEPTOS.Item("DNOM").Total
            Dim mLimite As Double = mBase * mDiasCotizar


            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("41")


            If mCONCEPTO.Capturado Then

                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                    If gPARAMS02.PremioAsistenciaCp > 0 Then
                        mCONCEPTO.Total = mBase * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                    Else
                        If gPARAMS02.PremioAsistenciaCc > 0 Then
                            mCONCEPTO.Total = gPARAMS02.PremioAsistenciaCc

                        End If
                    End If
                Else
                    If gPARAMS02.PremioAsistenciaSc > 0 Then
                        mCONCEPTO.Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)

                    Else
                        If gPARAMS02.PremioAsistenciaSp > 0 Then
                            mCONCEPTO.Total = mBase * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)

                        End If
                    End If
                End If
                ' The cap is base × DNOM days. With base 100 and DNOM 15, any computed amount
                ' above 1500 becomes 1500.
                If mCONCEPTO.Total >= mLimite Then mCONCEPTO.Total = mLimite
            End If
            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

End Class
