' Computes one payroll perception per method for a single worker, reading and writing entries of
' the mCONCEPTOS collection by concept code. Each entry gets a Total from its captured amounts
' (Cap1–Cap3) or from a formula, then an Exento/Gravado split. Several methods also add to the
' running totals PGR1 or PGR2. Those sums are only ever increased here, so running a method twice
' on the same collection counts its amount twice. Day counts such as DNOM, DPEND, DVIG, DAUS and
' DIAST are only read, so they must be filled in before the methods that use them. Any exception
' is shown in a MessageBox and swallowed, so values written before the failure stay in the
' collection.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CONEXION.Modulo_Conexion
Imports LORVAVEX.ESPIRIT.CONEXION.MODULO_ERRORES
Imports LORVAVEX.ESPIRIT.CONSULTAS.MODULO_CONSULTAS

Partial Public Class CLS_IXLEDOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Simple captured concept: Total is Cap1 when the concept is captured and 0 otherwise, the
    ''' whole Total is added to PGR1, and nothing is exempt.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Resetting first means an uncaptured concept contributes 0 to PGR1 instead of
                ' whatever Total held from an earlier calculation.
                .Item("27B").Total = 0
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If

                ' PGR1 accumulates with +=, so it collects the Total of every method that adds to
                ' it.
                .Item("PGR1").Total += .Item("27B").Total

                ' With Exento fixed at 0, Gravado always equals Total, for example Cap1 = 250
                ' gives Total 250 and Gravado 250.
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as p_27B_AYUDA_GASOLINA_, applied to concept 27D: captured Cap1 or 0, added in
    ''' full to PGR1, fully taxable.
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
    ''' Same captured-Cap1 rule for concept 27E, with its Total added to PGR1 and Gravado equal to
    ''' Total.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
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
    ''' Same captured-Cap1 rule for concept 28, added in full to PGR1.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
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
    ''' Concept 29 is also written by p_29_OTRAS_PERCEPCIONES_, which adds its Total to PGR1 as
    ''' well.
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
    ''' Same captured-Cap1 rule for concept 29B, added in full to PGR1.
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
    ''' Takes the first nonzero of Cap1, Cap2, Cap3 without checking Capturado, so Cap1 = 0, Cap2 =
    ''' 80 gives Total 80.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' When all three captures are 0, Total is not reset and keeps the value it already
                ' had before it is added to PGR1.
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
    ''' Splits concept 30 into an exempt part, stored in EX30 and Exento, and a taxable part that is
    ''' added to PGR2. The yearly exempt ceiling is reduced by the exemption already used, as
    ''' accumulated in mANUALES.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' A captured Cap1 is a number of days times SueldoDiario, and Cap2 is a fixed
                ' amount. When neither is set, Total is 0.
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' Uncaptured entries still use Cap1 as days, so a Cap1 of 0 yields a Total of
                    ' 0.
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                Dim mEXENTO As Double

                ' Ceiling is 30 daily units: UMA_Diario when the concept's Exento_UMA flag is set,
                ' SalarioMinimoDf otherwise.
                mEXENTO = CDbl(IIf(.Item("30").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario * 30, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 30))

                ' Comparing the string forms treats values whose text matches exactly as fully
                ' used, leaving no remaining exemption.
                If CStr(mEXENTO) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    mEXENTO = 0
                Else
                    ' Remaining exemption is the ceiling minus the annual EX30 accumulated so far,
                    ' e.g. 3000 − 1000 = 2000.
                    mEXENTO -= mANUALES.Item("EX30").AcumuladoAnual
                End If

                ' A negative remainder, when more than the ceiling was already exempted, is
                ' floored to 0.
                mEXENTO = CDbl(IIf(mEXENTO <= 0, 0, mEXENTO))

                ' With 2000 remaining and Total 2500, EX30 and Exento become 2000, and 500 goes to
                ' PGR2 and Gravado. A Total at or under the remainder is fully exempt and adds 0
                ' to PGR2.
                If .Item("30").Total > mEXENTO Then
                    .Item("EX30").Total = mEXENTO
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = mEXENTO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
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
    ''' Variant for concept 30 that either takes a captured amount or derives it from a
    ''' days-per-year factor looked up by worker type and seniority. The exemption is the full
    ''' 30-unit ceiling, without the annual accumulation used by p_30_AGUINALDO_.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mEXENTO As Double
                Dim intantiguead As Integer
                Dim Conf As Integer
                Dim mDiasDePago As Integer
                Dim DiasAguinaldo As DataRow()
                Dim FactorAguinaldo As Double

                ' Exento_UMA picks the daily base before multiplying by 30, so a daily value of
                ' 100 gives a ceiling of 3000.
                mEXENTO = (CDbl(IIf(.Item("30").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf))) * 30


                ' Days in the month that contains the period's FechaInicial, e.g. 31 for a period
                ' starting in any day of March.
                mDiasDePago = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' Captured path: Cap1 is the amount itself, and Exento is the smaller of it and
                ' the ceiling. EX30 mirrors Exento in both paths.
                If .Item("30").Capturado Then
                    .Item("30").Total = .Item("30").Cap1
                    If mEXENTO > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mEXENTO
                        .Item("30").Gravado = .Item("30").Total - mEXENTO
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                Else


                    Conf = 0

                    ' One extra day (Conf = 1) applies only when all hold: a 31-day month, a
                    ' period category starting with Q, the period marked as month end, a worker
                    ' type starting with C, and the PagoConfianza parameter on.
                    If mDiasDePago = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And MOD_GLOBAL.gPARAMS02.PagoConfianza Then
                        Conf = 1
                    End If

                    ' Completed years of service, plus 1. A worker hired in December with the
                    ' period ending the next January gets 0 + 1 = 1.
                    intantiguead = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' Quotes in the worker type are doubled so the DataTable filter expression
                    ' stays valid. Seniority is compared as a quoted string.
                    DiasAguinaldo = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & intantiguead & "'")

                    ' With no matching row, FactorAguinaldo stays 0, so the computed Total is 0
                    ' and everything is exempt.
                    If DiasAguinaldo.Length > 0 Then
                        ' Days from the table are spread over 365, e.g. 15 days gives 15 / 365 ≈
                        ' 0.041096.
                        FactorAguinaldo = (CInt(DiasAguinaldo(0)("dias_aguinaldo")) / 365)
                    End If

                    ' Cap1 is overwritten with the factor, so after this call it no longer holds a
                    ' captured amount.
                    .Item("30").Cap1 = FactorAguinaldo
                    ' Factor 0.041096 × (DNOM 15 + DPEND 0 + Conf 1) × SueldoDiario 500 ≈ 328.77.
                    .Item("30").Total = FactorAguinaldo * (.Item("DNOM").Total + .Item("DPEND").Total + Conf) * mTRABAJADOR.SueldoDiario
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
    ''' Concept 31 takes the first nonzero capture, falls to 0 when captured with no amounts, and is
    ''' left unchanged when not captured.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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


                Dim mEXENTO As Double
                ' Ceiling is 15 daily units, e.g. 15 × 100 = 1500 when the daily base is 100.
                mEXENTO = CDbl(IIf(.Item("31").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario * 15, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 15))
                ' Total 1800 against a ceiling of 1500 puts 1500 in EX31 and Exento and adds 300
                ' to PGR2 and Gravado. A Total of 1200 is fully exempt and adds 0.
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
    ''' Captured-Cap1 rule for concept 31A, added in full to PGR1 and fully taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("31A").Total = 0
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
    ''' Unlike the other captured concepts, 32B is added to PGR2 rather than PGR1. When not
    ''' captured, its Total is not reset before being added.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    ' Cap1 takes precedence over Cap2. Both zero gives a Total of 0.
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
    ''' Concept 40 is either the first nonzero capture or a formula chosen by CategoriaFactor and
    ''' the PremioPuntualidad parameters. Only the formula result is capped at the daily base times
    ''' DNOM, and the whole Total is taxable.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Daily base is UMA_Diario when AplicaUma is exactly "SI", SalarioMinimoDf for any
                ' other value.
                Dim pcAUM As Double = CDbl(IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf))
                Dim vDiario As Double = CDbl(IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf))
                Dim mDias As Double = mCONCEPTOS.Item("DNOM").Total
                ' Cap on the computed amount, e.g. base 100 × DNOM 15 = 1500.
                Dim exento As Double = pcAUM * mDias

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
                        ' For category C, a positive Cp rate scales the daily base by worked days
                        ' (DVIG minus DAUS). Otherwise a positive Cc is used as a fixed amount.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If MOD_GLOBAL.gPARAMS02.PremioPuntualidadCp > 0 Then
                                ' Base 100 × rate 0.1 × (15 − 2) days = 130.
                                .Total = pcAUM * MOD_GLOBAL.gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf MOD_GLOBAL.gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = MOD_GLOBAL.gPARAMS02.PremioPuntualidadCc
                            End If
                        Else
                            ' Other categories try Sp before Sc. If both parameters are 0, Total
                            ' keeps its previous value.
                            If MOD_GLOBAL.gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = pcAUM * MOD_GLOBAL.gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf MOD_GLOBAL.gPARAMS02.PremioPuntualidadSc > 0 Then
                                ' Sc is treated as a 15-day amount: 300 / 15 × (15 − 2) days =
                                ' 260.
                                .Total = (MOD_GLOBAL.gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If

                        ' The cap applies only to formula results, so a captured amount above the
                        ' daily base times DNOM passes through unchanged.
                        If .Total >= exento Then
                            .Total = exento
                        End If
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 40B is a captured Cap1 or a fixed amount chosen by company, branch and position-key
    ''' prefix. Its Total is added in full to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim DiferetialRetrdSuspendidos As Double
                With mCONCEPTOS
                    If .Item("40B").Capturado Then
                        .Item("40B").Total = .Item("40B").Cap1
                    Else

                        ' DAUS minus DIAST, floored at 0, e.g. 3 − 1 = 2. Any positive value
                        ' cancels the amount for the company 001 positions below.
                        DiferetialRetrdSuspendidos = (.Item("DAUS").Total - .Item("DIAST").Total)
                        DiferetialRetrdSuspendidos = CDbl(IIf(DiferetialRetrdSuspendidos < 0, 0, DiferetialRetrdSuspendidos))

                        ' The conditions are evaluated in sequence, so a later matching one
                        ' overwrites an earlier result. A position key starting with 188 gets 300,
                        ' 187 gets 200, and 32 gets 200.
                        If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                            .Item("40B").Total = 300
                        End If
                        If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187" Then
                            .Item("40B").Total = 200
                        End If
                        If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Then
                            .Item("40B").Total = 200
                        End If
                        ' Zeroing comes after the amounts are set, so it cancels them for those
                        ' three prefixes whenever the floored difference is above 0.
                        If mTRABAJADOR.ClaveCompania.Trim = "001" And (Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187") Then
                            If DiferetialRetrdSuspendidos > 0 Then
                                .Item("40B").Total = 0
                            End If
                        End If
                        ' This condition requires company 005, so it never overlaps the 001 rules.
                        ' For workers matching no rule, the uncaptured Total keeps its prior
                        ' value.
                        If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                            .Item("40B").Total = 100
                        End If

                    End If
                    .Item("PGR1").Total += .Item("40B").Total

                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 41 works like p_40_PremioPuntualidad with the PremioAsistencia parameters. It
    ''' applies the same cap of the daily base times DNOM to formula results only, and leaves Exento
    ''' at 0.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                Dim pcAUM As Double = CDbl(IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf))
                Dim vDiario As Double = CDbl(IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf))
                Dim mDias As Double = mCONCEPTOS.Item("DNOM").Total
                Dim exento As Double = pcAUM * mDias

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
                        ' Category C uses Cp (daily base × rate × worked days) first, then the
                        ' fixed Cc amount.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If MOD_GLOBAL.gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = pcAUM * MOD_GLOBAL.gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf MOD_GLOBAL.gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = MOD_GLOBAL.gPARAMS02.PremioAsistenciaCc
                            End If
                        Else
                            ' For other categories the order is reversed from
                            ' p_40_PremioPuntualidad: the 15-day Sc amount is tried before the Sp
                            ' rate. For example, Sc 450 with 13 worked days gives 390.
                            If MOD_GLOBAL.gPARAMS02.PremioAsistenciaSc > 0 Then
                                .Total = (MOD_GLOBAL.gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf MOD_GLOBAL.gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = pcAUM * MOD_GLOBAL.gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If

                        ' With a daily base of 100 and DNOM 15, a formula result of 1600 is cut to
                        ' 1500. A captured amount keeps its value.
                        If .Total >= exento Then
                            .Total = exento
                        End If
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
End Class
