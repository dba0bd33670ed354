' Computes a group of payroll perception concepts for one worker and one period. Each method reads
' the captured inputs of one concept code (Cap1 to Cap3 and Capturado) from the shared concept
' collection, sets that concept's Total, Exento and Gravado, and adds to accumulator concepts such
' as PGR1, EXEN, EX17, EX19 and EX21. Some methods also read or write other concepts in the same
' collection. p_21_PRIMA_VACACIONAL_PROPORCIONAL_ reads the totals of 20 and 20A, and p_16 reads
' DVIG, so those concepts must already hold their values when these methods run. Rates and
' switches come from the global gPARAMS02. Any exception is shown in a message box and is not
' rethrown, so updates made before the failure stay in the collection.
Imports System.Runtime.InteropServices.WindowsRuntime
Imports Microsoft.SqlServer.Server
Imports System.Math
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.SqlClient

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.NOMINA
Imports LORVAVEX.MINETRA.BDATOS
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CLS_CONVERSION

Partial Public Class CLS_VELNENEX_CV
    Implements I_FORMULARIO
#Region "REGION 4 PERCEPCIONES"
    ''' <summary>
    ''' Computes concept 12 into the collection and returns Nothing, like every method here.
    ''' Concepts 13 and 13A follow the same pattern with their own codes.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The first non-zero captured value wins. If Cap1, Cap2 and Cap3 are all zero,
                ' Total keeps whatever it already held, and that value is still added to PGR1
                ' below.
                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf .Item("12").Cap2 <> 0 Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf .Item("12").Cap3 <> 0 Then
                    .Item("12").Total = .Item("12").Cap3
                End If

                .Item("PGR1").Total += .Item("12").Total

                ' The whole amount is taxed, so Gravado always equals Total.
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            ' The message names the method that failed. Execution continues with the caller, so
            ' partial results stay in place.
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13").Cap1 <> 0 Then
                    .Item("13").Total = .Item("13").Cap1
                ElseIf .Item("13").Cap2 <> 0 Then
                    .Item("13").Total = .Item("13").Cap2
                ElseIf .Item("13").Cap3 <> 0 Then
                    .Item("13").Total = .Item("13").Cap3
                End If

                .Item("PGR1").Total += .Item("13").Total

                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13A").Cap1 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap1
                ElseIf .Item("13A").Cap2 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap2
                ElseIf .Item("13A").Cap3 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap3
                End If

                .Item("PGR1").Total += .Item("13A").Total

                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits concept 14 into two captured parts. Cap1 is the taxed part and is added to PGR1. Cap2
    ''' is the exempt part and is added to EXEN.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mMONTO_EXEN As Double, mMONTO_GRAV As Double
                If .Item("14").Cap1 <> 0 Then mMONTO_EXEN = .Item("14").Cap1
                If .Item("14").Cap2 <> 0 Then mMONTO_GRAV = .Item("14").Cap2
                ' Example: Cap1 = 1000 and Cap2 = 300 give Total 1300. PGR1 grows by 1000 and EXEN
                ' by 300, which leaves Exento 300 and Gravado 1000.
                .Item("14").Total = mMONTO_EXEN + mMONTO_GRAV

                .Item("PGR1").Total += mMONTO_EXEN
                .Item("EXEN").Total += mMONTO_GRAV

                .Item("14").Exento = mMONTO_GRAV
                .Item("14").Gravado = mMONTO_EXEN
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays each captured unit in Cap1 at twice the daily salary.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        ' Example: Cap1 = 3 with SueldoDiario 400 gives 3 × 800 = 2400.
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    ' When the concept is not captured, the same formula still runs. A zero Cap1
                    ' simply yields 0.
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                .Item("PGR1").Total += .Item("15").Total

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes a captured amount, and for worker types beginning with "S" whose daily salary exceeds
    ''' a threshold, adds or substitutes an amount based on 0.2 of the UMA (or minimum wage) times
    ''' the DVIG total.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' AplicaUma must be exactly "SI" to use UMA_Diario. Any other text selects
                    ' SalarioMinimoDf.
                    Dim mUMA As Double = IIf(.Item("16").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Example: mUMA = 100 gives 100 × 0.2 / 8.33 × 100 ≈ 240.10, which is the
                    ' daily salary the worker must exceed.
                    Dim mUMA_20 As Double = mUMA * 0.2 / 8.33 * 100

                    If .Item("16").Capturado Then
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Cap1
                        ElseIf .Item("16").Cap2 <> 0 Then
                            .Item("16").Total = .Item("16").Cap2
                        ElseIf .Item("16").Cap3 <> 0 Then
                            .Item("16").Total = .Item("16").Cap3
                        End If
                    End If

                    ' Only the first character of the trimmed TipoTrabajador is tested. VB's And
                    ' evaluates both sides.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "S" And mTRABAJADOR.SueldoDiario > mUMA_20 Then
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Total + mUMA * 0.2 * .Item("DVIG").Total
                        Else
                            ' With no Cap1, this replaces any amount taken from Cap2 or Cap3.
                            ' Example: mUMA 100 and DVIG 15 give 100 × 0.2 × 15 = 300.
                            .Item("16").Total = mUMA * 0.2 * .Item("DVIG").Total
                        End If

                    End If

                    .Item("PGR1").Total += .Item("16").Total
                    .Item("16").Exento = 0
                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 17B is taxed in tiers. Half of the total is exempt, capped at 5 or 10 times the UMA
    ''' (or minimum wage) depending on Cap1.
    ''' </summary>
    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mUMA As Double = IIf(.Item("17B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                If .Item("17B").Capturado Then
                    ' PGR1 grows only for captured input. When not captured, the prior Total is
                    ' still split into exempt and taxed parts below.
                    .Item("17B").Total = .Item("17B").Cap1
                    .Item("PGR1").Total += .Item("17B").Total
                End If

                .Item("17B").Exento = 0
                .Item("17B").Gravado = 0

                ' The numeric Total is used as a Boolean, so any non-zero value enters this block.
                If .Item("17B").Total Then
                    ' Example with mUMA 100 and Total 3000 (Cap1 ≥ 2): half is 1500, which is
                    ' above 1000, so Exento = 1000 and Gravado = 2000.
                    If .Item("17B").Cap1 < 2 Then
                        If .Item("17B").Total / 2 > mUMA * 5 Then
                            .Item("17B").Exento = (mUMA * 5)
                        Else
                            .Item("17B").Exento = .Item("17B").Total / 2
                        End If
                    Else
                        If .Item("17B").Total / 2 > mUMA * 10 Then
                            .Item("17B").Exento = (mUMA * 10)
                        Else
                            .Item("17B").Exento = .Item("17B").Total / 2
                        End If
                    End If

                    ' EX17 accumulates, so several exempt amounts can add into it across calls.
                    .Item("EX17").Total += .Item("17B").Exento
                    .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices concept 19 as units × daily salary × the PrimaDominical rate. Each unit's exempt part
    ''' is capped at one UMA (or minimum wage). Cap2 is used as given, while Cap1 is first checked
    ''' against exclusion lists and rest days. PGR1 is not updated here, and EX19 is overwritten
    ''' rather than accumulated.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' If the concept is captured but both Cap1 and Cap2 are zero, neither branch
                    ' below runs and nothing changes.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then

                        If .Item("19").Cap2 <> 0 Then
                            ' Example: Cap2 = 2, SueldoDiario 500 and PrimaDominical 0.25 give
                            ' 250. With mUMA 100 the cap is 200, so Exento = 200 and Gravado = 50.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim mUMA As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            If .Item("19").Total > CDbl((mUMA * .Item("19").Cap2)) Then
                                .Item("EX19").Total = (mUMA * .Item("19").Cap2)
                                .Item("19").Exento = (mUMA * .Item("19").Cap2)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 Then
                            ' The parameter lists are searched for ",value,", so each entry,
                            ' including the first and the last, must be enclosed in commas to
                            ' match.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim() & ",") Then
                                .Item("19").Capturado = False
                                ' Exit Try leaves the method at once. Total, Exento and Gravado
                                ' keep their earlier values, and only Capturado is cleared.
                                Exit Try
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim() & ",") Then
                                .Item("19").Capturado = False
                                Exit Try
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim() & ",") Then
                                .Item("19").Capturado = False
                                Exit Try
                            End If

                            ' Workers with Sunday as either rest day get no premium on this path.
                            If mTRABAJADOR.Descanso1.Trim() = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim() = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Try
                            End If

                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim mUMA As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            If .Item("19").Total > CDbl((mUMA * .Item("19").Cap1)) Then
                                .Item("EX19").Total = (mUMA * .Item("19").Cap1)
                                .Item("19").Exento = (mUMA * .Item("19").Cap1)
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
    ''' Vacation pay for concept 20. Cap1 is a number of days, Cap2 or Cap3 is an amount, and with
    ''' none captured the DVAC day total is used.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Cap1 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        ' Copies the captured days into DVAC so that other concepts see the same
                        ' day count.
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    ElseIf .Item("20").Cap2 Then
                        .Item("20").Total = .Item("20").Cap2
                    ElseIf .Item("20").Cap3 Then
                        .Item("20").Total = .Item("20").Cap3
                    ' If nothing is captured and DVAC is not positive, Total keeps its prior value
                    ' and that value is added to PGR1.
                    ElseIf .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    End If

                    .Item("PGR1").Total += .Item("20").Total
                    .Item("20").Exento = 0

                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays concept 20A as days × daily salary. Captured days come from Cap1, and otherwise the
    ''' DVAC total is used.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        ' Cap1 is zero here, so DVAC's captured days are reset to zero.
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    ' Example: DVAC total 6 with SueldoDiario 400 gives 2400.
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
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
    ''' Chooses the vacation premium method from TipoPrimaVacacional. "P" runs the proportional
    ''' method and "A" the anniversary method. Any other value leaves concepts 21 and EX21
    ''' untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSANUALES_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                If gPARAMS02.TipoPrimaVacacional = "P" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR_, mPERIODO_, mCONCEPTOS, mCONCEPTOSANUALES_)
                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR_, mPERIODO_, mCONCEPTOS, mCONCEPTOSANUALES_)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 21 from captured input or as 25% of the vacation concepts 20 and 20A. The
    ''' exempt part is limited to 15 days of UMA (or minimum wage), reduced by the exempt amount
    ''' already accumulated for the year when annual data is passed in.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mCONCEPTO As CLS_CONCEPTO
                ' Example: UMA_Diario 100 gives a yearly exempt ceiling of 1500.
                Dim mMONTO_15N_UMA As Double = CDbl(IIf(.Item("21").Exento_UMA, _
                                                        gPARAMS02.UMA_Diario * 15, _
                                                        gPARAMS02.SalarioMinimoDf * 15))
                Dim mMONTO_EXENTO_ As Double
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * 0.25
                    ElseIf .Item("21").Cap2 Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 Then
                        ' Cap3 is a percentage. Example: 20 and 20A totalling 6000 with Cap3 = 25
                        ' give 1500.
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    ' Needs concepts 20 and 20A computed first. A 6000 total gives 1500.
                    .Item("21").Total = CDbl((.Item("20").Total + .Item("20A").Total) * 0.25)
                End If

                ' Resetting EX21 means a non-positive Total adds nothing to EXEN at the end.
                .Item("EX21").Total = 0
                If .Item("21").Total > 0 Then
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        mCONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                        ' At the start of the year the full ceiling is available. Otherwise the
                        ' ceiling minus the annual EX21 accumulation remains. Equal text forms
                        ' give the same 0 that the subtraction would give.
                        If mPERIODO.IsAnioInicio Then
                            mMONTO_EXENTO_ = mMONTO_15N_UMA
                        ElseIf mMONTO_15N_UMA.ToString = mCONCEPTO.AcumuladoAnual.ToString Then
                            mMONTO_EXENTO_ = 0
                        Else
                            mMONTO_EXENTO_ = mMONTO_15N_UMA - mCONCEPTO.AcumuladoAnual
                        End If

                        ' An accumulation above the ceiling would give a negative remainder, so it
                        ' is clamped to 0.
                        If mMONTO_EXENTO_ < 0 Then mMONTO_EXENTO_ = 0
                        If mMONTO_EXENTO_ > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf mMONTO_EXENTO_ > 0 Then
                            .Item("EX21").Total = mMONTO_EXENTO_
                            ' Only this partial-exemption branch adds the taxed remainder to PGR1.
                            ' Example: ceiling 1500, accumulated 1000 and Total 1500 give Exento
                            ' 500 and Gravado 1000, and PGR1 grows by 1000.
                            .Item("PGR1").Total += (.Item("21").Total - mMONTO_EXENTO_)
                            .Item("21").Exento = mMONTO_EXENTO_
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    Else
                        ' Without annual data the exempt part is min(ceiling, Total), so no
                        ' earlier accumulation is considered.
                        If mMONTO_15N_UMA < .Item("21").Total And .Item("21").Total > 0 Then
                            .Item("EX21").Total = mMONTO_15N_UMA
                            .Item("21").Exento = mMONTO_15N_UMA
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If
                ' This runs on every path, so EXEN receives EX21 as set above, which is 0 when
                ' Total is not positive.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 21 once per year, on the worker's anniversary. Days and premium percentage
    ''' come from dbTIPOSINTEGRACION for the worker type and the years of service. The amount is
    ''' paid only when the anniversary falls inside a window chosen by Frecuencia_PrimaVac, and the
    ''' same exempt ceiling logic as the proportional method follows.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mCONCEPTO As CLS_CONCEPTO
                Dim mANTIGUEDAD As Double
                Dim mRowsTBI As DataRow()
                Dim mDIAS_VAC As Integer = 0
                Dim mPORC_PRIMA_VAC As Integer = 0
                Dim mMONTO_EXENTO_ As Double
                Dim mMONTO_15N_UMA As Double = CDbl(IIf(.Item("21").Exento_UMA, _
                                                        gPARAMS02.UMA_Diario * 15, _
                                                        gPARAMS02.SalarioMinimoDf * 15))

                ' A default (empty) FechaIngreso falls back to FechaAlta. IIf evaluates both
                ' arguments.
                Dim mFECHA_INGRESO As Date = CDate(IIf(mTRABAJADOR.FechaIngreso = CDate(Nothing), mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso))
                Dim mMES_ANIVERSARIO As String
                ' In a non-leap year a 29 February start date is moved to the 28th, so the
                ' anniversary date built below exists.
                If Not mPERIODO.IsBisiesto And mFECHA_INGRESO.Day.ToString = "29" And mFECHA_INGRESO.Month.ToString = "2" Then
                    mFECHA_INGRESO = mFECHA_INGRESO.AddDays(-1)
                End If
                ' Builds the anniversary in the period's year as day/month/year text. CDate later
                ' reads it by the current culture's date order.
                mMES_ANIVERSARIO = mFECHA_INGRESO.Day.ToString & "/" & mFECHA_INGRESO.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim()

                ''PERIODO PARA TRABAJAR
                Dim mFINICIO As Date
                Dim mFFINAL As Date
                Dim mAPLICAPRIMAV As Boolean = False

                ''MOD 10052022
                If gPARAMS02.Frecuencia_PrimaVac.Trim() = "PA" Then
                    ' "PA" uses the period's own dates and always applies.
                    mFINICIO = mPERIODO.FechaInicial
                    mFFINAL = mPERIODO.FechaFinal
                    mAPLICAPRIMAV = True
                End If

                If gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                    ' "IM" and "FM" use the whole MesAcumula month, built as text and converted
                    ' implicitly to Date. They apply only in the period flagged as the first
                    ' ("IM") or last ("FM") of that month. Any other frequency leaves
                    ' mAPLICAPRIMAV False.
                    mFINICIO = "1" & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                    mFFINAL = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                    ''MOD 07022022
                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Then mAPLICAPRIMAV = True
                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then mAPLICAPRIMAV = True
                End If

                ' The worker must have started before the window, and the anniversary must fall
                ' inside it (inclusive). Otherwise Total, Exento and Gravado of 21 and EX21 keep
                ' their earlier values.
                If mAPLICAPRIMAV And mFECHA_INGRESO < mFINICIO And
                    mFINICIO <= CDate(mMES_ANIVERSARIO) And
                    mFFINAL >= CDate(mMES_ANIVERSARIO) Then
                    ' Counts days from the start date to two months before the period start. With
                    ' a Day interval the week arguments have no effect.
                    mANTIGUEDAD = DateDiff(DateInterval.Day, _
                                           mFECHA_INGRESO, _
                                           mPERIODO.FechaInicial.AddMonths(-2), _
                                           FirstDayOfWeek.Sunday, _
                                           Microsoft.VisualBasic.FirstWeekOfYear.Jan1) / 365

                    ' Example: 1753 days / 365 ≈ 4.80, which truncates to 4, and adding 1 gives 5,
                    ' the year of service being completed.
                    mANTIGUEDAD = Truncate(CDec(mANTIGUEDAD))
                    mANTIGUEDAD += 1
                    ' Quotes inside the worker type are doubled for the Select filter. antiguedad
                    ' is compared as text, such as '5'.
                    mRowsTBI = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mANTIGUEDAD & "'")
                    ' Only the first matching row is used. With no match, days and percentage stay
                    ' 0, so Total becomes 0.
                    If mRowsTBI.Length > 0 Then
                        mDIAS_VAC = CInt(mRowsTBI(0).Item("dias_vacaciones"))
                        mPORC_PRIMA_VAC = CInt(mRowsTBI(0).Item("porcentaje_prima"))
                    End If

                    ' CInt rounds the percentage to a whole number. Example: 12 days, SueldoDiario
                    ' 400 and 25% give 1200.
                    .Item("21").Total = mDIAS_VAC * mTRABAJADOR.SueldoDiario * (mPORC_PRIMA_VAC / 100)

                    ' The same annual-ceiling split as the proportional method. Unlike that
                    ' method, no branch here adds to PGR1.
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        mCONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            mMONTO_EXENTO_ = mMONTO_15N_UMA
                        ElseIf mMONTO_15N_UMA.ToString.Trim = mCONCEPTO.AcumuladoAnual.ToString.Trim Then
                            mMONTO_EXENTO_ = 0
                        Else
                            mMONTO_EXENTO_ = mMONTO_15N_UMA - mCONCEPTO.AcumuladoAnual
                        End If

                        If mMONTO_EXENTO_ < 0 Then mMONTO_EXENTO_ = 0
                        If mMONTO_EXENTO_ > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf mMONTO_EXENTO_ > 0 Then
                            .Item("EX21").Total = mMONTO_EXENTO_
                            .Item("21").Exento = mMONTO_EXENTO_
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf mMONTO_EXENTO_ = 0 Then
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    Else
                        ' Without annual data the exempt part is min(15-day ceiling, Total).
                        If mMONTO_15N_UMA < .Item("21").Total And .Item("21").Total > 0 Then
                            .Item("EX21").Total = mMONTO_15N_UMA
                            .Item("21").Exento = mMONTO_15N_UMA
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If
                ' EX21 is not reset in this method, so when the anniversary block is skipped EXEN
                ' receives whatever EX21 already holds.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

#End Region
End Class
