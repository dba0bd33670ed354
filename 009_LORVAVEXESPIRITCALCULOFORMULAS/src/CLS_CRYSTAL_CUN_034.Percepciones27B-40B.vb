' Computes payroll perception concepts by reading and writing items of a concept collection keyed
' by code. The inputs are captured values (Capturado, Cap1 to Cap3), the worker's daily salary,
' global parameters in gPARAMS02, and day counts such as DNOM, DVIG and DAUS that must already be
' filled in before these methods run. Each method sets its concept's Total and then splits it into
' Exento and Gravado. Most methods also add to the shared accumulators PGR1 or PGR2 with +=, so
' those must be reset before a run, and every extra call counts the amount again. Concepts 30 and
' 31 cap their exempt part at 30 or 15 days of UMA or minimum wage, and one concept 30 variant
' looks up days in dbTIPOSINTEGRACION by seniority. Any exception is shown in a message box and
' swallowed, so fields already written stay as they are.
Imports System.Math
Imports LORVAVEX.ESPIRIT.CALCULO.CALCULOS_GLOBALES
Imports LORVAVEX.ESPIRIT.CALCULO.F_NOMINA.CLC_NOMINA
Imports LORVAVEX.ESPIRIT.CALCULO.F_NOMINA.CALCULOS
Imports Crystal_NOMINA_CUN.FORMULAS.CLS_FORMULARIO_CLIENTE
Imports System.Environment

Partial Public Class CLS_CRYSTAL_CUN_034
    Implements I_FORMULARIO
    ''' <summary>
    ''' Passes Cap1 through as a fully taxable amount and adds it to PGR1. Total is not zeroed
    ''' first, so when Capturado is False, whatever Total already holds is what reaches PGR1 and
    ''' Gravado.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                ' PGR1 is added to, not assigned, so repeated calls in one run each add this Total
                ' again.
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0.0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same flow as the gasoline aid, except Total is reset to 0 first, so an uncaptured concept
    ''' contributes nothing to PGR1.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27D").Total = 0.0
                If .Item("27D").Capturado Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If
                .Item("PGR1").Total += .Item("27D").Total
                .Item("27D").Exento = 0.0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Zeroed, replaced by Cap1 only when captured, added whole to PGR1 and left fully taxable.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27E").Total = 0.0
                If .Item("27E").Capturado Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If
                .Item("PGR1").Total += .Item("27E").Total
                .Item("27E").Exento = 0.0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same zero-then-capture pattern, applied to concept 28.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("28").Total = 0.0
                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If
                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0.0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 29 is also written by p_29_OTRAS_PERCEPCIONES_. If both run in one calculation, each
    ''' adds its Total to PGR1.
    ''' </summary>
    Public Function p_29_BONO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29").Total = 0.0
                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0.0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same zero-then-capture pattern for 29B, with the whole amount going to PGR1 as taxable.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29B").Total = 0.0
                If .Item("29B").Capturado Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If
                .Item("PGR1").Total += .Item("29B").Total
                .Item("29B").Exento = 0.0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Ignores Capturado and takes the first non-zero of Cap1, Cap2 and Cap3 in that order; for
    ''' example, Cap1 = 0, Cap2 = 250 and Cap3 = 90 gives 250. When all three are zero, Total is not
    ''' reset, so its previous value flows into PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0.0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0.0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0.0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0.0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    Public Overridable Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("30").Capturado = True Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    ' Cap1 is read as a number of days and multiplied by the daily salary, while
                    ' Cap2 is taken as a finished amount. For example, Cap1 = 15 with SueldoDiario
                    ' 400 gives 6000.
                    mCONCEPTOS.Item("30").Total = (mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario)
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0.0
                End If
            Else
                ' Without capture, Cap1 is still used as days, so a zero Cap1 yields a zero Total.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            ' The annual exempt ceiling is 30 daily UMA or 30 daily minimum wages, chosen by the
            ' concept's Exento_UMA flag. IIf evaluates both arguments and returns Object, which is
            ' converted back to Double here.
            Dim exento As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' EX30's annual accumulation is the exemption already used this year. Comparing string
            ' forms makes values that print identically count as fully used, leaving exactly 0
            ' rather than a floating-point residue from subtracting.
            If CStr(exento) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                exento = 0.0
            Else
                exento -= mANUALES.Item("EX30").AcumuladoAnual
            End If
            ' An accumulation above the ceiling would leave a negative remainder. Clamping to 0
            ' makes the whole Total taxable.
            exento = IIf(exento <= 0.0, 0, exento)


            ' For example, a ceiling of 3000 with 1000 accumulated leaves 2000. A Total of 2500
            ' then gives EX30 2000, Exento 2000, Gravado 500 and PGR2 += 500. Only the taxable
            ' part reaches PGR2, and the else branch adds 0.
            If mCONCEPTOS.Item("30").Total > exento Then
                mCONCEPTOS.Item("EX30").Total = exento
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = exento
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The ceiling of 30 daily UMA or minimum wages is applied whole to this payment, with no
    ''' annual accumulation subtracted. Nothing is added to PGR1 or PGR2; EX30 records the exempt
    ''' part.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mEXENTO As Double = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                Dim mMESDIAS As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                If .Item("30").Capturado Then
                    ' Here Cap1 is an amount, not a day count as in p_30_AGUINALDO_.
                    .Item("30").Total = .Item("30").Cap1
                    If mEXENTO > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0.0
                    Else
                        .Item("30").Exento = mEXENTO
                        .Item("30").Gravado = .Item("30").Total - mEXENTO
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    Dim ts As Integer = 0
                    Dim mANTIGUEDAD As Integer
                    ' ts adds one extra day only when all five conditions hold: a 31-day start
                    ' month, a period category beginning with "Q", the period flagged as month
                    ' end, a worker type beginning with "C", and PagoConfianza enabled.
                    If mMESDIAS = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                        ts = 1
                    End If
                    ' The completed years plus one: a worker hired late in one year stays in
                    ' seniority year 1 until the anniversary.
                    mANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' Matches the worker's factor key and seniority year, both written as quoted
                    ' strings in the DataTable filter. Only the first matching row is used.
                    Dim mAFECTACIONES As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
                    Dim mDIASaguinaldo As Double
                    If mAFECTACIONES.Length > 0 Then
                        ' Converts annual days into a per-day fraction. CInt first rounds a
                        ' fractional day count to the nearest integer, with .5 going to even. With
                        ' no matching row, the fraction stays 0 and so does the Total.
                        mDIASaguinaldo = CInt(mAFECTACIONES(0).Item("dias_aguinaldo")) / 365
                    End If

                    ' Cap1 is overwritten with the fraction, so after an uncaptured run it holds a
                    ' rate rather than a captured value.
                    .Item("30").Cap1 = mDIASaguinaldo
                    ' For example, 15 days gives 15/365 ≈ 0.04110. With DNOM 15, DPEND 0 and ts 1
                    ' the day count is 16, and SueldoDiario 500 gives 0.04110 × 16 × 500 ≈ 328.77.
                    .Item("30").Total = mDIASaguinaldo * (.Item("DNOM").Total + .Item("DPEND").Total + ts) * mTRABAJADOR.SueldoDiario
                    ' Same exempt/taxable split as the captured branch above.
                    If mEXENTO > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0.0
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
    ''' When captured, takes the first non-zero capture field, or 0 if all three are zero. When not
    ''' captured, Total keeps its prior value. The exempt ceiling is 15 days of UMA or minimum wage
    ''' per call, with no annual deduction.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31").Capturado = True Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0.0
                    End If
                End If
                Dim mEXENTO As Double = IIf(.Item("31").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' For example, UMA_Diario 100 gives a ceiling of 1500. A Total of 4000 gives EX31
                ' 1500, Gravado 2500 and PGR2 += 2500, while a Total of 1200 is fully exempt and
                ' adds 0.
                If .Item("31").Total > mEXENTO Then
                    .Item("EX31").Total = mEXENTO
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = mEXENTO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Like 27B, Total is not reset, so an uncaptured concept keeps its prior Total, which goes
    ''' whole to PGR1 as taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("31A").Capturado = True Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0.0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function
    'PERCEPCIONES
    Public Function p_32B_GRATIF_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        ' When captured, uses Cap1, then Cap2, else 0. Unlike concepts 30 and 31, the whole Total
        ' goes to PGR2 with no exemption.
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado = True Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0.0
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

    Public Function p_40_PremioPuntualidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' DIARIO is UMA only when AplicaUma is exactly "SI", otherwise the minimum wage. The
            ' cap maximo is DIARIO times the DNOM payroll days.
            Dim DIARIO As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim DIARIO_AD As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim NOMINA As Double = mCONCEPTOS.Item("DNOM").Total
            Dim maximo As Double = DIARIO * NOMINA
            With mCONCEPTOS.Item("40")
                ' Captured values skip both the formula and the cap.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    ' Category "C" uses Cp as a factor of DIARIO per worked day (DVIG minus DAUS),
                    ' falling back to the fixed amount Cc. Other categories use Sp the same way or
                    ' prorate Sc over 15 days. If no parameter is positive, Total keeps its prior
                    ' value.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            .Total = DIARIO * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = DIARIO * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            ' For example, Sc 300 with DVIG 15 and DAUS 3 gives 300 / 15 × 12 =
                            ' 240.
                            .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If
                    ' For example, DIARIO 100 and DNOM 15 give maximo 1500, and Cp 0.2 over 15
                    ' worked days gives 300, under the cap. The cap also bounds the fixed Cc
                    ' amount.
                    If .Total >= maximo Then
                        .Total = maximo
                    End If
                End If
                ' Fully taxable, and not added to PGR1 or PGR2.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Inside this inner block a leading dot refers to the worker, so concepts are
                ' reached through mCONCEPTOS by name. After End With, the dot refers to the
                ' concept collection again.
                With mTRABAJADOR
                    If mCONCEPTOS.Item("40B").Capturado Then
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                    Else
                        ' Absence days in excess of DIAST, floored at 0; for example, DAUS 2 and
                        ' DIAST 1 give 1.
                        Dim MDIAS As Double = (mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total)
                        MDIAS = IIf(MDIAS < 0, 0, MDIAS)
                        ' The five checks match disjoint keys (prefixes 188, 187 and 32, plus two
                        ' exact keys), so at most one assigns 325 or 400. Workers outside these
                        ' keys keep the Total already stored.
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 325
                        End If
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "187" Then
                            mCONCEPTOS.Item("40B").Total = 325
                        End If
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 2) = "32" Then
                            mCONCEPTOS.Item("40B").Total = 400
                        End If
                        If .ClaveCompania.Trim = "001" And .ClavePuesto.Trim = "018332" Then
                            mCONCEPTOS.Item("40B").Total = 400
                        End If
                        If .ClaveCompania.Trim = "001" And .ClavePuesto.Trim = "0122187" Then
                            mCONCEPTOS.Item("40B").Total = 325
                        End If
                        ' The same keys lose the premium whenever MDIAS is positive. For example,
                        ' MDIAS 1 sets Total to 0 even after a rule above set 400.
                        If (.ClaveCompania.Trim = "001") And (Mid(.ClavePuesto.Trim, 1, 3) = "188" Or Mid(.ClavePuesto.Trim, 1, 2) = "32" Or Mid(.ClavePuesto.Trim, 1, 3) = "187" Or (.ClavePuesto.Trim = "018332") Or (.ClavePuesto.Trim = "0122187")) AndAlso MDIAS > 0 Then
                            mCONCEPTOS.Item("40B").Total = 0.0
                        End If
                    End If
                End With
                ' The result is fully taxable and not added to either accumulator.
                .Item("40B").Exento = 0.0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function

End Class
