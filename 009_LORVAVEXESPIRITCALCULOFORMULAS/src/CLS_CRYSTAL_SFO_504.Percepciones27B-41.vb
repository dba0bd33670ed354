' Computes pay concepts for one worker and period by writing into the shared concept collection,
' each concept looked up by its key. Each method fills a concept's Total, either from its captured
' values Cap1, Cap2 or Cap3 or from a formula over gPARAMS02 parameters and day-count concepts.
' Each then splits that Total into Exento and Gravado, and many also add an amount into the
' running sums PGR1 or PGR2, so those sums depend on which methods run and how often. Concepts
' such as DNOM, DPEND, DVIG, DAUS and DIAST must already hold their Totals before the methods that
' read them are called. Exceptions are shown in a message box and not rethrown. No method sets a
' return value, so each returns Nothing and its results live only in the collections passed in.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.CORE.SQL
Imports LORVAVEX.CORE.TOOLS
Imports LORVAVEX.CORE.MENSAJE
Imports LORVAVEX.CORE
Imports LORVAVEX.BO

Partial Public Class CLS_CRYSTAL_SFO_504
    Implements I_FORMULARIO
#Region "PERCEPCIONES"
    ''' <summary>
    ''' Unlike the sibling methods, this one does not reset Total first, so when 27B is not
    ''' captured, whatever Total it already holds is added to PGR1 and treated as fully taxable.
    ''' </summary>
    Function p_27B_AYUDA_GASOLINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mCONCEPTOS
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If

                ' The whole Total, not only the taxable part, goes into PGR1. With Exento fixed at
                ' zero, the two amounts are the same.
                .Item("PGR1").Total += .Item("27B").Total


                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " + ex.Message)
        End Try
    End Function
    Function p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Total is cleared first so that a concept that is not captured contributes zero
                ' to PGR1 instead of a value left from an earlier calculation.
                .Item("27D").Total = 0
                If .Item("27D").Capturado Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If

                .Item("PGR1").Total += .Item("27D").Total


                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " + ex.Message)
        End Try
    End Function
    Function p_27E_UTILES_ESCOLARES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mCONCEPTOS
                ' Same pattern as 27D: clear, take Cap1 when captured, add the Total to PGR1, and
                ' mark it all as taxable.
                .Item("27E").Total = 0
                If .Item("27E").Capturado Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If

                .Item("PGR1").Total += .Item("27E").Total


                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " + ex.Message)
        End Try
    End Function
    Function p_28_AYUDA_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                ' Same pattern as 27D: a non-captured concept ends with Total 0, Exento 0 and
                ' Gravado 0, and PGR1 is unchanged.
                .Item("28").Total = 0
                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If

                .Item("PGR1").Total += .Item("28").Total


                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " + ex.Message)
        End Try
    End Function
    Function p_29_BONO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mCONCEPTOS
                ' Same pattern as 27D. The only value read is Cap1, so Cap2 and Cap3 are ignored
                ' here.
                .Item("29").Total = 0
                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If

                .Item("PGR1").Total += .Item("29").Total


                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " + ex.Message)
        End Try
    End Function
    Function p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                ' Same pattern as 27D, for key 29B.
                .Item("29B").Total = 0
                If .Item("29B").Capturado Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If

                .Item("PGR1").Total += .Item("29B").Total


                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes the same concept 29 as p_29_BONO_, and each call adds 29's Total to PGR1 again. This
    ''' method ignores Capturado and takes the first non-zero of Cap1, Cap2 and Cap3. If all three
    ''' are zero, Total keeps its prior value.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes mANUALES so the exempt cap can be reduced by what EX30 has already accumulated in the
    ''' year.
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            ' When captured, Cap1 is treated as a number of days priced at the daily salary, and
            ' Cap2 as a fixed amount. For example, Cap1 15 with SueldoDiario 200 gives 3000. When
            ' not captured, the Cap1-days formula is used regardless.
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' The yearly exempt cap is 30 daily units, taken from UMA_Diario when the concept's
            ' Exento_UMA flag is set, otherwise from SalarioMinimoDf. For example, UMA_Diario 100
            ' gives a cap of 3000.
            Dim mexento As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            'Adelanto de aguinaldo
            If CStr(mexento) = CStr(mANUALES.Item("EX30").AcumuladoAnual()) Then
                mexento = 0
            Else
                mexento -= mANUALES.Item("EX30").AcumuladoAnual()
            End If

            ' Floors the remaining exemption at zero, so an accumulation larger than the cap
            ' cannot make the taxable part exceed Total.
            mexento = IIf(mexento <= 0, 0, mexento)

            ' Trace: cap 3000, EX30 accumulated 1000, so 2000 remains. With Total 2500, EX30 and
            ' Exento become 2000, Gravado 500, and PGR2 grows by 500.
            If mCONCEPTOS.Item("30").Total > mexento Then
                mCONCEPTOS.Item("EX30").Total = mexento
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)

                mCONCEPTOS.Item("30").Exento = mexento
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)

                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Variant that prices the bonus from the days worked in the period. It does not touch PGR2: it
    ''' only fills Total, Exento, Gravado and EX30.
    ''' </summary>
    Overridable Function p_30_AGUINALDONOM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Inside the innermost With, unqualified members such as FechaInicial, Categoria
                ' and IsMesFin are read from mPERIODO. Worker data is reached through mTRABAJADOR
                ' by name.
                With mTRABAJADOR
                    With mPERIODO
                        Dim exceso As Integer
                        Dim diasagui As Double
                        ' This cap is 30 days less the annual EX30 accumulation, floored at
                        ' zero.
                        Dim mexento As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30 - mANUALES.Item("EX30").AcumuladoAnual
                        If mexento < 0 Then mexento = 0
                        ' Day count of the month in which the period starts. A count of 31 is one
                        ' of the conditions for the extra day below.
                        Dim numDays As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        ' A captured concept uses Cap1 directly as the amount and then applies the
                        ' same cap split as the computed path.
                        If mCONCEPTOS.Item("30").Capturado Then
                            mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1
                            If mexento > mCONCEPTOS.Item("30").Total Then
                                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                                mCONCEPTOS.Item("30").Gravado = 0
                            Else
                                mCONCEPTOS.Item("30").Exento = mexento
                                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mexento
                            End If
                            mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento
                        Else
                            Dim pagoconfianza As Integer = 0
                            ' Adds one extra paid day only when all five conditions hold: a 31-day
                            ' month, Categoria starting with Q, the period flagged as month end,
                            ' worker type starting with C, and the PagoConfianza parameter
                            ' enabled.
                            If numDays = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                                pagoconfianza = 1
                            End If

                            ' The year of service in progress: the completed years to the
                            ' period's end, plus 1. A hire in December with a period ending in
                            ' January gives 1, and the first year looks up antiguedad 1.
                            exceso = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            ' Looks up the bonus days for the worker type and the current service
                            ' year in dbTIPOSINTEGRACION. Single quotes in the type are doubled so
                            ' the filter expression stays valid.
                            Dim datosaguinaldo() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & CStr(exceso) & "'")
                            ' If no row matches, diasagui keeps its default of 0, so Total and
                            ' Exento end at 0.
                            If datosaguinaldo.Length > 0 Then
                                ' Turns the yearly bonus days into a per-day fraction. The
                                ' division by 365 yields a Double, so 15 days gives about 0.0411.
                                diasagui = CInt(datosaguinaldo(0).Item("dias_aguinaldo")) / 365
                            End If
                            ' Cap1 is overwritten with the daily fraction, so the computed rate
                            ' stays stored on the concept after the run.
                            mCONCEPTOS.Item("30").Cap1 = diasagui
                            ' Trace: fraction 15/365, DNOM 15, DPEND 0, the extra day 1,
                            ' SueldoDiario 365. That is 16 days at 15/365, about 0.6575 days of
                            ' pay, times 365, which gives 240.
                            mCONCEPTOS.Item("30").Total = ((diasagui * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + pagoconfianza)) * mTRABAJADOR.SueldoDiario)
                            ' Exento is the smaller of Total and the remaining cap. Gravado is the
                            ' rest, and EX30 mirrors Exento for the annual accumulation.
                            If mexento > mCONCEPTOS.Item("30").Total Then
                                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                                mCONCEPTOS.Item("30").Gravado = 0
                            Else
                                mCONCEPTOS.Item("30").Exento = mexento
                                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mexento
                            End If
                            mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " + ex.Message)
        End Try
    End Function
    Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS

                ' When not captured, Total is left as it is. Captured values are taken from the
                ' first non-zero of Cap1, Cap2 and Cap3, and all zeros give 0.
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

                ' The exempt cap here is 15 daily units, with no reduction for earlier payments in
                ' the year. For example, UMA_Diario 100 gives 1500.
                Dim mexento As Double = IIf(.Item("31").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' Trace: cap 1500 and Total 2000 give EX31 and Exento 1500, Gravado 500, and PGR2
                ' grows by 500. A Total of 1200 would be fully exempt.
                If .Item("31").Total > mexento Then
                    .Item("EX31").Total = mexento
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = mexento
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " + ex.Message)
        End Try
    End Function
    Function p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS

                ' Total is not cleared first, so a non-captured 31A carries its existing Total
                ' into PGR1.
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If

                .Item("PGR1").Total += .Item("31A").Total


                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " + ex.Message)
        End Try
    End Function
    Function p_32B_GRATIF_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                ' When captured, Cap1 is taken if non-zero, otherwise Cap2. Cap3 is not consulted.
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If


                ' The full Total goes into PGR2, not PGR1, and none of it is exempt.
                .Item("PGR2").Total += .Item("32B").Total


                mCONCEPTOS.Item("32B").Exento = 0

                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the punctuality premium but does not add it to PGR1 or PGR2. mANUALES, mSALDOS and
    ''' mTIEMPoEXTRA are received but not read.
    ''' </summary>
    Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            Dim C40 As CLS_CONCEPTO

            ' Daily unit chosen by the concept's AplicaUma text being exactly SI.
            Dim mUMA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mUMA30 As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim BCC40 As Double = mCONCEPTOS.Item("DNOM").Total

            ' Ceiling for the computed premium: one daily unit per nominal day. For example, unit
            ' 100 and DNOM 15 give 1500.
            Dim mgrabado As Double = mUMA * BCC40

            C40 = mCONCEPTOS.Item("40")
            ' Captured values bypass both the formula and the ceiling.
            If C40.Capturado Then
                If C40.Cap1 <> 0 Then
                    C40.Total = C40.Cap1
                ElseIf C40.Cap2 <> 0 Then
                    C40.Total = C40.Cap2
                ElseIf C40.Cap3 <> 0 Then
                    C40.Total = C40.Cap3
                Else
                    C40.Total = 0
                End If
            Else
                ' Worker factor category C uses the Cp or Cc parameters, all others use Sp or Sc.
                ' In both cases the percentage-style parameter is checked first, and if neither
                ' parameter is positive, Total keeps its prior value.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    If gPARAMS02.PremioPuntualidadCp > 0 Then
                        ' The unit times the Cp factor, multiplied by days in force minus absence
                        ' days. For example, 100 × 0.1 × (15 − 2) gives 130.
                        C40.Total = (mUMA * gPARAMS02.PremioPuntualidadCp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                    ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                        ' A fixed amount that does not depend on the day count.
                        C40.Total = gPARAMS02.PremioPuntualidadCc
                    End If
                Else
                    If gPARAMS02.PremioPuntualidadSp > 0 Then
                        C40.Total = (mUMA * gPARAMS02.PremioPuntualidadSp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                    ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                        ' Sc is spread over 15 days and paid per day present. For example, 300 /
                        ' 15 × (15 − 2) gives 260.
                        C40.Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                    End If
                End If

                ' Clamps only the computed amount: a formula result of 2000 against a ceiling of
                ' 1500 becomes 1500.
                If C40.Total >= mgrabado Then
                    C40.Total = mgrabado
                End If
            End If

            C40.Exento = 0
            C40.Gravado = C40.Total - C40.Exento
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " + ex.Message)
        End Try
    End Function
    Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try


            ' Unqualified members such as ClaveCompania and ClaveSucursal refer to mTRABAJADOR,
            ' the innermost With.
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("40B").Capturado Then
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                    Else
                        ' Absences net of DIAST, floored at zero. For example, DAUS 3 and DIAST 1
                        ' give 2, and DAUS 1 with DIAST 2 gives 0.
                        Dim mFALTAS As Double = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total
                        mFALTAS = IIf(mFALTAS < 0, 0, mFALTAS)

                        ' The company and job-key rules run in order, and a later match overwrites
                        ' an earlier one. If no rule matches, Total keeps its prior value.
                        If .ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 300
                        End If

                        If .ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If

                        If .ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If

                        ' Any net absence cancels the fixed premium for the three job-key groups
                        ' of company 001. This check runs after the amounts are set, so it
                        ' overrides them.
                        If .ClaveCompania.Trim = "001" And (Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187") Then
                            If mFALTAS > 0 Then
                                mCONCEPTOS.Item("40B").Total = 0
                            End If
                        End If


                        ' Runs last, so for company 005, branch 012 and job key 188 the amount is
                        ' 100 even when there are absences.
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "012" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 100
                        End If
                    End If

                    ' Both captured and rule-based amounts add to PGR1, and all of it is taxable.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("40B").Total


                    mCONCEPTOS.Item("40B").Exento = 0
                    mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows p_40_PremioPuntualidad with the Asistencia parameters, has the same DNOM ceiling and
    ''' likewise does not add to PGR1 or PGR2.
    ''' </summary>
    Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            Dim C41 As CLS_CONCEPTO

            Dim mUMA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mUMA30 As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim BCC41 As Double = mCONCEPTOS.Item("DNOM").Total

            Dim mgrabado As Double = mUMA * BCC41

            C41 = mCONCEPTOS.Item("41")
            If C41.Capturado Then
                If C41.Cap1 <> 0 Then
                    C41.Total = C41.Cap1
                ElseIf C41.Cap2 <> 0 Then
                    C41.Total = C41.Cap2
                ElseIf C41.Cap3 <> 0 Then
                    C41.Total = C41.Cap3
                Else
                    C41.Total = 0
                End If
            Else
                ' Category C checks Cp before Cc. For the other categories, the order here is the
                ' reverse of p_40: the Sc per-day amount is tried before the Sp factor.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    If gPARAMS02.PremioAsistenciaCp > 0 Then
                        C41.Total = (mUMA * gPARAMS02.PremioAsistenciaCp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                    ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                        C41.Total = gPARAMS02.PremioAsistenciaCc
                    End If
                Else
                    If gPARAMS02.PremioAsistenciaSc > 0 Then
                        ' For example, Sc 450 gives 30 per day, and with DVIG 15 and DAUS 0 that
                        ' is 450, before the ceiling is applied.
                        C41.Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                    ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                        C41.Total = (mUMA * gPARAMS02.PremioAsistenciaSp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                    End If
                End If

                ' As in p_40, only the computed amount is clamped to unit × DNOM. Captured amounts
                ' keep their value.
                If C41.Total >= mgrabado Then
                    C41.Total = mgrabado
                End If
            End If

            ' The premium is fully taxable. Exento stays 0 in every branch.
            C41.Exento = 0
            C41.Gravado = C41.Total - C41.Exento
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " + ex.Message)
        End Try
    End Function
#End Region

End Class
