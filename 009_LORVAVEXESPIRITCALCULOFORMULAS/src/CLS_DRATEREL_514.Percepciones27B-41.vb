' Computes one payroll perception concept per method for a worker and period, reading capture
' fields (Capturado, Cap1 to Cap3), day counts such as DNOM, DVIG and DAUS, and global parameters
' in gPARAMS02 from the shared concept collection, then writing Total, Exento and Gravado back to
' the same concept. Several methods add their result onto the PGR1 or PGR2 accumulator concepts
' with +=, so calling one twice in a single calculation adds its total twice. The exempt limits
' for concepts 30 and 31 come from UMA or minimum-wage multiples. Each method catches its own
' exceptions and shows them in a message box, leaving whatever fields were already written in
' place.
Imports System.Windows.Forms
Imports System.Data
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL_DATA
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_DRATEREL_514
    Implements I_FORMULARIO

    ''' <summary>
    ''' Uses the captured Cap1 as the amount and treats it as fully taxable, for example Cap1 = 500
    ''' gives Total 500, Exento 0, Gravado 500 and PGR1 raised by 500.
    ''' </summary>
    Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Acumulables -PGR1-----------------
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                ' Total is not cleared first here, so when 27B is not captured its existing Total
                ' is still added to PGR1; 27D and the methods after it zero Total before checking
                ' the capture.
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Zeroes Total before reading the capture, so an uncaptured 27D contributes 0 to PGR1 and ends
    ''' with Total, Exento and Gravado all 0.
    ''' </summary>
    Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Acumulables -PGR1-----------------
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
    ''' Same zero-then-capture pattern as 27D, feeding PGR1 with a fully taxable amount.
    ''' </summary>
    Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Acumulables -PGR1-----------------
                .Item("27E").Total = 0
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
    ''' Same zero-then-capture pattern as 27D, feeding PGR1 with a fully taxable amount.
    ''' </summary>
    Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Acumulables -PGR1-----------------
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
    ''' Same zero-then-capture pattern as 27D; p_29_OTRAS_PERCEPCIONES_ also writes concept 29 and
    ''' also adds it to PGR1, so running both adds 29 to PGR1 twice.
    ''' </summary>
    Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Acumulables -PGR1-----------------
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
    ''' Same zero-then-capture pattern as 27D for concept 29B.
    ''' </summary>
    Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Acumulables -PGR1-----------------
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
    ''' Takes the first nonzero of Cap1, Cap2, Cap3 without checking Capturado; when all three are 0
    ''' the existing Total is kept and still added to PGR1.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                'Acumulables -PGR1-----------------

                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ' Negative captures count as nonzero, so Cap1 = 0 and Cap2 = -50 gives Total -50
                ' and lowers PGR1.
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
    ''' When captured, Cap1 is a day count multiplied by the daily salary, otherwise Cap2 is a
    ''' direct amount; when not captured Cap1 is always read as days. The exempt limit is 30 days of
    ''' UMA or minimum wage, less what EX30 has already accumulated for the year in mANUALES.
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                ' Example: UMA_Diario 100 gives a limit of 3000; with 1000 already accumulated the
                ' remaining exempt is 2000.
                Dim mEXENTO As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' Equality is tested on the string forms of the two Doubles, so values that print
                ' alike leave nothing exempt for this payment.
                If CStr(mEXENTO) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    mEXENTO = 0
                Else
                    mEXENTO = mEXENTO - mANUALES.Item("EX30").AcumuladoAnual
                End If
                ' If the accumulated exempt exceeds the limit the difference is negative; it is
                ' clamped to 0 so the whole payment becomes taxable.
                mEXENTO = IIf(mEXENTO <= 0, 0, mEXENTO)
                ' Example continued: Total 5000 against 2000 remaining gives EX30 2000, Exento
                ' 2000, Gravado 3000 and PGR2 raised by 3000.
                If .Item("30").Total > mEXENTO Then
                    .Item("EX30").Total = mEXENTO
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = mEXENTO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' Total fits within the remaining exempt, so all of it is exempt and PGR2
                    ' gains 0.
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
    ''' Pays the year-end bonus pro rata from the seniority table and the period's days. Its exempt
    ''' limit is a full 30 days each time, without subtracting the annual EX30 accumulated, and it
    ''' never adds to PGR2.
    ''' </summary>
    Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTR As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPR As CLS_PERIODO = mPERIODO

                ' IIf returns Object, so CDbl converts the chosen daily value before it is
                ' multiplied by 30.
                Dim mEXENTO As Double = CDbl(IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30

                Dim mDIAS_AGUI As Double
                Dim mANTIGUEDAD As Integer
                Dim mAdicional As Integer

                ' Number of days in the month where the period starts, used only to decide the
                ' extra day below.
                Dim LastDay As Integer = DateTime.DaysInMonth(Year(mPR.FechaInicial), Month(mPR.FechaInicial))

                If .Item("30").Capturado Then
                    ' Here Cap1 is the amount itself, unlike p_30_AGUINALDO_ where a captured Cap1
                    ' is a day count.
                    .Item("30").Total = .Item("30").Cap1

                    ' Exempt is the smaller of Total and the 30-day limit, and the remainder is
                    ' taxable.
                    If mEXENTO > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mEXENTO
                        .Item("30").Gravado = .Item("30").Total - mEXENTO
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    mAdicional = 0

                    ' One extra day is paid only when the month has 31 days, the period category
                    ' starts with Q, the period closes the month, the worker type starts with C
                    ' and PagoConfianza is on. And evaluates every operand, not stopping at the
                    ' first false one.
                    If LastDay = 31 And Mid(mPR.Categoria, 1, 1) = "Q" And mPR.IsMesFin And Mid(mTR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then mAdicional = 1

                    ' Completed years plus one. A hire in December with a period ending the
                    ' following January gives 0, so the table is looked up with 1.
                    mANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' The seniority table is filtered by worker type and seniority year; only the
                    ' first matching row is used.
                    Dim arrFILTRO_1 = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & mANTIGUEDAD & "'")
                    If arrFILTRO_1.Length > 0 Then
                        ' Converts annual bonus days into a per-day factor, for example 15 days
                        ' gives 15 / 365 ≈ 0.0411. With no matching row the factor stays 0, so
                        ' Total and Exento end as 0.
                        mDIAS_AGUI = CInt(arrFILTRO_1(0)("dias_aguinaldo")) / 365
                    End If
                    ' Cap1 is overwritten with the factor, so anything read from Cap1 afterwards
                    ' sees the factor rather than a captured value.
                    .Item("30").Cap1 = mDIAS_AGUI

                    ' Example: factor 0.0411 × (DNOM 15 + DPEND 0 + 1 extra day) × SueldoDiario
                    ' 400 ≈ 263.01.
                    .Item("30").Total = mDIAS_AGUI * (.Item("DNOM").Total + .Item("DPEND").Total + mAdicional) * mTR.SueldoDiario

                    If mEXENTO > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mEXENTO
                        .Item("30").Gravado = .Item("30").Total - mEXENTO
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Picks the first nonzero of Cap1 to Cap3 when captured; when not captured the existing Total
    ''' is kept and only the exempt split is recomputed.
    ''' </summary>
    Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

                ' Exempt limit is 15 days of UMA or minimum wage. Example: UMA_Diario 100 gives
                ' 1500, so Total 2000 yields EX31 1500, Gravado 500 and PGR2 raised by 500.
                Dim mEXENTO As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("31").Total > mEXENTO Then
                    .Item("EX31").Total = mEXENTO
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = mEXENTO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    ' Total is within the limit, so it is fully exempt and PGR2 gains 0.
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
    ''' Same as 27B: Total is not reset, so an uncaptured 31A still adds its previous Total to PGR1
    ''' as fully taxable.
    ''' </summary>
    Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Acumulables -PGR1-----------------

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
    ''' Takes Cap1, else Cap2, else 0 when captured, keeps the existing Total when not captured, and
    ''' adds the fully taxable amount to PGR2 rather than PGR1.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                'Monto Capturado 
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
    ''' Computes the concept from captures or from parameters by category, capped at daily UMA or
    ''' minimum wage times DNOM days. This method writes only concept 40 and does not add it to PGR1
    ''' or PGR2.
    ''' </summary>
    Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mC As CLS_CONCEPTO
            ' Unlike concepts 30 and 31, which use the Exento_UMA flag, the choice here depends on
            ' the AplicaUma text being exactly "SI".
            Dim mValUMA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mValUMACp As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mValSueldo As Double = mCONCEPTOS.Item("DNOM").Total
            ' Ceiling for a computed amount: for example a daily value of 100 and DNOM 15 give
            ' 1500. Captured amounts are not checked against it.
            Dim mPRIMA As Double = mValUMA * mValSueldo
            mC = mCONCEPTOS.Item("40")
            With mC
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


                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then 'Central 
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            ' Rate per day worked: UMA 100 × parameter 0.1 × (DVIG 15 − DAUS 2) =
                            ' 130.
                            .Total = mValUMA * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            ' Fixed amount per period, not scaled by days.
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    Else 'Sucursal
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = mValUMA * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            ' The parameter is divided by 15 to give a daily amount: 450 / 15 × 13
                            ' days = 390.
                            .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If

                    ' Applied only to computed amounts; if no parameter is above 0, the existing
                    ' Total is the one compared and capped.
                    If .Total >= mPRIMA Then
                        .Total = mPRIMA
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
    ''' Assigns fixed amounts by company, branch and position-code prefix when not captured. Later
    ''' checks override earlier ones, and workers matching none of them keep their existing Total,
    ''' which is then added to PGR1.
    ''' </summary>
    Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                Dim mTR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("40B").Capturado Then

                    .Item("40B").Total = .Item("40B").Cap1

                Else

                    ' Absence days beyond DIAST; clamped at 0 so a larger DIAST cannot produce a
                    ' negative count.
                    Dim mTOTAL As Double = .Item("DAUS").Total - .Item("DIAST").Total
                    mTOTAL = IIf(mTOTAL < 0, 0, mTOTAL)
                    'Central
                    If mTR.ClaveCompania.Trim = "001" And Mid(mTR.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 300
                    End If

                    If mTR.ClaveCompania.Trim = "001" And Mid(mTR.ClavePuesto.Trim, 1, 3) = "187" Then
                        .Item("40B").Total = 200
                    End If

                    If mTR.ClaveCompania.Trim = "001" And Mid(mTR.ClavePuesto.Trim, 1, 2) = "32" Then
                        .Item("40B").Total = 200
                    End If

                    ' Must follow the three amount assignments so it can cancel them: for example
                    ' a position starting 188 with DAUS 1 and DIAST 0 gives mTOTAL 1 and Total 0.
                    If mTR.ClaveCompania.Trim = "001" And (Mid(mTR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTR.ClavePuesto.Trim, 1, 3) = "187") Then
                        If mTOTAL > 0 Then
                            .Item("40B").Total = 0
                        End If
                    End If

                    'Sucursal
                    If mTR.ClaveCompania.Trim = "005" And mTR.ClaveSucursal.Trim = "012" And Mid(mTR.ClavePuesto.Trim, 1, 3) = "188" Then
                        ' This rule is independent of the absence check, so it pays 100 whatever
                        ' mTOTAL is.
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
    ''' Same structure as p_40_PremioPuntualidad with the attendance parameters, capped at the daily
    ''' value times DNOM days and not added to any accumulator.
    ''' </summary>
    Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_CONCEPTO
            Dim mValUMA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mValUMACp As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mValSueldo As Double = mCONCEPTOS.Item("DNOM").Total
            Dim mPRIMA As Double = mValUMA * mValSueldo
            mC = mCONCEPTOS.Item("41")
            With mC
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

                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then 'Central 
                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            .Total = mValUMA * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc

                        End If
                    Else
                        ' The branch rules check the fixed Sc parameter before the per-day Sp
                        ' rate, the reverse of the punctuality method, so when both are above 0 Sc
                        ' wins.
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = mValUMA * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If

                    ' As in concept 40, only computed amounts are capped; captured amounts pass
                    ' through unchanged and are fully taxable.
                    If .Total >= mPRIMA Then
                        .Total = mPRIMA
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
