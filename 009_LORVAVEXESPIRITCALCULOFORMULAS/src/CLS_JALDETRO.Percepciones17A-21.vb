' Computes a series of earning concepts for one worker, each kept in the mCONCEPTOS collection
' under a code, turning captured days or amounts into a Total and splitting it into exempt and
' taxable parts. The amounts and exemption caps come from the worker's daily salary, the global
' gPARAMS02 parameters and per-concept flags. The functions share state through accumulator
' concepts in the same collection: PGR1 collects paid amounts, EX17, EX18, EX19, EX21 and EXEN
' hold exemptions, DVAC carries vacation days and DPVA the premium's day count. Call order
' matters, because 20A reads the DVAC.Total that 20 may set, and 20B and 21 read the results of 20
' and 20A. Every function reports an error in a message box and then carries on with whatever
' fields were already written.
Imports Microsoft.VisualBasic
Imports MinetraCore.v5._2._5._2.Comun.Cadenas
Imports MinetraLogic.v5._2._5._2
Imports MinetraLogic.v5._2._5._2.Interfases

Imports LORVAVEX.INVERTS.CALCULOS.CALCULOS
Imports LORVAVEX.ESPIRIT.ENT
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_FORMULAS
Imports LORVAVEX.ESPIRIT.BaseDeDatos.Esquema.Filtros
Imports System.Windows.Forms
Imports System

Partial Public Class CLS_JALDETRO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Pays Cap1 days at the daily salary and exempts half the total, capped at 5 reference units
    ''' when Cap1 is under 2 and at 10 otherwise. Example: salary 500, 3 days and a unit of 100 give
    ''' Total 1500; half is 750, under the 1000 cap, so Exento 750 and Gravado 750. The last three
    ''' parameters are not read.
    ''' </summary>
    Public Function P_17A_DESC_FECT_X_VAC_SDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' The reference is the daily UMA when AplicaUma is the text SI, otherwise the
                ' minimum wage parameter; IIf evaluates both arguments, so both parameters are
                ' read either way.
                Dim cUMA = CDbl(IIf(.Item("17A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                ' When not captured, Total keeps whatever value it already had and DFXV is left
                ' alone.
                If (.Item("17A").Capturado) Then
                    .Item("17A").Total = .Item("17A").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("DFXV").Total = .Item("17A").Cap1
                End If

                ' Reset before the check so that a zero Total ends with both parts at zero rather
                ' than holding earlier values.
                .Item("17A").Exento = 0
                .Item("17A").Gravado = 0

                If (.Item("17A").Total <> 0) Then

                    If (.Item("17A").Cap1 < 2) Then
                        If ((.Item("17A").Total / 2) > (cUMA * 5)) Then
                            .Item("17A").Exento = (cUMA * 5)
                        Else
                            .Item("17A").Exento = (.Item("17A").Total / 2)
                        End If
                    Else
                        If ((.Item("17A").Total / 2) > (cUMA * 10)) Then
                            .Item("17A").Exento = (cUMA * 10)
                        Else
                            .Item("17A").Exento = (.Item("17A").Total / 2)
                        End If
                    End If

                    ' EX17 is an accumulator shared with concept 17B, so it is added to, never
                    ' assigned.
                    .Item("EX17").Total += .Item("17A").Exento

                    .Item("17A").Gravado = (.Item("17A").Total - .Item("17A").Exento)
                End If

            End With
        Catch ex As Exception
            ' The exception is swallowed and the function returns no value, so the caller proceeds
            ' with any fields set before the failure.
            MessageBox.Show("P_17A_DESC_FECT_X_VAC_SDO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same half-capped exemption as 17A, but Cap1 is taken as the amount itself while the
    ''' 5 or 10 cap still switches on Cap1 &lt; 2, so any captured amount of 2 or more gets the
    ''' 10-unit cap. Only a captured amount is added to PGR1.
    ''' </summary>
    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                Dim cUMA = CDbl(IIf(.Item("17B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                If (.Item("17B").Capturado) Then
                    .Item("17B").Total = .Item("17B").Cap1
                    .Item("PGR1").Total += .Item("17B").Total

                End If

                .Item("17B").Exento = 0
                .Item("17B").Gravado = 0

                If (.Item("17B").Total <> 0) Then

                    If (.Item("17B").Cap1 < 2) Then
                        If ((.Item("17B").Total / 2) > (cUMA * 5)) Then
                            .Item("17B").Exento = (cUMA * 5)
                        Else
                            .Item("17B").Exento = (.Item("17B").Total / 2)
                        End If
                    Else
                        If ((.Item("17B").Total / 2) > (cUMA * 10)) Then
                            .Item("17B").Exento = (cUMA * 10)
                        Else
                            .Item("17B").Exento = (.Item("17B").Total / 2)
                        End If
                    End If

                    ' Adds to the same EX17 accumulator used by 17A.
                    .Item("EX17").Total += .Item("17B").Exento

                    .Item("17B").Gravado = (.Item("17B").Total - .Item("17B").Exento)

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Always recomputes, captured or not: Cap1 days at double the daily salary plus the extra
    ''' amount in Cap2. Example: 1 day at 400 plus 50 gives 850; half is 425, and with a unit of 80
    ''' the 5-unit cap is 400, so Exento 400 and Gravado 450.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim cUMA As Double = CDbl(IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2
                .Item("PGR1").Total += .Item("18").Total
                .Item("18").Exento = 0

                If (.Item("18").Cap1 < 2) Then
                    If ((.Item("18").Total / 2) > (cUMA * 5)) Then
                        .Item("18").Exento = (cUMA * 5)
                    Else
                        .Item("18").Exento = (.Item("18").Total / 2)
                    End If
                Else
                    If ((.Item("18").Total / 2) > (cUMA * 10)) Then
                        .Item("18").Exento = (cUMA * 10)
                    Else
                        .Item("18").Exento = (.Item("18").Total / 2)
                    End If
                End If

                ' EX18 is assigned rather than accumulated, so any earlier value in it is
                ' replaced.
                .Item("EX18").Total = .Item("18").Exento

                .Item("18").Gravado = (.Item("18").Total - .Item("18").Exento)

            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the PrimaDominical factor of the daily salary for each day counted in Cap2, or in Cap1
    ''' when Cap2 is zero, and exempts up to one reference unit per counted day.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' With nothing captured and both counts zero, concept 19 and EX19 keep their
                    ' previous values.
                    If (.Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado) Then

                        ' Cap2 takes precedence and bypasses the exclusion checks below, which
                        ' apply only on the Cap1 path.
                        If (.Item("19").Cap2 <> 0) Then
                            .Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical

                            ' Here the reference is chosen by the Exento_UMA flag rather than by
                            ' the AplicaUma text used in 17A to 18.
                            Dim cUMA As Double = CDbl(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                            ' Example: 2 days at 500 with a factor of 0.25 give 250; a unit of 100
                            ' times 2 days is 200, so Exento 200 and Gravado 50.
                            If (.Item("19").Total > (cUMA * .Item("19").Cap2)) Then
                                .Item("EX19").Total = (cUMA * .Item("19").Cap2)
                                .Item("19").Exento = (cUMA * .Item("19").Cap2)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If

                        ElseIf (.Item("19").Cap1 <> 0) Then
                            ' Each exclusion list is searched for the trimmed code wrapped in
                            ' commas, so a code only matches when the list has a comma on both
                            ' sides of it, including at the list's ends.
                            If (InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0) Then
                                ' Exiting marks the concept as not captured and leaves Total,
                                ' Exento, Gravado and EX19 unchanged.
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If (InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0) Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If (InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0) Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' A worker with either rest day set to DOMINGO gets no premium on this
                            ' path.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            .Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical

                            Dim cUMA As Double = CDbl(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                            If (.Item("19").Total > (cUMA * .Item("19").Cap1)) Then
                                .Item("EX19").Total = (cUMA * .Item("19").Cap1)
                                .Item("19").Exento = (cUMA * .Item("19").Cap1)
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
    ''' When captured, Cap1 days are paid at the daily salary and copied into DVAC as both count and
    ''' total; with Cap1 zero, Cap2 is the amount, and with both zero Total stays as it was. When
    ''' not captured, the days come from DVAC.Total as it stands.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim cDias As Double = 0
                        Dim cDiasPeriodo As Double = 0

                        If (.Item("20").Capturado) Then
                            If (.Item("20").Cap1 <> 0) Then
                                .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                                .Item("DVAC").Cap1 = .Item("20").Cap1
                                .Item("DVAC").Total = .Item("20").Cap1
                            Else
                                If (.Item("20").Cap2 <> 0) Then
                                    .Item("20").Total = .Item("20").Cap2
                                End If
                            End If
                        Else
                            If (.Item("DVAC").Total > 0) Then
                                cDias = .Item("DVAC").Total
                                ' Either category gives Total as days times daily salary, Cap1 as
                                ' the days and Cap2 as zero, because cDiasPeriodo stays 0.
                                If (Mid(mPERIODO.Categoria, 1, 1) = "S") Then
                                    .Item("20").Total = (mTRABAJADOR.SueldoDiario * cDias)
                                    .Item("20").Cap1 = cDias
                                    .Item("20").Cap2 = cDiasPeriodo
                                Else
                                    cDiasPeriodo = 0
                                    .Item("20").Total = (mTRABAJADOR.SueldoDiario * cDias)
                                    .Item("20").Cap1 = cDias
                                    .Item("20").Cap2 = cDiasPeriodo
                                End If
                            Else
                                ' With no days pending in DVAC the concept is cleared.
                                .Item("20").Total = 0
                                .Item("20").Cap1 = 0
                                .Item("20").Cap2 = 0
                            End If
                        End If

                        ' The full amount goes to PGR1 and is all taxable, since Exento is fixed
                        ' at zero.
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
    ''' When not captured, this reuses DVAC.Total, so if p_20 ran earlier with captured days, those
    ''' same days are paid here as well.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If (.Item("20A").Capturado) Then
                    If (.Item("20A").Cap1 <> 0) Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1

                    Else
                        .Item("20A").Total = 0
                        ' Cap1 is zero in this branch, so DVAC.Cap1 is reset to zero.
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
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
    ''' Only workers whose trimmed TipoFactor is SA or SE receive this; for others Total ends at
    ''' zero and Exento and Gravado keep their old values.
    ''' </summary>
    Public Function p_20B_GRATIF_X_VACACIONES(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                .Item("20B").Total = 0
                ' The factor type is matched as ",code," against the list, so only SA and SE pass.
                If InStr(",SA,SE,", "," & mTRABAJADOR.TipoFactor.Trim & ",") <> 0 Then
                    If .Item("20B").Capturado Then
                        .Item("20B").Total = .Item("20B").Cap1
                    Else
                        ' When not captured, the amount is 6 per day of concepts 20 and 20A, so
                        ' both need to be computed first; for example 5 and 2 days give 42.
                        .Item("20B").Total = 6 * (.Item("20").Cap1 + .Item("20A").Cap1)
                    End If
                    .Item("PGR1").Total += .Item("20B").Total
                    .Item("20B").Exento = 0
                    .Item("20B").Gravado = .Item("20B").Total - .Item("20B").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_GRATIF_X_VACACIONES : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when the period category starts with S; otherwise nothing, not even PGR1, is
    ''' touched.
    ''' </summary>
    Public Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If (Mid(mPERIODO.Categoria, 1, 1) = "S") Then
                        If (.Item("20C").Capturado) Then
                            .Item("20C").Total = .Item("20C").Cap1
                        Else
                            ' The uncaptured count is zero, so Cap1 and Total become 0 and SEPD
                            ' does not change.
                            Dim CANTIDAD As Double = 0
                            .Item("20C").Cap1 = CANTIDAD
                            .Item("20C").Total = CANTIDAD * mTRABAJADOR.SueldoDiario
                            .Item("SEPD").Total += CANTIDAD
                        End If

                        .Item("PGR1").Total += .Item("20C").Total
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
    ''' Computes the captured premium here; otherwise the TipoPrimaVacacional parameter picks a
    ''' helper with P, A or C, and any other value leaves concept 21 untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim CONCEPTOANUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                        If (.Item("21").Capturado) Then
                            If (.Item("21").Cap1 <> 0) Then
                                ' Cap1 days times daily salary times f_pvaca percent; for example
                                ' 6 days at 500 with 25 give 750. Otherwise Cap2 is a percentage
                                ' of the 20 and 20A totals, and failing that Cap3 is a fixed
                                ' amount.
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                            Else
                                If (.Item("21").Cap2 <> 0) Then
                                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap2 / 100)
                                Else
                                    .Item("21").Total = .Item("21").Cap3
                                End If
                            End If

                            ' The exemption cap is 15 reference units. With a unit of 100, a 750
                            ' premium is fully exempt, while 2000 gives Exento 1500 and Gravado
                            ' 500.
                            Dim cUMA As Double = CDbl(IIf(.Item("21").Exento_UMA, (gPARAMS02.UMA_Diario * 15), (gPARAMS02.SalarioMinimoDf * 15)))
                            .Item("EX21").Total = 0

                            ' A zero or negative Total leaves EX21 at 0 and Exento and Gravado as
                            ' they were.
                            If (.Item("21").Total > 0) Then
                                If ((.Item("21").Total > cUMA) And (.Item("21").Total > 0)) Then

                                    .Item("EX21").Total = cUMA
                                    ' Only the taxable excess is added to PGR1, not the exempt
                                    ' part.
                                    .Item("PGR1").Total += (.Item("21").Total - cUMA)
                                    .Item("21").Total = .Item("21").Total
                                    .Item("21").Exento = cUMA
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                        ElseIf (gPARAMS02.TipoPrimaVacacional = "P") Then
                            Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, CONCEPTOANUAL)
                        ElseIf (gPARAMS02.TipoPrimaVacacional = "A") Then
                            Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, CONCEPTOANUAL)
                        ElseIf (gPARAMS02.TipoPrimaVacacional = "C") Then
                            Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, CONCEPTOANUAL)
                        End If

                        ' Runs after every path, helpers included, so DPVA receives Cap1 whenever
                        ' the premium is nonzero. On the captured path EX21 is not added to EXEN,
                        ' which the proportional helper does itself.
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
    ''' Recomputes the premium from the vacation days of 20 and 20A, falling back to a percentage of
    ''' their totals when no days were counted, and limits the exemption to what remains of the
    ''' yearly cap.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim CONCEPTOANUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                        Dim cUMA As Double = CDbl(IIf(.Item("21").Exento_UMA, (gPARAMS02.UMA_Diario * 15), (gPARAMS02.SalarioMinimoDf * 15)))
                        Dim auxEx21 As Double
                        Dim cDias As Double

                        ' Example: 4 plus 2 days at 300 with f_pvaca 25 give 450, with Cap1 6,
                        ' Cap2 25 and Cap3 0.
                        cDias = .Item("20").Cap1 + .Item("20A").Cap1
                        If cDias <> 0 Then
                            .Item("21").Total = cDias * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                            .Item("21").Cap1 = cDias
                            .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                            .Item("21").Cap3 = 0
                        Else
                            ' Without days, Cap3 records the base amount that the percentage was
                            ' applied to.
                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                            .Item("21").Cap1 = 0
                            .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                            .Item("21").Cap3 = .Item("20").Total + .Item("20A").Total
                        End If

                        ' With annual data, the exemption left is the cap minus the EX21
                        ' year-to-date accumulation. Without it, the full cap applies to this
                        ' period alone.
                        If CONCEPTOANUAL IsNot Nothing Then
                            With CONCEPTOANUAL.Item("EX21")

                                If mPERIODO.IsAnioInicio Then
                                    auxEx21 = cUMA
                                Else
                                    ' Equality is tested on the text form of both numbers, and a
                                    ' match leaves nothing to exempt. Example: a cap of 1500 with
                                    ' 1200 already accumulated leaves 300.
                                    If cUMA.ToString = .AcumuladoAnual.ToString Then
                                        auxEx21 = 0
                                    Else
                                        auxEx21 = cUMA - .AcumuladoAnual
                                    End If
                                End If
                            End With

                            ' An accumulation above the cap would give a negative remainder, so it
                            ' is clamped to zero.
                            If auxEx21 < 0 Then auxEx21 = 0

                            ' If the remainder exceeds Total, the premium is fully exempt. If it
                            ' is positive but not larger, it is exempt up to the remainder and the
                            ' excess goes to PGR1. If it is zero, everything is taxable and
                            ' nothing is added to PGR1.
                            If (auxEx21 > .Item("21").Total) Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf auxEx21 > 0 Then
                                .Item("EX21").Total = auxEx21
                                .Item("PGR1").Total += (.Item("21").Total - auxEx21)
                                .Item("21").Exento = auxEx21
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        Else
                            ' Applies the same 15-unit cap as the captured path in
                            ' p_21_PRIMA_VACACIONAL_.
                            If ((.Item("21").Total > cUMA) And (.Item("21").Total > 0)) Then
                                .Item("EX21").Total = cUMA
                                .Item("PGR1").Total += (.Item("21").Total - cUMA)
                                .Item("21").Exento = cUMA
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If

                        ' EXEN is accumulated, so each call adds the current EX21 to it again.
                        .Item("EXEN").Total += .Item("EX21").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

End Class
