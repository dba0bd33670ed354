' Calculates payroll perception concepts for one worker and one period by writing Total, Exento
' and Gravado on entries of a concept collection keyed by string codes. Most methods take a
' captured amount (Cap1, or the first non-zero of Cap1 to Cap3) as Total and add it to the
' accumulator entry "PGR1" or "PGR2" with the whole amount taxable. The aguinaldo and PTU methods
' instead cap the exempt part at a multiple of a daily base from gPARAMS02, chosen by each
' concept's Exento_UMA flag, and mirror that exempt part in a companion "EX" entry. Accumulators
' are raised with +=, so calling a method twice on the same collection adds its amount twice.
' Errors are shown in a message box and not rethrown, so entries already written before the
' failure keep their new values.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_VTA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Total is not reset before the Capturado check, so when the concept is not captured the Total
    ''' already held by the "27B" entry is what gets added to PGR1.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27B").Capturado = True Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                ' PGR1 gathers the fully taxable perceptions; this line runs whether or not the
                ' concept was captured.
                .Item("PGR1").Total += .Item("27B").Total
                ' With Exento forced to zero, Gravado always equals Total, so the whole payment is
                ' taxable.
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is reset first so an uncaptured concept adds nothing: with Capturado False and an old
    ''' Total of 500, Total becomes 0 and PGR1 is unchanged.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27D").Total = 0
                If .Item("27D").Capturado = True Then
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

    ''' <summary>
    ''' Same reset, capture and PGR1 pattern as p_27D_AYUDA_TRANSPORTE_, applied to the "27E" entry.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27E").Total = 0
                If .Item("27E").Capturado = True Then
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
    ''' <summary>
    ''' Same reset, capture and PGR1 pattern, applied to the "28" entry.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("28").Total = 0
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
    ''' <summary>
    ''' Same reset, capture and PGR1 pattern, applied to the "29" entry.
    ''' </summary>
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
    ''' <summary>
    ''' Same reset, capture and PGR1 pattern, applied to the "29B" entry.
    ''' </summary>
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
    ''' Works on the same "29" entry as p_29_BONO_ but ignores Capturado and has no reset, so if
    ''' Cap1, Cap2 and Cap3 are all zero the previous Total is kept; running both methods on one
    ''' collection adds "29" to PGR1 twice.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The first non-zero capture wins: Cap1 0, Cap2 250, Cap3 100 gives Total 250.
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
    ''' When captured, Cap1 is multiplied by the worker's SueldoDiario and Cap2 is taken as a plain
    ''' amount; when not captured, Cap1 times SueldoDiario is used even if Cap1 is zero.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mEXENTO As Double
            If mCONCEPTOS.Item("30").Capturado = True Then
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

            ' The exempt ceiling is 30 times UMA_Diario when the concept's Exento_UMA is set,
            ' otherwise 30 times SalarioMinimoDf.
            mEXENTO = IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' The ceiling is reduced by the exempt aguinaldo already accumulated this year in
            ' mANUALES "EX30"; when the two print the same as strings the remaining exemption is
            ' zero. With ceiling 3000 and 1200 accumulated, 1800 remains.
            If CStr(mEXENTO) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                mEXENTO = 0
            Else
                mEXENTO -= mANUALES.Item("EX30").AcumuladoAnual
            End If
            ' An accumulation above the ceiling leaves a negative remainder (ceiling 3000,
            ' accumulated 3500 gives -500), which is clamped to zero so no exemption is granted.
            mEXENTO = IIf(mEXENTO <= 0, 0, mEXENTO)
            ' With Total 2500 and 1800 exemption left, EX30 and Exento become 1800, and PGR2 and
            ' Gravado both get 700.
            If mCONCEPTOS.Item("30").Total > mEXENTO Then
                mCONCEPTOS.Item("EX30").Total = mEXENTO
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mEXENTO
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' The whole aguinaldo fits in the remaining exemption, so EX30 equals Total and
                ' both PGR2's increase and Gravado are zero.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike p_30_AGUINALDO_, the 30-times-base ceiling is not reduced by the annual accumulation,
    ''' and nothing is added to PGR2; only Exento, Gravado and EX30 are set. A captured Cap1 is the
    ''' amount itself, otherwise it is derived from a seniority table.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mEXENTO As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                ' Days in the month of the period's start date; it is used only for the extra-day
                ' rule below.
                Dim mDIASDELMES As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                If .Item("30").Capturado = True Then
                    .Item("30").Total = .Item("30").Cap1
                    ' The split keeps Exento at or below the ceiling and Gravado the rest, so
                    ' Exento plus Gravado always equals Total.
                    If mEXENTO > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mEXENTO
                        .Item("30").Gravado = .Item("30").Total - mEXENTO
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    Dim mANTIGUEDAD As Integer
                    Dim mDOBLE_ANT As Integer = 0
                    Dim mDIAS_AGUINALDO As Integer
                    Dim mFACTOR_AGUINALDO As Double
                    ' One extra day is paid only when the month has 31 days, the period category
                    ' starts with "Q", the period closes the month, the worker type starts with
                    ' "C" and gPARAMS02.PagoConfianza is on.
                    If mDIASDELMES = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True _
                        And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                        mDOBLE_ANT = 1
                    End If
                    ' Completed years of service plus one, so the first year is 1 and a December
                    ' hire with a period ending the next January looks up seniority 1.
                    mANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    'Buscando Factor de Antiguedad en TABLA
                    Dim mRowAux() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & mANTIGUEDAD & "'")
                    ' If no table row matches the worker type and seniority, mFACTOR_AGUINALDO
                    ' stays 0, so both Cap1 and Total below become 0.
                    If mRowAux.Length > 0 Then
                        mDIAS_AGUINALDO = mRowAux(0).Item("dias_aguinaldo")
                        ' Yearly aguinaldo days are turned into a per-day share of the year: 15
                        ' days gives 15/365, about 0.0411.
                        mFACTOR_AGUINALDO = mDIAS_AGUINALDO / 365
                    End If
                    ' Cap1 is overwritten with the factor, so after this call Cap1 holds a rate,
                    ' not an amount.
                    .Item("30").Cap1 = mFACTOR_AGUINALDO
                    ' Example: factor 15/365, DNOM 15, DPEND 0, extra day 1 and SueldoDiario 400
                    ' give 15/365 × 16 × 400, about 263.01.
                    .Item("30").Total = mFACTOR_AGUINALDO * (.Item("DNOM").Total + .Item("DPEND").Total + mDOBLE_ANT) * mTRABAJADOR.SueldoDiario
                    ' Same ceiling split as the captured branch; e.g. a ceiling of 3000 leaves
                    ' 263.01 fully exempt with Gravado 0.
                    If mEXENTO > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mEXENTO
                        .Item("30").Gravado = .Item("30").Total - mEXENTO
                    End If
                    ' EX30 mirrors the exempt part so it can be summed into the annual
                    ' accumulation that p_30_AGUINALDO_ reads.
                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, the Total already held by "31" is kept and still split against the
    ''' exemption. The exempt ceiling is not reduced by any annual accumulation.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
                        .Item("31").Total = 0
                    End If
                End If
                ' The ceiling is 15 times the chosen daily base; with a base of 100 it is 1500, so
                ' a Total of 2000 gives EX31 1500, with 500 added to PGR2 and Gravado 500.
                Dim mEXENTO As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("31").Total > mEXENTO Then
                    .Item("EX31").Total = mEXENTO
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = mEXENTO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Like p_27B_AYUDA_GASOLINA_, Total is not reset, so an uncaptured entry adds its existing
    ''' Total to PGR1.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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
    ''' <summary>
    ''' Only Cap1 and Cap2 are checked, and the whole Total goes to PGR2 rather than PGR1, still
    ''' fully taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado = True Then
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
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The result stays on entry "40" and is not added to PGR1 or PGR2. Captured amounts are used
    ''' as given; computed amounts are capped at the daily base times the nominal days.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' An AplicaUma of exactly "SI" selects UMA_Diario; any other value selects
            ' SalarioMinimoDf.
            Dim mTOPE_UMA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mTOPE_UMA_MAS10 As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mDiasNominales As Double = mCONCEPTOS.Item("DNOM").Total
            ' Cap example: a base of 100 and DNOM 15 give a cap of 1500.
            Dim mTOPE_PREMIO As Double = mTOPE_UMA * mDiasNominales
            With mCONCEPTOS.Item("40")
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
                    ' For category "C", a positive PremioPuntualidadCp is multiplied by the base
                    ' and by the days in force minus absences; otherwise a positive
                    ' PremioPuntualidadCc is a flat amount. If neither is positive, Total keeps
                    ' its previous value.
                    If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            .Total = mTOPE_UMA * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = mTOPE_UMA * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            ' PremioPuntualidadSc is spread over 15 days and paid per day worked:
                            ' 300 with DVIG 15 and DAUS 1 gives 20 × 14 = 280.
                            .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If
                    ' The cap applies only to computed amounts; it is set inside the uncaptured
                    ' branch, so captured amounts pass unchanged.
                    If .Total >= mTOPE_PREMIO Then
                        .Total = mTOPE_PREMIO
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uncaptured amounts come from fixed company, branch and position codes, and the rules run in
    ''' order so a later match overrides an earlier one. If no rule matches, Total keeps its
    ''' previous value. Unlike "40", the result is added to PGR1.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado = True Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    ' Absences beyond the DIAST days, clamped at zero; any positive value cancels
                    ' the prize for company "001" positions below.
                    Dim mAuxiliar As Double = .Item("DAUS").Total - .Item("DIAST").Total
                    mAuxiliar = IIf(mAuxiliar < 0, 0, mAuxiliar)
                    If mTRABAJADOR.ClaveCompania.Trim() = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim(), 1, 3) = "188" Then
                        .Item("40B").Total = 300
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim() = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim(), 1, 3) = "187" Then
                        .Item("40B").Total = 200
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim() = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim(), 1, 2) = "32" Then
                        .Item("40B").Total = 200
                    End If
                    ' Example: company "001", position starting "188" and DAUS 3 with DIAST 1
                    ' first gets 300, then this rule resets it to 0.
                    If mTRABAJADOR.ClaveCompania.Trim() = "001" And (Mid(mTRABAJADOR.ClavePuesto.Trim(), 1, 3) = "188" Or Mid(mTRABAJADOR.ClavePuesto.Trim(), 1, 2) = "32" Or Mid(mTRABAJADOR.ClavePuesto.Trim(), 1, 3) = "187") AndAlso mAuxiliar > 0 Then
                        .Item("40B").Total = 0
                    End If
                    ' Company "005", branch "012" and position "188" gets 100 with no absence
                    ' check, since the zeroing rule above covers only company "001".
                    If mTRABAJADOR.ClaveCompania.Trim() = "005" And mTRABAJADOR.ClaveSucursal.Trim() = "012" And Mid(mTRABAJADOR.ClavePuesto.Trim(), 1, 3) = "188" Then
                        .Item("40B").Total = 100
                    End If
                End If

                ' The whole 40B amount, captured or computed, joins the taxable PGR1 total.
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as p_40_PremioPuntualidad with the PremioAsistencia parameters and entry "41". For
    ''' categories other than "C" it tries the per-15-days amount Sc before the base-rate Sp, the
    ''' reverse of the punctuality order.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTOPE_UMA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mTOPE_UMA_MAS10 As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mDiasNominales As Double = mCONCEPTOS.Item("DNOM").Total
            Dim mTOPE_ASISTENCIA As Double = mTOPE_UMA * mDiasNominales
            With mCONCEPTOS.Item("41")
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
                    If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            .Total = mTOPE_UMA * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            ' PremioAsistenciaSc 450 with DVIG 15 and DAUS 0 gives 30 × 15 = 450.
                            .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = mTOPE_UMA * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If
                    ' A base of 100 and DNOM 15 cap the computed prize at 1500. As in
                    ' p_40_PremioPuntualidad, the result is not added to PGR1.
                    If .Total >= mTOPE_ASISTENCIA Then
                        .Total = mTOPE_ASISTENCIA
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " + ex.Message)
        End Try
    End Function

End Class
