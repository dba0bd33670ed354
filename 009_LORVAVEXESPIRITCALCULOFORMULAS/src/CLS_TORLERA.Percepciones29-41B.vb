' These methods compute individual payroll earnings for one worker and period. Each reads captured
' values (Capturado, Cap1 to Cap3) from its entry in the concept collection and writes Total,
' Exento and Gravado back onto that same entry. Several also add their taxable part into the
' running totals PGR1 or PGR2, so running a method twice for the same calculation adds its amount
' twice. Exemption caps are a number of days of gPARAMS02.UMA_Diario or SalarioMinimoDf. Errors
' are shown in a message box, and any values already written stay as they are.
Imports System.Data.SqlClient
Imports Minetraware.Windows
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.OleDb

Partial Public Class CLS_TORLERA : Implements I_FORMULARIO


    ''' <summary>
    ''' Total is reset to zero before the captured check, so an uncaptured entry yields 0. A
    ''' captured one yields Cap1. The whole amount is taxable and is added to PGR1.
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
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' There is no Capturado check and no reset. The first non-zero of Cap1, Cap2 and Cap3 becomes
    ''' Total; for example, Cap1 = 0, Cap2 = 500 and Cap3 = 200 give 500. If all three are zero, the
    ''' previous Total is kept and is still added to PGR1.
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
    ''' When captured, a non-zero Cap1 is a day count multiplied by the daily wage, and otherwise
    ''' Cap2 is taken as a direct amount. When not captured, Cap1 is used as days. The exempt part
    ''' is capped by 30 days of the base, less what EX30 has already accumulated this year.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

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

            ' For example, with a daily base of 100 the cap is 3000. If 1000 has already been
            ' exempted this year, the remaining cap is 2000.
            Dim mTOPE As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            mTOPE = mTOPE - mANUALES.Item("EX30").AcumuladoAnual
            ' Clamping the cap at zero stops an exhausted yearly exemption from producing a
            ' negative exempt amount and inflating the taxable part.
            mTOPE = IIf(mTOPE < 0, 0, mTOPE)

            ' Continuing the example, a Total of 2500 gives EX30 and Exento = 2000, Gravado = 500,
            ' and PGR2 increases by 500.
            If mCONCEPTOS.Item("30").Total > mTOPE Then
                mCONCEPTOS.Item("EX30").Total = mTOPE
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mTOPE
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' When the amount fits under the cap it is fully exempt, and PGR2 receives zero.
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
    ''' This variant caps the exemption at 30 days of the base without subtracting the yearly EX30
    ''' accumulation, and it never touches PGR2. EX30 receives the exempt amount in both branches.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim mTOPE As Double

                mTOPE = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                ' The day count of the period's starting month is used only to detect 31-day
                ' months for the extra day.
                Dim mDIASDELMES As Integer = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))

                If .Item("30").Capturado = True Then
                    .Item("30").Total = .Item("30").Cap1
                    ' The comparison is strict, so a Total equal to the cap takes the else branch.
                    ' The result is the same: the whole amount is exempt and nothing is taxable.
                    If mTOPE > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mTOPE
                        .Item("30").Gravado = .Item("30").Total - mTOPE
                    End If
                    .Item("EX30").Total = .Item("30").Exento

                Else
                    Dim mANTIGUEDAD As Integer
                    Dim mDIAEXTRA As Integer = 0

                    ' An extra paid day is added only when all five conditions hold: a 31-day
                    ' month, a period category starting with "Q", IsMesFin set, a worker type
                    ' starting with "C", and PagoConfianza enabled.
                    If mDIASDELMES = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin = True And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                        mDIAEXTRA = 1
                    End If

                    ' Completed years plus one. A hire in December with a period ending the
                    ' next January gives a seniority of 1.
                    mANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' The lookup finds the factor row for the worker type and the computed
                    ' seniority year.
                    Dim MisRegistrosI() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
                    Dim mDIASAGUINALDO As Double
                    ' With no matching row the factor stays 0, so Total becomes 0. Otherwise the
                    ' annual aguinaldo days are divided by 365 to get a per-day factor; for
                    ' example, 15 days gives about 0.0411.
                    If MisRegistrosI.Length > 0 Then mDIASAGUINALDO = CInt(MisRegistrosI(0).Item("dias_aguinaldo")) / 365

                    ' Cap1 is overwritten with the per-day factor, so after this method Cap1 holds
                    ' a fraction, not a day count or an amount.
                    .Item("30").Cap1 = mDIASAGUINALDO
                    ' With a factor of about 0.0411, DNOM = 15, DPEND = 0, one extra day and a
                    ' daily wage of 500, the result is 0.0411 × 16 × 500 ≈ 328.77.
                    .Item("30").Total = mDIASAGUINALDO * (.Item("DNOM").Total + .Item("DPEND").Total + mDIAEXTRA) * mTRAB.SueldoDiario

                    If mTOPE > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mTOPE
                        .Item("30").Gravado = .Item("30").Total - mTOPE
                    End If

                    .Item("EX30").Total = .Item("30").Exento

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When captured, the first non-zero of Cap1, Cap2 and Cap3 is used, or 0 if all are zero. When
    ''' not captured, the existing Total is kept.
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

                Dim mTOPE As Double
                ' The exempt cap is 15 days of the chosen base. There is no yearly accumulation
                ' here.
                mTOPE = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' For example, with a base of 100 the cap is 1500. A Total of 4000 gives Exento =
                ' 1500, Gravado = 2500, and PGR2 increases by 2500.
                If .Item("31").Total > mTOPE Then
                    .Item("EX31").Total = mTOPE
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = mTOPE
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
    ''' Total is not reset, so an uncaptured entry keeps its prior Total. That Total is added to
    ''' PGR1 and treated as fully taxable.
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
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured entry takes a non-zero Cap1, else Cap2, else 0. An uncaptured entry keeps its
    ''' prior Total. Either way the full amount is taxable and goes to PGR2.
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
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' The punctuality premium is either a captured amount or a configured amount prorated over the
    ''' days paid. It is capped at the daily base times those days and forced to zero by any
    ''' recorded absence or related incident. It is fully taxable and is not added to PGR1 or PGR2.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim mFALTAS As Double

                Dim mDIA_G As Double = .Item("02G").Cap1
                Dim mSEMANA_G As Double = .Item("02G").Cap2
                Dim mMES_G As Double = .Item("02G").Cap3

                Dim mDIAS_VAC As Double = .Item("DVAC").Total
                Dim mINC_EVENTU As Double = .Item("02T").Cap1
                Dim mINCAPACIDAD As Double = .Item("DINCAP").Total
                Dim mSTMP As String
                Dim mDIASNOMINA, mDIAST As Double
                Dim mDIASFALTAS As Double = 0

                mSTMP = "(cve146='" & mTRAB.Clave.Trim & "') and (fha194>='" & Format(mPER.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPER.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='I' or tipo='S')"
                mFALTAS = gdtFALTAS.Select(mSTMP).Length

                Dim mTOPE As Double = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mTOPE1 As Double = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Days paid are DNOM + DVAC + SEPD minus the DINCAP, DIASM and DIAST totals,
                ' floored at zero. For example, 7 + 0 + 0 − 1 = 6.
                mDIASFALTAS = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total

                mDIASNOMINA = .Item("DNOM").Total + .Item("DVAC").Total + .Item("SEPD").Total - mDIASFALTAS

                mDIASNOMINA = IIf(mDIASNOMINA < 0, 0, mDIASNOMINA)
                ' The ceiling is the daily base times the days paid; for example, 100 × 6 = 600.
                mDIAST = mTOPE * mDIASNOMINA
                Dim mDIVISOR As Double

                ' Configured fixed amounts are per period: 7 days when the period category starts
                ' with "S", and 15 days otherwise.
                mDIVISOR = IIf(Mid(mPER.Categoria, 1, 1) = "S", 7, 15)

                With .Item("40")
                    ' A captured entry takes the first non-zero of Cap1, Cap2 and Cap3, and is not
                    ' limited by the ceiling.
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
                        ' Keys are matched between commas, so the Trab_p_punt list needs a leading
                        ' and a trailing comma for its first and last keys to match. A listed
                        ' worker leaves the method here with Total, Exento and Gravado unchanged.
                        If InStr(gPARAMS02.Trab_p_punt, "," & mTRAB.Clave.Trim & ",") <> 0 Then Exit Function

                        ' Only one of the fixed amount and the wage factor may be set. For
                        ' example, a fixed 350 over a divisor of 7 with 6 days gives 300. If both
                        ' or neither are set, Total is not assigned and keeps its prior value.
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            If gPARAMS02.PremioPuntualidadSc > 0 And gPARAMS02.PremioPuntualidadSp = 0 Then
                                .Total = (gPARAMS02.PremioPuntualidadSc / mDIVISOR * mDIASNOMINA)
                            End If
                            If gPARAMS02.PremioPuntualidadSc = 0 And gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = (mTRAB.SueldoDiario * gPARAMS02.PremioPuntualidadSp * mDIASNOMINA)
                            End If
                        End If

                        ' The "C" category follows the same rules using the Cc and Cp parameters.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCc > 0 And gPARAMS02.PremioPuntualidadCp = 0 Then
                                .Total = (gPARAMS02.PremioPuntualidadCc / mDIVISOR * mDIASNOMINA)
                            End If
                            If gPARAMS02.PremioPuntualidadCc = 0 And gPARAMS02.PremioPuntualidadCp > 0 Then
                                .Total = (mTRAB.SueldoDiario * gPARAMS02.PremioPuntualidadCp * mDIASNOMINA)
                            End If
                        End If

                        ' The ceiling applies only to computed amounts. In the example, 300 stays
                        ' below 600.
                        If .Total >= mDIAST Then
                            .Total = mDIAST
                        End If

                    End If
                    ' Any of these conditions zeroes the premium, including a captured one: a
                    ' matching absence row, vacation days, a DINCAP total, or a positive 02T Cap1,
                    ' 02G Cap1 or 02G Cap2. For 02G Cap3, only values above 5 count.
                    If mFALTAS > 0 Or mDIAS_VAC > 0 Or
                        mINCAPACIDAD > 0 Or mINC_EVENTU > 0 Or mDIA_G > 0 Or mSEMANA_G > 0 Or mMES_G > 5 Then .Total = 0

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is not reset, so an uncaptured entry keeps its prior Total. That Total goes fully
    ''' taxable into PGR1.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("40B").Capturado = True Then
                    .Item("40B").Total = .Item("40B").Cap1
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
    ''' The attendance premium follows the same steps as the punctuality premium, using the
    ''' asistencia parameters and the Trab_p_asis exclusion list. It is not added to PGR1 or PGR2.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim mFALTAS As Double

                Dim mDIA_G As Double = .Item("02G").Cap1
                Dim mSEMANA_G As Double = .Item("02G").Cap2
                Dim mMES_G As Double = .Item("02G").Cap3

                Dim mDIAS_VAC As Double = .Item("DVAC").Total
                Dim mINC_EVENTU As Double = .Item("02T").Cap1
                ' Unlike the punctuality premium, the incapacity check here reads DINCAP.Cap1
                ' rather than DINCAP.Total.
                Dim mINCAPACIDAD As Double = .Item("DINCAP").Cap1
                Dim mSTMP As String
                Dim mDIASNOMINA, mDIAST As Double
                Dim mDIASFALTAS As Double = 0

                mSTMP = "(cve146='" & mTRAB.Clave.Trim & "') and (fha194>='" & Format(mPER.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPER.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='I' or tipo='S')"
                mFALTAS = gdtFALTAS.Select(mSTMP).Length

                Dim mTOPE As Double = IIf(.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mTOPE1 As Double = IIf(.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                mDIASFALTAS = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total

                mDIASNOMINA = .Item("DNOM").Total + .Item("DVAC").Total + .Item("SEPD").Total - mDIASFALTAS

                mDIASNOMINA = IIf(mDIASNOMINA < 0, 0, mDIASNOMINA)
                mDIAST = mTOPE * mDIASNOMINA
                Dim mDIVISOR As Double

                mDIVISOR = IIf(Mid(mPER.Categoria, 1, 1) = "S", 7, 15)

                With .Item("41")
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
                        ' A worker whose key appears between commas in Trab_p_asis leaves the
                        ' method here with the entry untouched.
                        If InStr(gPARAMS02.Trab_p_asis, "," & mTRAB.Clave.Trim & ",") <> 0 Then Exit Function

                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            If gPARAMS02.PremioAsistenciaSc > 0 And gPARAMS02.PremioAsistenciaSp = 0 Then
                                .Total = (gPARAMS02.PremioAsistenciaSc / mDIVISOR * mDIASNOMINA)
                            End If

                            If gPARAMS02.PremioAsistenciaSc = 0 And gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = (mTRAB.SueldoDiario * gPARAMS02.PremioAsistenciaSp * mDIASNOMINA)
                            End If
                        End If

                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioAsistenciaCc > 0 And gPARAMS02.PremioAsistenciaCp = 0 Then
                                .Total = (gPARAMS02.PremioAsistenciaCc / mDIVISOR * mDIASNOMINA)
                            End If

                            If gPARAMS02.PremioAsistenciaCc = 0 And gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = (mTRAB.SueldoDiario * gPARAMS02.PremioAsistenciaCp * mDIASNOMINA)
                            End If
                        End If

                        ' As with punctuality, only computed amounts are capped at the daily base
                        ' times the days paid.
                        If .Total >= mDIAST Then
                            .Total = mDIAST
                        End If

                    End If
                    ' Only absence rows, vacation days and a positive DINCAP.Cap1 zero this
                    ' premium. The 02T and 02G values read above play no part in it.
                    If mFALTAS > 0 Or mDIAS_VAC > 0 Or mINCAPACIDAD > 0 Then .Total = 0
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, a non-zero Cap2 takes precedence over Cap1. An uncaptured entry keeps its
    ''' prior Total, which goes fully taxable into PGR1.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("41A").Capturado = True Then
                    If .Item("41A").Cap2 = 0 Then
                        .Item("41A").Total = .Item("41A").Cap1
                    Else
                        .Item("41A").Total = .Item("41A").Cap2
                    End If
                End If
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured entry takes Cap1. Otherwise the prior Total is kept, and either way the amount is
    ''' added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("41B").Capturado = True Then
                    .Item("41B").Total = .Item("41B").Cap1
                End If
                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function


End Class
