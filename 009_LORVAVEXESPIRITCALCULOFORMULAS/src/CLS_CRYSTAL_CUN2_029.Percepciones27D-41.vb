' Computes individual payroll earning concepts for one worker and period. Each method either reads
' captured inputs (Capturado, Cap1 to Cap3) or derives an amount, then writes Total, Exento and
' Gravado on the matching item of the shared concept collection. Several methods also add into the
' running subtotals PGR1 or PGR2 on that same collection, so each method must run once per
' calculation and before anything reads those subtotals. The year-end bonus and profit-share
' methods cap the exempt part at a multiple of the daily UMA or minimum wage from gPARAMS02. Each
' method catches its own failures and shows them in a message box, so any values assigned before
' the failure stay in place.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_CUN2_029 : Implements I_FORMULARIO
    ''' <summary>
    ''' Captured flat amount for item 27D. It is fully taxable and adds into the PGR1 subtotal.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try 'p_27D_AYUDA_TRANSPORTE_
            With mCONCEPTOS
                ' Total is cleared first, so an uncaptured concept contributes 0 to PGR1 instead
                ' of carrying over a value from an earlier run.
                .Item("27D").Total = 0
                If .Item("27D").Capturado Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If
                ' PGR1 accumulates across many concept methods, so it depends on being reset
                ' elsewhere before a calculation starts.
                .Item("PGR1").Total += .Item("27D").Total
                .Item("27D").Exento = 0
                ' With Exento fixed at 0, Gravado always equals Total. For example, Cap1 = 250
                ' gives Total 250 and Gravado 250.
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same reset, capture, PGR1 and all-taxable pattern as the 27D method, applied to
    ''' item 27E.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try 'p_27E_UTILES_ESCOLARES_
            With mCONCEPTOS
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
    ''' Follows the same pattern for item 28: the captured Cap1 becomes Total, is added to PGR1, and
    ''' is entirely taxable.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try 'p_28_AYUDA_DEFUNCION_
            With mCONCEPTOS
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
    ''' Follows the same pattern for item 29. Total is zeroed when the item is not captured.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try 'p_29_BONO_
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
    ''' Follows the same pattern for item 29B: cleared, filled from Cap1 only when captured, added
    ''' to PGR1, and all taxable.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try 'p_29B_BONO_PRODUCTIVIDAD_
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
    ''' Writes item 29 from whichever capture field is set, without looking at Capturado.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try 'p_29_OTRAS_PERCEPCIONES_()
            With mCONCEPTOS
                ' Total is not reset here. The first non-zero of Cap1, Cap2 and Cap3 wins, and if
                ' all three are 0, Total keeps whatever value the item already had. For example,
                ' Cap1 = 0 and Cap2 = 500 give 500.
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
    ''' Year-end bonus with an exemption cap of 30 days of UMA or minimum wage, reduced by the
    ''' exemption already accumulated this year in mANUALES item EX30.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try 'p_30_AGUINALDO_
            With mCONCEPTOS
                If .Item("30").Capturado Then
                    ' When captured, a non-zero Cap1 is treated as a count of days priced at
                    ' SueldoDiario, while Cap2 is a direct amount. For example, Cap1 = 15 with
                    ' SueldoDiario 400 gives 6000.
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' Uncaptured items still use Cap1 as days, so Cap1 has to hold the day count
                    ' from some earlier step.
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                ' Exento_UMA chooses the base. For example, UMA_Diario 100 gives a yearly exempt
                ' limit of 3000.
                Dim mMAXIMO As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' When the limit and the yearly accumulated exemption have the same text form, the
                ' remainder is forced to exactly 0 rather than taken from a floating-point
                ' subtraction.
                If CStr(mMAXIMO) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    mMAXIMO = 0
                Else
                    mMAXIMO -= mANUALES.Item("EX30").AcumuladoAnual
                End If
                ' A negative remainder means the yearly limit is already used up, so it is clamped
                ' to 0 and the whole bonus becomes taxable.
                mMAXIMO = IIf(mMAXIMO <= 0, 0, mMAXIMO)
                ' Worked case: limit 3000 minus 1000 already used leaves 2000. A Total of 2500
                ' then gives EX30 2000, Gravado 500, and PGR2 increased by 500.
                If .Item("30").Total > mMAXIMO Then
                    .Item("EX30").Total = mMAXIMO
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = mMAXIMO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' Below the remaining limit, the whole Total is exempt and the amount added to
                    ' PGR2 is 0.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Payroll-run variant of the year-end bonus. It caps the exempt part at 30 days of UMA or
    ''' minimum wage per payment, without consulting mANUALES, and it does not add into PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try 'p_30_AGUINALDONOM_
            With mCONCEPTOS
                Dim mMAXIMO As Double = (IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30)
                Dim mYEAR As Integer = Year(mPERIODO.FechaInicial)
                Dim mMONTH As Integer = Month(mPERIODO.FechaInicial)
                ' The month length comes from the period's start date and is only used for the
                ' extra-day rule below.
                Dim mDaysOfMonth As Integer = System.DateTime.DaysInMonth(mYEAR, mMONTH)
                If .Item("30").Capturado Then
                    .Item("30").Total = .Item("30").Cap1
                    ' When the cap equals Total, the Else branch still yields Exento = Total and
                    ' Gravado = 0, so both branches agree at the boundary.
                    If mMAXIMO > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mMAXIMO
                        .Item("30").Gravado = .Item("30").Total - mMAXIMO
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    Dim mES_CONFINA As Integer = 0
                    ' One extra paid day is added only when all of these hold: a 31-day month, a
                    ' category beginning with Q, an end-of-month period, a worker type beginning
                    ' with C, and PagoConfianza enabled.
                    If mDaysOfMonth = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q") And mPERIODO.IsMesFin And (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C") And gPARAMS02.PagoConfianza Then mES_CONFINA = 1
                    ' Completed years served, and the +1 turns that into the seniority row to look up.
                    Dim mYEARS As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' Single quotes in the worker type are doubled so that the DataTable.Select
                    ' filter expression stays well formed.
                    Dim mFILTRO As String = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mYEARS & "'"
                    Dim mROWS As DataRow() = dbTIPOSINTEGRACION.Select(mFILTRO)
                    Dim mDIAS As Double
                    ' Bonus days per year become a per-day fraction. For example, 15 days gives 15
                    ' / 365 ≈ 0.0411. If no row matches, mDIAS stays 0 and the bonus is 0.
                    If mROWS.Length > 0 Then
                        mDIAS = (CInt(mROWS(0).Item("dias_aguinaldo"))) / 365
                    End If
                    ' Cap1 is overwritten with the computed fraction, which replaces any value
                    ' entered before.
                    .Item("30").Cap1 = mDIAS
                    ' Worked case: 0.0411 × (DNOM 15 + DPEND 0 + 1 extra day) × SueldoDiario 500 ≈
                    ' 328.77.
                    .Item("30").Total = mDIAS * (.Item("DNOM").Total + .Item("DPEND").Total + mES_CONFINA) * mTRABAJADOR.SueldoDiario
                    If mMAXIMO > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mMAXIMO
                        .Item("30").Gravado = .Item("30").Total - mMAXIMO
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Profit-share payment with an exemption cap of 15 days of UMA or minimum wage. Only the
    ''' taxable excess goes into PGR2.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try 'p_31_PTU_PAGO_
            With mCONCEPTOS
                ' When captured, the first non-zero of Cap1, Cap2 and Cap3 is used. When not
                ' captured, Total is left as it was.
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
                Dim mMAXIMO As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' Worked case: UMA_Diario 100 gives a cap of 1500. A Total of 2000 then gives EX31
                ' 1500, Gravado 500, and PGR2 increased by 500.
                If .Item("31").Total > mMAXIMO Then
                    .Item("EX31").Total = mMAXIMO
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = mMAXIMO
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
    ''' Captured special gratuity. Total is not cleared when the item is not captured, so any
    ''' existing value is still added to PGR1.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try 'p_31A_GRATIFICACION_ESPECIAL_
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
    ''' Retirement gratuity, taken from Cap1 or else Cap2 when captured. The whole amount is taxable
    ''' and goes into PGR2 rather than PGR1.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try 'p_32B_GRATIF_RETIRO_()
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
                ' PGR2 gets the full Total, because nothing in this concept is split off as
                ' exempt.
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Punctuality premium, either captured or derived from parameters by worker category. It does
    ''' not add into PGR1 or PGR2.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try 'p_40_PremioPuntualidad
            ' AplicaUma = "SI" chooses UMA_Diario. Any other value, including a blank one, falls
            ' back to the minimum wage.
            Dim UMA_Diario As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mTecho As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mLimiteDeMonto As Double = mCONCEPTOS.Item("DNOM").Total
            'no debe pagar mas
            Dim VALOR_MAXIMO_EXENTO As Double = UMA_Diario * mLimiteDeMonto
            With mCONCEPTOS.Item("40")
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
                    ' Category C tries the per-day rate Cp first and then the flat amount Cc.
                    ' Other categories try the per-day rate Sp first and then Sc, which is spread
                    ' over 15 days.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            ' Days worked are DVIG minus DAUS. For example, 100 × 0.1 × (15 − 2)
                            ' gives 130.
                            .Total = UMA_Diario * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = UMA_Diario * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            ' Sc is treated as a 15-day amount. For example, Sc 300 with 13 days
                            ' worked gives 300 / 15 × 13 = 260.
                            .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If
                    ' Only derived amounts are capped. Captured amounts are used as entered. If no
                    ' parameter is positive, Total keeps its previous value before this check.
                    If .Total >= VALOR_MAXIMO_EXENTO Then .Total = VALOR_MAXIMO_EXENTO
                End If
                .Exento = 0
                ' With Exento fixed at 0, the whole premium is taxable.
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Second punctuality premium, based on position-key rules. It pays only when the worker has no
    ''' unexcused absences.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try 'p_40B_PREMIO_PUNTUALIDAD_A_
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            If mCONC.Item("40B").Capturado Then
                mCONC.Item("40B").Total = mCONC.Item("40B").Cap1
            Else
                ' Unexcused absences are total absences (DAUS) minus those excused (DIAST),
                ' floored at 0. For example, DAUS 1 and DIAST 3 give 0.
                Dim mFALTAS_INJ As Double = mCONC.Item("DAUS").Total - mCONC.Item("DIAST").Total
                mFALTAS_INJ = IIf(mFALTAS_INJ < 0, 0, mFALTAS_INJ)
                'Regla de Intendencia
                If Mid(mTRAB.ClavePuesto.Trim, 1, 3) = "188" Then mCONC.Item("40B").Total = 325
                ' These checks run in sequence on the trimmed key, so a later match overwrites an
                ' earlier one. Keys that match no rule leave Total unchanged.
                If Mid(mTRAB.ClavePuesto.Trim, 1, 3) = "187" Then mCONC.Item("40B").Total = 325
                If Mid(mTRAB.ClavePuesto.Trim, 1, 2) = "32" Then mCONC.Item("40B").Total = 400
                If mTRAB.ClavePuesto.Trim = "018332" Then mCONC.Item("40B").Total = 400
                If mTRAB.ClavePuesto.Trim = "0122187" Then mCONC.Item("40B").Total = 325
                ' This condition repeats the same keys as the assignments above, so only workers
                ' who received a fixed amount can have it cancelled.
                If Mid(mTRAB.ClavePuesto.Trim, 1, 3) = "188" Or
                   Mid(mTRAB.ClavePuesto.Trim, 1, 2) = "32" Or
                   Mid(mTRAB.ClavePuesto.Trim, 1, 3) = "187" Or
                   (mTRAB.ClavePuesto.Trim = "018332") Or
                   (mTRAB.ClavePuesto.Trim = "0122187") Then
                    ' Worked case: key 3201 with DAUS 2 and DIAST 1 has 1 unexcused absence, so
                    ' the 400 is replaced by 0.
                    If mFALTAS_INJ > 0 Then
                        mCONC.Item("40B").Total = 0
                    End If
                End If
            End If
            mCONC.Item("40B").Exento = 0
            mCONC.Item("40B").Gravado = mCONC.Item("40B").Total - mCONC.Item("40B").Exento
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Attendance premium, computed in the same way as the punctuality premium but from the
    ''' PremioAsistencia parameters and item 41.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try 'p_41_PremioAsistencia
            Dim UMA_Diario As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mTecho As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mLimiteDeMonto As Double = mCONCEPTOS.Item("DNOM").Total
            'no debe pagar mas
            Dim VALOR_MAXIMO_EXENTO As Double = UMA_Diario * mLimiteDeMonto
            With mCONCEPTOS.Item("41")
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
                            .Total = UMA_Diario * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        ' For non-C categories the order is reversed compared with item 40: the
                        ' 15-day amount Sc is tried before the per-day rate Sp.
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            ' For example, Sc 300 with DVIG 15 and DAUS 0 gives 300 / 15 × 15 =
                            ' 300.
                            .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = UMA_Diario * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If
                    ' The same DNOM-based ceiling as item 40 applies, and only to derived amounts.
                    If .Total >= VALOR_MAXIMO_EXENTO Then .Total = VALOR_MAXIMO_EXENTO
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

End Class
