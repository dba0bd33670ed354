' Percentage rules for a run of payroll earning concepts, each keyed by a code in the concept
' collection it receives. Each routine sets the concept's Total, either from captured values
' (Cap1, Cap2, Cap3) or from a formula. It then splits Total into Exento and Gravado, and most
' routines also add the taxable part to the PGR1 or PGR2 accumulator in the same collection. The
' functions return nothing; every result is written into the collection, so callers read the
' concepts afterwards. Any exception is shown in a message box and swallowed, so updates already
' made before the failure stay in place.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_TALBEVIO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Copies the captured amount into Total; when the concept is not captured, Total keeps
    ''' whatever value it held before the call. The whole amount is taxable.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If

                ' PGR1 is accumulated with +=, so calling this routine twice for one worker adds
                ' the amount twice.
                .Item("PGR1").Total += .Item("27B").Total

                .Item("27B").Exento = 0
                ' With Exento fixed at zero, Gravado always equals Total.
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the previous routine, Total is reset to zero first, so a concept that is not captured
    ''' contributes nothing to PGR1.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                .Item("27D").Total = 0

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
    ''' Same flow as the transport rule, but the reset is done in the Else branch instead of before
    ''' the test.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("27E").Capturado Then
                    .Item("27E").Total = .Item("27E").Cap1
                Else
                    .Item("27E").Total = 0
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
    ''' Total starts at zero and takes Cap1 only when captured; the whole amount is added to PGR1
    ''' and treated as taxable.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' el concepto se carga ya calculado.
                .Item("28").Total = 0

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
    ''' Works on the same "29" concept that the other-earnings routine below also fills, and both
    ''' add it to PGR1.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                .Item("29").Total = 0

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
    ''' Same pattern for concept "29B": zero, then the captured Cap1, then all of it goes to PGR1 as
    ''' taxable.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                .Item("29B").Total = 0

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
    ''' Does not check Capturado; it takes the first nonzero of Cap1, Cap2 and Cap3. If all three
    ''' are zero, Total keeps its previous value.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Fills concept "30" and records its exempt share in "EX30", measured against an annual exempt
    ''' limit reduced by what "EX30" has already accumulated in the anuales collection. The taxable
    ''' remainder is added to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' When captured, Cap1 counts multiples of the daily salary and Cap2 is a direct
            ' amount, with Cap1 taking priority. When not captured, Cap1 is still multiplied by
            ' SueldoDiario.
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

            ' The exempt ceiling is 30 times either the daily UMA or the daily minimum wage,
            ' chosen by the concept's Exento_UMA flag.
            Dim mEXENTO_ACTUAL As Double = CDbl(IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30))

            ' Compares the text forms of the two doubles; on a match the remainder is set straight
            ' to zero, otherwise the year's accumulated exemption is subtracted.
            If CStr(mEXENTO_ACTUAL) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                mEXENTO_ACTUAL = 0
            Else
                mEXENTO_ACTUAL -= mANUALES.Item("EX30").AcumuladoAnual
            End If

            ' Clamps the remainder so an exemption already used up in the year never becomes
            ' negative. Example: ceiling 3000 and accumulated 3500 gives -500, which becomes 0.
            mEXENTO_ACTUAL = IIf(mEXENTO_ACTUAL <= 0, 0, mEXENTO_ACTUAL)

            ' Example: remaining exemption 2000 and Total 2500 give EX30 = 2000, Exento = 2000,
            ' Gravado = 500, and PGR2 grows by 500.
            If mCONCEPTOS.Item("30").Total > mEXENTO_ACTUAL Then

                mCONCEPTOS.Item("EX30").Total = mEXENTO_ACTUAL
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total

                mCONCEPTOS.Item("30").Exento = mEXENTO_ACTUAL
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento

            Else

                ' When Total fits inside the remaining exemption, all of it is exempt, and the
                ' PGR2 addition is zero.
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
    ''' Computes the "30" amount either from a captured value or proportionally from days paid and
    ''' the yearly days granted for the worker's seniority. The exempt part is limited by the
    ''' remaining annual exemption: 30 times UMA or minimum wage, minus the EX30 accumulated this
    ''' year, floored at zero. This variant does not touch PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' se incluye una modificacion al calculo del aguinaldo de forma proporcional a los dias laborados del empleado
                ' utilizando la tabla tipos de integracion extrayendo los dias que le corresponden por la antiguedad

                Dim mEXENTO_ACTUAL As Double = Math.Max(0, CDbl(IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30 - mANUALES.Item("EX30").AcumuladoAnual)

                ' Number of days in the month of the period's start date; the one-day bonus below
                ' depends on it being 31.
                Dim mDiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                If .Item("30").Capturado Then

                    .Item("30").Total = .Item("30").Cap1

                    ' If the remaining exemption is larger, everything is exempt. When the two are
                    ' equal the Else branch runs, which still makes all of it exempt.
                    If mEXENTO_ACTUAL > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else

                        .Item("30").Exento = mEXENTO_ACTUAL
                        .Item("30").Gravado = .Item("30").Total - mEXENTO_ACTUAL

                    End If

                    ' EX30 mirrors the exempt part so later accumulation of annual exemptions can
                    ' subtract it.
                    .Item("EX30").Total = .Item("30").Exento

                Else

                    ' Set to 1 only when all of these hold: a 31-day month, a period category
                    ' starting with "Q", a month-end period, a worker type starting with "C", and
                    ' PagoConfianza enabled. Because the test uses And, every operand is
                    ' evaluated.
                    Dim BONO_CONFIANZA As Integer = 0

                    ' agrega 1 dia de aguinaldo si es mes de 31 dias, es fin de mes, es confianza y una categoria tipo Q

                    If mDiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                        BONO_CONFIANZA = 1
                    End If

                    Dim mANTIGUEDAD As Integer
                    ' Completed years of service plus one. Someone hired in December whose period
                    ' ends the next January gets 0 + 1 = 1.
                    mANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                    Dim mDiasAguinaldo As Double
                    ' Looks up the seniority row for the worker type, doubling any single quotes
                    ' so the DataTable filter stays valid. The seniority value is compared as a
                    ' quoted string.
                    Dim rowX() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mANTIGUEDAD & "'")

                    ' With no matching row, mDiasAguinaldo stays at its default of 0, so Total
                    ' becomes 0.
                    If rowX.Length > 0 Then
                        ' VB's / is floating division, so the yearly days become a per-day
                        ' fraction. For example, 15 days gives 15 / 365 ≈ 0.0411.
                        mDiasAguinaldo = CInt(rowX(0).Item("dias_aguinaldo")) / 365
                    End If

                    ' Cap1 is overwritten with the per-day fraction, which replaces any earlier
                    ' value stored there.
                    .Item("30").Cap1 = mDiasAguinaldo

                    ' Example: fraction 0.0411, DNOM 15, DPEND 0, bonus 1 and SueldoDiario 200
                    ' give 0.0411 × 16 × 200 ≈ 131.51.
                    .Item("30").Total = mDiasAguinaldo * (.Item("DNOM").Total + .Item("DPEND").Total + BONO_CONFIANZA) * mTRABAJADOR.SueldoDiario


                    If mEXENTO_ACTUAL > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else

                        .Item("30").Exento = mEXENTO_ACTUAL
                        .Item("30").Gravado = .Item("30").Total - mEXENTO_ACTUAL

                    End If

                    ' Same exempt/taxable split and EX30 copy as in the captured branch.
                    .Item("EX30").Total = .Item("30").Exento

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "31" is limited by a fixed exemption of 15 times UMA or minimum wage, with no
    ''' subtraction of prior annual exemptions. The taxable excess goes to PGR2.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS

                ' If the concept is not captured, Total is not assigned here and keeps its
                ' previous value. When captured, the first nonzero of Cap1 to Cap3 wins, or 0.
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

                Dim mEXENTO_ACTUAL As Double = CDbl(IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))

                ' Example: ceiling 1500 and Total 2000 give EX31 = 1500, Gravado = 500, and PGR2
                ' grows by 500.
                If .Item("31").Total > mEXENTO_ACTUAL Then

                    .Item("EX31").Total = mEXENTO_ACTUAL
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total

                    .Item("31").Exento = mEXENTO_ACTUAL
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
    ''' Captured Cap1 becomes Total; otherwise Total is left as it was. The full amount is taxable
    ''' and added to PGR1.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Captured values are chosen in Cap1-then-Cap2 order. The fully taxable amount accumulates
    ''' into PGR2 rather than PGR1.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' se  cambio de PGr1 a PGr2 se reporto que no hay impacto al cambiar de PGR1 a PGR2

                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If


                ' Inside the With block, .Item and mCONCEPTOS.Item refer to the same collection,
                ' so both styles touch the same concepts.
                .Item("PGR2").Total += .Item("32B").Total

                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept "40" but neither adds it to an accumulator nor gives it an exempt part.
    ''' Computed amounts are capped at the UMA (or minimum wage) times the DNOM days; captured
    ''' amounts are not capped.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("40")

                ' The AplicaUma text "SI" selects the UMA; any other value selects the minimum
                ' wage.
                Dim mUMA = CDbl(IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                Dim mEXENTO_UMA = CDbl(IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                Dim mSDNOM As Double = mCONCEPTOS.Item("DNOM").Total
                Dim INGRESOS_SALARIO_DIARIO As Double
                ' Cap used only for computed amounts. Example: UMA 100 and DNOM 15 give a ceiling
                ' of 1500.
                INGRESOS_SALARIO_DIARIO = mUMA * mSDNOM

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

                    ' For category "C", a rate (Cp) multiplies UMA by days worked (DVIG − DAUS),
                    ' and a flat amount (Cc) is used only when the rate is not positive. When
                    ' neither is positive, Total keeps its previous value.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            .Total = mUMA * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = mUMA * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            ' Sc is spread over 15 days and then scaled by days worked. Example:
                            ' Sc 300, DVIG 15, DAUS 2 gives 300 / 15 × 13 = 260.
                            .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If

                    ' An amount equal to the ceiling also takes this branch, which leaves it
                    ' unchanged.
                    If .Total >= INGRESOS_SALARIO_DIARIO Then
                        .Total = INGRESOS_SALARIO_DIARIO
                    End If

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured Cap1 wins. Otherwise fixed amounts are chosen by company, branch and
    ''' position-code prefix, and are removed when there are unjustified absences. The result is
    ''' fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If mCONCEPTOS.Item("40B").Capturado Then
                    mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                Else

                    ' Se agrega para faltas injustificadas 07/Julio/2020
                    Dim mFALTAS_INJUS As Double = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total
                    ' Unjustified absences are DAUS minus DIAST, floored at zero so that justified
                    ' days exceeding absences do not go negative.
                    mFALTAS_INJUS = IIf(mFALTAS_INJUS < 0, 0, mFALTAS_INJUS)

                    ' The prefixes "188", "187" and "32" do not overlap, so at most one of these
                    ' three amounts applies. When no rule matches, Total keeps its previous value.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                        mCONCEPTOS.Item("40B").Total = 300
                    End If

                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187" Then
                        mCONCEPTOS.Item("40B").Total = 200
                    End If

                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Then
                        mCONCEPTOS.Item("40B").Total = 200
                    End If

                    ' Any unjustified absence cancels the amount set just above for these company
                    ' "001" positions.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And (Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187") Then
                        If mFALTAS_INJUS > 0 Then
                            mCONCEPTOS.Item("40B").Total = 0
                        End If
                    End If

                    ' Checked last and not subject to the absence test; it applies only to company
                    ' "005", branch "012", position prefix "188".
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                        mCONCEPTOS.Item("40B").Total = 100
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
    ''' Same structure and ceiling as the punctuality rule for concept "40", applied to concept "41"
    ''' with the attendance parameters. It also has no accumulator update and no exemption.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("41")

                Dim mUMA = CDbl(IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                Dim mEXENTO_UMA = CDbl(IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                Dim mSDNOM As Double = mCONCEPTOS.Item("DNOM").Total

                Dim INGRESOS_SALARIO_DIARIO As Double
                INGRESOS_SALARIO_DIARIO = mUMA * mSDNOM

                ' Captured amounts take the first nonzero of Cap1 to Cap3, or 0, and skip the
                ' ceiling.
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

                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            .Total = mUMA * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If

                    Else ' proceso para trabajadores sindicalizados 

                        ' For non-"C" workers, the per-15-days amount Sc is checked before the UMA
                        ' rate Sp, which is the reverse of the punctuality rule.
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = mUMA * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If

                    End If

                    ' Example: ceiling 1500 and a computed 1800 are cut to 1500.
                    If .Total >= INGRESOS_SALARIO_DIARIO Then
                        .Total = INGRESOS_SALARIO_DIARIO
                    End If

                End If

                ' With Exento always 0, Gravado equals the final Total.
                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

End Class
