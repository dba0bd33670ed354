' Calculates payroll perception concepts 27B to 41 for one worker and period, working entirely on
' the shared mCONCEPTOS collection keyed by concept code. Each method takes its amount from the
' captured fields Cap1, Cap2 and Cap3 or derives it from gPARAMS02 parameters and other concept
' totals. It then writes Total and splits it into Exento and Gravado. Most methods also add to the
' running accumulators PGR1 or PGR2 with +=, so those accumulators need to start from the right
' base, and a second call for the same run adds again. Day counts such as DNOM, DPEND, DVIG, DAUS
' and DIAST are only read here, so they should hold this period's values before these methods run.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Math
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.MOD_FORMULAS
Imports LORVAVEX.ZALBENO.MOD_TABLAS
Imports MinetraCore.Globales.Calculos
Imports SelteRo.MOD_FORMULAS
Imports SelteRo.MOD_CALCULOS

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_MELTANIA
    Implements I_FORMULARIO


    '----- ASGL CONCEPTOS 27 A 53 ---------
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Every method follows this pattern: any exception is shown in a MessageBox and swallowed.
        ' Whatever was already written to the collection stays, and the function returns Nothing,
        ' so callers get results only through mCONCEPTOS.
        Try
            With mCONCEPTOS
                ' Total is not reset to zero here as it is in 27D, so when the concept is not
                ' captured it keeps whatever Total it held before the call and that value still
                ' goes into PGR1.
                If .Item("27B").Capturado = True Then .Item("27B").Total = .Item("27B").Cap1
                ' The full Total counts toward PGR1 because Exento is forced to zero on the next
                ' lines, so Gravado always equals Total.
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " + ex.Message)
        End Try
    End Function
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Clearing Total first means an uncaptured concept contributes 0 to PGR1 rather
                ' than a value left over from an earlier calculation.
                .Item("27D").Total = 0
                If .Item("27D").Capturado = True Then .Item("27D").Total = .Item("27D").Cap1
                .Item("PGR1").Total += .Item("27D").Total
                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " + ex.Message)
        End Try
    End Function

    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27E").Total = 0
                If .Item("27E").Capturado = True Then .Item("27E").Total = .Item("27E").Cap1
                .Item("PGR1").Total += .Item("27E").Total
                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " + ex.Message)
        End Try
    End Function

    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("28").Total = 0
                ' Same reset, capture, PGR1 and fully taxable steps as 27D and 27E.
                If .Item("28").Capturado = True Then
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
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29").Total = 0
                If .Item("29").Capturado = True Then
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

    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29B").Total = 0
                If .Item("29B").Capturado = True Then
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
    ''' This also writes concept 29, the same code p_29_BONO_ uses, and adds it to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capturado is not checked here. The first non-zero of Cap1, Cap2 and Cap3 becomes
                ' Total, and if all three are zero Total keeps its prior value.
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

    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Limite As Double
        Try
            With mCONCEPTOS
                'CONCEPTO 30
                If .Item("30").Capturado = True Then
                    ' When captured, Cap1 is a number of days multiplied by the daily salary, and
                    ' Cap2 is a direct amount used only when Cap1 is zero.
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario

                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' When not captured, Cap1 is still read as days. For example, 10 days at a
                    ' SueldoDiario of 400 gives 4000.
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                ' The yearly exemption cap is 30 days of either UMA_Diario or SalarioMinimoDf,
                ' chosen by the concept's Exento_UMA flag.
                Limite = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' The cap and the EX30 annual accumulation are compared by their text forms. An
                ' exact textual match leaves no exemption, and otherwise the already exempted
                ' amount is subtracted.
                If (CStr(Limite) = CStr(mANUALES.Item("EX30").AcumuladoAnual)) Then
                    Limite = 0
                Else
                    Limite = Limite - mANUALES.Item("EX30").AcumuladoAnual
                End If
                ' The remaining cap is floored at zero so an accumulation above the cap cannot
                ' produce a negative exemption.
                Limite = IIf((Limite <= 0), 0, Limite)
                ' With a daily value of 100 the cap is 3000. After 1000 already exempted this year
                ' it is 2000, so a Total of 2500 gives EX30 = 2000, Exento = 2000, Gravado = 500,
                ' and PGR2 grows by 500.
                If (.Item("30").Total > Limite) Then
                    .Item("EX30").Total = Limite
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = Limite
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' Within the cap everything is exempt, so the amount added to PGR2 here is
                    ' zero.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " + ex.Message)
        End Try
    End Function

    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim DIAS_MES, ANTIGUEDAD As Integer
        Dim FACTOR_AGUINALDO As Double
        Dim LIMITE_AGUINALDO As Double
        Dim drs() As DataRow
        Dim mIMSS_PAG As Integer
        Try
            With mCONCEPTOS
                ' This limit is 30 days of UMA or minimum wage, less what EX30 has already
                ' exempted this year, floored at zero. PGR2 is not updated in this method.
                LIMITE_AGUINALDO = CDbl(IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30 - mANUALES.Item("EX30").AcumuladoAnual
                If LIMITE_AGUINALDO < 0 Then LIMITE_AGUINALDO = 0
                ' Days in the month of the period's start date. This is used only to decide
                ' whether an extra day is paid below.
                DIAS_MES = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                'CONCEPTO 30
                If .Item("30").Capturado = True Then
                    ' A captured Cap1 is taken as the amount itself, unlike p_30_AGUINALDO_ where
                    ' Cap1 is days.
                    .Item("30").Total = .Item("30").Cap1
                    ' Strictly greater, so a Total equal to the limit falls to the Else branch,
                    ' which yields the same split: all exempt, nothing taxable.
                    If (LIMITE_AGUINALDO > .Item("30").Total) Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = LIMITE_AGUINALDO
                        .Item("30").Gravado = .Item("30").Total - LIMITE_AGUINALDO
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    mIMSS_PAG = 0
                    ' One extra paid day is added only when all five conditions hold: a 31-day
                    ' month, a category starting with Q, the month-end period, a worker type
                    ' starting with C, and the PagoConfianza parameter on.
                    If DIAS_MES = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                        mIMSS_PAG = 1
                    End If
                    ' DateDiff by year counts calendar-year boundaries crossed, not completed
                    ' years, plus one. A worker hired in December whose period ends the following
                    ' January gets 2.
                    ANTIGUEDAD = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' Single quotes in the worker type are doubled so the DataTable filter
                    ' expression stays valid. Seniority is compared as a quoted value against the
                    ' antiguedad column.
                    drs = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") + "' AND antiguedad = '" & ANTIGUEDAD & "'")
                    If drs.Length > 0 Then
                        ' Only the first matching row is used. If none matches, FACTOR_AGUINALDO
                        ' stays at its default of 0 and Total becomes 0.
                        FACTOR_AGUINALDO = CInt(drs(0).Item("dias_aguinaldo")) / 365
                    End If

                    ' Cap1 is overwritten with the daily factor, so after this call it no longer
                    ' holds a captured value.
                    .Item("30").Cap1 = FACTOR_AGUINALDO
                    ' For example, 15 bonus days gives 15/365. With DNOM 15, DPEND 0 and the extra
                    ' day, that is 16 days; at a SueldoDiario of 500 the result is 15/365 × 16 ×
                    ' 500 ≈ 328.77.
                    .Item("30").Total = FACTOR_AGUINALDO * (.Item("DNOM").Total + .Item("DPEND").Total + mIMSS_PAG) * mTRABAJADOR.SueldoDiario
                    If (LIMITE_AGUINALDO > .Item("30").Total) Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = LIMITE_AGUINALDO
                        .Item("30").Gravado = .Item("30").Total - LIMITE_AGUINALDO
                    End If
                    ' EX30 receives this period's exempt part. PGR2 is not touched in this method.
                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " + ex.Message)
        End Try
    End Function

    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Limite As Double
        Try
            With mCONCEPTOS
                'CONCEPTO 31
                If .Item("31").Capturado = True Then
                    ' When not captured, Total is left as it was, and the limit logic below still
                    ' runs on that value.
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
                ' The PTU exemption is a flat 15 days of UMA_Diario or SalarioMinimoDf, with no
                ' annual accumulation subtracted, unlike concept 30.
                Limite = IIf(.Item("31").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' With a daily value of 100 the limit is 1500, so a Total of 2000 gives EX31 =
                ' 1500, Gravado = 500, and PGR2 grows by 500. A Total of 1200 is fully exempt and
                ' adds nothing.
                If (.Item("31").Total > Limite) Then
                    .Item("EX31").Total = Limite
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = Limite
                    .Item("31").Gravado = (.Item("31").Total - .Item("31").Exento)
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = (.Item("31").Total - .Item("31").Exento)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " + ex.Message)
        End Try
    End Function
    'termina 30 y 31
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' If not captured, Total is not reset and its prior value is still added to PGR1.
                If .Item("31A").Capturado = True Then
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
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The With block is opened but the collection is also named explicitly. Both forms
                ' refer to the same mCONCEPTOS object.
                If mCONCEPTOS.Item("32B").Capturado = True Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
                ' Unlike concepts 30 and 31, the whole Total goes to PGR2, since Exento is zero
                ' and nothing is set aside as exempt.
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " + ex.Message)
        End Try
    End Function


    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mC As CLS_CONCEPTO
        Try
            ' The daily reference value is UMA_Diario when the concept's AplicaUma text is exactly
            ' "SI" and the minimum wage otherwise.
            Dim Valor_UMAorSMG As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Valor_uma2 As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Dias_Nom_Real As Double = mCONCEPTOS.Item("DNOM").Total ' AQUI SE ENTIENDE QUE EL CA 'DNOM the dias de pago nomnal
            ' Ceiling for the derived premium: daily reference value times DNOM days. With 100 and
            ' 15 days it is 1500.
            Dim ExAcu_Prom As Double = (Valor_UMAorSMG * Dias_Nom_Real)
            mC = mCONCEPTOS.Item("40")
            With mC
                ' Captured values take priority in the order Cap1, Cap2, Cap3, and the ceiling is
                ' not applied to them.
                If .Capturado = True Then
                    'EL CONCEPTO está CAPTURADO
                    If .Cap1 <> 0 Then
                        'EL CONCEPTO ESTA CAPTURADO POR % DECIMAL
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        'EL CONCEPTO ESTA CAPTURADO CON IMPORTE
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        'por el momeno para que reconozca la division entre 15
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    'EL CONCEPTO NO está CAPTURADO
                    If (mTRABAJADOR.CategoriaFactor.Trim() = "C") Then
                        ' Category C workers use a daily factor (Cp) multiplied by the reference
                        ' value and by the days DVIG minus DAUS, or a fixed amount (Cc) if only
                        ' that is set. If neither is positive, Total keeps its prior value.
                        If (gPARAMS02.PremioPuntualidadCp > 0) Then
                            .Total = Valor_UMAorSMG * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf (gPARAMS02.PremioPuntualidadCc > 0) Then
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    Else
                        If (gPARAMS02.PremioPuntualidadSp > 0) Then
                            ' For other workers the factor (Sp) is tried before the per-15-days
                            ' amount (Sc). In p_41 the order is reversed. For example, 100 × 0.1 ×
                            ' (15 − 1) = 140.
                            .Total = Valor_UMAorSMG * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf (gPARAMS02.PremioPuntualidadSc > 0) Then
                            ' Sc is treated as an amount for 15 days and prorated by the days
                            ' worked. An Sc of 300 with 13 days gives 260.
                            .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If
                    ' Only derived amounts are capped, so 140 stays 140 when the ceiling is 1500,
                    ' and 2000 would become 1500.
                    If .Total >= ExAcu_Prom Then
                        'EXCENTO PROMEDIO*DIAS_NOM_PAGO
                        .Total = ExAcu_Prom
                    End If
                End If
                'LA EXENCION YA ESTA REFLEJADA EN EL CONCEPTO
                .Exento = 0
                ' The whole premium is taxable here, and nothing is added to PGR1 or PGR2 by this
                ' method.
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " + ex.Message)
        End Try
    End Function
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim NETO_DIA As Double
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado = True Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    'SI NO ESTA CAPTURADO APLICA LA COMBINACIONES EXISTENTES PARA EL IMPORTE
                    NETO_DIA = .Item("DAUS").Total - .Item("DIAST").Total

                    ' NETO_DIA is DAUS minus DIAST, floored at zero. A positive value cancels the
                    ' company 001 premiums below.
                    NETO_DIA = IIf(NETO_DIA < 0, 0, NETO_DIA)
                    ' Positions are matched by the prefix of the trimmed ClavePuesto (Mid is
                    ' 1-based). Later If blocks can overwrite earlier ones, so their order
                    ' matters.
                    If (mTRABAJADOR.ClaveCompania.Trim() = "001" And (Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188")) Then
                        .Item("40B").Total = 300
                    End If
                    If (mTRABAJADOR.ClaveCompania.Trim() = "001" And (Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187")) Then
                        .Item("40B").Total = 200
                    End If
                    If (mTRABAJADOR.ClaveCompania.Trim() = "001" And (Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32")) Then
                        .Item("40B").Total = 200
                    End If
                    ' For company 001 positions starting with 188, 187 or 32, any positive
                    ' NETO_DIA zeroes the premium set just above.
                    If (mTRABAJADOR.ClaveCompania.Trim() = "001" And (Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187") AndAlso NETO_DIA > 0) Then
                        .Item("40B").Total = 0
                    End If
                    ' This rule is independent of NETO_DIA. If no rule matches, Total keeps its
                    ' prior value, which is still added to PGR1.
                    If (mTRABAJADOR.ClaveCompania.Trim() = "005" And mTRABAJADOR.ClaveSucursal.Trim() = "012" And (Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188")) Then
                        .Item("40B").Total = 100
                    End If

                End If
                ' The captured or derived amount goes into PGR1 in full and is entirely taxable.
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " + ex.Message)
        End Try
    End Function


    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mC As CLS_CONCEPTO
        Try
            Dim Valor_UMAorSMG As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Valor_uma2 As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Dias_Nom_Real As Double = mCONCEPTOS.Item("DNOM").Total ' AQUI SE ENTIENDE QUE EL CA 'DNOM the dias de pago nomnal
            Dim ExAcu_Prom As Double = (Valor_UMAorSMG * Dias_Nom_Real)
            mC = mCONCEPTOS.Item("41")
            With mC
                If .Capturado = True Then
                    'EL CONCEPTO está CAPTURADO
                    If .Cap1 <> 0 Then
                        'EL CONCEPTO ESTA CAPTURADO POR % DECIMAL
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        'EL CONCEPTO ESTA CAPTURADO CON IMPORTE
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        'por el momeno para que reconozca la division entre 15
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    'EL CONCEPTO NO está CAPTURADO
                    If (mTRABAJADOR.CategoriaFactor.Trim() = "C") Then
                        ' Same flow as p_40 using the PremioAsistencia parameters, and likewise it
                        ' neither adds to PGR1 nor PGR2.
                        If (gPARAMS02.PremioAsistenciaCp > 0) Then
                            .Total = Valor_UMAorSMG * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf (gPARAMS02.PremioAsistenciaCc > 0) Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        ' For non-C workers the per-15-days amount Sc is checked before the factor
                        ' Sp, the opposite of p_40. When both are positive, Sc decides.
                        If (gPARAMS02.PremioAsistenciaSc > 0) Then
                            .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf (gPARAMS02.PremioAsistenciaSp > 0) Then
                            .Total = Valor_UMAorSMG * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If
                    ' With a reference value of 100 and DNOM 15 the ceiling is 1500, so a derived
                    ' 260 passes unchanged.
                    If .Total >= ExAcu_Prom Then
                        'EXCENTO PROMEDIO*DIAS_NOM_PAGO
                        .Total = ExAcu_Prom
                    End If
                End If
                ' Exento is zero, so the full premium is reported as taxable.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " + ex.Message)
        End Try
    End Function


End Class
End Namespace
