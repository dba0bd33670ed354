' Calculates a run of payroll concepts held in the shared CLS_COLLECTION_CONCEPTOS. Each method
' reads capture fields (Capturado, Cap1, Cap2, Cap3) and the worker's SueldoDiario, then writes
' Total, Exento and Gravado on its own item and adds into shared items such as "PGR1", "EX17" and
' "EXEN". The methods talk to each other only through those items: p_20_VACACIONES_ and
' p_20A_VAC_NO_DISF_ fill the "20" and "20A" days and amounts that p_20B_GRATIF_X_VACACIONES and
' the "21" methods later read, so those results depend on the earlier ones having run first.
' Exemption caps come from gPARAMS02, switching between UMA_Diario and SalarioMinimoDf per
' concept. The Functions declare no return type and return nothing, so all output lives in the
' items; any exception is shown in a MessageBox prefixed with the method name and swallowed,
' leaving whatever items were already written.
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_TORVAVEX
    Implements I_FORMULARIO


    ''' <summary>
    ''' Splits "17A" into Exento and Gravado: Exento is half of Total, capped at five daily units
    ''' when Cap1 is below 2 and ten otherwise. Example with a unit of 100: Cap1 = 3 and
    ''' SueldoDiario = 800 give Total 2400, half 1200 and cap 1000, so Exento is 1000 and Gravado
    ''' 1400.
    ''' </summary>
    Public Function P_17A_DESC_FECT_X_VAC_SDO(mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              mSALDOS As CLS_SALDOS_COLLECTION,
                                              mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' AplicaUma must be exactly "SI" to use UMA_Diario; any other text, including
                ' lowercase, falls back to SalarioMinimoDf. IIf evaluates both arguments, so both
                ' parameters are read either way.
                Dim mExentoCantidadXConcepto As Double = IIf(.Item("17A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Only a captured entry recomputes Total, from Cap1 days times SueldoDiario;
                ' otherwise the Total already on the item is split as it stands. "DFXV" is
                ' overwritten with the day count, not added to.
                If .Item("17A").Capturado Then
                    .Item("17A").Total = .Item("17A").Cap1 * mTRABajador.SueldoDiario
                    .Item("DFXV").Total = .Item("17A").Cap1
                End If

                ' Reset first so a zero Total leaves Exento and Gravado at 0 rather than values
                ' from an earlier pass.
                .Item("17A").Exento = 0
                .Item("17A").Gravado = 0
                If .Item("17A").Total <> 0 Then
                    If .Item("17A").Cap1 < 2 Then
                        If .Item("17A").Total / 2 > (mExentoCantidadXConcepto * 5) Then
                            .Item("17A").Exento = mExentoCantidadXConcepto * 5
                        Else
                            .Item("17A").Exento = .Item("17A").Total / 2
                        End If
                    Else
                        If .Item("17A").Total / 2 > (mExentoCantidadXConcepto * 10) Then
                            .Item("17A").Exento = mExentoCantidadXConcepto * 10
                        Else
                            .Item("17A").Exento = .Item("17A").Total / 2
                        End If
                    End If
                    ' "EX17" is added to and never reset here, so it collects the Exento of both
                    ' "17A" and "17B".
                    .Item("EX17").Total += .Item("17A").Exento
                    .Item("17A").Gravado = .Item("17A").Total - .Item("17A").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("P_17A_DESC_FECT_X_VAC_SDO : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same half-of-Total split and five-or-ten cap as "17A", but a captured Cap1 is taken as the
    ''' amount itself, and the captured Total is also added to "PGR1". Uncaptured, Total is left as
    ''' found and nothing is added to "PGR1".
    ''' </summary>
    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(mTRABAJADOR As CLS_TRABAJADORc,
                                                     mPERIODO As CLS_PERIODO,
                                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mExentoCantidadXConcepto As Double = IIf(.Item("17B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                    .Item("PGR1").Total += .Item("17B").Total
                End If

                .Item("17B").Exento = 0
                .Item("17B").Gravado = 0
                ' Cap1, which here is the captured amount, picks the cap: any amount of 2 or more
                ' takes the ten-unit limit, and only an amount below 2 takes five.
                If .Item("17B").Total <> 0 Then
                    If .Item("17B").Cap1 < 2 Then
                        If .Item("17B").Total / 2 > (mExentoCantidadXConcepto * 5) Then
                            .Item("17B").Exento = mExentoCantidadXConcepto * 5
                        Else
                            .Item("17B").Exento = .Item("17B").Total / 2
                        End If
                    Else
                        If .Item("17B").Total / 2 > (mExentoCantidadXConcepto * 10) Then
                            .Item("17B").Exento = mExentoCantidadXConcepto * 10
                        Else
                            .Item("17B").Exento = .Item("17B").Total / 2
                        End If
                    End If
                    .Item("EX17").Total += .Item("17B").Exento
                    .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Runs with no Capturado check, so "18" is recomputed and added to "PGR1" on every call.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mExentoCantidadXConcepto As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                    ' Cap1 days are paid at double SueldoDiario, plus Cap2 as a flat amount.
                    ' Example: Cap1 = 1, SueldoDiario = 300 and Cap2 = 50 give 650; half is 325,
                    ' under a five-unit cap of 500 at a unit of 100, so Exento is 325 and Gravado
                    ' 325.
                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total

                    .Item("18").Exento = 0
                    If (.Item("18").Cap1 < 2) Then
                        If .Item("18").Total / 2 > (mExentoCantidadXConcepto * 5) Then
                            .Item("18").Exento = mExentoCantidadXConcepto * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > (mExentoCantidadXConcepto * 10) Then
                            .Item("18").Exento = mExentoCantidadXConcepto * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                    ' Unlike "EX17", "EX18" is assigned rather than added to, so it holds only
                    ' this call's Exento.
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Works from either Cap2 or Cap1 days, with Cap2 winning when both are set. Total is days
    ''' times SueldoDiario times gPARAMS02.PrimaDominical, and Exento is the lesser of Total and one
    ''' daily unit per day. Nothing here adds to "PGR1".
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' With Cap1 and Cap2 both zero but Capturado true, neither inner branch runs
                    ' and the item keeps its previous values.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ' This concept picks its unit from the Boolean Exento_UMA rather than
                            ' the AplicaUma text used by "17A", "17B" and "18".
                            Dim mExentoConcepto As Double = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Example: Cap2 = 2, SueldoDiario = 400 and PrimaDominical = 0.25 give
                            ' Total 200; with a unit of 150 the cap is 300, so all 200 is Exento
                            ' and Gravado is 0.
                            If .Item("19").Total > (mExentoConcepto * .Item("19").Cap2) Then
                                .Item("EX19").Total = (mExentoConcepto * .Item("19").Cap2)
                                .Item("19").Exento = (mExentoConcepto * .Item("19").Cap2)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If

                        ' The exclusions below apply only on the Cap1 path; a Cap2 entry is paid
                        ' regardless of worker type, department, position or rest day.
                        ElseIf .Item("19").Cap1 <> 0 Then

                            ' The needle is the trimmed code wrapped in commas, so the parameter
                            ' list needs a comma before and after every code, as in ",A1,B2,", for
                            ' its first and last entries to match. InStr returns a position, and
                            ' any nonzero position counts as True.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                                ' An excluded worker gets Capturado cleared, and the method exits
                                ' before Total, Exento, Gravado or "EX19" are touched, so they
                                ' keep their earlier values.
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Workers whose first or second rest day is exactly "DOMINGO" after
                            ' trimming are excluded the same way.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            Dim mExentoCantidadXConcepto As Double = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (mExentoCantidadXConcepto * .Item("19").Cap1) Then
                                .Item("EX19").Total = (mExentoCantidadXConcepto * .Item("19").Cap1)
                                .Item("19").Exento = (mExentoCantidadXConcepto * .Item("19").Cap1)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fills "20" from captured days (Cap1, also copied into both Cap1 and Total of "DVAC"), from a
    ''' captured amount (Cap2), or, when uncaptured, from the day count already in "DVAC".Total. The
    ''' whole Total goes to "PGR1" and, with Exento fixed at 0, into Gravado.
    ''' </summary>
    Public Function p_20_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mVacaciones As Double = 0
                        Dim mVacacionesProporcional As Double = 0
                        If .Item("20").Capturado Then
                            If .Item("20").Cap1 <> 0 Then
                                .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                                .Item("DVAC").Cap1 = .Item("20").Cap1
                                .Item("DVAC").Total = .Item("20").Cap1
                            ' Captured with both Cap1 and Cap2 zero leaves Total untouched, and
                            ' that old Total is still added to "PGR1" below.
                            ElseIf .Item("20").Cap2 <> 0 Then
                                .Item("20").Total = .Item("20").Cap2
                            End If
                        Else
                            ' Example: "DVAC".Total = 6 and SueldoDiario = 300 give Total 1800,
                            ' with Cap1 set to 6 and Cap2 to 0.
                            If .Item("DVAC").Total > 0 Then
                                mVacaciones = .Item("DVAC").Total
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                                    .Item("20").Total = mTRABAJADOR.SueldoDiario * mVacaciones
                                    .Item("20").Cap1 = mVacaciones
                                    .Item("20").Cap2 = mVacacionesProporcional
                                Else
                                    mVacacionesProporcional = 0
                                    .Item("20").Total = mTRABAJADOR.SueldoDiario * mVacaciones
                                    .Item("20").Cap1 = mVacaciones
                                    .Item("20").Cap2 = mVacacionesProporcional
                                End If
                            Else
                                ' With no days in "DVAC", the item is zeroed so
                                ' p_20B_GRATIF_X_VACACIONES and the "21" methods read 0 days from
                                ' it.
                                .Item("20").Total = 0
                                .Item("20").Cap1 = 0
                                .Item("20").Cap2 = 0
                            End If
                        End If
                        .Item("PGR1").Total += .Item("20").Total

                        .Item("20").Exento = 0
                        .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Mirrors "20": captured Cap1 days become Total and are copied to "DVAC".Cap1, while
    ''' uncaptured it takes its days from "DVAC".Total. Its Total is added to "PGR1" in every case,
    ''' with Exento fixed at 0.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABajador.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        ' A captured zero still overwrites "DVAC".Cap1, here with 0.
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    'Vacaciones no disfrutadas son calculadas al saldo
                    .Item("20A").Total = mTRABAjador.SueldoDiario * .Item("DVAC").Total
                    .Item("20A").Cap1 = .Item("DVAC").Total
                End If

                .Item("PGR1").Total += .Item("20A").Total

                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uncaptured, the amount is six times the vacation days in "20".Cap1 plus "20A".Cap1, so 3 and
    ''' 2 days give 30; a captured Cap1 is taken as the amount directly.
    ''' </summary>
    Public Function p_20B_GRATIF_X_VACACIONES(mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              mSALDOS As CLS_SALDOS_COLLECTION,
                                              mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    .Item("20B").Total = 0
                    ' The key is wrapped in commas, so only the two whole codes match. When
                    ' it fails, Total stays 0 but Exento and Gravado are not touched.
                    If InStr(",SA,SE,", "," & mTRABAJADOR.TipoFactor.Trim & ",") Then

                        If .Item("20B").Capturado Then
                            .Item("20B").Total = .Item("20B").Cap1
                        Else
                            .Item("20B").Total = 6 * (.Item("20").Cap1 + .Item("20A").Cap1)
                        End If

                        .Item("PGR1").Total += .Item("20B").Total

                        .Item("20B").Exento = 0
                        .Item("20B").Gravado = .Item("20B").Total - .Item("20B").Exento
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20B_GRATIF_X_VACACIONES : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only for periods whose Categoria starts with "S"; other periods leave "20C" and "PGR1"
    ''' untouched.
    ''' </summary>
    Public Function p_20C_VACACIONSEPTIMODIA(mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              mSALDOS As CLS_SALDOS_COLLECTION,
                                              mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If Mid(mPERIODO.Categoria, 1, 1) = "S" Then

                        ' A captured Cap1 is the amount; otherwise Cap1, Total and the "SEPD"
                        ' addition are all derived from mVacacionSeptimo, which starts at 0.
                        If .Item("20C").Capturado Then
                            .Item("20C").Total = .Item("20C").Cap1
                        Else
                            Dim mVacacionSeptimo As Double = 0
                            .Item("20C").Cap1 = mVacacionSeptimo
                            .Item("20C").Total = mVacacionSeptimo * mTRABAJADOR.SueldoDiario

                            .Item("SEPD").Total += mVacacionSeptimo
                        End If

                        .Item("PGR1").Total += .Item("20C").Total

                        ' Exento is fixed at 0, so Gravado equals Total.
                        .Item("20C").Exento = 0
                        .Item("20C").Gravado = .Item("20C").Total - .Item("20C").Exento
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured entries are computed here; otherwise gPARAMS02.TipoPrimaVacacional chooses a helper
    ''' by "P", "A" or "C", and any other value leaves "21" as found. Every path ends at Limpia.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If .Item("21").Capturado Then
                            ' Cap1, Cap2 and Cap3 are tried in that order: Cap1 days at
                            ' SueldoDiario times f_pvaca percent, Cap2 as a percent of the "20"
                            ' and "20A" Totals, or Cap3 as a flat amount.
                            If .Item("21").Cap1 <> 0 Then
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                            ElseIf .Item("21").Cap2 <> 0 Then
                                ' Example: "20".Total 1800, "20A".Total 0 and Cap2 = 25 give 450.
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap2 / 100)
                            Else
                                .Item("21").Total = .Item("21").Cap3
                            End If

                            ' The cap is fifteen daily units, so 1500 at a unit of 100, which
                            ' leaves the 450 above entirely Exento.
                            Dim mExentoConcepto As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            .Item("EX21").Total = 0
                            ' A zero or negative Total skips the split, leaving Exento and Gravado
                            ' from before while "EX21" stays 0.
                            If .Item("21").Total > 0 Then
                                If .Item("21").Total > mExentoConcepto And .Item("21").Total > 0 Then
                                    .Item("EX21").Total = mExentoConcepto
                                    ' Only the part over the cap is added to "PGR1"; a Total at or
                                    ' under the cap adds nothing there.
                                    .Item("PGR1").Total += (.Item("21").Total - (mExentoConcepto))
                                    .Item("21").Total = .Item("21").Total
                                    .Item("21").Exento = (mExentoConcepto)
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If

                        ElseIf gPARAMS02.TipoPrimaVacacional = "P" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            GoTo Limpia
                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            GoTo Limpia
                        ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                            p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            GoTo Limpia
                        End If

' Runs for every path and copies "21".Cap1 into "DPVA" whenever an amount was produced. After the
' proportional helper that is the summed vacation days, or 0 when it worked from Totals.
Limpia:
                        If .Item("21").Total <> 0 Then
                            .Item("DPVA").Total = .Item("21").Cap1
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Bases "21" on the vacation days in "20".Cap1 plus "20A".Cap1 at f_pvaca percent of
    ''' SueldoDiario, or, with no days, on f_pvaca percent of their Totals, and stores those inputs
    ''' in Cap1, Cap2 and Cap3. With an annual collection, the fifteen-unit cap is reduced by what
    ''' "EX21" has already exempted this year.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mConcepto21 As CLS_CONCEPTO

                        Dim mExentoConcepto As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        Dim mExentoVector As Double

                        Dim mVacacionesTotal As Double

                        mVacacionesTotal = .Item("20").Cap1 + .Item("20A").Cap1

                        If mVacacionesTotal <> 0 Then
                            .Item("21").Total = mVacacionesTotal * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                            .Item("21").Cap1 = mVacacionesTotal
                            .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                            .Item("21").Cap3 = 0
                        Else
                            ' Example: no days and Totals of 1800 and 0 at f_pvaca 25 give Total
                            ' 450, with Cap3 set to 1800.
                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                            .Item("21").Cap1 = 0
                            .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                            .Item("21").Cap3 = .Item("20").Total + .Item("20A").Total
                        End If

                        ' Without an annual collection, the full cap applies to this period alone,
                        ' as in the captured path of p_21_PRIMA_VACACIONAL_.
                        If Not mCONCEPTOSANUALES Is Nothing Then
                            mConcepto21 = mCONCEPTOSANUALES.Item("EX21")
                            Dim mValor As Double = 0
                            ' In the year's starting period the whole cap is available, and any
                            ' stored AcumuladoAnual is ignored.
                            If mPERIODO.IsAnioInicio Then
                                mValor = mExentoConcepto
                            Else
                                ' The two amounts are compared through their string forms. When
                                ' those match, the remainder is 0; otherwise it is the cap minus
                                ' AcumuladoAnual, floored at 0 below. Example: a cap of 1500 and
                                ' AcumuladoAnual of 1200 leave 300.
                                If mExentoConcepto.ToString = mConcepto21.AcumuladoAnual.ToString Then
                                    mValor = 0
                                Else
                                    mValor = mExentoConcepto - mConcepto21.AcumuladoAnual
                                End If
                            End If
                            If mValor < 0 Then mValor = 0
                            mExentoVector = mValor

                            ' With 300 left and Total 450, the middle branch applies: Exento 300,
                            ' Gravado 150, and 150 added to "PGR1". A remainder exactly equal to
                            ' Total also lands there and adds 0 to "PGR1".
                            If mExentoVector > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf mExentoVector > 0 Then
                                .Item("EX21").Total = mExentoVector
                                .Item("PGR1").Total += (.Item("21").Total - (mExentoVector))
                                .Item("21").Exento = mExentoVector
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        Else
                            ' Here a Total at or below zero falls to the else branch, so Exento
                            ' takes the Total as it is.
                            If .Item("21").Total > mExentoConcepto And .Item("21").Total > 0 Then
                                .Item("EX21").Total = mExentoConcepto
                                .Item("PGR1").Total += (.Item("21").Total - (mExentoConcepto))
                                .Item("21").Exento = (mExentoConcepto)
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If

                        ' Only this helper adds "EX21" into "EXEN"; the captured path of
                        ' p_21_PRIMA_VACACIONAL_ does not.
                        .Item("EXEN").Total += .Item("EX21").Total

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

End Class
