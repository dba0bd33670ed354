' Computes payroll perception concepts for one worker and period by reading and writing entries of
' a shared CLS_COLLECTION_CONCEPTOS keyed by concept code. Each method sets a Total, either from
' captured values (Cap1, Cap2, Cap3) or from a formula that uses the worker, the period, gPARAMS02
' and other concept totals such as DNOM, DVIG and DAUS. It then splits that Total into Exento and
' Gravado. Most methods also add to the accumulator concepts PGR1 or PGR2, so running one twice in
' a period adds twice, and inputs such as DNOM must already be filled in. Errors are shown in a
' message box and swallowed, which leaves the collection as far as the method got.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_VTA_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Total comes from Cap1 only when Capturado. Otherwise it keeps whatever value it already
    ''' held, because this method has no reset to 0 like the next ones. The whole Total goes to PGR1
    ''' and is fully Gravado: Cap1 250 gives PGR1 +250, Exento 0, Gravado 250.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If

                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With

        Catch ex As Exception
            ' The message names the method. The exception is not rethrown, and the Function
            ' returns Nothing, as every method here does.
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function

    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' Resetting first means an uncaptured concept adds 0 to PGR1 rather than a value
                ' left over from an earlier calculation.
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
    ''' Same steps as p_27D_AYUDA_TRANSPORTE_, applied to concept 27E: reset, take Cap1 if captured,
    ''' add to PGR1, all Gravado.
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
    ''' Same reset, capture, PGR1 and all-Gravado steps, applied to concept 28.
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
    ''' Same steps for concept 29. p_29_OTRAS_PERCEPCIONES_ also writes concept 29 and adds it to
    ''' PGR1, so the result depends on which of the two runs.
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
    ''' Same reset, capture, PGR1 and all-Gravado steps, applied to concept 29B.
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
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado. For example, Cap1
    ''' 0 and Cap2 500 give Total 500. If all three are zero, Total keeps its prior value.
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
    ''' When captured, Cap1 is a count of days multiplied by SueldoDiario and Cap2 is a direct
    ''' amount. When not captured, Cap1 × SueldoDiario is always used, so Cap1 15 with SueldoDiario
    ''' 200 gives 3000.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("30").Capturado Then ' si se captura como percepcion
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

                ' IIf returns Object, and it is converted to Double implicitly because Option
                ' Strict is Off. Both arms of IIf are evaluated before one is picked.
                Dim Exento_Aguinaldo As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                ' The cap and the accumulated annual exemption are compared as strings. If they
                ' are equal, nothing remains to exempt. Otherwise the accumulated amount is
                ' subtracted, and the next line floors any negative result at zero.
                If CStr(Exento_Aguinaldo) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    Exento_Aguinaldo = 0
                Else
                    Exento_Aguinaldo = Exento_Aguinaldo - mANUALES.Item("EX30").AcumuladoAnual
                End If

                Exento_Aguinaldo = IIf(Exento_Aguinaldo <= 0, 0, Exento_Aguinaldo)

                ' Example: UMA_Diario 100 gives a cap of 3000, and AcumuladoAnual 1000 leaves
                ' 2000. Total 2500 gives EX30 2000, PGR2 +500, Exento 2000 and Gravado 500. Total
                ' 1500 takes the else branch and is all exempt, adding 0 to PGR2.
                If .Item("30").Total > Exento_Aguinaldo Then
                    .Item("EX30").Total = Exento_Aguinaldo
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = Exento_Aguinaldo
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
    ''' In this method the captured Cap1 is used as an amount, not as days. PGR2 is not updated
    ''' here, unlike p_30_AGUINALDO_. EX30 always mirrors the final Exento.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' The yearly cap is 30 daily units, taken from UMA or the minimum wage
                ' according to Exento_UMA, less the exempt amount accumulated this year.
                Dim Exento_Aguinaldo As Double = CDbl(IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                Exento_Aguinaldo = Exento_Aguinaldo - mANUALES.Item("EX30").AcumuladoAnual
                Exento_Aguinaldo = IIf(Exento_Aguinaldo <= 0, 0, Exento_Aguinaldo)
                ' Dias_Mes comes from the month of FechaInicial and is used only in the bono test.
                Dim Dias_Mes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                If .Item("30").Capturado Then

                    .Item("30").Total = .Item("30").Cap1
                    ' The comparison is strict. If the remaining cap equals Total, the else branch
                    ' still gives Exento = Total and Gravado 0.
                    If Exento_Aguinaldo > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = Exento_Aguinaldo
                        .Item("30").Gravado = .Item("30").Total - Exento_Aguinaldo
                    End If
                    .Item("EX30").Total = .Item("30").Exento

                Else

                    Dim bono As Integer = 0

                    ' bono adds one day to the multiplier only when all five conditions hold. VB
                    ' And evaluates every operand, so each property is read even when an earlier
                    ' test fails.
                    If Dias_Mes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                        bono = 1
                    End If

                    ' Completed years worked plus one. A worker hired in December whose period
                    ' ends the next January gets 0 + 1 = 1.
                    Dim Antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                    ' DataTable.Select filter. Apostrophes in the worker type are doubled so that
                    ' the quoted literal in the filter expression stays intact. Antiguedad is
                    ' compared as quoted text.
                    Dim oESPEJO() As DataRow = dbTIPOSINTEGRACION.Select(
                               "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND " &
                               "antiguedad = '" & Antiguedad & "'")

                    Dim dias_aguinaldo As Double

                    ' If no row matches, dias_aguinaldo stays 0. Total is then 0, all of it
                    ' exempt, and EX30 is 0.
                    If oESPEJO.Length > 0 Then
                        ' The / operator is floating division, so a row with 15 gives 15/365 ≈
                        ' 0.0411 rather than 0.
                        dias_aguinaldo = (CInt(oESPEJO(0).Item("dias_aguinaldo")) / 365)
                    End If



                    ' Cap1 is overwritten with the daily fraction, so later readers of Cap1 see
                    ' this fraction instead of any captured input.
                    .Item("30").Cap1 = dias_aguinaldo


                    ' Example: 0.0411 × (15 DNOM + 0 DPEND + 1 bono) × SueldoDiario 200 ≈ 131.5.
                    ' The result is then split against the remaining annual cap.
                    .Item("30").Total = dias_aguinaldo * (.Item("DNOM").Total + .Item("DPEND").Total + bono) * mTRABAJADOR.SueldoDiario


                    If Exento_Aguinaldo > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = Exento_Aguinaldo
                        .Item("30").Gravado = .Item("30").Total - Exento_Aguinaldo
                    End If

                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When not captured, Total keeps its prior value. The cap is 15 daily units with no annual
    ''' accumulation subtracted: UMA_Diario 100 gives 1500, so Total 2000 gives EX31 1500, PGR2 +500
    ''' and Gravado 500.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("31").Capturado Then ' si se captura como percepcion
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

                Dim Exento_PTU1 As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                If .Item("31").Total > Exento_PTU1 Then
                    .Item("EX31").Total = Exento_PTU1
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = Exento_PTU1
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
    ''' Like p_27B_AYUDA_GASOLINA_, there is no reset, so an uncaptured 31A keeps its prior Total
    ''' before that Total is added to PGR1.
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
    ''' Cap1 takes precedence over Cap2, and both zero gives 0. An uncaptured concept keeps its
    ''' prior Total. The whole amount goes to PGR2 rather than PGR1, with nothing exempt.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If mCONCEPTOS.Item("32B").Capturado Then ' si se captura como percepcion
                    If mConceptos.Item("32B").Cap1 <> 0 Then
                        mConceptos.Item("32B").Total = mConceptos.Item("32B").Cap1
                    ElseIf mConceptos.Item("32B").Cap2 <> 0 Then
                        mConceptos.Item("32B").Total = mConceptos.Item("32B").Cap2
                    Else
                        mConceptos.Item("32B").Total = 0
                    End If
                End If

                .Item("PGR2").Total += .Item("32B").Total
                mConceptos.Item("32B").Exento = 0
                mConceptos.Item("32B").Gravado = mConceptos.Item("32B").Total - mConceptos.Item("32B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' RegionalTope and RegionalTopeIMSS evaluate the same expression, choosing UMA_Diario when
    ''' AplicaUma is exactly "SI". The cap is that daily unit times DNOM. This method does not add
    ''' to PGR1 or PGR2.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim RegionalTope As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim RegionalTopeIMSS As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim diasmensuales As Double = mCONCEPTOS.Item("DNOM").Total

            Dim Tope_Premio_puntualidad As Double = (RegionalTope) * diasmensuales

            With mCONCEPTOS

                With .Item("40")
                    If .Capturado Then ' si se captura como percepcion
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
                        ' For CategoriaFactor "C", Cp (a rate on the daily unit per day present)
                        ' is tried first, then Cc as a fixed amount. Other categories try Sp, then
                        ' Sc. If no parameter is positive, Total keeps its prior value. Example:
                        ' daily unit 100, Cp 0.1, DVIG 15 and DAUS 2 give 100 × 0.1 × 13 = 130.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                .Total = (RegionalTopeIMSS) * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            Else
                                If gPARAMS02.PremioPuntualidadCc > 0 Then
                                    .Total = gPARAMS02.PremioPuntualidadCc
                                End If
                            End If
                        Else
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = RegionalTopeIMSS * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            Else
                                If gPARAMS02.PremioPuntualidadSc > 0 Then
                                    ' Sc is prorated as a 15-day amount: Sc 300 gives 20 per day,
                                    ' times 13 days present, which is 260.
                                    .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                                End If
                            End If
                        End If
                        ' The cap applies only on the computed path, so captured amounts pass
                        ' uncapped. Example: daily unit 100 with DNOM 15 gives a cap of 1500.
                        If .Total >= Tope_Premio_puntualidad Then
                            .Total = Tope_Premio_puntualidad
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
    ''' Captured uses Cap1. Otherwise fixed amounts are chosen by ClaveCompania, ClaveSucursal and
    ''' the ClavePuesto prefix. When no rule matches, Total keeps its prior value. The result is
    ''' then added to PGR1 as fully Gravado.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else

                    ' Absences not covered by DIAST, floored at zero. For example, DAUS 2 and
                    ' DIAST 1 give 1.
                    Dim FALTAS As Double = (.Item("DAUS").Total) - (.Item("DIAST").Total)
                    FALTAS = IIf(FALTAS < 0, 0, FALTAS)

                    'SITUACION CLIENTE
                    With mTRABAJADOR
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 300
                        End If
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "187" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 2) = "32" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If
                        ' This check runs after the amounts above are set, so any FALTAS above
                        ' zero overrides them to 0 for these company 001 positions.
                        If .ClaveCompania.Trim = "001" And (Mid(.ClavePuesto.Trim, 1, 3) = "188" Or Mid(.ClavePuesto.Trim, 1, 2) = "32" Or Mid(.ClavePuesto.Trim, 1, 3) = "187") Then
                            If FALTAS > 0 Then
                                mCONCEPTOS.Item("40B").Total = 0
                            End If
                        End If
                        ' The company 005, branch 012 amount is set last and is not subject to the
                        ' FALTAS check.
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "012" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 100
                        End If
                    End With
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
    ''' Follows p_40_PremioPuntualidad for concept 41 with the PremioAsistencia parameters. The
    ''' difference is that the non-"C" branch checks Sc before Sp, the reverse of p_40.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim RegionalTope As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim RegionalTopeIMSS As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim diasmensuales As Double = mCONCEPTOS.Item("DNOM").Total

            Dim Tope_Premio_asistencia As Double = (RegionalTope) * diasmensuales

            With mCONCEPTOS

                With .Item("41")
                    If .Capturado Then ' si se captura como percepcion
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
                                .Total = (RegionalTopeIMSS) * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            Else
                                If gPARAMS02.PremioAsistenciaCc > 0 Then
                                    .Total = gPARAMS02.PremioAsistenciaCc
                                End If
                            End If
                        Else
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            Else
                                If gPARAMS02.PremioAsistenciaSp > 0 Then
                                    .Total = (RegionalTopeIMSS) * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                                End If
                            End If
                        End If

                        ' As in p_40, only computed amounts are capped at the daily unit times
                        ' DNOM. Exento is then zero and the whole Total is Gravado.
                        If .Total >= Tope_Premio_asistencia Then
                            .Total = Tope_Premio_asistencia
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
