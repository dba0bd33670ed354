' These functions compute a set of payroll earnings for one worker, each writing Total, Exento and
' Gravado on its own entry in mCONCEPTOS. Amounts come from the captured fields Cap1, Cap2 and
' Cap3, the worker's SueldoDiario and gPARAMS02. Exempt caps are multiples of a daily value that
' is either gPARAMS02.UMA_Diario or SalarioMinimoDf, chosen by a flag on the concept. Results are
' added into shared accumulator entries such as PGR1, EX17, EX19, EX21, DVAC and EXEN, so the
' functions depend on call order. Concepts 20 and 20A must be computed before 20B and 21, because
' those read their Cap1 and Total. Every function catches its own exceptions, shows a message box
' and returns without rethrowing.
Imports System.Windows.Forms
Imports ESPIRIT.CALCULO.FORMULAS.UTILERIAS
Imports ESPIRIT.SERVICIOS.DATOS
Imports LORVAVEX.ESPIRIT.AyudasCFG.CONTROLES
Imports LORVAVEX.ESPIRIT.AyudasCFG.Utilerias
Imports LORVAVEX.ESPIRIT.BD
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.SENTENCIAS_SQL

Partial Public Class CLS_TELVEDEX
    Implements I_FORMULARIO
#Region "formulas"

    ''' <summary>
    ''' Total is Cap1 days at double SueldoDiario plus Cap2 as a flat amount. For example, Cap1=1,
    ''' SueldoDiario=300 and Cap2=0 give 600. The whole Total goes into PGR1 before the exempt part
    ''' is worked out.
    ''' </summary>
    Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Función que calcula:  FESTIVO TRABAJADO
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim UMA As Double
                    ' IIf evaluates both branches, but both are plain parameter reads; the text
                    ' "SI" picks UMA_Diario, and any other value picks SalarioMinimoDf.
                    UMA = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0
                    ' The exempt part is half of Total, capped at 5 daily values when Cap1 is
                    ' below 2 and at 10 otherwise. With Total 600 and a daily value of 100, half
                    ' is 300, which is under the cap of 500, so Exento is 300 and Gravado is 300.
                    If .Item("17").Cap1 < 2 Then
                        If (.Item("17").Total / 2) > (UMA * 5) Then
                            .Item("17").Exento = UMA * 5
                        Else
                            .Item("17").Exento = (.Item("17").Total / 2)
                        End If
                    Else
                        If (.Item("17").Total / 2) > (UMA * 10) Then
                            .Item("17").Exento = UMA * 10
                        Else
                            .Item("17").Exento = (.Item("17").Total / 2)
                        End If
                    End If
                    ' EX17 is accumulated with += and is shared with 17A and 17B, so it holds the
                    ' combined exemption of all three only if nothing resets it between those
                    ' calls.
                    .Item("EX17").Total += .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' When 17A is captured, Total is Cap1 days at single SueldoDiario, and DFXV receives the day
    ''' count. When it is not captured, the Total already on the entry is kept and only the exempt
    ''' split is recomputed. Unlike 17 and 17B, nothing is added to PGR1 here.
    ''' </summary>
    Function P_17A_DESC_FECT_X_VAC_SDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Función que calcula la percepcion ===> DESCANSO FESTIVO POR VACACIONES      17A
        ' Aqui se Acumula el pago de Festivo
        Dim UMA As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    UMA = IIf(.Item("17A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If .Item("17A").Capturado = True Then
                        .Item("17A").Total = .Item("17A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DFXV").Total = .Item("17A").Cap1
                    End If

                    ' Exento and Gravado are cleared first so that a zero Total leaves both at
                    ' zero instead of holding values from an earlier calculation.
                    .Item("17A").Exento = 0
                    .Item("17A").Gravado = 0

                    ' Same half-of-Total rule as concept 17, with a cap of 5 daily values when
                    ' Cap1 is below 2 and 10 otherwise. Cap1 serves both as the day count and as
                    ' the cap selector.
                    If .Item("17A").Total <> 0 Then
                        If .Item("17A").Cap1 < 2 Then
                            If (.Item("17A").Total / 2) > (UMA * 5) Then
                                .Item("17A").Exento = UMA * 5
                            Else
                                .Item("17A").Exento = .Item("17A").Total / 2
                            End If
                        Else
                            If (.Item("17A").Total / 2) > (UMA * 10) Then
                                .Item("17A").Exento = UMA * 10
                            Else
                                .Item("17A").Exento = .Item("17A").Total / 2
                            End If

                        End If
                        .Item("EX17").Total += .Item("17A").Exento
                        .Item("17A").Gravado = .Item("17A").Total - .Item("17A").Exento
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("P_17A_DESC_FECT_X_VAC_SDO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For 17B, Cap1 is used directly as a money amount. Yet the same Cap1 also chooses between the
    ''' 5 and 10 cap, so any captured amount of 2 or more falls into the 10 cap branch.
    ''' </summary>
    Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Función que calcula la percepcion ===>                        17B

        Try
            With mCONCEPTOS
                Dim UMA As Double
                UMA = IIf(.Item("17B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' PGR1 is increased only when the entry is captured. An uncaptured 17B keeps its
                ' existing Total and still gets its exempt split below.
                If .Item("17B").Capturado = True Then
                    .Item("17B").Total = .Item("17B").Cap1
                    .Item("PGR1").Total += .Item("17B").Total
                End If

                .Item("17B").Exento = 0
                .Item("17B").Gravado = 0

                If .Item("17B").Total <> 0 Then

                    If .Item("17B").Cap1 < 2 Then
                        If (.Item("17B").Total / 2) > (UMA * 5) Then
                            .Item("17B").Exento = UMA * 5
                        Else
                            .Item("17B").Exento = .Item("17B").Total / 2
                        End If
                    Else
                        If (.Item("17B").Total / 2) > (UMA * 10) Then
                            .Item("17B").Exento = UMA * 10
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
    ''' Computed the same way as concept 17: Cap1 days at double SueldoDiario plus Cap2, added to
    ''' PGR1, with half of it exempt up to 5 or 10 daily values.
    ''' </summary>
    Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Función que calcula:  Dia de descanso trabajado
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim UMA As Double
                    UMA = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total
                    .Item("18").Exento = 0
                    If .Item("18").Cap1 < 2 Then
                        If (.Item("18").Total / 2) > (UMA * 5) Then
                            .Item("18").Exento = UMA * 5
                        Else
                            .Item("18").Exento = (.Item("18").Total / 2)
                        End If
                    Else
                        If (.Item("18").Total / 2) > (UMA * 10) Then
                            .Item("18").Exento = UMA * 10
                        Else
                            .Item("18").Exento = (.Item("18").Total / 2)
                        End If
                    End If
                    ' EX18 is assigned rather than accumulated, so it reflects only this call's
                    ' exemption.
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Nothing is computed unless Cap1 or Cap2 is non-zero or the entry is flagged as captured.
    ''' When Cap2 is non-zero it takes priority over Cap1. This function never adds to PGR1.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Función que calcula:  PRIMA DOMINICAL
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then

                        ' Total is Cap2 Sundays times SueldoDiario times gPARAMS02.PrimaDominical.
                        ' The exemption is capped at one daily value per Sunday. For example, 2
                        ' Sundays at 300 with a factor of 0.25 give 150; the cap is 2×100=200, so
                        ' all 150 is exempt and Gravado is 0.
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * (gPARAMS02.PrimaDominical)
                            Dim UMA As Double
                            ' Here the daily value is chosen by the boolean Exento_UMA, unlike
                            ' concepts 17 and 18, which test AplicaUma against the text "SI".
                            UMA = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (UMA * .Item("19").Cap2) Then
                                .Item("EX19").Total = UMA * .Item("19").Cap2
                                .Item("19").Exento = UMA * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If

                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' Each exclusion list is searched for the key wrapped in commas, so
                            ' the parameter text must also carry a comma before and after every
                            ' entry; otherwise its first or last key cannot match.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                ' On exclusion, Capturado is cleared and the function exits early,
                                ' so Total, Exento, Gravado and EX19 keep whatever values they
                                ' already held.
                                .Item("19").Capturado = False
                                Exit Function
                            ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            ElseIf mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            Else
                                ' Same formula and per-Sunday cap as the Cap2 branch, using Cap1
                                ' as the number of Sundays.
                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * (gPARAMS02.PrimaDominical)
                                Dim UMA As Double
                                UMA = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If .Item("19").Total > (UMA * .Item("19").Cap1) Then
                                    .Item("EX19").Total = UMA * .Item("19").Cap1
                                    .Item("19").Exento = UMA * .Item("19").Cap1
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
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
    ''' A captured entry pays either Cap1 days at SueldoDiario or Cap2 as a flat amount. An
    ''' uncaptured entry pays the days already stored in DVAC.Total. Either way the whole Total goes
    ''' into PGR1 and is fully taxable.
    ''' </summary>
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Función que calcula:  VACACIONES
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mDVACANIOANT As Double = 0
                    Dim mDVACAC As Double = 0

                    If .Item("20").Capturado = True Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            '.Cap1     DVAC                                                         
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                            .Item("DVAC").Total = .Item("20").Cap1
                        ' With a flat Cap2 amount, DVAC is left unchanged and Cap1 stays 0.
                        ' Concepts 20B and 21, which count days through Cap1, therefore see no
                        ' days from this entry.
                        ElseIf .Item("20").Cap2 <> 0 Then
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' The uncaptured path writes the day count back into Cap1, where 20B and
                        ' the proportional prima vacacional read it. Cap2 is set to zero in either
                        ' category branch.
                        If .Item("DVAC").Total > 0 Then
                            mDVACAC = .Item("DVAC").Total
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                                .Item("20").Total = mTRABAJADOR.SueldoDiario * mDVACAC
                                .Item("20").Cap1 = mDVACAC
                                .Item("20").Cap2 = mDVACANIOANT
                            Else
                                mDVACANIOANT = 0
                                .Item("20").Total = mTRABAJADOR.SueldoDiario * mDVACAC
                                .Item("20").Cap1 = mDVACAC
                                .Item("20").Cap2 = mDVACANIOANT
                            End If
                        Else
                            ' With no vacation days pending, all three fields are reset so that
                            ' nothing from a previous period is paid.
                            .Item("20").Total = 0
                            .Item("20").Cap1 = 0
                            .Item("20").Cap2 = 0
                        End If
                    End If
                    .Item("PGR1").Total += .Item("20").Total
                    ' No exemption applies to vacation pay, so Gravado always equals Total.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured entry pays Cap1 days at SueldoDiario and pushes Cap1 into DVAC.Cap1, even when it
    ''' is zero. An uncaptured entry pays DVAC.Total days and records them in its own Cap1. The
    ''' payment is fully taxable and added to PGR1.
    ''' </summary>
    Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Función que calcula PAGO DE TOTAL DE DIAS DE VACACIONES QUE SALGAN ENTRE 
        ' QUINSENA, SALDO INICIAL Y NUEVOS DIAS

        Try
            With mCONCEPTOS

                If .Item("20A").Capturado = True Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    ' This reads DVAC.Total, which concept 20 sets when it is captured with days.
                    ' The result therefore depends on whether concept 20 ran first.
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
    ''' Only workers whose trimmed TipoFactor is found in the text "SA,SE" get this bonus. The check
    ''' is a substring search, so SA, SE and shorter fragments such as S pass. Total is zeroed
    ''' first, so other workers end with 0, while their Exento and Gravado are left untouched.
    ''' </summary>
    Function p_20B_GRATIF_X_VACACIONES(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Función que calcula GRATIFICACION POR VACACIONES

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("20B").Total = 0
                    If InStr("SA,SE", mTRABAJADOR.TipoFactor.Trim) <> 0 Then
                        If .Item("20B").Capturado = True Then
                            .Item("20B").Total = .Item("20B").Cap1
                        Else
                            ' When not captured, the bonus is 6 per vacation day from concepts 20
                            ' and 20A. For example, Cap1 values of 3 and 2 give 6×5=30.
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
    ''' Applies only when the period category starts with "S". A captured entry uses Cap1 as the
    ''' amount. Otherwise the day count Dd is set to zero, so Cap1, Total and the SEPD addition are
    ''' all zero.
    ''' </summary>
    Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Función que calcula VACACIONES DE DIAS SEPTIMO

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                        If .Item("20C").Capturado = True Then
                            .Item("20C").Total = .Item("20C").Cap1
                        Else
                            Dim Dd As Double = 0
                            .Item("20C").Cap1 = Dd
                            .Item("20C").Total = Dd * mTRABAJADOR.SueldoDiario
                            .Item("SEPD").Total += Dd
                        End If
                        ' Whatever Total results is added to PGR1 and treated as fully taxable.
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
    ''' Calcula la prima vacacional tomando en cuenta prima proporcional, aniversario o capturada
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Función que calcula:  PRIMA VACACIONAL
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("21").Capturado = True Then
                            If .Item("21").Cap1 <> 0 Then
                                ' For example, 6 days at 300 with f_pvaca 25 gives 6×300×0.25 =
                                ' 450.
                                .Item("21").Total = .Item("21").Cap1 * (mTRABAJADOR.SueldoDiario) * (mTRABAJADOR.f_pvaca / 100)
                            ElseIf .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap2 / 100)
                            Else
                                .Item("21").Total = .Item("21").Cap3
                            End If
                            'Exento
                            Dim UMA As Double
                            ' The exemption cap is 15 daily values, for example 15×100 = 1500, so
                            ' the 450 above would be fully exempt.
                            UMA = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            .Item("EX21").Total = 0
                            ' A zero or negative Total leaves Exento and Gravado as they were,
                            ' with only EX21 reset to 0.
                            If .Item("21").Total > 0 Then
                                If .Item("21").Total > UMA And .Item("21").Total > 0 Then
                                    .Item("EX21").Total = UMA
                                    ' Only the amount above the cap is added to PGR1, so this
                                    ' concept contributes just its taxable part there, unlike the
                                    ' vacation concepts, which add their whole Total.
                                    .Item("PGR1").Total += .Item("21").Total - UMA
                                    .Item("21").Total = .Item("21").Total
                                    .Item("21").Exento = UMA
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If

                        ElseIf gPARAMS02.TipoPrimaVacacional = "P" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                            p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        End If

                        ' DPVA receives Cap1 whenever a non-zero amount resulted. Through the
                        ' captured Cap2 or Cap3 routes Cap1 is 0, so DPVA gets 0 there.
                        If .Item("21").Total <> 0 Then
                            .Item("DPVA").Total = .Item("21").Cap1 ' dias por vacaciones
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' The amount is the vacation days from 20 and 20A at SueldoDiario times f_pvaca percent. When
    ''' there are no days, it falls back to that percentage of the two concepts' totals and stores
    ''' the base in Cap3. The exemption is the 15-daily-value cap, reduced by what EX21 has already
    ''' accumulated in the year when yearly data is supplied.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Función que calcula la prima Vacacional en forma PROPORCIONAL

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim UMA As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        Dim dias As Double
                        Dim exento As Double

                        ' These Cap1 values are set by concepts 20 and 20A, so both must be
                        ' computed before this call.
                        dias = .Item("20").Cap1 + .Item("20A").Cap1   'Vacaciones en el Periodo Quincenal
                        If dias <> 0 Then
                            .Item("21").Total = dias * (mTRABAJADOR.SueldoDiario) * (mTRABAJADOR.f_pvaca / 100)
                            .Item("21").Cap1 = dias
                            .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                            .Item("21").Cap3 = 0
                        Else
                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                            .Item("21").Cap1 = 0
                            .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                            .Item("21").Cap3 = .Item("20").Total + .Item("20A").Total
                        End If

                        If mCONCEPTOSANUALES IsNot Nothing Then 'Cambio por problemas de nomina
                            With mCONCEPTOSANUALES.Item("EX21")
                                ' In the first period of the year the full cap applies. Otherwise
                                ' the remaining exemption is the cap minus the yearly EX21
                                ' accumulation, and it is set to zero when both print as the same
                                ' text. For example, a cap of 1500 with 1200 accumulated leaves
                                ' 300.
                                exento = If(mPERIODO.IsAnioInicio, UMA, If(UMA.ToString = .AcumuladoAnual.ToString, 0, UMA - .AcumuladoAnual))
                            End With
                            ' Accumulations above the cap would give a negative remainder, so it
                            ' is clamped to zero.
                            If exento < 0 Then
                                exento = 0
                            End If
                            ' When the remainder exceeds the amount, the whole amount is exempt
                            ' and nothing is added to PGR1, since nothing is taxable.
                            If exento > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                            ElseIf exento > 0 Then
                                .Item("EX21").Total = exento
                                .Item("PGR1").Total += .Item("21").Total - exento
                                .Item("21").Exento = exento
                            Else
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                            End If
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                        ' Without yearly data, the full 15-daily-value cap applies, as in the
                        ' captured path of the calling function.
                        ElseIf .Item("21").Total > UMA And .Item("21").Total > 0 Then 'la consulta no encontro nada
                            .Item("EX21").Total = UMA
                            .Item("PGR1").Total += .Item("21").Total - UMA
                            .Item("21").Exento = UMA
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                        ' EXEN receives EX21 only here; the captured, aniversario and capturada
                        ' routes do not add to it in this function.
                        .Item("EXEN").Total += .Item("EX21").Total
                    End With

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function
#End Region
End Class
